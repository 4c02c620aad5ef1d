''' <summary>State the quick plot shares with the 3D view: settings, picture boxes and text boxes.</summary>
Public Module QP_QuickPlotComponents
    Public MyGraphs As New GraphSettings
    Public PBList() As PBPrintCtrl
    Public RTBList() As RichTextBoxPrintCtrl
    Public BoxInformation(50) As ClsLabels
    Public Screen_Printer_Ratio As Single = 1
    Public strDefaultCustomText As String = "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\fs18 Text\par}"
    Public Enter3DBox As Boolean
    Public CustomCursors(7) As Cursor

    ''' <summary>Redraws an open quick plot after the 3D view changed curves or targets.</summary>
    Public Sub UpdatePlotsFromOutsideEvents()
        For Each frm As Form In Application.OpenForms
            Dim qp As QP_frmPlot = TryCast(frm, QP_frmPlot)
            If qp Is Nothing Then Continue For
            If MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then
                qp.DO_TCCALCULATIONS()
            Else
                qp.UpdateXYPlot()
                qp.UpdateVertPlot()
            End If
        Next
    End Sub
End Module
