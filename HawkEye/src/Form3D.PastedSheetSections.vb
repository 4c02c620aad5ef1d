' Form3D: the sections of a pasted sheet (CopyAndPasteSheet). A section is its "[NAME]" line, then "label TAB value" lines
' (labels matched by their words) and, for a well path, station lines "MD TAB Inc TAB Azm", up to the next "[" line.
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class Form3D
    ''' <summary>Tree Paste on a field's menu: the sheet on the clipboard goes into the open file, whose copy is kept to restore on failure.</summary>
    Private Sub mnuTreePaste_Click(sender As Object, e As EventArgs) Handles mnuTreePaste.Click
        BackUpDataFile = Path.Combine(Path.GetTempPath, Path.GetFileName(HawkEyeFilePath))
        File.Copy(HawkEyeFilePath, BackUpDataFile, True)
        CopyAndPasteSheet()
    End Sub

    ''' <summary>The "label TAB value" lines of a section from FirstLine (labels upper-cased) and its station lines.</summary>
    Private Function ReadSheetSection(ByVal Lines() As String, ByVal FirstLine As Integer, Optional ByVal Stations As List(Of Double()) = Nothing) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For l As Integer = FirstLine To Lines.GetUpperBound(0)
            Dim kv() As String = Lines(l).Trim(vbLf, vbCr).Split(vbTab)
            If kv(0).Trim.StartsWith("[") Then Exit For
            If kv.Length >= 3 AndAlso IsNumeric(kv(0)) AndAlso IsNumeric(kv(1)) AndAlso IsNumeric(kv(2)) Then
                If Stations IsNot Nothing Then Stations.Add({CDbl(kv(0)), CDbl(kv(1)), CDbl(kv(2))})
            ElseIf kv.Length >= 2 AndAlso kv(0).Trim <> "" AndAlso Not d.ContainsKey(kv(0).Trim.ToUpper) Then
                d.Add(kv(0).Trim.ToUpper, kv(1).Trim)
            End If
        Next
        Return d
    End Function

    ''' <summary>The value of the first label holding all the words, else Default.</summary>
    Private Function SheetValue(ByVal d As Dictionary(Of String, String), ByVal [Default] As Object, ByVal ParamArray Words() As String) As Object
        For Each k As String In d.Keys
            If Words.All(Function(w) k.Contains(w)) AndAlso d(k) <> "" Then Return If(TypeOf [Default] Is String OrElse IsNumeric(d(k)), d(k), [Default])
        Next
        Return [Default]
    End Function

    ''' <summary>The ID of the nearest section Kind pasted before section Index, else Fallback.</summary>
    Private Function PastedParentID(ByVal Index As Integer, ByVal Kind As String, ByVal Fallback As Integer) As Integer
        For k As Integer = Index - 1 To 0 Step -1
            If BigArr(k, 0) = Kind AndAlso Val(BigArr(k, 2)) > 0 Then Return CInt(BigArr(k, 2))
        Next
        Return Fallback
    End Function

    ''' <summary>Adds row r to its table in the file of Connect; the row then holds its new ID.</summary>
    Private Function SaveSheetRow(ByVal ta As TypedTableAdapter, ByVal r As DataRow, ByVal Connect As String) As DataRow
        r.Table.Rows.Add(r)
        ta.Connection = New SqlConnection(Connect)
        ta.Update(r.Table)
        Return r
    End Function

    ''' <summary>[DATABASE]: a new data file (from the standard one) at the path given, which receives the paste. False when it can't be made.</summary>
    Private Function AddNewHawkEyeFile(ByVal Lines() As String, ByVal Index As Integer) As Boolean
        Dim f As String = CStr(SheetValue(ReadSheetSection(Lines, CInt(BigArr(Index, 1))), "", ""))
        If f = "" Then Return True
        Try
            If File.Exists(f) AndAlso MessageBox.Show("The file " & f & " exists. Overwrite it?", "Paste Data", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return False
            File.Copy(RootFilePath, f, True)
            strFilePath = f
            Return True
        Catch ex As Exception
            LogException(ex, "AddNewHawkEyeFile", f)
            MessageBox.Show("The data file " & f & " could not be created." & vbCrLf & ex.Message, "Paste Data")
            Return False
        End Try
    End Function

    ''' <summary>[FIELD/COMPANY]: a new field; its ID, -1 on failure.</summary>
    Private Function AddNewField(ByVal Lines() As String, ByVal FirstLine As Integer, ByVal Connect As String) As Integer
        Try
            Dim d = ReadSheetSection(Lines, FirstLine)
            Dim t As New Dataset_Target.WinFieldDataTable, r As DataRow = t.NewRow
            r("Field_Name") = SheetValue(d, "Field", "") : r("Linear_Unit1") = If(LENUNIT, "USFEET", "METERS")
            r("GEOMAGNETICS") = If(CurProject Is Nothing, "", CurProject.GeoMagnetics) : r("NorthRef") = 0 : r("DatabaseID") = 2 : r("Date_Initiated") = Now
            Return SaveSheetRow(New Dataset_TargetTableAdapters.WinFieldTableAdapter, r, Connect)("Field_ID")
        Catch ex As Exception
            LogException(ex, "AddNewField", Connect)
            Return -1
        End Try
    End Function

    ''' <summary>[STRUCTURE]: a new structure of the pasted (else the open) field and project; its ID, -1 on failure.</summary>
    Private Function AddNewStructure(ByVal Index As Integer, ByVal Lines() As String, ByVal FirstLine As Integer, ByVal Connect As String) As Integer
        Try
            Dim d = ReadSheetSection(Lines, FirstLine)
            Dim FieldID As Integer = PastedParentID(Index, "[FIELD/COMPANY]", CurProject.FieldID), ProjectID As Integer = PastedParentID(Index, "[PROJECT]", CurProject.Project_ID)
            Dim t As New Dataset_Target.StructDataTable, s As DataRow = t.NewRow
            s("Field_ID") = FieldID : s("Structure_Name") = SheetValue(d, "Structure " & (Index + 1), "NAME")
            s("Elevation") = SheetValue(d, 0, "ELEV") : s("EASTING") = SheetValue(d, 0, "EAST") : s("NORTHING") = SheetValue(d, 0, "NORTH")
            SaveSheetRow(New Dataset_TargetTableAdapters.StructTableAdapter, s, Connect)
            Dim it As DataRow = New Dataset_Target.tblprojectitemsDataTable().NewRow
            it("ProjectID") = ProjectID : it("StructID") = s("Struct_ID") : it("FieldID") = FieldID : it("ItemName") = s("Structure_Name")
            SaveSheetRow(New Dataset_TargetTableAdapters.tblprojectitemsTableAdapter, it, Connect)
            Return s("Struct_ID")
        Catch ex As Exception
            LogException(ex, "AddNewStructure", Connect)
            BigArr(Index, 6) = "[STRUCTURE]: " & ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>[SLOT/SITE]: a new slot of the pasted (else the last) structure; the first pasted slot is the reference slot. Its ID, -1 on failure.</summary>
    Private Function AddNewSlot(ByVal Index As Integer, ByVal Lines() As String, ByVal FirstLine As Integer, ByVal Connect As String, ByRef blnFirstSlot As Boolean) As Integer
        Try
            Dim d = ReadSheetSection(Lines, FirstLine)
            Dim t As New Dataset_Target.SlotsDataTable, s As DataRow = t.NewRow
            s("Struct_ID") = PastedParentID(Index, "[STRUCTURE]", CurProject.LastStructure) : s("Slot_Name") = SheetValue(d, "Slot " & (Index + 1), "NAME")
            s("Easting") = SheetValue(d, 0, "EAST") : s("Northing") = SheetValue(d, 0, "NORTH") : s("ELEVATION") = SheetValue(d, 0, "ELEV")
            s("North_Offset") = 0 : s("East_Offset") = 0 : s("GEOMAGNETICS") = CurProject.GeoMagnetics : s("welluid") = " "
            SaveSheetRow(New Dataset_TargetTableAdapters.SlotsTableAdapter, s, Connect)
            If blnFirstSlot Then
                HavingRefSlot = True : RefSlotEastingCP = s("Easting") : RefSlotNorthingCP = s("Northing")
                blnFirstSlot = False
            End If
            Return s("Slot_ID")
        Catch ex As Exception
            LogException(ex, "AddNewSlot", Connect)
            BigArr(Index, 6) = "[SLOT/SITE]: " & ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' [WELLPATH]: a new well path of the pasted (else the reference) slot with its stations. Column 5 keeps its name, column 4 the
    ''' ID of the target named for its target plane (0 for none). Its ID, -1 on failure.
    ''' </summary>
    Private Function AddNewWell(ByVal Index As Integer, ByVal Lines() As String, ByVal FirstLine As Integer, ByVal Connect As String) As Integer
        Try
            Dim st As New List(Of Double()), d = ReadSheetSection(Lines, FirstLine, st)
            Dim t As New Dataset_Target.survinfoDataTable, r As DataRow = t.NewRow
            Dim plan As Boolean = CStr(SheetValue(d, "Survey", "TYPE")).ToUpper.StartsWith("P")
            r("Slot_ID") = PastedParentID(Index, "[SLOT/SITE]", CurProject.CurSlotReference) : r("Wellpath_NAME") = SheetValue(d, "Well " & (Index + 1), "NAME")
            r("SurveyType") = If(plan, "PROPOSAL", "SURVEY") : r("JobNO") = SheetValue(d, " ", "JOB") : r("Feet/Meters") = If(LENUNIT, -1, 0)
            r("TIE_IN_TVD") = SheetValue(d, 0, "TIE", "TVD") : r("TIE_IN_NS") = SheetValue(d, 0, "TIE", "NS") : r("TIE_IN_EW") = SheetValue(d, 0, "TIE", "EW")
            r("VSP") = SheetValue(d, 0, "VS") : r("AutoCadColor") = If(plan, -Color.Blue.ToArgb, -Color.Red.ToArgb) : r("LineType") = 0
            r("DisplayFlags") = -1 : r("Label_Flags") = -1 : r("Method_of_Calculation") = 0 : r("NorthReference") = CurProject.NorthRef
            r("MagDate") = Now : r("parent_well_id") = 0 : r("int2") = 0 : r("text2") = "" : r("Settings") = ""
            SaveSheetRow(New Dataset_TargetTableAdapters.survinfoTableAdapter, r, Connect)
            Dim s As New Dataset_Target.SURVEYSDataTable
            For Each v As Double() In st
                Dim sr As DataRow = s.NewRow
                sr("Well_ID") = r("Well_ID") : sr("MD") = v(0) : sr("Inc") = v(1) : sr("AZIMUTH") = v(2) : sr("Type") = DefaultSurveyTool : sr("Comment") = " " : sr("Date") = Now
                s.Rows.Add(sr)
            Next
            Call New Dataset_TargetTableAdapters.SURVEYSTableAdapter With {.Connection = New SqlConnection(Connect)}.Update(s)
            BigArr(Index, 5) = r("Wellpath_NAME") : BigArr(Index, 4) = 0
            Dim tp As String = CStr(SheetValue(d, "", "TARGET"))
            For k As Integer = 1 To XTARGETS.Count
                If tp <> "" AndAlso XTARGETS(k).TargetInfo.NAME = tp Then BigArr(Index, 4) = XTARGETS(k).TargetInfo.TARG_ID : Exit For
            Next
            Return r("Well_ID")
        Catch ex As Exception
            LogException(ex, "AddNewWell", Connect)
            BigArr(Index, 6) = "[WELLPATH]: " & ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' [TARGET]: column 4 gets its fields joined by "`" (0 name, 1 shape, 3 thickness, 4 depth type, 5 TVD, 6 easting, 7 northing,
    ''' 8 diameter, 9/10 sides, 11 colour, 12 polygon, 13 slot, 14 structure), column 5 its name; -1 when it is to be drawn, else 0.
    ''' </summary>
    Private Function AddNewTarget(ByVal Index As Integer, ByVal Lines() As String, ByVal FirstLine As Integer, ByVal Connect As String) As Integer
        Dim d = ReadSheetSection(Lines, FirstLine)
        Dim name As String = CStr(SheetValue(d, "", "NAME"))
        If name = "" Then BigArr(Index, 6) = "[TARGET] has no name." : Return 0
        Dim f() As Object = {name, SheetValue(d, "CYLINDER", "SHAPE"), SheetValue(d, "", "TYPE"), SheetValue(d, -1, "THICK"), SheetValue(d, -1, "DEPTH"),
                             SheetValue(d, 0, "TVD"), SheetValue(d, -0.99999, "EAST"), SheetValue(d, -0.99999, "NORTH"), SheetValue(d, -1, "DIAM"),
                             SheetValue(d, -1, "SIDE", "A"), SheetValue(d, -1, "SIDE", "B"), SheetValue(d, -1, "COLO"), SheetValue(d, "", "POLY"),
                             PastedParentID(Index, "[SLOT/SITE]", 0), PastedParentID(Index, "[STRUCTURE]", 0)}
        BigArr(Index, 4) = String.Join("`", f) : BigArr(Index, 5) = name
        Return -1
    End Function

    ''' <summary>[JOB DATA]: the job (tblJOB), added or updated; its Job ID, "" on failure.</summary>
    Private Function AddNewJob(ByVal Index As Integer, ByVal Lines() As String, ByVal FirstLine As Integer, ByVal Connect As String) As String
        Try
            Dim d = ReadSheetSection(Lines, FirstLine)
            Dim id As String = CStr(SheetValue(d, "", "JOB"))
            If id = "" Then BigArr(Index, 6) = "[JOB DATA] has no job ID." : Return ""
            Dim t As New Dataset_Target.tblJOBDataTable, ta As New Dataset_TargetTableAdapters.tblJOBTableAdapter With {.Connection = New SqlConnection(Connect)}
            ta.FillByJobID(t, id)
            Dim r As DataRow = If(t.Rows.Count > 0, t.Rows(0), t.NewRow)
            r("Job ID") = id
            For Each c As String In {"Company", "Location", "API", "Rig", "State", "County", "Country", "Comment"}
                Dim col As DataColumn = t.Columns.Cast(Of DataColumn).First(Function(x) x.ColumnName.ToUpper.StartsWith(c.ToUpper))
                r(col) = SheetValue(d, " ", c.ToUpper)
            Next
            If t.Rows.Count = 0 Then t.Rows.Add(r)
            ta.Update(t)
            Return id
        Catch ex As Exception
            LogException(ex, "AddNewJob", Connect)
            BigArr(Index, 6) = "[JOB DATA]: " & ex.Message
            Return ""
        End Try
    End Function

    ''' <summary>[CASING]: a casing of the pasted (else the work) well path; its ID, -1 on failure.</summary>
    Private Function AddNewCasing(ByVal Index As Integer, ByVal Lines() As String, ByVal FirstLine As Integer, ByVal Connect As String) As Integer
        Try
            Dim d = ReadSheetSection(Lines, FirstLine)
            Dim t As New Dataset_Target.tblWellPathCasingDataTable, r As DataRow = t.NewRow
            r("Well_ID") = PastedParentID(Index, "[WELLPATH]", indexWorkCurve) : r("JobID") = SheetValue(d, " ", "JOB") : r("Size") = SheetValue(d, "", "SIZE")
            r("Weight") = SheetValue(d, 0, "WEIGHT") : r("OD") = SheetValue(d, 0, "OD") : r("ID") = SheetValue(d, 0, "ID")
            r("Top Depth") = SheetValue(d, 0, "TOP") : r("Set Depth") = SheetValue(d, 0, "SET") : r("Color") = SheetValue(d, -Color.Gray.ToArgb, "COLO")
            r("Depth_Flag") = 0 : r("Comment") = SheetValue(d, " ", "COMMENT") : r("Run_After_BHA_No") = SheetValue(d, 0, "BHA")
            Return SaveSheetRow(New Dataset_TargetTableAdapters.tblWellPathCasingTableAdapter, r, Connect)("CasingID")
        Catch ex As Exception
            LogException(ex, "AddNewCasing", Connect)
            BigArr(Index, 6) = "[CASING]: " & ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>[LITHOLOGY]: a formation of the pasted (else the last) structure; its ID, -1 on failure.</summary>
    Private Function AddNewLithology(ByVal Index As Integer, ByVal Lines() As String, ByVal FirstLine As Integer, ByVal Connect As String) As Integer
        Try
            Dim d = ReadSheetSection(Lines, FirstLine)
            Dim t As New Dataset_Target.tblStructFormationDataTable, r As DataRow = t.NewRow
            r("Struct_ID") = PastedParentID(Index, "[STRUCTURE]", CurProject.LastStructure) : r("Name") = SheetValue(d, "", "NAME")
            r("Top") = SheetValue(d, 0, "TOP") : r("Bottom") = SheetValue(d, 0, "BOTTOM") : r("Pattern") = SheetValue(d, "", "PATTERN")
            r("Description") = SheetValue(d, "", "DESC") : r("Dip_Angle") = SheetValue(d, 0, "DIP", "ANG") : r("Dip_Direction") = SheetValue(d, 0, "DIP", "DIR")
            r("Depth_Type") = SheetValue(d, 0, "DEPTH") : r("Lith_Type") = SheetValue(d, "", "LITH", "TYPE") : r("PointsData") = SheetValue(d, "", "POINT")
            r("CasingSize") = SheetValue(d, "", "CASING") : r("CasingOffset") = SheetValue(d, 0, "OFFSET")
            Return SaveSheetRow(New Dataset_TargetTableAdapters.tblStructFormationTableAdapter, r, Connect)("FormID")
        Catch ex As Exception
            LogException(ex, "AddNewLithology", Connect)
            BigArr(Index, 6) = "[LITHOLOGY]: " & ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' [LEASELINES]/[HARDLINES]: column 4 gets its fields joined by "`" (0 name, 1 closed, 2 inner, 3 offset, 4 source flag,
    ''' 6 scratch pad sheet with the points, 7 one line, 8 colour), column 5 its name; -1, or 0 without a name.
    ''' </summary>
    Private Function AddNewLeaseLine(ByVal Index As Integer, ByVal Lines() As String, ByVal FirstLine As Integer, ByVal Connect As String) As Integer
        Dim d = ReadSheetSection(Lines, FirstLine)
        Dim name As String = CStr(SheetValue(d, "", "NAME"))
        If name = "" Then BigArr(Index, 6) = BigArr(Index, 0) & " has no name." : Return 0
        Dim f() As Object = {name, CBool(SheetValue(d, "True", "CLOSE")), CBool(SheetValue(d, "False", "INNER")), SheetValue(d, 0, "OFFSET"),
                             SheetValue(d, 0, "FLAG"), "", SheetValue(d, name, "SHEET"), CBool(SheetValue(d, "True", "SINGLE")), SheetValue(d, -1, "COLO")}
        BigArr(Index, 4) = String.Join("`", f) : BigArr(Index, 5) = name
        Return -1
    End Function
End Class
