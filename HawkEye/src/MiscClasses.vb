Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Threading

''' <summary>The colour channel a gradient is taken from.</summary>
Public Enum Channels
    R
    G
    B
    A
    Heat
    HeatAlt
End Enum

''' <summary>A well of an EDM import, with its surface distance from the reference well.</summary>
Public Class WellEdmObject
    Public WellName As String
    Public WellID As String
    Public Distance As Double
End Class

''' <summary>The message of an anti-collision criticality level (1 lowest to 5 highest) under a project's safety ruleset.</summary>
Public Class clsSeparationRulesets
    Private Shared ReadOnly Messages As String() = {"No separation concern.", "Minor risk: monitor the separation.",
        "Caution: survey more often and review the plan.", "Alert: notify the operator before drilling ahead.", "Stop drilling: the separation rule is broken."}

    Public Function GetMessageFromCriticality(ByVal RulesetName As String, ByVal Criticality As Object) As String
        If IsDBNull(Criticality) OrElse Not IsNumeric(Criticality) Then Return ""
        Dim level As Integer = Math.Min(Math.Max(CInt(Criticality), 1), Messages.Length)
        Return If(String.IsNullOrEmpty(RulesetName), "Default", RulesetName) & " ruleset, level " & level & ": " & Messages(level - 1)
    End Function
End Class

''' <summary>
''' Scales the fonts of a container's controls with its size: BaseTextFontSIze at
''' ContainerDesignSize, never below MinRatio of it.
''' </summary>
Public Class clsFontResizer
    Public BaseTextFontSIze As Single = 8.25
    Public ContainerDesignSize As Size
    Public MinRatio As Single

    Public Function getFontRatio(ByVal Container As Control) As Single
        If ContainerDesignSize.Width <= 0 OrElse ContainerDesignSize.Height <= 0 Then Return 1
        Return CSng(Math.Min(Container.Width / ContainerDesignSize.Width, Container.Height / ContainerDesignSize.Height))
    End Function

    Public Sub Resizer(ByVal Container As Control)
        Dim size As Single = BaseTextFontSIze * Math.Max(MinRatio, getFontRatio(Container))
        If size <= 0 Then Exit Sub
        For Each c As Control In Container.Controls
            c.Font = New Font(c.Font.FontFamily, size, c.Font.Style)
        Next
    End Sub
End Class

''' <summary>Warns of the offset wells that the current curve and projection come closer to than their combined ellipse axes.</summary>
Public Class CollisionDetection
    Public Shared Sub CalculateCD()
        Dim cur As Surveys.XSurv = CurCurveAndProj
        If cur Is Nothing OrElse cur.XSurvey.Count = 0 Then Exit Sub
        Dim hits As New List(Of String)
        For i As Integer = 1 To CurXSurveys.Count
            Dim other As Surveys.XSurv = CurXSurveys(i)
            If other Is Nothing OrElse other.IsDeleted OrElse other.Well_ID = cur.Well_ID Then Continue For
            For Each s As Surveys.Survey In cur.XSurvey
                Dim near As Surveys.Survey = Nothing, best As Double = Double.MaxValue
                For Each o As Surveys.Survey In other.XSurvey
                    Dim d As Double = Math.Sqrt((s.NS - o.NS) ^ 2 + (s.EW - o.EW) ^ 2 + (s.TVD - o.TVD) ^ 2)
                    If d < best Then best = d : near = o
                Next
                If near IsNot Nothing AndAlso best < s.MajorAxis + near.MajorAxis Then
                    hits.Add(other.Curvename & " at MD " & Format(s.MD, "0.00") & " (" & Format(best, "0.00") & " apart)")
                    Exit For
                End If
            Next
        Next
        If hits.Count > 0 Then MessageBox.Show("Collision risk with:" & vbCrLf & String.Join(vbCrLf, hits), "Collision detection", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
End Class

''' <summary>
''' The lithology editor: the formations of the curve (LithologySender "CUR": tblWellpathFormation rows of CurContextCurve)
''' or of the open structure ("STR": tblStructFormation rows of CurProject.LastStructure); Save writes them back.
''' </summary>
Public Class Lithology
    Inherits Form
    Private ReadOnly Table As DataTable

    Public Sub New()
        Dim forCurve As Boolean = LithologySender <> "STR"
        Dim owner As Integer = If(forCurve, CurContextCurve, CurProject.LastStructure)
        Text = "Lithology - " & If(forCurve AndAlso CurXSurveys.IsContain(CStr(owner)), CurXSurveys(CStr(owner)).Curvename, "Structure")
        Size = New Size(640, 400)
        Dim save As Action
        If forCurve Then
            Dim t As New Dataset_Target.tblWellpathFormationDataTable, a As New Dataset_TargetTableAdapters.tblWellpathFormationTableAdapter
            a.FillByWellID(t, owner) : Table = t : save = Sub() a.Update(t)
        Else
            Dim t As New Dataset_Target.tblStructFormationDataTable, a As New Dataset_TargetTableAdapters.tblStructFormationTableAdapter
            a.FillByStructID(t, owner) : Table = t : save = Sub() a.Update(t)
        End If
        ' Struct_ID holds the owner: the well's ID in tblWellpathFormation, the structure's in tblStructFormation. A formation
        ' typed in is a plane (Euclidian, as the survey report reads a blank type), level unless its dip is typed.
        Table.Columns("Struct_ID").DefaultValue = owner
        Table.Columns("Lith_Type").DefaultValue = "Euclidian" : Table.Columns("Dip_Angle").DefaultValue = 0 : Table.Columns("Dip_Direction").DefaultValue = 0
        ' The grid holds the formations unbound (Mono's DataGridView adds a bound table's new row twice and types into the
        ' second one's key); Save writes back the cells changed: those never typed into, and numbers emptied again in a new row
        ' (the grid gives them as ""), keep the column's default; removed rows are deleted.
        Dim grid As New DataGridView With {.Dock = DockStyle.Fill}
        For Each c As DataColumn In Table.Columns
            grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = c.ColumnName, .ValueType = c.DataType, .ReadOnly = c.AutoIncrement})
        Next
        ' A text that is not of its column's type (a letter in a number) is refused, as Mono's grid takes it: the editor stays open.
        AddHandler grid.CellValidating, Sub(s, e)
                                            Try
                                                If Not Equals(e.FormattedValue, "") Then Convert.ChangeType(e.FormattedValue, grid.Columns(e.ColumnIndex).ValueType)
                                            Catch ex As Exception
                                                e.Cancel = True
                                            End Try
                                        End Sub
        For Each r As DataRow In Table.Rows
            grid.Rows(grid.Rows.Add(r.ItemArray)).Tag = r
        Next
        Dim btnSave As New Button With {.Text = "Save", .Dock = DockStyle.Bottom}
        AddHandler btnSave.Click, Sub()
                                      If Not grid.EndEdit() Then Exit Sub
                                      Dim kept = grid.Rows.Cast(Of DataGridViewRow).Where(Function(g) Not g.IsNewRow).ToList
                                      For Each r As DataRow In Table.Rows.Cast(Of DataRow).Where(Function(t) Not kept.Any(Function(g) g.Tag Is t)).ToList
                                          r.Delete()
                                      Next
                                      For Each g As DataGridViewRow In kept
                                          Dim r As DataRow = If(g.Tag, Table.NewRow)
                                          For Each c As DataColumn In Table.Columns
                                              If Not c.AutoIncrement AndAlso g.Cells(c.ColumnName).Value IsNot Nothing AndAlso (c.DataType Is GetType(String) OrElse Not Equals(g.Cells(c.ColumnName).Value, "")) AndAlso Not Equals(r(c), g.Cells(c.ColumnName).Value) Then r(c) = g.Cells(c.ColumnName).Value
                                          Next
                                          If r.RowState = DataRowState.Detached Then Table.Rows.Add(r)
                                      Next
                                      save()
                                      DialogResult = DialogResult.OK
                                  End Sub
        Controls.Add(grid)
        Controls.Add(btnSave)
    End Sub
