Option Strict Off
Imports Aladdin.HASP

''' <summary>
''' The wrapper over the licence dongle. A feature is granted only when the dongle logs in to it;
''' with no dongle every feature stays locked.
''' </summary>
Public Class classHasp
    ''' <summary>OutValue is False when the dongle grants FeatureID, True when the feature is locked.</summary>
    Public Shared Sub DecryptData(ByVal FeatureID As Integer, ByRef OutValue As Boolean)
        OutValue = True
        Try
            Dim key As New Hasp(HaspFeature.FromFeature(FeatureID))
            If key.Login(GetSetting(strAppName, "Licence", "VendorCode", "")) = HaspStatus.StatusOk Then
                OutValue = False
                key.Logout()
            End If
        Catch ex As Exception
            LogException(ex, "DecryptData " & FeatureID, "")
        End Try
    End Sub
End Class
