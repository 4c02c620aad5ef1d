''' <summary>
''' Edits one quick-plot label (Label) and the plot's default anchor and font size. Choosing another
''' entry of Labellist in cmbLabelList stores the edits of the current label and loads that one.
''' </summary>
Public Class QP_frmPlotLabels
    ''' <summary>
    ''' The label whose values the controls currently show and edit; while it is Nothing, StoreLabel
    ''' writes nothing.
    ''' </summary>
    Public Label As ClsLabels
    Public Labellist As ArrayList

    Private Sub StoreLabel()
        If Label Is Nothing Then Exit Sub
        With Label
            .Text = TextBox1.Text
            .ShowBox = chkBoxed.Checked
            .Framed = chkFramed.Checked
            .LineConnect = chkLineto.Checked
            .Visible = chkVisible.Checked
            .AnchorType = IIf(chkAnchorType.Checked, TypeAnchor.Logical, TypeAnchor.Graphical)
            ' The two colours are held in the BackColor of the TextColor and Background controls,
            ' which Color_Click sets.
            .forecolor = TextColor.BackColor
            .Backcolor = Background.BackColor
        End With
    End Sub

    Private Sub cmbLabelList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLabelList.SelectedIndexChanged
        If Labellist Is Nothing OrElse cmbLabelList.SelectedIndex < 0 Then Exit Sub
        Dim chosen As ClsLabels = CType(Labellist(cmbLabelList.SelectedIndex), ClsLabels)
        ' Choosing the label already loaded leaves the controls as they are.
        If chosen Is Label Then Exit Sub
        ' The edits are stored before Label is replaced; otherwise the old label's edits would be
        ' written into the newly chosen one.
        StoreLabel()
        Label = chosen
        TextBox1.Text = Label.Text
        chkBoxed.Checked = Label.ShowBox
        chkFramed.Checked = Label.Framed
        chkLineto.Checked = Label.LineConnect
        chkVisible.Checked = Label.Visible
        chkAnchorType.Checked = (Label.AnchorType = TypeAnchor.Logical)
        TextColor.BackColor = Label.forecolor
        Background.BackColor = Label.Backcolor
    End Sub

    Private Sub Color_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextColor.Click, Background.Click
        ' Sender is an Object, so BackColor is resolved at run time. The clicked control supplies
        ' the starting colour and receives the chosen one.
        Using dlg As New ColorDialog With {.Color = sender.BackColor}
            If dlg.ShowDialog(Me) = DialogResult.OK Then sender.BackColor = dlg.Color
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        StoreLabel()
        MyGraphs.DefComAnchor = IIf(RadGraphical.Checked, TypeAnchor.Graphical, TypeAnchor.Logical)
        MyGraphs.MaxFontsize = NumericUpDown1.Value
    End Sub

End Class