End Class

''' <summary>The items of one BHA of a job.</summary>
Public Class BHADetail
    Inherits Form
    Public JobNo As String
    Public BHANo As Object

    Protected Overrides Sub OnLoad(e As EventArgs)
        Text = "BHA " & CStr(BHANo) & " - Job " & JobNo
        Size = New Size(640, 400)
        Dim items As New Dataset_Target.tblBHAitemsDataTable
        Call New Dataset_TargetTableAdapters.tblBHAitemsTableAdapter().FillByJobNoAndBHANo(items, JobNo, BHANo)
        Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .DataSource = items, .ReadOnly = True})
        MyBase.OnLoad(e)
    End Sub
End Class

Namespace Global.WorkWithWS2
    ''' <summary>Reads a job of the Winsurv2 (Access, ODBC) database into the HawkEye database.</summary>
    Public Class WorkWS2
        Private ReadOnly HawkEyePath, WS2Path, JobNo As String

        Public Sub New(ByVal HawkEyeFilePath As String, ByVal Winsurv2FilePath As String, ByVal JobNo As String, ByVal BHANo As String)
            HawkEyePath = HawkEyeFilePath
            WS2Path = Winsurv2FilePath
            Me.JobNo = JobNo
        End Sub

        Friend Function Query(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Dim t As New DataTable
            Using con As New OdbcConnection(HawkEye.GeneralModule.connToWS2 & WS2Path), cmd As New OdbcCommand(Sql, con)
                For Each v As Object In Values
                    cmd.Parameters.AddWithValue("?", v)
                Next
                con.Open()
                t.Load(cmd.ExecuteReader)
            End Using
            Return t
        End Function

        Public Function GetAllJobs() As DataTable
            Dim t As DataTable = Query("SELECT * FROM tblJOB")
            Return If(t.Rows.Count = 0, Nothing, t)
        End Function

        ''' <summary>Copies the job's tblJOB, tblBHAINFO and tblBHAitems rows into the HawkEye database, replacing its own.</summary>
        Public Function ReadWS2() As Boolean
            Using con As New SqlConnection(HawkEye.GeneralModule.ConnectString)
                con.Open()
                For Each tbl As String In {"tblJOB", "tblBHAINFO", "tblBHAitems"}
                    Dim key As String = If(tbl = "tblJOB", "[Job ID]", "[Job no ID]")
                    Dim src As DataTable = Query("SELECT * FROM " & tbl & " WHERE " & key & " = ?", JobNo)
                    If tbl = "tblJOB" AndAlso src.Rows.Count = 0 Then Return False
                    Using del As New SqlCommand("DELETE FROM " & tbl & " WHERE " & key & " = @job", con)
                        del.Parameters.AddWithValue("@job", JobNo)
                        del.ExecuteNonQuery()
                    End Using
                    Dim dest As New DataTable
                    Using da As New SqlDataAdapter("SELECT * FROM " & tbl & " WHERE 1 = 0", con), cb As New SqlCommandBuilder(da)
                        da.Fill(dest)
                        For Each r As DataRow In src.Rows
                            Dim n As DataRow = dest.NewRow
                            For Each c As DataColumn In dest.Columns
                                If Not c.AutoIncrement AndAlso src.Columns.Contains(c.ColumnName) Then n(c.ColumnName) = r(c.ColumnName)
                            Next
                            dest.Rows.Add(n)
                        Next
                        da.Update(dest)
                    End Using
                Next
            End Using
            Return True
        End Function
    End Class

    Public Module WS2Readers
        ''' <summary>The job's BHA numbers in the Winsurv2 database, comma separated (as GetListBHANo).</summary>
        Public Function GetListBHANo_WithWinserv2(ByVal JobNo As String) As String
            Dim t As DataTable = New WorkWS2(HawkEye.GeneralModule.HawkEyeFilePath, HawkEye.GeneralModule.Winsurv2FilePath, JobNo, "").Query("SELECT DISTINCT [BHA #] FROM tblBHAINFO WHERE [job no id] = ? AND [BHA #] IS NOT NULL ORDER BY [BHA #]", If(JobNo, ""))
            Return String.Join(",", t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
        End Function
    End Module
End Namespace

''' <summary>The rig floor, hole and drill zone view of the NAV gauges, drawn from the latest time-log values.</summary>
Public Class Rig_Hole_DrillZone_Viewer
    Inherits UserControl
    Public ProposedDepth, HoleDepth, BitDepth, CasingDepth, Flowrate, WOB, RPM, ROP, Torque, Pressure, BlockWeight, BlockHeight As Double
    Public DRILLZONEHEIGHT As Double = 200
    Public Slipson As Boolean
    Public CalcBheight As New BlockHeightCalibration
    Public TableLayoutPanel1 As New TableLayoutPanel With {.Dock = DockStyle.Fill, .RowCount = 4}
    Public picFloorZone, PicHoleZone, PicDrillZone As PictureBox

    ''' <summary>Zeroes the block height at the lowest reading seen (the block at the floor).</summary>
    Public Class BlockHeightCalibration
        Private Zero As Double = Double.MaxValue
        Public Function GetCorrectedHeight(ByVal Reading As Double) As Double
            Zero = Math.Min(Zero, Reading)
            Return Reading - Zero
        End Function
    End Class

    Public Sub New()
        For i As Integer = 0 To 3
            TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Percent, 25))
        Next
        picFloorZone = AddZone(0)
        PicHoleZone = AddZone(2)
        PicDrillZone = AddZone(3)
        Controls.Add(TableLayoutPanel1)
    End Sub

    Private Function AddZone(ByVal Row As Integer) As PictureBox
        Dim p As New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}
        AddHandler p.Paint, AddressOf PaintZone
        TableLayoutPanel1.Controls.Add(p, 0, Row)
        Return p
    End Function

    ''' <summary>Floor: block height and slips; hole: casing, bit and hole depth against the proposed depth; drill zone: the bit within DRILLZONEHEIGHT of the bottom.</summary>
    Private Sub PaintZone(sender As Object, e As PaintEventArgs)
        Dim p As PictureBox = sender, h As Single = p.Height, w As Single = p.Width
        Dim y As Func(Of Double, Double, Single) = Function(v, full) CSng(If(full <= 0, 0, Math.Min(Math.Max(v / full, 0), 1) * h))
        If p Is picFloorZone Then
            e.Graphics.FillRectangle(Brushes.SteelBlue, w / 3, h - y(BlockHeight, 100) - 6, w / 3, 6)
            e.Graphics.DrawString(If(Slipson, "In slips", "Off slips") & "  WOB " & Format(WOB, "0.0") & "  RPM " & Format(RPM, "0"), Font, Brushes.Black, 2, 2)
        ElseIf p Is PicHoleZone Then
            e.Graphics.FillRectangle(Brushes.Gray, w / 3, 0, w / 3, y(CasingDepth, ProposedDepth))
            e.Graphics.DrawRectangle(Pens.Black, w / 3, 0, w / 3, y(HoleDepth, ProposedDepth))
            e.Graphics.FillEllipse(Brushes.Red, w / 2 - 4, y(BitDepth, ProposedDepth) - 4, 8, 8)
        Else
            e.Graphics.FillRectangle(Brushes.Red, w / 2 - 4, h - y(HoleDepth - BitDepth, DRILLZONEHEIGHT) - 8, 8, 8)
            e.Graphics.DrawString("ROP " & Format(ROP, "0.0") & "  Flow " & Format(Flowrate, "0") & "  Torque " & Format(Torque, "0") & "  Press " & Format(Pressure, "0"), Font, Brushes.Black, 2, 2)
        End If
    End Sub
End Class

''' <summary>The field (WinField row) of the open project.</summary>
Public Class clsField
    Public Field_ID, NorthRef As Integer
    Public Linear_Unit1 As String
