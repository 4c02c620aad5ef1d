' Builds the NAV Manager tab as a two-column table of captioned inputs docked left of a black
' picture box, and ties it to a NavBackboneProperties object through a BindingSource. Setting
' NavBackbonePropertiesBindingSource fills both target lists, binds the target pickers and offset
' boxes to their properties, syncs the nudge radio buttons and subscribes to PropertyChanged.
' Until that property is set, BackboneProperties is Nothing and the radio handler does nothing.
' The Calculate button, and any backbone change other than AutoCalculate itself while
' AutoCalculate is on, raise UC_btnCalculate_Click. BackboneProperties is a separate plain holder
' of the active plan, and Form3D keeps one in curBackbone.
Imports System.ComponentModel

Namespace Global.NAVManager
    ''' <summary>
    ''' The NAV Manager tab: the backbone (active plan) inputs bound to NavBackboneProperties, the
    ''' first and second target pickers and a 3D view host. Calculate, or any change while
    ''' AutoCalculate is on, raises UC_btnCalculate_Click.
    ''' </summary>
    Public Class NAVManagerControl
        Inherits UserControl

        ''' <summary>
        ''' Raised both by the Calculate button and by BackboneChanged, so a listener cannot tell a
        ''' click from an auto-calculation.
        ''' </summary>
        Public Event UC_btnCalculate_Click()

        Public chkAutoCalculate, chkNudge, chkDLS1DLS2, chkAligntoTarget As CheckBox
        Public RadOpt1, RadOpt2 As RadioButton
        Public txtNudgeDLS1, txtDMD, txtTFO, txtNudgeDLS2, txtNudgeINC, txtNudgeAzm, txtSideTrackMD,
               txtPrehold, txtDLS1, txtDLS2, txtTangent, txtPostHold, txtExtension As TextBox
        Public txtTarg1UpDown, txtTarg1LeftRight, targ1INC, Targ1AZM, txtTarg2UpDown, txtTarg2lEFTRIGHT As SizeableTextBox
        Public cmbTarget1, cmbTarget2 As ComboBox
        Public PictureBox1 As New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.Black}
        Private WithEvents btnCalculate As New Button With {.Text = "Calculate", .AutoSize = True}
        ''' <summary>
        ''' With two columns, each AddRow call fills one row: the caption goes in the left cell and
        ''' the control in the right.
        ''' </summary>
        Private ReadOnly Layout As New TableLayoutPanel With {.Dock = DockStyle.Left, .Width = 300, .AutoScroll = True, .ColumnCount = 2}
        Private _BindingSource As BindingSource

        Public Sub New()
            ' The order of these AddRow calls is the order of the rows on screen.
            chkAutoCalculate = AddRow("Auto calculate", New CheckBox)
            chkNudge = AddRow("Use nudge", New CheckBox)
            RadOpt1 = AddRow("Nudge by MD, DLS, TFO", New RadioButton With {.Checked = True})
            txtNudgeDLS1 = AddRow("Nudge DLS", New TextBox)
            txtDMD = AddRow("Nudge MD", New TextBox)
            txtTFO = AddRow("Nudge TFO", New TextBox)
            RadOpt2 = AddRow("Nudge by DLS, INC, AZM", New RadioButton)
            txtNudgeDLS2 = AddRow("Nudge DLS", New TextBox)
            txtNudgeINC = AddRow("Nudge INC", New TextBox)
            txtNudgeAzm = AddRow("Nudge AZM", New TextBox)
            txtSideTrackMD = AddRow("Side track MD", New TextBox)
            txtPrehold = AddRow("Pre hold", New TextBox)
            txtDLS1 = AddRow("DLS 1", New TextBox)
            chkDLS1DLS2 = AddRow("DLS 1 = DLS 2", New CheckBox)
            txtDLS2 = AddRow("DLS 2", New TextBox)
            txtTangent = AddRow("Tangent", New TextBox)
            txtPostHold = AddRow("Post hold", New TextBox)
            cmbTarget1 = AddRow("Target 1", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
            txtTarg1UpDown = AddRow("Target 1 up/down", New SizeableTextBox)
            txtTarg1LeftRight = AddRow("Target 1 left/right", New SizeableTextBox)
            targ1INC = AddRow("Target 1 INC", New SizeableTextBox)
            Targ1AZM = AddRow("Target 1 AZM", New SizeableTextBox)
            chkAligntoTarget = AddRow("Align to target 2", New CheckBox)
            cmbTarget2 = AddRow("Target 2", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
            txtTarg2UpDown = AddRow("Target 2 up/down", New SizeableTextBox)
            txtTarg2lEFTRIGHT = AddRow("Target 2 left/right", New SizeableTextBox)
            txtExtension = AddRow("Extension", New TextBox)
            ' The button takes the next free cell after the last row, which is the left cell of a
            ' new row.
            Layout.Controls.Add(btnCalculate)
            ' Docking follows reverse z-order, so Layout, added last, docks left first and the
            ' picture box fills what remains.
            Controls.Add(PictureBox1)
            Controls.Add(Layout)
            ' Both lists are refilled each time they drop down, so targets added or deleted since
            ' the last fill show correctly.
            AddHandler cmbTarget1.DropDown, Sub() FillTargets(cmbTarget1, "Current Proposal")
            AddHandler cmbTarget2.DropDown, Sub() FillTargets(cmbTarget2, "None")
            ' Only RadOpt1 needs a handler, because checking RadOpt2 unchecks RadOpt1 and raises
            ' this event too.
            AddHandler RadOpt1.CheckedChanged, Sub() If BackboneProperties IsNot Nothing Then BackboneProperties.NudgeType = If(RadOpt1.Checked, HawkEye.NavBackboneProperties.NudgeTypes.MDDLSTFO, HawkEye.NavBackboneProperties.NudgeTypes.DLSINCAZM)
        End Sub

        Private Function AddRow(Of T As Control)(ByVal Caption As String, ByVal C As T) As T
            Layout.Controls.Add(New Label With {.Text = Caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
            Layout.Controls.Add(C)
            Return C
        End Function

        ''' <summary>The backbone properties; setting it binds the target pickers and target offsets to them.</summary>
        Public Property NavBackbonePropertiesBindingSource As BindingSource
            Get
                Return _BindingSource
            End Get
            Set(value As BindingSource)
                _BindingSource = value
                ' Both lists are filled before binding, so a bound Text value can match an
                ' existing item.
                FillTargets(cmbTarget1, "Current Proposal")
                FillTargets(cmbTarget2, "None")
                ' ctl and prop are parallel arrays: the control at each index binds to the
                ' property name at the same index, for example cmbTarget1 to "Target1".
                Dim ctl As Control() = {cmbTarget1, cmbTarget2, txtTarg1UpDown, txtTarg1LeftRight, targ1INC, Targ1AZM, txtTarg2UpDown, txtTarg2lEFTRIGHT}
                Dim prop As String() = {"Target1", "Target2", "FirstTargetUP", "FirstTargetRight", "FirstTargInc", "FirstTargAZM", "SecondTargetUp", "SecondTargetRight"}
                For i As Integer = 0 To ctl.Length - 1
                    ' Clearing first lets the property be set again; otherwise adding a second
                    ' binding for Text would throw.
                    ctl(i).DataBindings.Clear()
                    ' The binding goes to the underlying data source rather than the
                    ' BindingSource, with formatting on, and OnPropertyChanged writes each edit
                    ' back as soon as it is made.
                    ctl(i).DataBindings.Add("Text", value.DataSource, prop(i), True, DataSourceUpdateMode.OnPropertyChanged)
                Next
                RadOpt1.Checked = (BackboneProperties.NudgeType = HawkEye.NavBackboneProperties.NudgeTypes.MDDLSTFO)
                RadOpt2.Checked = Not RadOpt1.Checked
                ' Removing before adding keeps one subscription when the same object is bound
                ' twice, so a change does not calculate twice.
                RemoveHandler BackboneProperties.PropertyChanged, AddressOf BackboneChanged
                AddHandler BackboneProperties.PropertyChanged, AddressOf BackboneChanged
            End Set
        End Property

        Public ReadOnly Property BackboneProperties As HawkEye.NavBackboneProperties
            Get
                If _BindingSource Is Nothing Then Return Nothing
                Return TryCast(_BindingSource.DataSource, HawkEye.NavBackboneProperties)
            End Get
        End Property

        ''' <summary>Lists the project's targets by TARG_ID under the first entry (value -1).</summary>
        Private Sub FillTargets(ByVal Cmb As ComboBox, ByVal FirstEntry As String)
            ' Replacing DataSource resets the selection, so the shown text is saved here and put
            ' back at the end.
            Dim keep As String = Cmb.Text
            Dim t As New DataTable
            t.Columns.Add("ID", GetType(Integer))
            t.Columns.Add("NAME", GetType(String))
            ' The first entry carries ID -1, which sets it apart from real target IDs.
            t.Rows.Add(-1, FirstEntry)
            Dim xt As HawkEye.XTargets = If(HawkEye.LT_Viewer.frm3D Is Nothing, Nothing, HawkEye.LT_Viewer.frm3D.XTARGETS)
            If xt IsNot Nothing Then
                ' XTARGETS is indexed from 1 to Count.
                For i As Integer = 1 To xt.Count
                    ' A target is left out if it is flagged deleted or its row is in the Deleted
                    ' state.
                    If Not xt(i).IsDeleted AndAlso xt(i).TargetInfo.RowState <> DataRowState.Deleted Then t.Rows.Add(xt(i).TargID, xt(i).TargetInfo.NAME)
                Next
            End If
            Cmb.DisplayMember = "NAME"
            Cmb.ValueMember = "ID"
            Cmb.DataSource = t
            ' On the first fill the text is empty, so the first entry is shown.
            Cmb.Text = If(keep = "", FirstEntry, keep)
        End Sub

        Private Sub BackboneChanged(sender As Object, e As PropertyChangedEventArgs)
            ' Changes to AutoCalculate itself are excluded, so switching auto calculation on does
            ' not start a calculation by itself.
            If BackboneProperties.AutoCalculate AndAlso e.PropertyName <> "AutoCalculate" Then RaiseEvent UC_btnCalculate_Click()
        End Sub

        Private Sub btnCalculate_Click(sender As Object, e As EventArgs) Handles btnCalculate.Click
            RaiseEvent UC_btnCalculate_Click()
        End Sub
    End Class

    ''' <summary>The active plan (backbone) as saved in the NAV tables: tie point, shot settings and target point.</summary>
    Public Class BackboneProperties
        Public MD, Inc, Azm, TieTVD, TieNS, TieEW, DLS1, DLS2, PreHold, Tangent, UpDown, LeftRight As Double
        Public Property TargetTVD As Double = -9999.95
        Public TargetSubsea, TargetNS, TargetEW, TargetInc, TargetAzm As Double
        Public Property MDonPlan As Double = -9999.95
        Public Property ObjID As String = ""
        Public Property ProposalID As Integer
        Public Property AppliedTime As Date
        Public Property AppliedUser As String = ""
    End Class
End Namespace

Partial Public Class Form3D
    Public curBackbone As New NAVManager.BackboneProperties
End Class
