' Stand-in for the HASP licence dongle's .NET API (Aladdin.HASP). There is no dongle on this
' machine, so every call answers HaspNotFound: no login succeeds, nothing is decrypted and no key
' information is given. Nothing here can be set to make it pass.
Namespace Aladdin.HASP

    Public Enum HaspStatus
        StatusOk = 0
        HaspNotFound = 7
    End Enum

    Public Class HaspFeature
        Public ReadOnly Feature As Integer

        Private Sub New(ByVal Feature As Integer)
            Me.Feature = Feature
        End Sub

        Public Shared Function FromFeature(ByVal Feature As Integer) As HaspFeature
            Return New HaspFeature(Feature)
        End Function
    End Class

    Public Class Hasp
        Public ReadOnly Feature As HaspFeature

        Public Sub New(ByVal Feature As HaspFeature)
            Me.Feature = Feature
        End Sub

        Public Function Login(ByVal VendorCode As String) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function Decrypt(ByVal Data As Byte()) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function GetSessionInfo(ByVal Format As String, ByRef Info As String) As HaspStatus
            Info = ""
            Return HaspStatus.HaspNotFound
        End Function

        Public Function Logout() As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function
    End Class

End Namespace
