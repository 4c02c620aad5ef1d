Option Strict Off

Imports System.IO
Imports System.Data.Odbc
Imports System.Data.SqlClient

' Form3D: data moved between files and databases: the COMPASS transfer file into the project, an
' Access project file into LocalDB, the work curve into the WinSurv2 slide sheet, and the log
' templates of the customer.
Partial Public Class Form3D

    ''' <summary>
    ''' Imports the transfer file that ReadXMLDataset loaded, around the referenced well the user picks
    ''' from ListOfWell: each COMPASS project becomes a field with one project (FieldID, ProjectID: the
    ''' first), its sites structures, its wells slots, the definitive surveys that FilterEDMFile keeps
    ''' (within maxdist, and SP factor sp) well paths, then targets, lease/hard lines and annotations.
    ''' Returns 0, -1 failure, -2 cancelled, -3 no data, -4 no curve in the referenced well, 1 not a
    ''' transfer file, 2 version not supported.
    ''' Layout assumed: root element EXPORT with a "version" attribute (2003.14, 2003.16, 2003.21,
    ''' 2003.22 or 5000, passed on as OutArr(0) = 1 to 5); CD_PROJECT (project_id, project_name,
    ''' geo_system_id, geo_zone_id, elevation), CD_SITE (site_id, project_id), CD_WELL (well_id,
    ''' site_id, well_common_name, slot_ew, slot_ns, water_depth, is_offshore, is_subsea,
    ''' wellhead_depth), and the tables the builders read.
    ''' </summary>
    Private Function GetCompassDataFromTransferFile(ByVal ListOfWell() As String, ByRef FieldID As Integer, ByRef ProjectID As Integer,
                                                    ByVal maxdist As Double, ByVal sp As Double, ByVal XMLFilePath As String) As Integer
        Dim Col = Function(r As DataRow, c As String, d As Object) If(r.Table.Columns.Contains(c) AndAlso Not IsDBNull(r(c)), r(c), d)
        Try
            Dim root As XElement = XDocument.Load(XMLFilePath).Root
            If root Is Nothing OrElse root.Name.LocalName.ToUpper <> "EXPORT" Then Return 1
            Dim ver As XAttribute = root.Attributes.FirstOrDefault(Function(at) at.Name.LocalName.ToLower = "version")
            Dim v As Integer = If(ver Is Nothing, -1, Array.IndexOf({"2003.14", "2003.16", "2003.21", "2003.22", "5000"}, ver.Value.Trim))
            If v < 0 Then Return 2
            Dim OutArr() As String = {CStr(v + 1)}

            Dim dtWell As DataTable = XMLDataset.Tables("CD_WELL")
            If dtWell.Rows.Count = 0 OrElse Not XMLDataset.Tables.Contains("CD_SURVEY_PROGRAM") OrElse Not XMLDataset.Tables.Contains("CD_SITE") Then Return -3

            Dim lst As New ListBox With {.Dock = DockStyle.Fill}
            lst.Items.AddRange(ListOfWell)
            Dim btn As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            Using frm As New Form With {.Text = "Select the referenced well", .Size = New Size(320, 420), .StartPosition = FormStartPosition.CenterParent, .AcceptButton = btn}
                frm.Controls.Add(lst) : frm.Controls.Add(btn)
                If frm.ShowDialog(Me) <> DialogResult.OK OrElse lst.SelectedIndex < 0 Then Return -2
            End Using
            refWellID = CStr(dtWell.Rows(lst.SelectedIndex)("well_id"))
            strEnd = ","
            FilterEDMFileByDistance_SurveyCollection(maxdist, sp, sp > 0)
            If strEnd = "," Then Return -4
            Dim Headers As List(Of Integer) = strEnd.Trim(","c).Split(","c).Select(Function(s) CInt(s)).ToList
            Dim KeptWells As List(Of String) = Headers.Select(Function(h) arrDefHeader(h).Split("`"c)(0)).Distinct.ToList
            Dim Wells As List(Of DataRow) = dtWell.AsEnumerable.Where(Function(r) KeptWells.Contains(CStr(r("well_id")))).ToList
            Dim Sites As List(Of String) = Wells.Select(Function(r) CStr(r("site_id"))).Distinct.ToList
            Dim ProjIDs As List(Of String) = XMLDataset.Tables("CD_SITE").AsEnumerable.Where(Function(r) Sites.Contains(CStr(r("site_id")))).Select(Function(r) CStr(r("project_id"))).Distinct.ToList

            CompassDataset = New Dataset_Target
            Dim strEDM_Geo As String = GetGeoContentFromEDM(XMLFilePath)
            Dim n As Integer = -1
            ReDim CompasstblProjects(12, ProjIDs.Count)
            For Each p As DataRow In XMLDataset.Tables("CD_PROJECT").Rows
                If Not ProjIDs.Contains(CStr(p("project_id"))) Then Continue For
                n += 1
                Dim pid As Integer, fid As Integer = 0
                ' A project imported before is taken over with its field: the project holding a site's structure that
                ' CompassStructXML finds again by its Comments key (site_id|project_id).
                For Each site As DataRow In XMLDataset.Tables("CD_SITE").AsEnumerable.Where(Function(r) v >= 2 AndAlso CStr(r("project_id")) = CStr(p("project_id")))
                    Using con As New SqlConnection(ConnectString), cmd As New SqlCommand("SELECT FieldID, ProjectID FROM tblprojectitems WHERE StructID IN (SELECT Struct_ID FROM Struct WHERE Comments = @c)", con)
                        cmd.Parameters.AddWithValue("@c", site("site_id") & "|" & p("project_id"))
                        con.Open()
                        Using rd As SqlDataReader = cmd.ExecuteReader
                            If rd.Read Then fid = rd(0) : pid = rd(1)
                        End Using
                    End Using
                Next
                If fid = 0 Then fid = FillDefaultWinFieldAndProject(CStr(Col(p, "project_name", "COMPASS " & CStr(p("project_id")))), True, pid)
                If n = 0 Then FieldID = fid : ProjectID = pid
                CompasstblProjects(0, n) = pid
                CompasstblProjects(1, n) = CStr(p("project_id"))
                CompasstblProjects(2, n) = fid
                CompasstblProjects(4, n) = CDbl(Col(p, "elevation", 0)) * outCompassConv * convCompassLength
                CompasstblProjects(7, n) = CStr(Col(p, "geo_system_id", ""))
                CompasstblProjects(8, n) = ""
                CompasstblProjects(10, n) = True
                Dim Zone As String = If(CStr(Col(p, "geo_zone_id", "")) = "", "None", GetZoneName(CStr(p("geo_zone_id"))))
                CompasstblProjects(11, n) = If(Zone = "None", "", Zone)
                CompasstblProjects(12, n) = strEDM_Geo
            Next
            If n < 0 Then Return -3
            ReDim Preserve CompasstblProjects(12, n)
            Dim maxStruct As Integer = CompassStructXML(n, OutArr)
            If maxStruct = -2 Then Return -2
            If maxStruct < 0 Then Return -1

            ' CompassSlots: 0 Slot_ID, 2 well_id, 3 site_id, 5/6 easting/northing, 7 offshore, 8 water depth,
            ' 9 platform, 10 subsea, 11 wellhead depth, 12 elevation (CompassDefinitiveSurvInfoXML), 13 Struct_ID.
            ReDim CompassSlots(13, Wells.Count - 1)
            Dim k As Integer = -1
            Dim ds As New Dataset_Target
            Dim Conv As New Dictionary(Of String, Double)   ' each well's convergence, its structure's
            For Each w As DataRow In Wells
                Dim s As Integer = -1
                For i As Integer = 0 To maxStruct
                    If CStr(CompassStruct(1, i)) = CStr(w("site_id")) Then s = i : Exit For
                Next
                If s = -1 Then Continue For
                k += 1
                Conv(CStr(w("well_id"))) = CompassStruct(6, s)
                Dim ew As Double = CDbl(Col(w, "slot_ew", 0)) * outCompassConv * convCompassLength, ns As Double = CDbl(Col(w, "slot_ns", 0)) * outCompassConv * convCompassLength
                ' The well's slot in that structure, imported before, is taken over.
                Call New Dataset_TargetTableAdapters.SlotsTableAdapter().FillByStruct_ID(ds.Slots, CompassStruct(0, s))
                Dim r As DataRow = If(ds.Slots.AsEnumerable.FirstOrDefault(Function(x) x("welluid").Equals(CStr(w("well_id")))), ds.Slots.NewRow)
                r("Struct_ID") = CompassStruct(0, s) : r("Slot_Name") = CStr(w("well_common_name")) : r("welluid") = CStr(w("well_id"))
                r("Easting") = CompassStruct(4, s) + ew : r("Northing") = CompassStruct(5, s) + ns
                r("East_Offset") = ew : r("North_Offset") = ns : r("ELEVATION") = 0 : r("GEOMAGNETICS") = " "
                If r.RowState = DataRowState.Detached Then ds.Slots.Rows.Add(r)
                Call New Dataset_TargetTableAdapters.SlotsTableAdapter().Update(ds.Slots)
                CompassSlots(0, k) = r("Slot_ID") : CompassSlots(2, k) = w("well_id") : CompassSlots(3, k) = w("site_id")
                CompassSlots(5, k) = r("Easting") : CompassSlots(6, k) = r("Northing")
                CompassSlots(7, k) = CInt(CStr(Col(w, "is_offshore", "N")).ToUpper.StartsWith("Y"))
                CompassSlots(8, k) = CDbl(Col(w, "water_depth", 0)) * outCompassConv * convCompassLength
                CompassSlots(9, k) = 0
                CompassSlots(10, k) = CInt(CStr(Col(w, "is_subsea", "N")).ToUpper.StartsWith("Y"))
                CompassSlots(11, k) = CDbl(Col(w, "wellhead_depth", 0)) * outCompassConv * convCompassLength
                CompassSlots(12, k) = 0 : CompassSlots(13, k) = CompassStruct(0, s)
            Next
            If k < 0 Then Return -3
            ReDim Preserve CompassSlots(13, k)

            Dim a As Integer = CompassDefinitiveSurvInfoXML(k, OutArr)
            If a < 0 Then Return -1
            ' The stations of each kept header go to the well path its survey program made, tied on at its first station,
            ' whose offsets from the slot, on the imported project's north, are kept on true north as the database keeps tie-ins.
            Using con As New SqlConnection(ConnectString)
                con.Open()
                For Each h As Integer In Headers
                    Dim key() As String = arrDefHeader(h).Split("`"c)
                    Dim i As Integer = Enumerable.Range(0, a + 1).Where(Function(j) CStr(CompassSurvinfo(2, j)) = key(0) AndAlso CStr(CompassSurvinfo(3, j)) = key(1) AndAlso CStr(CompassSurvinfo(13, j)) = key(2)).DefaultIfEmpty(-1).First
                    If i = -1 OrElse Not IsNumeric(CompassSurvinfo(0, i)) OrElse arrList(h) Is Nothing Then Continue For
                    CheckUnknownTool(arrList(h))
                    For Each st As Surveys.Survey In arrList(h)
                        Using cmd As New SqlCommand("INSERT INTO SURVEYS (Well_ID, MD, Inc, AZIMUTH, BHANo, Type, Comment, Covar11, Covar22, Covar33, Covar12, Covar13, Covar23) " &
                                                    "VALUES (@w, @md, @inc, @azm, 0, @t, '', @c11, @c22, @c33, @c12, @c13, @c23)", con)
                            cmd.Parameters.AddWithValue("@w", CompassSurvinfo(0, i)) : cmd.Parameters.AddWithValue("@t", st.Type)
                            cmd.Parameters.AddWithValue("@md", st.MD) : cmd.Parameters.AddWithValue("@inc", st.Inc) : cmd.Parameters.AddWithValue("@azm", st.Azm)
                            cmd.Parameters.AddWithValue("@c11", st.Covar11) : cmd.Parameters.AddWithValue("@c22", st.Covar22) : cmd.Parameters.AddWithValue("@c33", st.Covar33)
                            cmd.Parameters.AddWithValue("@c12", st.Covar12) : cmd.Parameters.AddWithValue("@c13", st.Covar13) : cmd.Parameters.AddWithValue("@c23", st.Covar23)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                    Dim TrueEW As Double, TrueNS As Double
                    ConvertLocalTieInToTrueNorth(CompassNorthReference, 0, 0, TieEW(h), TieNS(h), Conv(key(0)), 0, 0, TrueEW, TrueNS)
                    Using cmd As New SqlCommand("UPDATE survinfo SET TIE_IN_NS = @ns, TIE_IN_EW = @ew, TIE_IN_TVD = @tvd WHERE Well_ID = @w", con)
                        cmd.Parameters.AddWithValue("@ns", TrueNS) : cmd.Parameters.AddWithValue("@ew", TrueEW)
                        cmd.Parameters.AddWithValue("@tvd", TieTVD(h)) : cmd.Parameters.AddWithValue("@w", CompassSurvinfo(0, i))
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using

            COMPASSTargetsXML(maxStruct, n)
            CompassLeaseHardLinesXML(maxStruct, n)
            CompassAnnotationsXML()
            COMPASSCasingsXML(a)
            COMPASSFormationXML(a)
            Return 0
        Catch ex As Exception
            LogException(ex, "GetCompassDataFromTransferFile", XMLFilePath)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetCompassDataFromTransferFile")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The .hawkeye project file (Access) copied into a new LocalDB file beside it (HawkEyeFilePath & ".mdf"),
    ''' made from the standard one: each table the two share, with the columns the file has beyond the
    ''' standard one added, takes the file's rows in place of its own.
    ''' </summary>
    Public Sub CopyDataToSQLServerLocalDB()
        Dim mdf As String = HawkEyeFilePath & ".mdf"
        Try
            File.Copy(RootFilePath, mdf, False)
            Dim Targets As New List(Of String)
            Using con As New SqlConnection(strSQLLocalDB & mdf)
                con.Open()
                For Each r As DataRow In con.GetSchema("Tables").Rows
                    Targets.Add(CStr(r("TABLE_NAME")).ToUpper)
                Next
            End Using
            Using acc As New OdbcConnection(connToWS2 & """" & HawkEyeFilePath & """")
                acc.Open()
                For Each r As DataRow In acc.GetSchema("Tables").Rows
                    Dim t As String = CStr(r("TABLE_NAME"))
                    If CStr(r("TABLE_TYPE")) <> "TABLE" OrElse Not Targets.Contains(t.ToUpper) Then Continue For
                    CheckWinSurv2_SQLLocalDB(acc, "", mdf, t, True)
                    Dim rows As New DataTable(t)
                    Using da As New OdbcDataAdapter("SELECT * FROM [" & t & "]", acc)
                        da.Fill(rows)
                    End Using
                    Using con As New SqlConnection(strSQLLocalDB & mdf), del As New SqlCommand("DELETE FROM [" & t & "]", con)
                        con.Open()
                        del.ExecuteNonQuery()
                    End Using
                    PerformImportToSql(rows, mdf, t, "", "", "", "", "")
                Next
            End Using
        Catch ex As Exception
            LogException(ex, "CopyDataToSQLServerLocalDB", HawkEyeFilePath)
            MessageBox.Show("The file """ & HawkEyeFilePath & """ could not be copied into """ & mdf & """." & vbCrLf & ex.Message, "Convert HawkEye File")
        End Try
    End Sub

    ''' <summary>
    ''' Puts the work curve's stations on the slide sheet of its job in the WinSurv2 database (Access),
    ''' replacing the job's rows. Layout assumed: tblSlideSheet ([Job ID], [BHA #], MD, Inc, Azimuth, Comment).
    ''' </summary>
    Public Sub SendToSlideSheet_Access97()
        If indexWorkCurve = -1 OrElse Winsurv2FilePath = "" OrElse Not CurXSurveys.IsContain(CStr(indexWorkCurve)) Then Exit Sub
        Dim xs As XSurv = CurXSurveys(CStr(indexWorkCurve))
        Try
            Using con As New OdbcConnection(connToWS2 & """" & Winsurv2FilePath & """")
                con.Open()
                Using tr As OdbcTransaction = con.BeginTransaction, del As New OdbcCommand("DELETE FROM tblSlideSheet WHERE [Job ID] = ?", con, tr)
                    del.Parameters.AddWithValue("?", xs.Jobno)
                    del.ExecuteNonQuery()
                    For Each s As Survey In xs.XSurvey
                        Using ins As New OdbcCommand("INSERT INTO tblSlideSheet ([Job ID], [BHA #], MD, Inc, Azimuth, Comment) VALUES (?, ?, ?, ?, ?, ?)", con, tr)
                            For Each v As Object In {xs.Jobno, s.BHAno, s.MD, s.Inc, s.Azm, If(s.Comment, "")}
                                ins.Parameters.AddWithValue("?", v)
                            Next
                            ins.ExecuteNonQuery()
                        End Using
                    Next
                    tr.Commit()
                End Using
            End Using
            MessageBox.Show(xs.XSurvey.Count & " stations sent to the slide sheet of job " & xs.Jobno & ".", "Send To Slide Sheet")
        Catch ex As Exception
            LogException(ex, "SendToSlideSheet_Access97", Winsurv2FilePath)
            MessageBox.Show("The work curve could not be sent to the slide sheet." & vbCrLf & ex.Message, "Send To Slide Sheet")
        End Try
    End Sub

    ''' <summary>
    ''' Once the log's curves are mapped: lists the customer's log templates (tblLogTemplates) once, and
    ''' a time or surface depth log whose curves the job does not name takes those of the first
    ''' template of its type; its curves are then mapped again on the next read.
    ''' </summary>
    Public Sub CheckTemplates()
        If RTConnect = "" Then Exit Sub
        If tableLogTemplates Is Nothing Then
            Dim t As DataTable = CreateTableLogTemplates()
            Using con As New SqlConnection(RTConnect), cmd As New SqlCommand("SELECT DISTINCT Name FROM tblLogTemplates WHERE Company = @Company AND Name IS NOT NULL", con)
                cmd.Parameters.AddWithValue("@Company", CStr(RT_CustomerID))
                con.Open()
                Using rd As SqlDataReader = cmd.ExecuteReader
                    While rd.Read
                        t.Rows.Add(CStr(rd(0)))
                    End While
                End Using
            End Using
            tableLogTemplates = t
        End If
        For Each LogType As String In {"Time", "SurfaceDepth"}
            If If(LogType = "Time", curJob.arrTime, curJob.arrSurfDepth) IsNot Nothing Then Continue For
            For Each r As DataRow In tableLogTemplates.Rows
                Dim usingUID As Boolean, strCurveInfos As String = ""
                GetstrCurveInfosFrmTblLogTemplates(CStr(r("TemplateName")), LogType, usingUID, strCurveInfos)
                If strCurveInfos = "" Then Continue For
                GetCurveInfo(strCurveInfos, LogType)
                If LogType = "Time" Then
                    curJob.useTimeUid = usingUID
                    NeedBuilLogCurveInfos = True
                Else
                    curJob.useSurfDepthUid = usingUID
                    BuildSurfDepthLogCurveInfos = True
                End If
                Exit For
            Next
        Next
    End Sub
End Class
