' Lets the user edit TextBox1's text, font, text colour and background colour through the standard
' font and colour dialogs, and offers a delete action. The public index decides at load whether
' the Delete button is shown. The public blnDelete records that Delete was chosen. Delete then
' goes through the OK button's click, so both ways out of the form share one path.
Partial Public Class QP_BoxInfo
    Inherits System.Windows.Forms.Form

    Public blnLoading As Boolean = True
    Public blnDelete As Boolean = False
    Public index As Integer = 0

    Private Sub BoxInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Reset on every load, so a delete chosen in an earlier showing of the same form instance
        ' does not carry over.
        blnDelete = False

        ' Only an index of 11 or more keeps Delete visible: index 10 hides it and 11 shows it, and
        ' the default of 0 hides it.
        If index < 11 Then Me.btnDelete.Visible = False

        blnLoading = False
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Me.TextBox1.Text = ""
    End Sub

    Private Sub btnFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFont.Click
        ' Seeding the dialog with the current font and colour means an unchanged OK keeps the
        ' text's look as it was.
        FontDialog1.Font = Me.TextBox1.Font
        FontDialog1.Color = Me.TextBox1.ForeColor
        FontDialog1.ShowApply = True
        If Me.FontDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.TextBox1.Font = FontDialog1.Font
            Me.TextBox1.ForeColor = FontDialog1.Color
        End If
    End Sub

    Private Sub btnBackColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackColor.Click
        Try
            With ColorDialog1
                .AllowFullOpen = True
                .Color = Me.TextBox1.BackColor
                .FullOpen = True
                .AnyColor = True
            End With
            If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                TextBox1.BackColor = ColorDialog1.Color
            End If

        Catch ex As Exception
            ' Any failure while showing the colour dialog is logged here instead of reaching the
            ' user.
            LogException(ex, "", "")
        Finally

        End Try
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        blnDelete = True
        ' PerformClick raises btnOK's Click handler as if the user had pressed OK, with blnDelete
        ' already set.
        Me.btnOK.PerformClick()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click


    End Sub
End Class
