''' <summary>Edits the log layouts (tracks, curves, scales) of the real-time data files, one template at a time.</summary>
Public Class LogTemplateDesigner
    ''' <summary>
    ''' Filled in the same order as cmbTemplates' items, so a combo index is also the index of its
    ''' template here.
    ''' </summary>
    Private Templates As New List(Of LT_LogDefinition)

    Private Sub LogTemplateDesigner_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Templates.Clear()
        cmbTemplates.Items.Clear()
        For Each f As LT_LASFile In CurrentLASProject.ProjectDataFiles
            For Each d As LT_LogDefinition In f.LogList
                Templates.Add(d)
                ' An unnamed template is labelled by its position, e.g. the third one becomes
                ' "Template 3".
                cmbTemplates.Items.Add(If(d.LogName = "", "Template " & Templates.Count, d.LogName))
            Next
        Next
        ' A pointer beyond the list selects the last template, e.g. 5 with three templates gives
        ' index 2.
        If Templates.Count > 0 Then cmbTemplates.SelectedIndex = Math.Min(CurrentLogListPntr, Templates.Count - 1)
    End Sub

    Private Sub cmbTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTemplates.SelectedIndexChanged
        PropertyGrid1.SelectedObject = Templates(cmbTemplates.SelectedIndex)
    End Sub

End Class
