''' <summary>Lets the user pick each colour of the quick plot (MyGraphs.colors); double click a name to change it.</summary>
Public Class QP_ColorChooser1
    Inherits Form

    Private WithEvents lstColors As New ListBox
    Private WithEvents btnOK As New Button

    Public Sub New()
        Text = "Plot colours"
        Size = New Size(260, 360)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        lstColors.Dock = DockStyle.Fill
        btnOK.Text = "OK"
        btnOK.Dock = DockStyle.Bottom
        ' Setting DialogResult lets OK close the form when it is shown with ShowDialog.
        btnOK.DialogResult = DialogResult.OK
        Controls.Add(lstColors)
        Controls.Add(btnOK)
        AcceptButton = btnOK
        ' Lists by name each field of PlotColors whose type is Color, so every entry is a field
        ' name the double-click handler can look up again.
        For Each f In GetType(GraphSettings.PlotColors).GetFields()
            If f.FieldType Is GetType(Color) Then lstColors.Items.Add(f.Name)
        Next
    End Sub

    Private Sub lstColors_DoubleClick(sender As Object, e As EventArgs) Handles lstColors.DoubleClick
        If lstColors.SelectedItem Is Nothing Then Exit Sub
        Dim f = GetType(GraphSettings.PlotColors).GetField(CStr(lstColors.SelectedItem))
        Using dlg As New ColorDialog
            ' The dialog opens on the colour the field holds now; on Cancel the field is left as
            ' it was.
            dlg.Color = CType(f.GetValue(MyGraphs.colors), Color)
            If dlg.ShowDialog(Me) = DialogResult.OK Then f.SetValue(MyGraphs.colors, dlg.Color)
        End Using
    End Sub
End Class
