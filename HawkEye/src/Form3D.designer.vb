Partial Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents EDITTARGETGROUP As System.Windows.Forms.GroupBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuItem14 As Xceed.SmartUI.Controls.MenuBar.MenuItem
    Public WithEvents QUIJAPROJECTIONGROUP As System.Windows.Forms.GroupBox
    Friend WithEvents rad3DLines As Xceed.SmartUI.Controls.OptionList.RadioButtonNode
    Friend WithEvents chkMovable As Xceed.SmartUI.Controls.OptionList.CheckBoxNode
    Friend WithEvents BOTPROJECTIONGROUP As System.Windows.Forms.GroupBox
    Friend WithEvents cellDataRowColumn3 As Xceed.Grid.DataCell
    Friend WithEvents cellDataRowColumn2 As Xceed.Grid.DataCell
    Friend WithEvents cellDataRowColumn4 As Xceed.Grid.DataCell
    Friend WithEvents cellDataRowColumn6 As Xceed.Grid.DataCell
    Friend WithEvents cellDataRowColumn5 As Xceed.Grid.DataCell
    Friend WithEvents cellDataRowColumn1 As Xceed.Grid.DataCell
    Friend WithEvents SlantProjectionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents HORIZONTALPROJECTIONGROUP As System.Windows.Forms.GroupBox
    Friend WithEvents RightTab As System.Windows.Forms.TabControl
    Friend WithEvents LeftTab As System.Windows.Forms.TabControl
    Friend WithEvents SmartTreeView1 As Xceed.SmartUI.Controls.TreeView.SmartTreeView
    Friend WithEvents Node5 As Xceed.SmartUI.Controls.TreeView.Node
    Friend WithEvents VSPGroup As System.Windows.Forms.Panel
    Public WithEvents Picture0 As System.Windows.Forms.PictureBox
    Friend WithEvents ContextMenuForGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddSurvey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertSurvey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteSurvey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GenerateReport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetColumns As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dataRowTemplate2 As Xceed.Grid.DataRow
    Friend WithEvents dataRowStyle1 As Xceed.Grid.VisualGridElementStyle
    Friend WithEvents TextRow1 As Xceed.Grid.TextRow
    Friend WithEvents ColumnManagerRow2 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents MenuItem13 As Xceed.SmartUI.Controls.MenuBar.MenuItem
    Friend WithEvents tolSetAsNewProposal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents mnuCallGeoDetics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuForProject As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuEditProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteThisProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem11 As Xceed.SmartUI.Controls.MenuBar.MenuItem
    Friend WithEvents BittoSensorGroup As System.Windows.Forms.GroupBox
    Friend WithEvents MenuItem12 As Xceed.SmartUI.Controls.MenuBar.MenuItem
End Class
