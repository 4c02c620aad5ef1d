' Copies, trims and merges HawkEye project databases, and handles dropped files, the survey grid
' template and not-used survey lists for Form3D. ExportProjectToNewFile detaches the open database
' and copies its file. For a single-project export it then deletes from the copy every record not
' linked to the current project and detaches the copy again. MergeHawkEyeDataFile copies each
' source table to ToDBConnection under fresh IDs, in dependency order, rewriting foreign keys
' through per-table old-to-new ID maps. GridHeader loads HeadCol and GridSetting from the
' template, and SaveGridSettings writes them back with the grid's current layout.
' DecodeNotUsedSurveys reads the pipe-separated line format that GetNotUseSurveys writes.
Option Strict Off

Imports System.IO
Imports System.Data.SqlClient
Imports Surveys

''' <summary>Project files: export, backup and merge of project files, dropped files, .SAY surveys, the survey grid template, not-used surveys.</summary>
Partial Public Class Form3D
    Public FileNames() As String
    ''' <summary>
    ''' HeadCol starts empty (upper bound -1), so SaveGridSettings writes no column lines until
    ''' GridHeader has filled it; GridSetting has ten style slots.
    ''' </summary>
    Public HeadCol(-1), GridSetting(9) As String
    Private strToDB, strFromDB As String
    Private ToDBConnection As SqlConnection
    Private strToCommand As SqlCommand
    ''' <summary>
    ''' When set, MergeHawkEyeDataFile skips its closing count message.
    ''' </summary>
    Private UploadToServer As Boolean

    ''' <summary>
    ''' Writes the open project file to NewFile: the whole file (blnWholeFile), or a copy that keeps only
    ''' the current project. Msg and the file name are shown after; blnOpenNewFile opens the new file.
    ''' </summary>
    Public Sub ExportProjectToNewFile(ByVal NewFile As String, ByVal blnWholeFile As Boolean, ByVal Msg As String, ByVal blnOpenNewFile As Boolean)
        Try
            ' Pooled connections can keep the database open, so they are cleared before the file
            ' is detached and copied.
            SqlConnection.ClearAllPools()
            DetachDatabase(HawkEyeFilePath)
            File.Copy(HawkEyeFilePath, NewFile, True)
            Delete_LogLdf(NewFile)
            ' A whole-file export, or one with no current project, leaves the copy as it is.
            If Not blnWholeFile AndAlso CurProject IsNot Nothing Then
                Using con As New SqlConnection(strSQLLocalDB & NewFile)
                    con.Open()
                    ' Structures linked to another project but not to the current one. A structure
                    ' shared with the current project stays, and so does one linked to no project.
                    ' For example, exporting project 5 keeps a structure listed under projects 2
                    ' and 5.
                    Const NotMine As String = "(SELECT StructID FROM tblprojectitems WHERE ProjectID <> @p AND StructID NOT IN (SELECT StructID FROM tblprojectitems WHERE ProjectID = @p))"
                    ' Children are deleted before their parents: surveys first, while their wells
                    ' and slots can still be found, then wells, polygons, targets, slots and
                    ' structures. Project links, settings and projects follow. Last go the fields
                    ' that no remaining project refers to.
                    For Each q As String In {
                        "DELETE FROM SURVEYS WHERE Well_ID IN (SELECT Well_ID FROM survinfo WHERE Slot_ID IN (SELECT Slot_ID FROM Slots WHERE Struct_ID IN " & NotMine & "))",
                        "DELETE FROM survinfo WHERE Slot_ID IN (SELECT Slot_ID FROM Slots WHERE Struct_ID IN " & NotMine & ")",
                        "DELETE FROM TARGPOLY WHERE [TARG ID] IN (SELECT TARG_ID FROM TARGETS WHERE Struct_ID IN " & NotMine & ")",
                        "DELETE FROM TARGETS WHERE Struct_ID IN " & NotMine,
                        "DELETE FROM Slots WHERE Struct_ID IN " & NotMine,
                        "DELETE FROM Struct WHERE Struct_ID IN " & NotMine,
                        "DELETE FROM tblprojectitems WHERE ProjectID <> @p",
                        "DELETE FROM WinSURV3DSettings WHERE ProjectID <> @p",
                        "DELETE FROM tblProjects WHERE ProjectID <> @p",
                        "DELETE FROM WinField WHERE Field_ID NOT IN (SELECT FieldID FROM tblProjects)"}
                        Using cmd As New SqlCommand(q, con)
                            ' Every query is given @p, including the last one, which does not use
                            ' it.
                            cmd.Parameters.AddWithValue("@p", CurProject.Project_ID)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                End Using
                ' The trimmed copy is detached too, so it is left as a plain file that
                ' OpenHawkEyeFile can open.
                SqlConnection.ClearAllPools()
                DetachDatabase(NewFile)
            End If
            MessageBox.Show(Msg & NewFile, strProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            If blnOpenNewFile Then OpenHawkEyeFile(NewFile)
        Catch ex As Exception
            LogException(ex, "ExportProjectToNewFile", NewFile)
            MessageBox.Show("The file """ & NewFile & """ could not be written." & vbCrLf & ex.Message, strProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Adds every field, project, structure, slot, well path, survey, target, formation and casing of strFromDB to
    ''' strToDB under new IDs. NewProjid and NewFieldID are the IDs of the last project and field added.
    ''' </summary>
    Private Sub MergeHawkEyeDataFile(ByRef NewProjid As Integer, ByRef NewFieldID As Integer)
        ' Maps holds, for each table name, old ID to new ID. Later holds the relinks that must
        ' wait until their target table has been merged.
        Dim Maps As New Dictionary(Of String, Dictionary(Of Object, Object)), Later As New List(Of Action)
        ' Each ref reads "Column=Table". A column value found in that table's map is replaced by
        ' the new ID; null or unmapped values stay as they are. With "Slot_ID=Slots" and 12 mapped
        ' to 340, Slot_ID 12 becomes 340.
        Dim Link = Sub(n As DataRow, Refs As IEnumerable(Of String))
                       For Each ref As String In Refs
                           Dim m() As String = ref.Split("="c)
                           If Not IsDBNull(n(m(0))) AndAlso Maps(m(1)).ContainsKey(n(m(0))) Then n(m(0)) = Maps(m(1))(n(m(0)))
                       Next
                   End Sub
        ' A reference to a table merged later (a project's last structure and slot, a structure's reference slot, a well's
        ' parent and root plan (int2)) is mapped once that table's rows have their new IDs; a target's Field10 is its curve.
        Dim Merge = Sub(Src As DataTable, Adapter As TypedTableAdapter, Key As String, Refs() As String)
                        FillSourceDatatable(Src)
                        ' tmp gives the copied rows placeholder keys -1, -2, -3 … so that they
                        ' cannot clash with keys already in the destination.
                        Dim dest As DataTable = Src.Clone, pairs As New List(Of KeyValuePair(Of Object, DataRow)), tmp As Integer = -1
                        ' A ref is late when its table has no map yet, including references to the
                        ' table itself. For example, tblProjects' "LastStructure=Struct" waits,
                        ' because Struct is merged afterwards.
                        Dim late() As String = Refs.Where(Function(ref) Not Maps.ContainsKey(ref.Split("="c)(1))).ToArray
                        For Each r As DataRow In Src.Rows
                            ' A well's row (survey, formation, casing) whose well is not in the file (its curve deleted, its project exported away) stays behind.
                            If Refs.Length > 0 AndAlso Refs(0).EndsWith("=survinfo") AndAlso Not Maps("survinfo").ContainsKey(r(Refs(0).Split("="c)(0))) Then Continue For
                            Dim n As DataRow = dest.NewRow
                            n.ItemArray = r.ItemArray
                            Link(n, Refs.Except(late))
                            n(Key) = tmp : tmp -= 1
                            dest.Rows.Add(n)
                            pairs.Add(New KeyValuePair(Of Object, DataRow)(r(Key), n))
                        Next
                        Adapter.Connection = ToDBConnection
                        Adapter.Update(dest)
                        ' Keys are read after Update, so the map holds the IDs left in the rows by
                        ' the adapter rather than the placeholders.
                        Maps(Src.TableName) = pairs.ToDictionary(Function(p) p.Key, Function(p) p.Value(Key))
                        ' The deferred relink edits the same dest rows and runs a second Update to
                        ' store the corrected references.
                        If late.Length > 0 Then Later.Add(Sub()
                                                              For Each n As DataRow In dest.Rows
                                                                  Link(n, late)
                                                              Next
                                                              Adapter.Update(dest)
                                                          End Sub)
                    End Sub
        Dim ds As New Dataset_Target
        ' The order matters: each table follows every table that its non-deferred refs point to,
        ' so those maps already exist.
        Merge(ds.WinField, New Dataset_TargetTableAdapters.WinFieldTableAdapter, "Field_ID", {})
        Merge(ds.tblProjects, New Dataset_TargetTableAdapters.tblProjectsTableAdapter, "ProjectID", {"FieldID=WinField", "LastStructure=Struct", "LastDrillingSite=Slots"})
        Merge(ds.Struct, New Dataset_TargetTableAdapters.StructTableAdapter, "Struct_ID", {"Field_ID=WinField", "Slot_Reference=Slots"})
        Merge(ds.tblprojectitems, New Dataset_TargetTableAdapters.tblprojectitemsTableAdapter, "ItemID", {"ProjectID=tblProjects", "StructID=Struct", "FieldID=WinField"})
        Merge(ds.Slots, New Dataset_TargetTableAdapters.SlotsTableAdapter, "Slot_ID", {"Struct_ID=Struct"})
        Merge(ds.survinfo, New Dataset_TargetTableAdapters.survinfoTableAdapter, "Well_ID", {"Slot_ID=Slots", "parent_well_id=survinfo", "int2=survinfo"})
        Merge(ds.SURVEYS, New Dataset_TargetTableAdapters.SURVEYSTableAdapter, "MD_ID", {"Well_ID=survinfo"})
        Merge(ds.TARGETS, New Dataset_TargetTableAdapters.TARGETSTableAdapter, "TARG_ID", {"Struct_ID=Struct", "SLOT_Assigned=Slots", "Field10=survinfo"})
        Merge(ds.TARGPOLY, New Dataset_TargetTableAdapters.TARGPOLYTableAdapter, "POLY ID", {"TARG ID=TARGETS"})
        Merge(ds.tblStructFormation, New Dataset_TargetTableAdapters.tblStructFormationTableAdapter, "FormID", {"Struct_ID=Struct"})
        Merge(ds.tblWellpathFormation, New Dataset_TargetTableAdapters.tblWellpathFormationTableAdapter, "FormID", {"Struct_ID=survinfo"})
        Merge(ds.tblWellPathCasing, New Dataset_TargetTableAdapters.tblWellPathCasingTableAdapter, "CasingID", {"Well_ID=survinfo"})
        ' Deferred relinks run only once every table has been merged, so every map is available.
        Later.ForEach(Sub(a) a())
        ' The IDs are those of the last source rows added. With no project or field merged, the
        ' ByRef values are left untouched.
        If Maps("tblProjects").Count > 0 Then NewProjid = Maps("tblProjects").Values.Last
        If Maps("WinField").Count > 0 Then NewFieldID = Maps("WinField").Values.Last
        If Not UploadToServer Then MessageBox.Show(Maps("tblProjects").Count & " project(s) merged into the current file.", strProgramName)
    End Sub

    ''' <summary>A dropped .hawkeye file is opened as the project file.</summary>
    Private Sub LoadHawkEyeFile(ByVal FilePath As String)
        ' Outside the field view a dropped project file is ignored.
        If intViewer <> TypeUsage.Field Then Exit Sub
        OpenHawkEyeFile(FilePath)
    End Sub

    ''' <summary>
    ''' A WinSERVE .SAY survey list (a title line, then station number, MD, Inc, Azm) becomes a new
    ''' survey curve of the current slot.
    ''' </summary>
    Public Sub DropAndDragSAYFile(ByVal FilePath As String)
        If CurProject Is Nothing Then Exit Sub
        Try
            Dim lines() As String = File.ReadAllLines(FilePath)
            Dim stations As New List(Of Double())
            ' The first line is the title, so station parsing skips it.
            For Each l As String In lines.Skip(1)
                Dim v() As String = l.Split(New Char() {" "c, vbTab, ","c}, StringSplitOptions.RemoveEmptyEntries)
                ' A line needs at least four fields, and its last three are taken as MD, Inc and
                ' Azm. For example, "3 1500.0 12.5 245.0" gives {1500, 12.5, 245}, while a header
                ' line with words in those places is skipped.
                If v.Length >= 4 AndAlso v.Skip(v.Length - 3).All(Function(x) IsNumeric(x)) Then stations.Add(v.Skip(v.Length - 3).Select(Function(x) Val(x)).ToArray)
            Next
            If stations.Count = 0 Then
                MessageBox.Show("No survey stations were found in """ & FilePath & """.", "Import .SAY File")
                Exit Sub
            End If
            ' A blank title falls back to the file name without its extension.
            Dim name As String = If(lines(0).Trim = "", Path.GetFileNameWithoutExtension(FilePath), lines(0).Trim)
            ParentWellID = 0
            Dim WellID As Integer = AddNewWellPath(0, 0, 0, CurProject.CurSlotReference, CurProject.GeoMagnetics, "SURVEY", False, name, -Color.Red.ToArgb, " ",
                                                   False, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0, 0, 0, True, True)
            ' A non-positive ID means no well path was created, so no stations are written.
            If WellID <= 0 Then Exit Sub
            Dim t As New Dataset_Target.SURVEYSDataTable
            For Each s As Double() In stations
                t.Rows.Add(Nothing, WellID, s(0), s(1), s(2), Nothing, DefaultSurveyTool, "", Now)
            Next
            ' All stations are saved in one Update once every row has been added.
            Call New Dataset_TargetTableAdapters.SURVEYSTableAdapter().Update(t)
            ' After saving, the slot node is selected, the curve is recalculated from the new
            ' surveys, and the grids and 3D view are refreshed.
            SearchSlotNode(CurProject.LastStructure, CurProject.CurSlotReference)
            GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, WellID, True, True, False, True, False)
            FillGrids(WellID)
            ActivateRenderTV()
        Catch ex As Exception
            LogException(ex, "DropAndDragSAYFile", FilePath)
            MessageBox.Show("The file """ & FilePath & """ could not be imported." & vbCrLf & ex.Message, "Import .SAY File")
        End Try
    End Sub

    ''' <summary>Reads the survey grid template (Filename, else GridTemplateFile, else the shipped DefaultGridPath until Grid Manager keeps one): "`" lines are grid styles, the others column settings.</summary>
    Private Sub GridHeader(ByVal Filename As String)
        ' Falls back from the given name to the user's template, then to the shipped default. If
        ' none exists, HeadCol and GridSetting keep their previous contents.
        If Filename = "" Then Filename = GridTemplateFile
        If Not File.Exists(Filename) Then Filename = DefaultGridPath
        If Not File.Exists(Filename) Then Exit Sub
        Dim lines() As String = File.ReadAllLines(Filename).Where(Function(l) l <> "").ToArray
        HeadCol = lines.Where(Function(l) Not l.StartsWith("`")).ToArray
        ' The leading backtick is stripped; SaveGridSettings adds it back.
        Dim g() As String = lines.Where(Function(l) l.StartsWith("`")).Select(Function(l) l.Substring(1)).ToArray
        ' ReDim without Preserve clears the old styles and keeps at least ten slots. With three
        ' style lines, slots 0 to 2 are filled and slots 3 to 9 are Nothing.
        ReDim GridSetting(Math.Max(9, g.Length - 1))
        g.CopyTo(GridSetting, 0)
    End Sub

    ''' <summary>Keeps the survey grid's columns (order, visibility, width, fixed) and styles in the grid template.</summary>
    Public Sub SaveGridSettings()
        Try
            ' HeadCol entry i is paired with grid column i, up to whichever list is shorter.
            For i As Integer = 0 To Math.Min(HeadCol.GetUpperBound(0), GridWellData.Columns.Count - 1)
                Dim p() As String = HeadCol(i).Split("|"c)
                ' Fields 3, 4, 6 and 7 are overwritten with the grid's values. Entries with fewer
                ' than eight fields are saved as they were read.
                If p.Length < 8 Then Continue For
                With GridWellData.Columns(i)
                    p(3) = .VisibleIndex : p(4) = .Visible : p(6) = .Width : p(7) = .Fixed
                End With
                HeadCol(i) = String.Join("|", p)
            Next
            ' Empty style slots are dropped, and the backtick prefix marks style lines so that
            ' GridHeader can separate them again.
            WriteTextToAFile(GridTemplateFile, String.Join(vbCrLf, HeadCol.Concat(GridSetting.Where(Function(s) s IsNot Nothing).Select(Function(s) "`" & s))))
        Catch ex As Exception
            ' A failed save is only logged; the user gets no message.
            LogException(ex, "SaveGridSettings", GridTemplateFile)
        End Try
    End Sub

    ''' <summary>The surveys marked not used in a curve (kept in NotUseSurveys, one "MD|Inc|Azm|BHA|Type|Comment" per line).</summary>
    Public Function DecodeNotUsedSurveys(ByVal Curve As XSurv) As List(Of Survey)
        Dim list As New List(Of Survey)
        If Curve Is Nothing OrElse String.IsNullOrWhiteSpace(Curve.NotUseSurveys) Then Return list
        Dim inv = Globalization.CultureInfo.InvariantCulture
        ' Splitting on LF and then trimming CR reads both LF- and CRLF-separated text.
        For Each l As String In Curve.NotUseSurveys.Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim v() As String = l.TrimEnd(vbCr).Split("|"c)
            ' Lines with fewer than six fields are skipped. A non-numeric MD, Inc or Azm throws
            ' out of the function instead.
            If v.Length < 6 Then Continue For
            list.Add(New Survey With {.MD = Double.Parse(v(0), inv), .Inc = Double.Parse(v(1), inv), .Azm = Double.Parse(v(2), inv),
                                      .BHAno = v(3), .Type = v(4), .Comment = v(5)})
        Next
        Return list
    End Function

    ''' <summary>Keeps List as the curve's not-used surveys, in its survinfo row (Field1) too.</summary>
    Public Sub GetNotUseSurveys(ByVal Curve As XSurv, ByVal List As List(Of Survey))
        Dim inv = Globalization.CultureInfo.InvariantCulture
        ' The numbers are written in the invariant culture to match DecodeNotUsedSurveys. A "|"
        ' inside a comment becomes a space so that it cannot add a field; BHAno and Type are
        ' written unchanged.
        Curve.NotUseSurveys = String.Join(vbLf, List.Select(Function(s) String.Join("|", s.MD.ToString(inv), s.Inc.ToString(inv), s.Azm.ToString(inv),
                                                                                      s.BHAno, s.Type, If(s.Comment, "").Replace("|", " "))))
        Using con As New SqlConnection(ConnectString), cmd As New SqlCommand("UPDATE survinfo SET Field1 = @v WHERE Well_ID = @id", con)
            cmd.Parameters.AddWithValue("@v", Curve.NotUseSurveys)
            cmd.Parameters.AddWithValue("@id", Curve.Well_ID)
            ' The database row is updated only if the connection opens. The curve's string and
            ' IsModified are set either way.
            If OpenSQL_Connection(con) Then cmd.ExecuteNonQuery()
        End Using
        Curve.IsModified = True
    End Sub
End Class
