''' <summary>
''' The cursor strip over the log view: a borderless window, see-through in its control colour and to the
''' mouse, on which DrawLogRedline draws the red cursor line. PT1 and PT2 are the line's ends.
''' </summary>
Public Class LT_LogOverlay
    Inherits Form

    Friend TextBox1 As New TextBox With {.ReadOnly = True, .Multiline = True, .Size = New Size(160, 60), .Visible = False}
    Public PT1 As Point
    Public PT2 As Point

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        BackColor = SystemColors.Control
        TransparencyKey = SystemColors.Control
        Controls.Add(TextBox1)
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>WS_EX_TRANSPARENT and WS_EX_NOACTIVATE: mouse and focus stay with the log below.</summary>
    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim P As CreateParams = MyBase.CreateParams
            P.ExStyle = P.ExStyle Or &H20 Or &H8000000
            Return P
        End Get
    End Property
End Class
