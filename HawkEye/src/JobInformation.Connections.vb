Imports System.Data

Partial Public Class JobInformation
    ''' <summary>Set by the caller when the job is edited on its own, not for a curve.</summary>
    Public EditJobFromCommand As Boolean = False

    Private Sub OpenOLEDB_Connection(ByVal con As IDbConnection)
        If con.State <> ConnectionState.Open Then con.Open()
    End Sub

    Private Sub CloseOLEDB_Connection(ByVal con As IDbConnection)
        CloseSQL_Connection(con)
    End Sub
End Class
