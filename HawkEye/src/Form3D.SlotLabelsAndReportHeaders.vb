Partial Public Class Form3D
    Private _slotCoordinates As Steema.TeeChart.Styles.FastLine

    ''' <summary>The slots' East/North offsets on the plan view, one point per SlotTable row in row order, for placing their labels.</summary>
    Public ReadOnly Property SlotCoordinates As Steema.TeeChart.Styles.FastLine
        Get
            If _slotCoordinates Is Nothing Then
                _slotCoordinates = New Steema.TeeChart.Styles.FastLine() With {.Chart = TChartTopView.Chart, .Visible = False}
                _slotCoordinates.XValues.Order = Steema.TeeChart.Styles.ValueListOrder.None
            End If
            _slotCoordinates.Clear()
            If SlotTable IsNot Nothing Then
                For Each r As DataRow In SlotTable.Rows
                    _slotCoordinates.Add(Val(r("East_Offset") & ""), Val(r("North_Offset") & ""))
                Next
            End If
            Return _slotCoordinates
        End Get
    End Property

    ''' <summary>Keeps the proximity box at the top right corner of Picture0 while it floats there.</summary>
    Private Sub ReLocatePnlChildProximity()
        If splitProximity.Parent IsNot Picture0 Then Exit Sub
        splitProximity.Top = Picture0.Top
        splitProximity.Left = Picture0.Right - splitProximity.Width
    End Sub

    ''' <summary>The survey report's columns of S (see frmSurveyReport.GetHeaderArray).</summary>
    Private Sub GetHeaderArray(ByVal S As XSurv, ByRef Display() As frmSurveyReport.MylistItems, ByRef Selected() As frmSurveyReport.MylistItems, ByRef Headings() As String)
        frmSurveyReport.GetHeaderArray(S, Display, Selected, Headings)
    End Sub

    ''' <summary>The column index of the header whose text is a template line, or -1.</summary>
    Private Function GetHeaderIndex(ByVal Line As String, ByVal Display() As frmSurveyReport.MylistItems) As Integer
        For Each H In Display
            If Trim(H.Itemstr) <> "" AndAlso Trim(H.Itemstr) = Trim(Line) Then Return H.ItemIndex
        Next
        Return -1
    End Function
End Class
