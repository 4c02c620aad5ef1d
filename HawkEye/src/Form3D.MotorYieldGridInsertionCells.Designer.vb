Partial Class Form3D
    Inherits Form

#Region " Declarations "

    Friend WithEvents cellColumnManagerRow4SlideRPM As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow4SlideTorque As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow4SlideWOB As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow4SlideFlowRate As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow4SlideDiffPress As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow4RotateRPM As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow4RotateTorque As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow4RotateWOB As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow4RotateFlowRate As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow4RotateDiffPress As Xceed.Grid.ColumnManagerCell

    Public WithEvents InsertionRow3 As Xceed.Grid.InsertionRow

    Friend WithEvents cellInsertionRow3ID As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3ObjId As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3StartSurvey As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3EndSurvey As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3SurveysTF As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3SurveysDLS As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3DrillProfile As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3SlideLength As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3SlideFraction As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3DateTimeCreated As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3DateTimeModified As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3MotorYield As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3MinDistance As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3RotateWR As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3RotateBR As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3TFBias As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3TargetTF As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3TFEfficiency As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3PreviousMY As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3DiffDistance As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3UpDown As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3LeftRight As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3SlideRPM As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3SlideTorque As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3SlideWOB As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3SlideFlowRate As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3SlideDiffPress As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3RotateRPM As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3RotateTorque As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3RotateWOB As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3RotateFlowRate As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3RotateDiffPress As Xceed.Grid.InsertionCell
    Friend WithEvents dataRowStyle2 As Xceed.Grid.VisualGridElementStyle
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel33 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblBlockHeightUnit As System.Windows.Forms.Label
    Friend WithEvents Label192 As System.Windows.Forms.Label
    Friend WithEvents txtBlockHeight As System.Windows.Forms.Label
    Friend WithEvents txtActivePlanDLS As System.Windows.Forms.TextBox
    Friend WithEvents tabNAVManager As System.Windows.Forms.TabPage
    Friend WithEvents LayoutDDSetPoints As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel21 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtDistToNextDD As System.Windows.Forms.TextBox
    Friend WithEvents txtHoleDepthDD As System.Windows.Forms.TextBox
    Friend WithEvents btnAcceptNextSP As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtMYInput As System.Windows.Forms.TextBox
    Friend WithEvents txtWRInput As System.Windows.Forms.TextBox
    Friend WithEvents txtBRInput As System.Windows.Forms.TextBox
    Friend WithEvents btnDDApply As System.Windows.Forms.Button
    Friend WithEvents txtMYCur As System.Windows.Forms.TextBox
    Friend WithEvents txtBRCur As System.Windows.Forms.TextBox
    Friend WithEvents txtWRCur As System.Windows.Forms.TextBox

#End Region

End Class
