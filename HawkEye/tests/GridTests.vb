Imports System.Reflection
Imports System.Windows.Forms
Imports Surveys

''' <summary>The well-data grid of Form3D, set up as the start sets it, showing the curve chosen in the tree.</summary>
Public Class GridTests
    ''' <summary>Form3D with its engine, grid and grid template paths as Form3D_Load sets them up, in an open project, showing a vertical curve with stations every 1000 ft from 0 (three unless told).</summary>
    Private Shared Function ShowCurve(ByRef v As DataGridView, Optional ByVal Stations As Integer = 3) As Form3D
        GeneralModule.LENUNIT = True
        GeneralModule.ApplicationPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
        intViewer = TypeUsage.Field
        CurXSurveys.Clear() : CurProject = New clsProject
        indexWorkCurve = -1 : indexProposalCurve = -1 : indexCurrentCurve = -1
        Dim f As New Form3D With {.GridTemplateFile = ApplicationPath & "\Grid Template\GridDefault.grd"}, empty As New XSurv
        GetType(Form3D).GetMethod("LoadCriticalThings", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
        TVEngineSettings(f, f.Picture0) : f.CreateSceneObjects()
        empty.AddRow(0, 0, 0, 0, "", "", "")
        f.GridWellData.DataSource = empty.XSurvey
        f.FormatGrid(True, "")
        Dim c As New XSurv With {.Curvename = "Work", .SurveyType = "SURVEY", .ListBHANo = "", .Well_ID = 1, .IndexCurve = 1}
        For i As Integer = 0 To Stations - 1 : c.AddRow(i * 1000, 0, 0, 0, "") : Next
        Xsurveycalculation(0, c, 2, False, False)
        c.IsModified = False
        CurXSurveys.Add(c, "1")
        indexWorkCurve = 1
        f.FillGrids(1)
        v = f.GridWellData.Controls.OfType(Of DataGridView).First(Function(g) g.DataSource Is c.XSurvey)
        v.CreateControl()
        Return f
    End Function

    ''' <summary>The user clicks the cell, types Text and presses Enter; False when the grid keeps the edit open.</summary>
    Private Shared Function Edit(ByVal v As DataGridView, ByVal Row As Integer, ByVal Field As String, ByVal Text As String) As Boolean
        Dim col As Integer = v.Columns(Field).Index
        v.CurrentCell = v.Rows(Row).Cells(col)
        GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(v, {New DataGridViewCellEventArgs(col, Row)})
        v.BeginEdit(True)
        v.EditingControl.Text = Text
        Return v.EndEdit()
    End Function

    ''' <summary>An Inc typed at 1000 ft goes into the curve, which is recalculated from there to its end, in the grid too, shown as the grid template sets it.</summary>
    <Fact>
    Public Sub EditedIncRecalculatesTheCurve()
        Dim v As DataGridView = Nothing
        Using f As Form3D = ShowCurve(v)
            Assert.True(Edit(v, 1, "Inc", "10"))
            Dim c As XSurv = CurXSurveys("1")
            Assert.Equal(10, c.XSurvey(1).Inc)
            Assert.Equal(994.93, c.XSurvey(1).TVD, 2)
            Assert.Equal(174.09, c.XSurvey(2).NS, 2)
            Assert.Equal(174.09, CDbl(f.GridWellData.DataRows(2).Cells("NS").Value), 2)
            Assert.Equal({"NS" & vbLf & "(Ft)", "174.09"}, {v.Columns("NS").HeaderText, CStr(v.Rows(2).Cells("NS").FormattedValue)})
            Assert.True(c.IsModified)
        End Using
    End Sub

    ''' <summary>An MD outside its neighbours' and an Inc over 180 are refused with the row's error, the edit kept open and the curve unchanged; an MD corrected in that open edit is taken.</summary>
    <Fact>
    Public Sub OutOfRangeEditsAreRefused()
        Dim v As DataGridView = Nothing
        Using f As Form3D = ShowCurve(v)
            Assert.False(Edit(v, 1, "MD", "2500"))
            Assert.StartsWith("MD must be within the range : 0.00 < MD < 2000.00.", f.GridWellData.DataRows(1).ErrorDescription)
            v.CancelEdit() : v.EndEdit()
            Assert.False(Edit(v, 1, "Inc", "200"))
            Assert.StartsWith("Inc value must be in range", f.GridWellData.DataRows(1).ErrorDescription)
            Assert.Equal(1000, CurXSurveys("1").XSurvey(1).MD)
            Assert.Equal(0, CurXSurveys("1").XSurvey(1).Inc)
            Assert.False(CurXSurveys("1").IsModified)
            v.CancelEdit() : v.EndEdit()
            Assert.False(Edit(v, 1, "MD", "2500"))
            v.EditingControl.Text = "1500" : Assert.True(v.EndEdit())   ' corrected in the editor the refusal left open
            Assert.Equal(1500, CurXSurveys("1").XSurvey(1).TVD, 2)
        End Using
    End Sub

    ''' <summary>Reset Columns after Grid Manager's OK with two columns unticked: the grid shows them again, as the shipped template does.</summary>
    <Fact>
    Public Sub ResetColumnsShowsTheColumnsThatGridManagerHid()
        Dim v As DataGridView = Nothing
        Using f As Form3D = ShowCurve(v)
            Try
                LT_Viewer.frm3D = f
                Using m As New GridManager
                    m.Show()
                    For Each c As String In {"NS", "EW"}
                        m.lstColumns.SetItemChecked(f.GridWellData.Columns.IndexOf(c), False)
                    Next
                    m.btnOK.PerformClick()
                End Using
                Assert.False(v.Columns("NS").Visible Or v.Columns("EW").Visible)
                f.ResetColumns.PerformClick()
                Assert.True(v.Columns("NS").Visible And v.Columns("EW").Visible)
            Finally
                IO.File.Delete(f.GridTemplateFile)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The grid shown on a window shows the template's visible columns alone, in its rows and its titles; scrolled sideways by its
    ''' scroll bar, the titles stay over their values and the fixed columns No. to TVD at the left.
    ''' </summary>
    <Fact>
    Public Sub ShownGridScrollsTitlesWithRowsAndKeepsFixedColumns()
        Dim v As DataGridView = Nothing
        Using f As Form3D = ShowCurve(v), host As New Form With {.Size = New Drawing.Size(900, 400)}
            f.GridWellData.Dock = DockStyle.Fill
            host.Controls.Add(f.GridWellData)
            host.Show() : Application.DoEvents()
            Dim titles = f.GridWellData.Controls.OfType(Of DataGridView).First(Function(g) g IsNot v)
            Dim left = Function(g As DataGridView, Field As String) If(g.Columns(Field).Visible, g.GetColumnDisplayRectangle(g.Columns(Field).Index, False).X, -1)
            Dim md As Integer = left(v, "MD"), tvdEnd As Integer = left(v, "TVD") + v.Columns("TVD").Width
            Assert.Equal({-1, -1}, {left(titles, "Covar11"), left(v, "Covar11")})
            f.GridWellData.Controls.OfType(Of HScrollBar).Concat(v.Controls.OfType(Of HScrollBar)).First(Function(b) b.Visible).Value = 3
            Application.DoEvents()
            For Each g In {titles, v}
                Assert.Equal({md, tvdEnd, -1}, {left(g, "MD"), left(g, "DLS"), left(g, "NS")})
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Event GridWellData.MouseWheel: the pointer rests over the rows of a long curve, which the grid shows at its last rows, on a
    ''' window where the focus was elsewhere; the wheel turned away from the user, which goes to the focused control, scrolls the rows up.
    ''' </summary>
    <Fact>
    Public Sub WheelOverTheGridScrollsItsRows()
        Dim v As DataGridView = Nothing
        Using f As Form3D = ShowCurve(v, 60), host As New Form With {.Size = New Drawing.Size(900, 400)}, elsewhere As New TextBox
            f.GridWellData.Dock = DockStyle.Fill
            host.Controls.AddRange({elsewhere, f.GridWellData})
            host.Show() : Application.DoEvents() : elsewhere.Focus()
            Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance, before As Integer = v.VerticalScrollingOffset
            GetType(Control).GetMethod("OnMouseHover", flags).Invoke(v, {EventArgs.Empty})
            GetType(Control).GetMethod("OnMouseWheel", flags).Invoke(Focused(host), {New MouseEventArgs(MouseButtons.None, 0, 50, 100, 120)})
            Assert.True(v.VerticalScrollingOffset < before)
        End Using
    End Sub

    ''' <summary>The control of the window that holds the focus, which the keys and the wheel go to (the window when none does).</summary>
    Friend Shared Function Focused(ByVal Window As Control) As Control
        Focused = Window
        Do While Focused.Controls.Cast(Of Control).Any(Function(c) c.ContainsFocus)
            Focused = Focused.Controls.Cast(Of Control).First(Function(c) c.ContainsFocus)
        Loop
    End Function
End Class
