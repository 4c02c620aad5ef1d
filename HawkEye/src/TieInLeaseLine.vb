''' <summary>Asks for the local tie-in coordinates (EW, NS) a lease line's direction-distance rows start from.</summary>
Public Class TieInLeaseLine
    Inherits Form
    ''' <summary>
    ''' These are set only when the dialog closes with OK. Otherwise they keep their old values,
    ''' zero on a new form.
    ''' </summary>
    Public dblLocalEW, dblLocalNS As Double
    Private txtEW As New TextBox With {.Location = New Point(90, 12), .Text = "0"}
    Private txtNS As New TextBox With {.Location = New Point(90, 40), .Text = "0"}

    Public Sub New()
        Text = "Tie-in point"
        ClientSize = New Size(200, 104)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ' Giving the buttons a DialogResult makes a click set the form's result and close a modal
        ' form, which OnFormClosing then checks.
        Dim btnOK As New Button With {.Text = "OK", .Location = New Point(30, 70), .DialogResult = DialogResult.OK}
        Dim btnCancel As New Button With {.Text = "Cancel", .Location = New Point(110, 70), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {New Label With {.Text = "Local EW", .Location = New Point(10, 15)}, txtEW,
                          New Label With {.Text = "Local NS", .Location = New Point(10, 43)}, txtNS, btnOK, btnCancel})
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If DialogResult = DialogResult.OK Then
            ' Cancelling the close keeps the dialog open for correction, so the CDbl calls below
            ' run only after both texts pass IsNumeric.
            If Not IsNumeric(txtEW.Text) OrElse Not IsNumeric(txtNS.Text) Then
                MessageBox.Show("Please enter numbers for both coordinates.")
                e.Cancel = True
                Exit Sub
            End If
            dblLocalEW = CDbl(txtEW.Text)
            dblLocalNS = CDbl(txtNS.Text)
        End If
        MyBase.OnFormClosing(e)
    End Sub
End Class
