''' <summary>
''' Puts the application's title and version on the splash title label.
''' </summary>
Public Class SplashScreen2

    Public Sub New()
        InitializeComponent()
        lblTitle.Text = My.Application.Info.Title & vbCrLf & "Version " & My.Application.Info.Version.ToString
    End Sub

End Class