End Class

Partial Public Class Form3D
    Public ProjectField As clsField

    ''' <summary>Opens the torque and drag plug-in for WellIDTDrag on its own thread.</summary>
    Public Sub CallTDrag()
        If TDThread.IsAlive Then Exit Sub
        TDThread = New Thread(AddressOf ShowTorqueAndDrag)
        TDThread.SetApartmentState(ApartmentState.STA)
        TDThread.Start()
    End Sub

    Private Sub ShowTorqueAndDrag()
        Call New SD_TDragPlugin.SD_TDragPlugin().ShowDialog()
    End Sub
End Class

''' <summary>
''' The formations (lithology layers) of the work or proposal well: their tops, bottoms, dips and
''' patterns, with the shallowest top (MinD) and deepest bottom (MaxD).
''' </summary>
Public Class clsLithology
    Public WellID As Integer
    Public TblLithologyTableAdapter As Dataset_TargetTableAdapters.tblLithologyTableAdapter
    Public TblStructFormationTableAdapter As Dataset_TargetTableAdapters.tblStructFormationTableAdapter
    Public TblWellpathFormationTableAdapter As Dataset_TargetTableAdapters.tblWellpathFormationTableAdapter
    Public DataSet As New Dataset_Target
    Public MinD, MaxD As Double

    Public Sub LoadUpLithology()
        TblWellpathFormationTableAdapter.FillByWellID(DataSet.tblWellpathFormation, WellID)
        ' A formation saved without a Top is left out of the range, the bands and the readout, as if it were not there.
        For Each r As DataRow In DataSet.tblWellpathFormation.Select("Top IS NULL")
            DataSet.tblWellpathFormation.Rows.Remove(r)
        Next
        TblLithologyTableAdapter.Fill(DataSet.tblLithology)
        SetRange()
    End Sub

    Private Sub SetRange()
        Dim rows = DataSet.tblWellpathFormation.Rows.Cast(Of DataRow).Where(Function(r) r.RowState <> DataRowState.Deleted).ToList
        MinD = If(rows.Count = 0, 0, rows.Min(Function(r) CDbl(r("Top"))))
        MaxD = If(rows.Count = 0, 0, rows.Max(Function(r) CDbl(If(IsDBNull(r("Bottom")), r("Top"), r("Bottom")))))
    End Sub

    ''' <summary>The name of the formation holding Subsea (Index is its row), or "N/A".</summary>
    Public Function GetFormation(ByVal Subsea As Double, ByVal Azm As Double, ByRef Index As Integer) As String
        With DataSet.tblWellpathFormation
            For i As Integer = 0 To .Rows.Count - 1
                If .Rows(i).RowState <> DataRowState.Deleted AndAlso Not IsDBNull(.Rows(i)("Bottom")) AndAlso Subsea >= CDbl(.Rows(i)("Top")) AndAlso Subsea < CDbl(.Rows(i)("Bottom")) Then
                    Index = i
                    Return .Rows(i)("Name") & ""
                End If
            Next
        End With
        Index = -1
        Return "N/A"
    End Function

    ''' <summary>Moves the formation named after a target to the target's depth, dip and dip direction, keeping its thickness, and saves it.</summary>
    Public Sub SearchAndUpdateLithology(ByVal Name As String, ByVal TVD As Double, ByVal Dip As Double, ByVal Direction As Double)
        For Each r As DataRow In DataSet.tblWellpathFormation.Select("Name = '" & Name.Replace("'", "''") & "'")
            r("Bottom") = TVD + CDbl(r("Bottom")) - CDbl(r("Top"))
            r("Top") = TVD
            r("Dip_Angle") = Dip
            r("Dip_Direction") = Direction
        Next
        TblWellpathFormationTableAdapter.Update(DataSet.tblWellpathFormation)
        SetRange()
    End Sub

    ''' <summary>Gives each lithology target plane the pattern of the formation of its name.</summary>
    Public Sub UpdateTextureForPlaneTargets()
        Dim xt As XTargets = LT_Viewer.frm3D.XTARGETS
        If xt Is Nothing Then Exit Sub
        For i As Integer = 1 To xt.Count
            If xt(i).IsDeleted OrElse xt(i).TargetInfo.SHAPE <> "LITH" Then Continue For
            Dim f As DataRow() = DataSet.tblWellpathFormation.Select("Name = '" & xt(i).TargetInfo.NAME.Replace("'", "''") & "'")
            If f.Length > 0 AndAlso Not IsDBNull(f(0)("Pattern")) Then xt(i).TargetInfo.Texture_Name = f(0)("Pattern")
        Next
    End Sub
End Class
