Partial Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmbSpeed As System.Windows.Forms.ComboBox
    Friend WithEvents Label168 As System.Windows.Forms.Label
    Friend WithEvents rbHelpTab As System.Windows.Forms.TabPage

    Friend WithEvents AboutHawkEye As System.Windows.Forms.Button
    Friend WithEvents Usersguide As System.Windows.Forms.Button
    Friend WithEvents Quickstart As System.Windows.Forms.Button
    Friend WithEvents TutorialVideos As System.Windows.Forms.Button
    Friend WithEvents ShowHotKeyMap As System.Windows.Forms.Button
    Friend WithEvents DownloadFlagsFolder As System.Windows.Forms.Button
    Friend WithEvents DownloadUSshapeFiles As System.Windows.Forms.Button
    Friend WithEvents CheckforUpdates As System.Windows.Forms.Button
    Friend WithEvents MinimizeButton As System.Windows.Forms.Button
    Friend WithEvents mnuPrimary As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents rbNewProjectWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents NewDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenDatabases As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenHawkDB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenWinserveDB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenCompassDB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rbBackupDB As System.Windows.Forms.ToolStripMenuItem 'Backup Database
    Friend WithEvents rbSaveAsNewFile As System.Windows.Forms.ToolStripMenuItem 'Save database as
    Friend WithEvents MergeHawkeyeDatabases As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents saveasexportproject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportoWinserve As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SendToServer As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportCurrentCurve As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LAS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DIMMS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MMS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SAYWINSERVE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportCurrentToCSV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportSAYfile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportTextFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportCOMPASSTextFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents rbRecentProjects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rbRecentFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rbGCreate As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Saveandexit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PBPause As System.Windows.Forms.Button
    Friend WithEvents PBPlay As System.Windows.Forms.Button
    Friend WithEvents PBMoveForward As System.Windows.Forms.Button
    Friend WithEvents PBMoveBackward As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label174 As System.Windows.Forms.Label
    Friend WithEvents Panel66 As System.Windows.Forms.Panel
    Friend WithEvents updFontSize As System.Windows.Forms.NumericUpDown
End Class
