' Builds a two-column name/value grid of settings by reflecting over the public instance fields of
' the calling form's graphics objects, keeping only primitive, String and Color fields. Settings
' records the object and field behind each grid row, so grid row i and Settings(i) must stay
' aligned and the grid must get rows from nowhere else. Colour settings live only in the cell's
' back colour and change by double-click through a colour dialog. OK writes every row back by
' reflection, and for Form3D also rebuilds and saves strChartsSettings.
Imports System.Reflection

''' <summary>
''' Edits the plain settings (numbers, switches, names, colours) of the calling form's graphics: for
''' the quick plot, MyGraphs and its colours; for Form3D, the charts' label switches kept in strChartsSettings.
''' </summary>
Public Class frmGraphicProperties
    ''' <summary>
    ''' Chooses which objects are listed: "QuickPlot" or "Form3D". Any other value leaves the grid
    ''' empty. It must be set before the form loads.
    ''' </summary>
    Public strCallingForm As String = ""
    Private Settings As New List(Of KeyValuePair(Of Object, FieldInfo))
    Private ReadOnly ChartSwitches() As String = {"blnShowSlotNames", "blnShowCasingsLabels", "blnShowLinks", "blnShowProjComments", "blnShowTargetFlag", "ShowCurvesCriticality"}

    Private Sub AddSettings(ByVal target As Object, Optional ByVal names() As String = Nothing)
        For Each f As FieldInfo In target.GetType.GetFields(BindingFlags.Public Or BindingFlags.Instance)
            ' When names is given, only fields named in it are kept; Nothing keeps every
            ' qualifying field.
            If names IsNot Nothing AndAlso Array.IndexOf(names, f.Name) < 0 Then Continue For
            If Not (f.FieldType.IsPrimitive OrElse f.FieldType Is GetType(String) OrElse f.FieldType Is GetType(Color)) Then Continue For
            Dim value As Object = f.GetValue(target)
            ' A colour row gets empty text, so its value is kept only in the cell's back colour.
            Dim i As Integer = gridProperties.Rows.Add(f.Name, If(TypeOf value Is Color, "", value))
            If TypeOf value Is Color Then
                gridProperties.Rows(i).Cells(1).Style.BackColor = value
                gridProperties.Rows(i).Cells(1).ReadOnly = True
            End If
            Settings.Add(New KeyValuePair(Of Object, FieldInfo)(target, f))
        Next
    End Sub

    Private Sub frmGraphicProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Select Case strCallingForm
            Case "QuickPlot"
                AddSettings(MyGraphs)
                AddSettings(MyGraphs.colors)
            Case "Form3D"
                AddSettings(frm3D, ChartSwitches)
        End Select
    End Sub

    Private Sub gridProperties_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles gridProperties.CellDoubleClick
        ' Header clicks (row -1) and non-colour rows are ignored; the row index maps straight into
        ' Settings.
        If e.RowIndex < 0 OrElse Settings(e.RowIndex).Value.FieldType IsNot GetType(Color) Then Exit Sub
        Dim cell As DataGridViewCell = gridProperties.Rows(e.RowIndex).Cells(1)
        Using dlg As New ColorDialog With {.Color = cell.Style.BackColor}
            If dlg.ShowDialog(Me) = DialogResult.OK Then cell.Style.BackColor = dlg.Color
        End Using
    End Sub

    ' A value that does not convert to its setting's type leaves that setting as it was.
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Commits a cell still being edited, so its typed text is what gets read below.
        gridProperties.EndEdit()
        For i As Integer = 0 To Settings.Count - 1
            Dim f As FieldInfo = Settings(i).Value
            Dim cell As DataGridViewCell = gridProperties.Rows(i).Cells(1)
            Try
                If f.FieldType Is GetType(Color) Then
                    f.SetValue(Settings(i).Key, cell.Style.BackColor)
                Else
                    ' For example, the text "2.5" becomes 2.5 for a Single field, while "abc" for
                    ' an Integer field throws a FormatException, which is caught below.
                    f.SetValue(Settings(i).Key, Convert.ChangeType(cell.Value, f.FieldType))
                End If
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            End Try
        Next
        If strCallingForm <> "Form3D" Then Exit Sub
        ' The values are read back from frm3D after the writes above, for example
        ' "blnShowSlotNames=True|blnShowCasingsLabels=False|...", in ChartSwitches order.
        strChartsSettings = String.Join("|", ChartSwitches.Select(Function(n) n & "=" & CStr(GetType(Form3D).GetField(n).GetValue(frm3D))))
        SaveSetting(strAppName, "Chart2D", "strChartsSettings", strChartsSettings)
    End Sub

End Class
