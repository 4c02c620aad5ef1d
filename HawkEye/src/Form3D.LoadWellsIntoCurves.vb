' Loads a project's well paths from the database into the shared CurXSurveys collection, then
' builds their 3D scene objects and tree nodes. Called with no well ID, it clears the collection
' and reloads every well of every structure in the project. Called with one well ID, it either
' adds that well as a new curve or refreshes an existing one, including its stations and tie-in.
' For each curve, station 0 is placed at the tie-in and the later stations are recalculated. Well
' paths are drawn before slidings, casings and annotations.
Imports System.Data.SqlClient
Imports TrueVision3D

Partial Public Class Form3D
    Inherits Form

    ''' <summary>
    ''' NewWellID -999 selects a full project load; any other value limits the query to that well.
    ''' blnNewWell chooses between building a new XSurv and refreshing the one already keyed by that
    ''' ID. blnReloadXsurv reloads the stations of an existing curve, and UseSerializeData reads
    ''' them from the Surveys column instead of the survey table. blnCreateCurveNode adds the tree
    ''' node after a single-well load.
    ''' </summary>
    Public Sub GetInputFromWinsurv3D_UsingXSurv(ByVal ProjectID As Integer,
                                                Optional ByVal NewWellID As Integer = -999,
                                                Optional ByVal blnNewWell As Boolean = True,
                                                Optional ByVal blnReloadXsurv As Boolean = True,
                                                Optional ByVal blnChangeColor As Boolean = False,
                                                Optional ByVal blnCreateCurveNode As Boolean = True,
                                                Optional ByVal UseSerializeData As Boolean = False)
        Dim strCurvename As String
        Dim i As Integer
        Dim xx As Double
        Dim yy As Double
        Dim SurveySetting As String
        Dim TurnOn As String
        Dim LookAtProjection As String
        Dim ProjectionString As String
        Dim AnnotationsMsg As String
        Dim timeNow As DateTime = Now
        Dim WellList As String
        WellList = ""
        Dim CurveList As String
        CurveList = ""
        Dim sqlr As String
        Dim cmd As SqlCommand
        Dim rdr As SqlDataReader
        Dim cs As New SqlConnection(ConnectString)
        Dim StrProjection As String = ""
        Dim BHaList As String
        ' Job numbers are kept here, each followed by a backtick, for one BHA lookup after the
        ' loop. Starting with "`" lets every entry be matched as "`job`", so "`J1`" becomes
        ' "`J1`J2`" when J2 is added.
        BHaList = "`"
        Dim btpcountPW As Integer
        ' Holds the 1-based position of the curve being handled, which the station step uses to
        ' index CurXSurveys.
        Dim lngNoCurves As Integer
        lngNoCurves = 0
        ' Uses CurProject.Project_ID rather than the ProjectID parameter.
        StructTableAdapter.FillByProjectID(DataSet_Target.Struct, CurProject.Project_ID)

        Try
            ' Each result row is one well path, joined to its slot, structure and project item so
            ' that slot coordinates, slot and structure elevations, and structure and field IDs
            ' come with it.
            sqlr = "SELECT SI.*, SL.Easting as SlotsEasting, SL.Northing as SlotsNorthing, SL.dbl1 as SlotElevation, ST.Elevation as StructElevation, SL.Slot_ID as SlotID, SL.welluid as WellUid, SL.Struct_ID as StructID, ST.Field_ID as FieldID " _
                     & " FROM SurvInfo SI, Slots SL, Struct ST, tblProjectItems PR" _
                     & " WHERE SI.Slot_ID = SL.Slot_ID AND SL.Struct_ID = ST.Struct_ID AND ST.Struct_ID = PR.StructID AND PR.ProjectID = " & ProjectID & " "
            ' A full load empties the collection and the comma list in strWellIDs, and orders rows
            ' by Well_ID so curve positions follow well IDs.
            If NewWellID = -999 Then
                CurXSurveys.Clear()
                sqlr = sqlr & "ORDER BY Well_ID"
                strWellIDs = ""
                If blnReadingWinSERVEFile Then
                    StrProjection = constProjectionString
                    ' When a WinSERVE file is being read, the default projection string is
                    ' adjusted once here with BittoSen. It is then used for every curve that has
                    ' no saved settings.
                    ModifyString(StrProjection, "@", 4, BittoSen)
                End If
            Else
                sqlr = sqlr & "AND SI.Well_ID = " & NewWellID
            End If

            cs.Open()
            cmd = New SqlCommand(sqlr, cs) 'This command object, "cmd" contains the active command and connection to the database
            rdr = cmd.ExecuteReader

            If rdr.HasRows Then
                Do While rdr.Read
                    ' On a full load each row gets the next position (1, 2, 3 …). A new single
                    ' well gets Count + 1, which is where Add places it. An existing well takes
                    ' its IndexCurve further down.
                    If NewWellID = -999 Then
                        lngNoCurves = lngNoCurves + 1
                    Else
                        If (blnNewWell) Then lngNoCurves = CurXSurveys.Count + 1
                    End If
                    If NewWellID = -999 Or blnNewWell Then
                        Dim x1 As New XSurv
                        x1.UnitType = New SurvCurvParms
                        strCurvename = CType(rdr.Item("SurveyType"), String)
                        x1.SurveyType = strCurvename
                        ' The survey type gives the curve kind: "survey" is 1, "proposal" is 2,
                        ' and anything else is 0. The match ignores case.
                        Select Case strCurvename.ToLower
                            Case "survey"
                                x1.IndexCurveType = 1
                            Case "proposal"
                                x1.IndexCurveType = 2
                            Case Else
                                x1.IndexCurveType = 0
                        End Select
                        ' A null path name gets a generated one, such as "Curve 3 Proposal".
                        x1.Curvename = IIf(Convert.IsDBNull(rdr.Item("Wellpath_NAME")), "Curve " & lngNoCurves & " " & strCurvename, rdr.Item("Wellpath_NAME"))
                        ' Progress is reported as ten times the curve position.
                        UpdateContentfrmProgress("Loading data for curve """ & x1.Curvename & """", lngNoCurves * 10)
                        GetDataTableForXSurv(CInt(rdr.Item("Well_ID")), x1.XSurvey)
                        x1.LineType = IIf(Convert.IsDBNull(rdr.Item("LineType")), 0, rdr.Item("LineType"))
                        x1.LineColor = rdr.Item("AutoCadColor")
                        x1.Well_ID = CType(rdr.Item("Well_ID"), String)
                        x1.SurveyID = rdr.Item("Well_ID")
                        ' A structure filter of Nothing or "~" shows every curve with its stored
                        ' display flags. Otherwise only wells whose StructID appears comma-wrapped
                        ' in the list keep their flags, so ",3,7," passes structure 7; all other
                        ' wells get plotflag 0.
                        If Not CurProject.TurnOnStructures Is Nothing AndAlso Not CurProject.TurnOnStructures = "~" Then
                            If CurProject.TurnOnStructures.Contains("," & rdr.Item("StructID") & ",") Then
                                x1.plotflag = IIf(Convert.IsDBNull(rdr.Item("DisplayFlags")), 0, rdr.Item("DisplayFlags"))
                            Else
                                x1.plotflag = 0
                            End If
                        Else
                            x1.plotflag = IIf(Convert.IsDBNull(rdr.Item("DisplayFlags")), 0, rdr.Item("DisplayFlags"))
                        End If

                        x1.Labelflag = IIf(Convert.IsDBNull(rdr.Item("Label_Flags")), 0, rdr.Item("Label_Flags"))
                        x1.Units = rdr.Item("Feet/Meters")
                        x1.CalculationType = IIf(Convert.IsDBNull(rdr.Item("Method_of_Calculation")), 0, rdr.Item("Method_of_Calculation"))
                        x1.LINEWIDTH = 0
                        ' A null VSP becomes a tiny nonzero value instead of 0.
                        x1.VSP = IIf(Convert.IsDBNull(rdr.Item("VSP")), 0.0000001, rdr.Item("VSP"))
                        x1.DIP = IIf(Convert.IsDBNull(rdr.Item("MDip")), 0, rdr.Item("MDip"))
                        x1.Line_direction = 0
                        x1.RKBTVD = 0
                        x1.Ellipsemodel = 0
                        x1.Ellipse_Flag = IIf(Convert.IsDBNull(rdr.Item("Ellipse_Flag")), 0, rdr.Item("Ellipse_Flag"))
                        Dim ElevationFromTVDWP As Double
                        ElevationFromTVDWP = IIf(Convert.IsDBNull(rdr.Item("ELEVATION")), 0, rdr.Item("ELEVATION"))
                        Dim ElevationFromSlot As Double
                        ElevationFromSlot = IIf(Convert.IsDBNull(rdr.Item("SlotElevation")), 0, rdr.Item("SlotElevation"))
                        ' Elevations are summed and then shifted by the project reference. For
                        ' example, ELEVATION 25, slot elevation 10 and RefTVDToMSL 5 give Subsea
                        ' 30, Rkb 25 and RefTVDtosubsea 35.
                        x1.Subsea = ElevationFromTVDWP + ElevationFromSlot - CurProject.RefTVDToMSL
                        x1.Rkb = ElevationFromTVDWP
                        x1.RefTVDtosubsea = ElevationFromTVDWP + ElevationFromSlot
                        x1.VsRef = 0

                        x1.FIELDID = rdr.Item("FieldID")
                        x1.STRUCTID = rdr.Item("StructID")
                        x1.SlotID = rdr.Item("SlotID")
                        x1.Project_ID = ProjectID
                        x1.WellTargets = New TARGWELLS
                        x1.BittoSen = 0
                        x1.LabelFrequency = IIf(Convert.IsDBNull(rdr.Item("Label_Frequency")), 0, rdr.Item("Label_Frequency"))
                        Dim s As String
                        ' A null job number becomes a single space; that space is also what goes
                        ' into the BHA list.
                        s = IIf(Convert.IsDBNull(rdr.Item("JobNO")), " ", rdr.Item("JobNO"))
                        x1.Jobno = s

                        x1.CASING_FLAG = IIf(Convert.IsDBNull(rdr.Item("Casing_Flag")), 0, rdr.Item("Casing_Flag"))
                        x1.FNLFSL = IIf(Convert.IsDBNull(rdr.Item("FNLFSL")), 0, rdr.Item("FNLFSL"))
                        x1.FELFWL = IIf(Convert.IsDBNull(rdr.Item("FELFWL")), 0, rdr.Item("FELFWL"))
                        x1.NORTHREFERENCE = IIf(Convert.IsDBNull(rdr.Item("NorthReference")), 0, rdr.Item("NorthReference"))
                        x1.IndexCurve = lngNoCurves

                        Dim NS As Double
                        Dim EW As Double
                        Dim LTN As Double
                        Dim LTE As Double
                        NS = IIf(Convert.IsDBNull(rdr.Item("Tie_in_NS")), 0, rdr.Item("Tie_in_NS"))
                        EW = IIf(Convert.IsDBNull(rdr.Item("Tie_in_EW")), 0, rdr.Item("Tie_in_EW"))
                        ' Raw tie-in offsets are converted using the project's north reference and
                        ' convergence; the local results become the curve's tie offsets.
                        GetLocalTieInFromTrueNorth(CurProject.NorthRef, 0, 0, EW, NS, CurProject.Convergence, 0, 0, LTE, LTN)

                        x1.TieEW = LTE

                        x1.TieNS = LTN

                        x1.TieTVD = IIf(Convert.IsDBNull(rdr.Item("Tie_in_TVD")), 0, rdr.Item("Tie_in_TVD"))

                        ' The same raw offsets are rotated by the negated convergence, and the
                        ' results are added to the slot coordinates to give the grid position of
                        ' the first station.
                        NorthRefXY(True, -1, 0, 0, EW, NS, -CurProject.Convergence, 0, 0, xx, yy)
                        x1.FirstSurveyEasting = xx + rdr.Item("SlotsEasting")
                        x1.FirstSurveyNorthing = yy + rdr.Item("SlotsNorthing")
                        x1.Easting = rdr.Item("SlotsEasting")
                        x1.Northing = rdr.Item("SlotsNorthing")
                        x1.ReferenceEasting = CurProject.OriginEasting
                        x1.ReferenceNorthing = CurProject.OriginNorthing

                        x1.MagDate = IIf(Convert.IsDBNull(rdr.Item("MagDate")), Now, rdr.Item("MagDate"))
                        x1.Latitude = IIf(Convert.IsDBNull(rdr.Item("Lat")), 0, rdr.Item("Lat"))

                        x1.Magnetic_Declination = IIf(Convert.IsDBNull(rdr.Item("Magnetic_Declination")), 0, rdr.Item("Magnetic_Declination"))
                        x1.BField = IIf(Convert.IsDBNull(rdr.Item("BField")), 0, rdr.Item("BField"))
                        x1.MDip = IIf(Convert.IsDBNull(rdr.Item("MDip")), 0, rdr.Item("MDip"))
                        SurveySetting = IIf(Convert.IsDBNull(rdr.Item("Settings")), "", rdr.Item("Settings"))
                        TurnOn = ""
                        LookAtProjection = ""
                        ProjectionString = ""
                        AnnotationsMsg = ""
                        Dim lngCurIsCurrent As Boolean
                        lngCurIsCurrent = False
                        Dim LithDirection As Double = -999.99
                        ' With no saved settings, the camera, projection and annotation spacing
                        ' defaults are used, and LithDirection stays at -999.99. Saved settings
                        ' that simply lack a direction field set it to 0 instead.
                        If SurveySetting = "" Then
                            ' Fields after the curve index are LookAtMD 0, LookAtStation 0,
                            ' CamRadius 20, CamAngle 0.8, CamVerAngle -1.1, ShowSight 1,
                            ' FreeRotAnnotations 1 and TurnOnComments 1.
                            TurnOn = x1.IndexCurve & "|0|0|20|0.8|-1.1|1|1|1"
                            LookAtProjection = constLookAtProjection
                            If blnReadingWinSERVEFile Then
                                ProjectionString = StrProjection
                            Else
                                ProjectionString = constProjectionString
                            End If
                            AnnotationsMsg = "10|10|10|10" 'this is the Horiz x/y and Vertical x/y spacing.
                        Else
                            Dim strArray As String()
                            ' Saved settings are backtick-separated: TurnOn, LookAtProjection,
                            ' ProjectionString, then optional IsCurrent, LithDirection and
                            ' annotation spacing. "a`b`c" has upper bound 2, so it yields
                            ' IsCurrent False, LithDirection 0 and spacing "10|10|10|10". The
                            ' first three fields must exist.
                            strArray = SurveySetting.Split("`")
                            TurnOn = strArray(0)
                            LookAtProjection = strArray(1)
                            ProjectionString = strArray(2)
                            If strArray.GetUpperBound(0) > 2 Then
                                lngCurIsCurrent = CBool(strArray(3)) 'CBool(1) = True,  CBool(0) = False  
                            Else
                                lngCurIsCurrent = False
                            End If
                            If strArray.GetUpperBound(0) > 3 Then
                                LithDirection = strArray(4)
                            Else
                                LithDirection = 0.0
                            End If
                            If strArray.GetUpperBound(0) > 4 Then
                                AnnotationsMsg = strArray(5)
                            Else
                                AnnotationsMsg = "10|10|10|10"
                            End If

                        End If
                        Dim AnnotationSize() As String
                        ' The four pipe-separated values are the horizontal x/y and vertical x/y
                        ' mark spacings, in that order.
                        AnnotationSize = AnnotationsMsg.Split("|")
                        x1.XVSPMarks = AnnotationSize(0)
                        x1.YVSPMarks = AnnotationSize(1)
                        x1.XTopViewMarks = AnnotationSize(2)
                        x1.YTopViewMarks = AnnotationSize(3)
                        Dim TurnOnArray() As String
                        ' Index 0 of TurnOn is the curve index and is not read here; indexes 1 to
                        ' 6 must be present, while 7 and 8 are optional.
                        TurnOnArray = TurnOn.Split("|")
                        x1.DatabaseType = 2
                        x1.GroupID = ProjectID
                        x1.LookAtMD = TurnOnArray(1)
                        x1.LookAtStation = TurnOnArray(2)
                        x1.CamRadius = TurnOnArray(3)
                        x1.CamAngle = TurnOnArray(4)
                        x1.CamVerAngle = TurnOnArray(5)
                        x1.ShowSight = TurnOnArray(6)
                        If TurnOnArray.GetUpperBound(0) > 6 Then
                            ' An empty eighth field turns free-rotating annotations on (1), and an
                            ' empty ninth field turns comments off (0).
                            x1.FreeRotAnnotations = IIf(TurnOnArray(7) Is Nothing Or TurnOnArray(7) = "", 1, TurnOnArray(7))
                        End If
                        If TurnOnArray.GetUpperBound(0) > 7 Then
                            x1.TurnOnComments = IIf(TurnOnArray(8) Is Nothing Or TurnOnArray(8) = "", 0, TurnOnArray(8))
                        End If
                        x1.LookAtProjection = LookAtProjection
                        x1.ProjectionString = ProjectionString
                        x1.IsCurrent = lngCurIsCurrent
                        x1.LithDirection = LithDirection
                        x1.ParentWellID = IIf(Convert.IsDBNull(rdr.Item("parent_well_id")), 0, rdr.Item("parent_well_id"))
                        x1.TA = IIf(Convert.IsDBNull(rdr.Item("TargetList")), "", rdr.Item("TargetList"))


                        ' The well, wellbore and trajectory identity fields are read only when the
                        ' viewer is not in Field mode.
                        If intViewer <> TypeUsage.Field Then
                            x1.WellUid = IIf(Convert.IsDBNull(rdr.Item("Welluid")), "", rdr.Item("Welluid"))
                            x1.WellboreUid = IIf(Convert.IsDBNull(rdr.Item("text1")), "", rdr.Item("text1"))
                            x1.WellboreName = IIf(Convert.IsDBNull(rdr.Item("text2")), "", rdr.Item("text2"))
                            x1.TrajUid = IIf(Convert.IsDBNull(rdr.Item("trajectoryuid")), "", rdr.Item("trajectoryuid"))
                            x1.TrajName = IIf(Convert.IsDBNull(rdr.Item("extradata_compass")), "", rdr.Item("extradata_compass"))
                            x1.dTimLastChange = IIf(Convert.IsDBNull(rdr.Item("field2")), "", rdr.Item("field2"))
                        End If
                        If Not Convert.IsDBNull(rdr.Item("int1")) Then x1.ToolGroup = CInt(rdr.Item("int1")) Else x1.ToolGroup = 0
                        ' Runs once ToolGroup has been assigned from int1.
                        x1.CheckIncOnlyTool()
                        If Not Convert.IsDBNull(rdr.Item("int2")) Then x1.RootPlanID = CInt(rdr.Item("int2")) Else x1.RootPlanID = 0
                        ' Curves are keyed by their well ID as a string, and a key that is already
                        ' present is not added a second time.
                        If Not CurXSurveys.IsContain(CStr(x1.SurveyID)) Then
                            CurXSurveys.Add(x1, CStr(x1.SurveyID))
                        End If
                        ' Makes sure a comma separates the existing list from the new ID; each ID
                        ' is then written with a trailing comma.
                        If strWellIDs.Length > 1 Then
                            If Not strWellIDs.EndsWith(",") Then strWellIDs = strWellIDs & ","
                        End If
                        strWellIDs = strWellIDs & rdr.Item("Well_ID") & ","
                        If Not BHaList.Contains("`" & s & "`") Then
                            BHaList = BHaList & s & "`"
                        End If
                    Else
                        ' Refreshing an existing well first destroys the annotation text meshes
                        ' and marks of its current stations. This stops their slots from outliving
                        ' the stations that are about to be replaced.
                        For m = 0 To CurXSurveys(CStr(NewWellID)).XSurvey.Count - 1

                            Dim l As Integer = 0
                            If Convert.IsDBNull(CurXSurveys(CStr(NewWellID)).XSurvey(m).IndexOfAnno) Then
                                l = 0
                            Else
                                l = CurXSurveys(CStr(NewWellID)).XSurvey(m).IndexOfAnno
                            End If
                            If l >= 0 Then
                                If AnnotationText(l) IsNot Nothing Then
                                    ' The tag holds mesh names separated by "|", and the loop
                                    ' stops one short of the last piece.
                                    Dim lstTextNames() As String = AnnotationText(l).Tag.Split("|")
                                    If lstTextNames.GetUpperBound(0) >= 1 Then
                                        For n = 0 To lstTextNames.GetUpperBound(0) - 1
                                            Dim TextMesh As TVMesh
                                            TextMesh = TrueVision3D_Stuffs.TVGlobalsForForm3D.GetMesh(lstTextNames(n))
                                            If TextMesh IsNot Nothing Then
                                                TextMesh.Destroy()
                                                TextMesh = Nothing
                                            End If
                                        Next
                                    End If
                                    AnnotationText(l) = Nothing
                                End If
                                If AnnotationMark(l) IsNot Nothing Then
                                    AnnotationMark(l).Destroy()
                                    AnnotationMark(l) = Nothing
                                End If
                            End If
                        Next

                        If blnReloadXsurv = True Then
                            ' Comparing a Boolean with Nothing tests for False, so this branch
                            ' runs only when UseSerializeData is False.
                            If UseSerializeData = Nothing Then
                                GetDataTableForXSurv(NewWellID, CurXSurveys(CStr(NewWellID)).XSurvey)
                            Else
                                Dim blnSerializationSuccessful As Boolean = False
                                If Not Convert.IsDBNull(rdr.Item("Surveys")) Then
                                    ' Deserializes the stored station list straight into the
                                    ' curve. On failure the stations are reloaded from the table.
                                    ' If that also comes back empty, one zero row with the default
                                    ' tool is added so that station 0 exists for the tie-in step
                                    ' below.
                                    blnSerializationSuccessful = (DeserializeObject(CType(rdr.Item("Surveys"), Byte()), CurXSurveys(CStr(NewWellID)).XSurvey))
                                    If Not blnSerializationSuccessful Then
                                        GetDataTableForXSurv(NewWellID, CurXSurveys(CStr(NewWellID)).XSurvey)
                                        If CurXSurveys(CStr(NewWellID)).XSurvey.Count = 0 Then
                                            CurXSurveys(CStr(NewWellID)).AddRow(0, 0, 0, 0, DefaultSurveyTool, "", "")
                                        End If
                                    End If
                                Else
                                    'Data can be empty because it has not been added to the database yet.
                                    'We will use the XSurvey data instead
                                    GetDataTableForXSurv(NewWellID, CurXSurveys(CStr(NewWellID)).XSurvey)
                                End If
                            End If
                        End If
                        ' The tie-in offsets and first-station position are recomputed from the
                        ' current row, the same way as for a new curve, so the station step uses
                        ' the latest slot and tie-in values.
                        With CurXSurveys(CStr(NewWellID))
                            Dim NS As Double
                            Dim EW As Double
                            Dim LTN As Double
                            Dim LTE As Double
                            NS = IIf(Convert.IsDBNull(rdr.Item("Tie_in_NS")), 0, rdr.Item("Tie_in_NS"))
                            EW = IIf(Convert.IsDBNull(rdr.Item("Tie_in_EW")), 0, rdr.Item("Tie_in_EW"))
                            GetLocalTieInFromTrueNorth(CurProject.NorthRef, 0, 0, EW, NS, CurProject.Convergence, 0, 0, LTE, LTN)
                            .TieEW = LTE
                            .TieNS = LTN
                            .TieTVD = IIf(Convert.IsDBNull(rdr.Item("Tie_in_TVD")), 0, rdr.Item("Tie_in_TVD"))
                            NorthRefXY(True, -1, 0, 0, EW, NS, -CurProject.Convergence, 0, 0, xx, yy)
                            .FirstSurveyEasting = xx + rdr.Item("SlotsEasting")
                            .FirstSurveyNorthing = yy + rdr.Item("SlotsNorthing")
                        End With
                        ' The station step below then addresses this existing curve by its own
                        ' position.
                        lngNoCurves = CurXSurveys(CStr(NewWellID)).IndexCurve
                    End If
                    ' A position of 0 means no curve was set up for this row, and the station step
                    ' is skipped.
                    If lngNoCurves > 0 Then
                        If CurXSurveys(lngNoCurves).XSurvey IsNot Nothing Then
                            Dim SurveyCount As Integer
                            SurveyCount = CurXSurveys(lngNoCurves).XSurvey.Count
                            ' The tie-in station takes its place from the curve's tie-in (its slot and
                            ' tie offsets); the stations after it are calculated from there.
                            If SurveyCount >= 1 Then
                                With CurXSurveys(lngNoCurves)
                                    ' Station 0's local offsets come from the first-station grid
                                    ' position measured against the project origin. All of its
                                    ' coordinates are rounded to two decimals, so 1234.5678
                                    ' becomes 1234.57.
                                    NorthRefXY(False, CurProject.NorthRef, .ReferenceEasting, .ReferenceNorthing, .FirstSurveyEasting, .FirstSurveyNorthing, CurProject.Convergence, 0, 0, xx, yy)
                                    .XSurvey(0).EW = CDbl(Format(xx, "0.00"))
                                    .XSurvey(0).NS = CDbl(Format(yy, "0.00"))
                                    .XSurvey(0).Easting = CDbl(Format(.FirstSurveyEasting, "0.00"))
                                    .XSurvey(0).Northing = CDbl(Format(.FirstSurveyNorthing, "0.00"))
                                    .XSurvey(0).TVD = CDbl(Format(.TieTVD, "0.00"))
                                    ' Given TieTVD 100, RefTVDtosubsea 35 and RefTVDToMSL 5,
                                    ' AbsoluteTVD is 70 and SubSea is 65.
                                    .XSurvey(0).AbsoluteTVD = .TieTVD - (.RefTVDtosubsea - CurProject.RefTVDToMSL)
                                    .XSurvey(0).SubSea = .TieTVD - .RefTVDtosubsea
                                    .XSurvey(0).CourseLength = 0
                                    ' A curve that has only the tie-in station is flagged as
                                    ' modified and is not recalculated.
                                    If SurveyCount = 1 Then .IsModified = True
                                End With
                            End If
                            If SurveyCount > 1 Then
                                ' Only curves with two or more stations are recalculated and added
                                ' to WellList. The well ID is kept for the debug message in the
                                ' handler below.
                                btpcountPW = CInt(CurXSurveys(lngNoCurves).Well_ID)
                                Xsurveycalculation(0, CurXSurveys(lngNoCurves), SurveyCount - 1, False, True) 'From the beginning of the Survey to The "LastRecordID - 1" , "True"- ReCalculate heavy changes, with the resetting of all the parameters for the Survey 
                                WellList = WellList & btpcountPW & ","
                            End If
                        End If
                    End If

                Loop
            End If
            rdr.Close()
            cs.Close()

            If NewWellID = -999 Or blnNewWell Then
                Dim arr(,) As String = Nothing
                ' Fills a 2-D array for the collected job numbers: row 0 holds job numbers and row
                ' 1 holds BHA numbers. Each curve takes the BHA number from the first matching
                ' column.
                GetBHANoForXSurvs(arr, BHaList, False)
                For m = 1 To CurXSurveys.Count
                    For j = 0 To arr.GetUpperBound(1)
                        If CurXSurveys(m).Jobno = arr(0, j) Then
                            CurXSurveys(m).ListBHANo = arr(1, j)
                            Exit For
                        End If
                    Next
                Next

            End If
            If NewWellID = -999 OrElse blnNewWell Then
                ' The per-curve arrays grow with 50 spare slots once the curve count passes their
                ' upper bound. For example, an upper bound of 100 and 101 curves sets MaxNoCurves
                ' to 151.
                If lngNoCurves > StationMesh.GetUpperBound(1) Then
                    MaxNoCurves = lngNoCurves + 50
                    ReDimensionSomeArrays()
                End If
            End If
            If NewWellID = -999 Then
                UpdateContentfrmProgress("Updating data for curves """, 0)
                If WellList.Length > 0 Then
                    Dim blnUpdateSurvey As Boolean = False
                    ' Only the first curve's stored north reference is compared with the
                    ' project's. A difference triggers a rewrite of the survey tables for every
                    ' listed well.
                    If Not CurXSurveys.Item(1).NORTHREFERENCE = CurProject.NorthRef Then blnUpdateSurvey = True

                    ' Removes the trailing comma so the list can go into the SQL IN clause.
                    WellList = WellList.TrimEnd(",")
                    cs.Open()
                    ' Every well that was recalculated is stamped with the project's north
                    ' reference, whether or not it differed.
                    sqlr = "UPDATE Survinfo SET NorthReference = " & CurProject.NorthRef & " WHERE WELL_ID in (" & WellList & ")"
                    cmd = New SqlCommand(sqlr, cs)
                    Dim lngRecordAffected As Integer = cmd.ExecuteNonQuery

                    cs.Close()
                    If blnUpdateSurvey = True Then
                        Dim strListOfCurve() As String
                        strListOfCurve = WellList.Split(",")
                        For i = 0 To strListOfCurve.GetUpperBound(0)
                            UpdateSurveysTable(CLng(strListOfCurve(i)))
                        Next
                    End If
                End If
                ' Targets are rebuilt only on a full load.
                BuildXTargets(ProjectID) 'On the form "frmTargets" it creates a Checkbox for every Target row  
                CreateCheckBoxTargets()

            End If

            timeNow = Now
            ' Scene building runs only after all curve data and stations are in place, because the
            ' well paths are drawn from the recalculated stations.
            CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, NewWellID, blnNewWell, blnReloadXsurv, blnChangeColor, 0, False)
            timeNow = Now
            CreateXSlidings(ProjectID, NewWellID, blnNewWell)
            UpdateContentfrmProgress("Loading casings", 0)
            CreateXCasings(ProjectID, NewWellID, blnNewWell) 'creates Steal Bars AFTER reading the data of the well paths.


            UpdateContentfrmProgress("Loading annotations", 0)
            If NewWellID = -999 Then
                LoadAnnotationsForProject()
            Else
                If blnCreateCurveNode = True Then

                    ' If the selected node is not this well's slot node (tag "SLO`" & its slot), the slot node of
                    ' this well's structure and slot is searched for first.
                    If selectedNode Is Nothing OrElse Not selectedNode.Tag.ToString.StartsWith("SLO`" & If(CurXSurveys.IsContain(CStr(NewWellID)), CurXSurveys(CStr(NewWellID)).SlotID & "`", "")) Then
                        If CurXSurveys.IsContain(CStr(NewWellID)) Then SearchSlotNode(CurXSurveys(CStr(NewWellID)).STRUCTID, CurXSurveys(CStr(NewWellID)).SlotID)
                    End If
                    If Not selectedNode Is Nothing Then
                        Dim SlotNode As Xceed.SmartUI.Controls.TreeView.Node = selectedNode
                        ' A curve without a root plan is placed under the slot node. Otherwise a
                        ' target-line node is created under a root node.
                        If CurXSurveys.IsContain(NewWellID) AndAlso CurXSurveys(CStr(NewWellID)).RootPlanID <= 0 Then
                            CreateCurveNode(SlotNode, CurProject.CurSlotReference, True, NewWellID, blnNewWell)
                        Else
                            Dim RootNode As Xceed.SmartUI.Controls.TreeView.Node = Nothing
                            ' A side-track off the work curve goes under the work curve, as the file's tree puts it.
                            If CurXSurveys.IsContain(NewWellID) AndAlso CurXSurveys(CStr(NewWellID)).RootPlanID = indexWorkCurve Then
                                RootNode = CurXSurveys(CStr(indexWorkCurve)).CheckBoxCurve
                            ElseIf CurXSurveys(CStr(indexProposalCurve)).RootPlanID = 0 Then
                                RootNode = CurXSurveys(CStr(indexProposalCurve)).CheckBoxCurve
                            Else
                                RootNode = CType(CurXSurveys(CStr(indexProposalCurve)).CheckBoxCurve.ParentItem, Xceed.SmartUI.Controls.TreeView.Node)
                            End If
                            CreateTargetLineNode(RootNode, CurProject.CurSlotReference, True, NewWellID, blnNewWell)
                        End If
                    End If
                End If
                ' For refreshed wells, the 3D comment is rebuilt with the new stations.
                If Not blnNewWell Then
                    CreateCurveCommentOn3D(NewWellID)
                End If
            End If
        Catch ex As Exception
            ' Any failure ends the load at that point, leaving the curves processed so far in
            ' CurXSurveys. In debug mode the last recalculated well ID is shown with the error.
            LogException(ex, "", "") 'log the exception
            If DebugMode Then MessageBox.Show("WellID = " & btpcountPW & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in GetInputFromWinsurv3DUsingXSurv()")
        Finally
            ' Closing again covers any exit path that leaves the connection open.
            cs.Close()
        End Try
    End Sub


End Class
