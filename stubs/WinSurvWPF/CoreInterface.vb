' Stand-in for WinSurv3's interface library (WinSurvWPF.CoreInterface). WinSurv3 is an outside
' survey program and is not rebuilt: OpenWindow shows a plain window with the database, job and
' BHA that HawkEye hands over, and UpdateWS3 lists the tables HawkEye reports as changed.
Namespace WinSurvWPF

    Public Class CoreInterface
        Public DBFilePath As String
        Public SelJobID As String
        Public SelBHANo As Integer
        Private window As Form
        Private log As ListBox

        Public Sub OpenWindow()
            If window Is Nothing OrElse window.IsDisposed Then
                log = New ListBox With {.Dock = DockStyle.Fill}
                window = New Form With {.Text = "WinSurv3 (stand-in)", .Size = New Size(480, 300)}
                window.Controls.Add(log)
            End If
            log.Items.Add("Database: " & DBFilePath)
            log.Items.Add("Job: " & SelJobID & "   BHA: " & SelBHANo)
            window.Show()
            window.Activate()
        End Sub

        Public Sub UpdateWS3(ByVal TableName As String, ByVal ID As String)
            If log IsNot Nothing AndAlso Not log.IsDisposed Then log.Items.Add("Updated " & TableName & ": " & ID)
        End Sub
    End Class

End Namespace
