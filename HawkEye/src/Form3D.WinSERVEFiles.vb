' Form3D: WinSERVE survey files (*.svy). A file is plain text, one record a line, fields joined by "`":
' UNIT`lenunit, INFO`i`text, CURVES`work`proposal, CURVE`c`name`type`vsp`subsea`tieTVD`tieNS`tieEW`xoff`yoff,
' SURV`c`md`inc`azm`comment, TARGET`i`name`type`shape`ns`ew`tvd`x0`x1`y0`y1`thickness`rotate`inc`azm`texture.
Imports System.IO
Imports System.Globalization
Partial Public Class Form3D
    ''' <summary>Empties the WinSERVE target arrays, sized for targets 0..UpperIndex.</summary>
    Private Sub ResetTargetArray(ByVal UpperIndex As Integer)
        ' ReDim without Preserve drops all earlier values, so every slot starts with no shape and
        ' is skipped when writing. Column 0 of target_x/target_y holds the offset and column 1 the
        ' size.
        ReDim target_x(UpperIndex, 1), target_y(UpperIndex, 1), target_ns(UpperIndex), target_ew(UpperIndex), target_TVD(UpperIndex)
        ReDim TARGET_THICKNESS(UpperIndex), target_rotate(UpperIndex), Target_Inc(UpperIndex), Target_AZM(UpperIndex)
        ReDim target_shape(UpperIndex), Target_Type(UpperIndex), TARGET_TEXTURE(UpperIndex), Target_Name(UpperIndex)
    End Sub

    ''' <summary>blnRead: the file into the unit, job info, curves (Surv_*, NUMSURV) and target arrays; else those arrays into the file.</summary>
    Private Sub Read_Survey_File2(ByVal FilePath As String, ByVal blnRead As Boolean)
        ' The invariant culture makes the decimal point read and write the same way whatever the
        ' machine's locale is.
        Dim ci As CultureInfo = CultureInfo.InvariantCulture
        If blnRead Then
            ' Only counts and names are cleared. The station values stay, but NUMSURV bounds every
            ' loop over them, and a curve with no name or no stations is skipped.
            Array.Clear(NUMSURV, 0, NUMSURV.Length)
            Array.Clear(Surv_name, 0, Surv_name.Length)
            ' -1 means the file names no work or proposal curve.
            Workcurve = -1 : Propcurve = -1
            For Each line As String In File.ReadAllLines(FilePath)
                Dim f() As String = line.Split("`"c)
                ' n(k) gives 0 for a missing or empty field, so "SURV`0`1500.5`12" yields an
                ' azimuth of 0. A field that is not a number throws, and the exception goes to the
                ' caller.
                Dim n As Func(Of Integer, Double) = Function(k) If(k < f.Length AndAlso f(k) <> "", Double.Parse(f(k), ci), 0)
                ' Record types not listed below are ignored, and so are blank lines, whose only
                ' field is "".
                Select Case f(0).Trim.ToUpper
                    ' Any nonzero value means true; the writer puts -1 for true.
                    Case "UNIT" : LENUNIT = (n(1) <> 0)
                    Case "INFO" : infostr(CInt(n(1))) = If(f.Length > 2, f(2), "")
                    Case "CURVES" : Workcurve = CInt(n(1)) : Propcurve = CInt(n(2))
                    Case "CURVE"
                        Dim c As Integer = CInt(n(1))
                        Surv_name(c) = f(2) : Surv_TYPE(c) = f(3) : Surv_vsp(c) = n(4) : Surv_subsea(c) = CSng(n(5))
                        Tie_in_TVD(c) = n(6) : Tie_in_NS(c) = n(7) : Tie_in_EW(c) = n(8) : Surv_xoff(c) = n(9) : Surv_yoff(c) = n(10)
                    Case "SURV"
                        ' Each SURV record is appended at the curve's current count, so stations
                        ' keep their file order whether or not the CURVE record came first.
                        Dim c As Integer = CInt(n(1)), s As Integer = NUMSURV(c)
                        Surv_md(s, c) = n(2) : Surv_inc(s, c) = n(3) : Surv_azm(s, c) = n(4) : Surv_COmment(s, c) = If(f.Length > 5, f(5), "")
                        NUMSURV(c) = s + 1
                    Case "TARGET"
                        ' The target index comes from the file and must fit the arrays sized by
                        ' ResetTargetArray.
                        Dim i As Integer = CInt(n(1))
                        Target_Name(i) = f(2) : Target_Type(i) = f(3) : target_shape(i) = f(4)
                        target_ns(i) = n(5) : target_ew(i) = n(6) : target_TVD(i) = n(7)
                        target_x(i, 0) = n(8) : target_x(i, 1) = n(9) : target_y(i, 0) = n(10) : target_y(i, 1) = n(11)
                        TARGET_THICKNESS(i) = n(12) : target_rotate(i) = n(13) : Target_Inc(i) = n(14) : Target_AZM(i) = n(15)
                        TARGET_TEXTURE(i) = If(f.Length > 16, f(16), "")
                End Select
            Next
            ' Read mode ends here; everything below writes the file.
            Exit Sub
        End If
        ' v joins the fields with "`". Doubles and Singles use the "R" format under the invariant
        ' culture, so Double.Parse reads back the same value.
        Dim v As Func(Of Object(), String) = Function(a) String.Join("`", a.Select(Function(o) If(TypeOf o Is Double OrElse TypeOf o Is Single, CDbl(o).ToString("R", ci), CStr(o))))
        Dim out As New List(Of String) From {v({"UNIT", If(LENUNIT, -1, 0)}), v({"CURVES", Workcurve, Propcurve})}
        For i As Integer = 1 To 6
            ' A backtick inside the text would split the field on reading, so it becomes an
            ' apostrophe.
            out.Add(v({"INFO", i, If(infostr(i), "").Replace("`", "'")}))
        Next
        For c As Integer = 0 To MaxCurves2
            ' This is the same skip test the importer uses, so empty curve slots are never
            ' written.
            If Surv_name(c) Is Nothing OrElse NUMSURV(c) = 0 Then Continue For
            out.Add(v({"CURVE", c, Surv_name(c), Surv_TYPE(c), Surv_vsp(c), Surv_subsea(c), Tie_in_TVD(c), Tie_in_NS(c), Tie_in_EW(c), Surv_xoff(c), Surv_yoff(c)}))
            For s As Integer = 0 To NUMSURV(c) - 1
                out.Add(v({"SURV", c, Surv_md(s, c), Surv_inc(s, c), Surv_azm(s, c), If(Surv_COmment(s, c), "")}))
            Next
        Next
        ' A slot with no shape is free and is not written.
        For i As Integer = 0 To target_shape.GetUpperBound(0)
            If target_shape(i) Is Nothing OrElse target_shape(i) = "" Then Continue For
            out.Add(v({"TARGET", i, Target_Name(i), Target_Type(i), target_shape(i), target_ns(i), target_ew(i), target_TVD(i), target_x(i, 0), target_x(i, 1),
                       target_y(i, 0), target_y(i, 1), TARGET_THICKNESS(i), target_rotate(i), Target_Inc(i), Target_AZM(i), TARGET_TEXTURE(i)}))
        Next
        ' The whole file is replaced.
        File.WriteAllLines(FilePath, out)
    End Sub

    ''' <summary>The open project's curves (up to MaxCurves2 + 1, 501 stations each) into the WinSERVE curve arrays.</summary>
    Private Sub GetCurveInfoForWinSERVEFile()
        Array.Clear(NUMSURV, 0, NUMSURV.Length)
        Array.Clear(Surv_name, 0, Surv_name.Length)
        Workcurve = -1 : Propcurve = -1
        ' Project curves are 1-based and array slots 0-based. Curves past MaxCurves2 + 1 are
        ' dropped.
        For k As Integer = 1 To Math.Min(CurXSurveys.Count, MaxCurves2 + 1)
            Dim x As XSurv = CurXSurveys(k), c As Integer = k - 1
            ' When no curve matches, Workcurve or Propcurve stays -1.
            If x.Well_ID = indexWorkCurve Then Workcurve = c
            If x.Well_ID = indexProposalCurve Then Propcurve = c
            Surv_name(c) = x.Curvename : Surv_TYPE(c) = x.SurveyType : Surv_vsp(c) = x.VSP : Surv_subsea(c) = CSng(x.Subsea)
            Tie_in_TVD(c) = x.TieTVD : Tie_in_NS(c) = x.TieNS : Tie_in_EW(c) = x.TieEW : Surv_xoff(c) = 0 : Surv_yoff(c) = 0
            ' A curve with 600 stations gives only its first 501.
            NUMSURV(c) = Math.Min(x.XSurvey.Count, 501)
            For s As Integer = 0 To NUMSURV(c) - 1
                Dim sv As Surveys.Survey = x.XSurvey(s)
                Surv_md(s, c) = sv.MD : Surv_inc(s, c) = sv.Inc : Surv_azm(s, c) = sv.Azm : Surv_COmment(s, c) = sv.Comment
            Next
        Next
    End Sub

    ''' <summary>The open project's first 20 targets into the WinSERVE target arrays (offsets from the structure of the current curve).</summary>
    Private Sub GetTargetsInfoForWinSERVEfile()
        ' i counts the filled slots; the loop stops once the arrays sized by the caller are full.
        Dim i As Integer = 0
        For k As Integer = 1 To XTARGETS.Count
            If i > target_shape.GetUpperBound(0) Then Exit For
            Dim t As DataRow = XTARGETS(k).TargetInfo
            Dim shape As String = CStr(t("SHAPE")).ToUpper
            ' A CUBE with Side_A = Side_B = 100 becomes SQUARE, and with unequal sides RECTANGLE.
            ' A CYLINDER becomes CIRCLE; any other shape is kept in upper case.
            target_shape(i) = If(shape = "CUBE", If(CDbl(t("Side_A")) = CDbl(t("Side_B")), "SQUARE", "RECTANGLE"), If(shape = "CYLINDER", "CIRCLE", shape))
            Target_Name(i) = CStr(t("NAME")) : Target_Type(i) = CStr(t("TARGETTYPE"))
            target_ns(i) = t("NS") : target_ew(i) = t("EW") : target_TVD(i) = t("TVD")
            ' The Y offset is stored with its sign flipped.
            target_x(i, 0) = t("Xoffset") : target_y(i, 0) = -CDbl(t("Yoffset"))
            ' For a circle, column 1 holds the diameter instead of side A.
            target_x(i, 1) = If(shape = "CYLINDER", t("Circle_Diameter"), t("Side_A")) : target_y(i, 1) = t("Side_B")
            TARGET_THICKNESS(i) = t("Thickness") : target_rotate(i) = t("RKB_DIRECTION") : Target_Inc(i) = t("Inc") : Target_AZM(i) = t("Azm")
            ' A null texture is written as an empty name.
            TARGET_TEXTURE(i) = If(IsDBNull(t("Texture_Name")), "", CStr(t("Texture_Name")))
            i += 1
        Next
    End Sub

    ''' <summary>Each file of FileNames as a new structure of the open project, at its origin: its job, a slot with its curves and surveys, and its targets.</summary>
    Private Sub GetDataFromWinSERVEFiles()
        If CurProject Is Nothing OrElse FileNames Is Nothing Then Exit Sub
        ' Reading a file overwrites LENUNIT with that file's unit. The project's value is kept
        ' here and restored once all files are done.
        Dim temLen As Boolean = LENUNIT
        For Each f As String In FileNames
            If f Is Nothing OrElse Not File.Exists(f) Then Continue For
            Try
                ' Targets 0..19 are cleared for each file, so one file's targets never carry into
                ' the next.
                ResetTargetArray(19)
                Read_Survey_File2(f, True)
                Dim name As String = Path.GetFileNameWithoutExtension(f)
                ' The job takes INFO 1 when the file gives it, and the file name when it does not.
                Dim job As String = If(infostr(1) <> "", infostr(1), name)
                For i As Integer = 2 To 6
                    If infostr(i) Is Nothing Then infostr(i) = ""
                Next
                job = CopyJobInformationToHawkeyeFromSvyFile(job)
                ' The error marker returned by the copy is replaced by a single space.
                If job = "-HavingError" Then job = " "
                ' The structure and its slot are both named after the file and placed at the
                ' project origin.
                Dim StructID As Integer = CreateNewStruct(name, CurProject.FieldID, CurProject.Project_ID, 0, CurProject.OriginEasting, CurProject.OriginNorthing)
                Dim SlotID As Integer = CreateNewHawkeyeSlot(name, StructID, CurProject.GeoMagnetics, " ", 0, CurProject.OriginEasting, CurProject.OriginNorthing)
                ParentWellID = 0
                For c As Integer = 0 To MaxCurves2
                    If Surv_name(c) Is Nothing OrElse NUMSURV(c) = 0 Then Continue For
                    ' A curve is a plan when it is the file's proposal curve or its type starts
                    ' with "P". For example, type "Plan" gives a blue Proposal and "MWD" a red
                    ' Survey, with colours stored as negated ARGB.
                    Dim plan As Boolean = (c = Propcurve) OrElse If(Surv_TYPE(c), "").ToUpper.StartsWith("P")
                    Dim WellID As Integer = AddNewWellPath(Tie_in_NS(c), Tie_in_EW(c), Tie_in_TVD(c), SlotID, CurProject.GeoMagnetics, If(plan, "Proposal", "Survey"), False, Surv_name(c),
                                                           If(plan, -Color.Blue.ToArgb, -Color.Red.ToArgb), job, False, -9999.9999, 0, 0, " ", Surv_vsp(c), -9999.9999, 0, 0, 0, True, True)
                    ' Stations are saved only when the well was created with a positive ID.
                    If WellID > 0 Then SaveWinSERVESurveys(WellID, c)
                Next
                CreateWinSERVETargets(StructID, f)
                SearchAndAdd(strWinServeList, f, True, "|"c)
                ' The updated list of imported files is saved at once, so a later failure does not
                ' lose it.
                SaveSetting(strAppName, "Form3DSettings", "strWinServeList", strWinServeList)
            Catch ex As Exception
                ' A failing file is logged and reported, and the loop goes on with the next file.
                LogException(ex, "GetDataFromWinSERVEFiles", f)
                MessageBox.Show("The WinSERVE file " & f & " could not be imported." & vbCrLf & ex.Message, strProgramName)
            End Try
        Next
        LENUNIT = temLen
        ProcessInputFormat(2, False, CurProject.FieldID & "|" & CurProject.Project_ID, True)
    End Sub

    ''' <summary>The stations of WinSERVE curve c as the surveys of well WellID.</summary>
    Private Sub SaveWinSERVESurveys(ByVal WellID As Integer, ByVal c As Integer)
        ' All stations go into one typed table that a single adapter Update writes.
        Dim t As New Dataset_Target.SURVEYSDataTable
        For s As Integer = 0 To NUMSURV(c) - 1
            Dim r As DataRow = t.NewRow
            r("Well_ID") = WellID : r("MD") = Surv_md(s, c) : r("Inc") = Surv_inc(s, c) : r("AZIMUTH") = Surv_azm(s, c)
            ' A missing comment is stored as " ". Every station gets the default survey tool and
            ' the current time.
            r("Type") = DefaultSurveyTool : r("Comment") = If(Surv_COmment(s, c), " ") : r("Date") = Now
            t.Rows.Add(r)
        Next
        Call New Dataset_TargetTableAdapters.SURVEYSTableAdapter().Update(t)
    End Sub
End Class
