' Loads the wells of a project, or a single well, from SQL Server into the form's CurXSurveys
' collection and then rebuilds the 3D scene pieces that depend on them. One joined query returns a
' row per well. Each row becomes an XSurv whose stations come from a serialized blob or from the
' per-well survey table, and whose camera and display settings come from a backtick-separated
' settings string. After the rows are read, each curve's first station is placed at its tie-in and
' multi-station paths are recalculated. A full load also writes the project north reference back
' and attaches BHA numbers and targets, and every load then builds well paths, slidings, casings
' and annotations in that order.
Imports System
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Ab3d.DXEngine
Imports System.Runtime.InteropServices
Imports Surveys
Imports Xceed.SmartUI.Controls.PropertyGrid


Imports System.Windows.Forms
Imports Ab3d.DXEngine.Wpf
Imports Ab3d.DirectX
Imports Xceed.Editors
Imports Ab3d.Common
Imports Ab3d.Common.EventManager3D
Imports Xceed.Common
Imports Ab3d.Utilities
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Linq
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Timers
Imports Ab3d.ObjFile
Imports Microsoft.VisualBasic.Devices
Imports Microsoft.VisualBasic.PowerPacks
Imports Newtonsoft

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' NewWellID -999 means a full project load that clears CurXSurveys first; any other value
    ''' filters the query to that well. With a specific well, blnNewWell True builds and appends a
    ''' new XSurv, while False refreshes the existing entry's stations and tie-in and destroys its
    ''' annotation meshes. blnReloadXsurv and blnChangeColor are passed on to CreateWellPath, and
    ''' blnCreateCurveNode decides whether a tree node is made. Any exception is logged and shown,
    ''' and the connection is closed in Finally.
    ''' </summary>
    Public Sub GetInputFromWinsurv3D_UsingXSurv_Vu(ProjectID As Integer,
            Optional NewWellID As Integer = -999,
            Optional ByVal blnNewWell As Boolean = True,
            Optional ByVal blnReloadXsurv As Boolean = True,
            Optional ByVal blnChangeColor As Boolean = False,
            Optional ByVal blnCreateCurveNode As Boolean = True)

        ' Set only for curves with more than one station, so the error message shows the last such
        ' well reached before a failure.
        Dim WellId As Integer
        Dim dt As DateTime = Now
        Dim strSurvName As String = ""
        Dim strWellIDs As String = ""
        ' Collects the ids of wells whose stations were reloaded from the survey table, each
        ' followed by a comma.
        Dim strModifiedWells As String = ""
        Dim SQL As String

        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim dr As System.Data.SqlClient.SqlDataReader

        Dim dbconn As SqlConnection
        dbconn = New SqlConnection(ConnectString)

        Dim strLastLookAtAndProjection As String = ""
        ' Starts with a backtick so every job number sits between two backticks, which lets the
        ' duplicate check search for "`name`"; after J1 and J2 it reads "`J1`J2`".
        Dim strJobno As String = "`"
        ' Tool types are later tested as substrings of this comma-separated text, not as exact
        ' list items.
        Dim strSurveyToolList As String = Replace(SurveyToolsList, "`", ", ")
        ' One-based position of the current curve in CurXSurveys, used with the integer indexer
        ' when the stations are placed and calculated.
        Dim indexCurve As Integer = 0

        Dim intSurveycount As Integer

        Try
            ' ProjectID is concatenated into the text. The trailing space lets either the ORDER BY
            ' or the single-well AND clause be appended directly.
            SQL = "SELECT SI.*, SL.Easting as SlotsEasting, SL.Northing as SlotsNorthing, " +
                  "SL.dbl1 as SlotElevation, ST.Elevation as StructElevation, SL.Slot_ID as SlotID, " +
                  "SL.welluid as WellUid, SL.Struct_ID as StructID, ST.Field_ID as FieldID " +
                  " FROM SurvInfo SI, Slots SL, Struct ST, tblProjectItems PR WHERE SI.Slot_ID = SL.Slot_ID " +
                  "AND SL.Struct_ID = ST.Struct_ID AND ST.Struct_ID = PR.StructID " +
                  "AND PR.ProjectID = " & ProjectID & " "

            ' Ordering by Well_ID makes indexCurve follow well id order in a full load; the global
            ' id list is reset so it only holds this project's wells.
            If NewWellID = -999 Then
                CurXSurveys.Clear()
                SQL = SQL & "ORDER BY Well_ID"
                GeneralModule.strWellIDs = ""

                ' The projection string passed through ModifyString here becomes the projection
                ' for every well in this load that has no Settings value.
                If blnReadingWinSERVEFile Then
                    strLastLookAtAndProjection = constProjectionString
                    ModifyString(strLastLookAtAndProjection, "@", 4, BittoSen)
                End If

            Else
                ' Only one row is expected here, so no ordering is added.
                SQL = SQL & "AND SI.Well_ID = " & NewWellID
            End If

            dbconn.Open()
            cmd = New System.Data.SqlClient.SqlCommand(SQL, dbconn)
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                Do While dr.Read()
                    Dim blnGetSurveys As Boolean = True
                    ' In a full load each row takes the next position. A new well takes Count + 1,
                    ' which is the position the Add further down gives it. A refreshed well takes
                    ' its stored IndexCurve later instead.
                    If NewWellID = -999 Then
                        indexCurve = indexCurve + 1
                    Else
                        If blnNewWell Then
                            indexCurve = CurXSurveys.Count + 1
                        End If
                    End If
                    Dim blnDeserialized As Boolean = False

                    ' Builds a fresh XSurv for a full load or a new well; otherwise the existing
                    ' entry is refreshed in the Else branch.
                    If (NewWellID = -999 Or blnNewWell = True) Then
                        Dim xx As XSurv = New XSurv
                        xx.UnitType = New SurvCurvParms
                        Dim survType As String = dr("SurveyType")
                        xx.SurveyType = survType
                        Dim survtype1 As String = survType.ToLower

                        ' Matching is on the lower-cased text, so "Survey" gives 1, "PROPOSAL"
                        ' gives 2 and any other type gives 0.
                        Select Case survtype1
                            Case "survey"
                                xx.IndexCurveType = 1
                            Case "proposal"
                                xx.IndexCurveType = 2
                            Case Else
                                xx.IndexCurveType = 0
                        End Select

                        ' A missing path name becomes, for example, "Curve 3 Proposal" for the
                        ' third row of type Proposal.
                        xx.Curvename = IIf(IsDBNull(dr("Wellpath_NAME")) = True,
                                           "Curve " & indexCurve & " " & survType,
                                           dr("Wellpath_NAME"))
                        xx.LineType = IIf(IsDBNull(dr("LineType")) = True, 0, dr("LineType"))
                        xx.LineColor = dr("AutoCadColor")

                        xx.Well_ID = dr("Well_ID")
                        ' SurveyID equals Well_ID and is the key used for the collection Add and
                        ' for every CStr(NewWellID) lookup.
                        xx.SurveyID = dr.Item("Well_ID")

                        If (intViewer = TypeUsage.Field) = True Or intViewer <> TypeUsage.Field Then
                            ' Stations come from the serialized Surveys blob when present,
                            ' otherwise from the survey table. Whichever source is used, an empty
                            ' result gets one all-zero station with the default tool, so the
                            ' tie-in step always has an item 0.
                            If Not IsDBNull(dr("Surveys")) Then
                                blnDeserialized = DeserializeObject(dr("Surveys"), xx.XSurvey)
                                If blnDeserialized = False Then
                                    GetDataTableForXSurv(dr("Well_ID"), xx.XSurvey)
                                    If xx.XSurvey.Count = 0 Then
                                        xx.AddRow(0, 0, 0, 0, DefaultSurveyTool, "", "")
                                    End If
                                Else
                                    ' A deserialized survey is rejected if any station lacks a
                                    ' tool type, or if the first or last type is not in the tool
                                    ' list. A rejected survey has every station's type reset to
                                    ' the default; for example, types MWD, "", MWD all become
                                    ' DefaultSurveyTool.
                                    Dim strDefault As String = DefaultSurveyTool
                                    Dim blnBadSurvey As Boolean = False
                                    If xx.XSurvey IsNot Nothing AndAlso xx.XSurvey.Count > 0 Then
                                        For indx As Integer = 0 To xx.XSurvey.Count - 1
                                            If xx.XSurvey(indx).Type Is Nothing OrElse xx.XSurvey(indx).Type = "" Then
                                                blnBadSurvey = True
                                                Exit For
                                            End If
                                        Next
                                        If blnBadSurvey = False Then
                                            If strSurveyToolList.Contains(xx.XSurvey(0).Type) = False Then
                                                blnBadSurvey = True
                                            End If
                                            If strSurveyToolList.Contains(xx.XSurvey(xx.XSurvey.Count - 1).Type) = False Then
                                                blnBadSurvey = True
                                            End If
                                        End If
                                        If blnBadSurvey = True Then
                                            For ind As Integer = 0 To xx.XSurvey.Count - 1
                                                xx.XSurvey(ind).Type = strDefault
                                            Next
                                        End If
                                    Else
                                        xx.AddRow(0, 0, 0, 0, DefaultSurveyTool, "", "")
                                    End If
                                End If
                            Else
                                GetDataTableForXSurv(dr.Item("Well_ID"), xx.XSurvey)
                                If xx.XSurvey.Count = 0 Then
                                    xx.AddRow(0, 0, 0, 0, DefaultSurveyTool, "", "")
                                End If
                            End If
                            ' Kept in its own Try so that a failure only logs and the rest of the
                            ' well still loads. With three stored entries and Field3 = 1, the
                            ' active MultiNudge is the second entry. An index outside the list
                            ' throws into this handler before MultiNudge is assigned.
                            Try
                                Dim intMNCount As Integer = 0
                                If Not IsDBNull(dr("MultiNudge")) Then
                                    DeserializeObject(dr("MultiNudge"), xx.ListofMultiNudge)
                                    intMNCount = xx.ListofMultiNudge.Count
                                Else
                                    xx.ListofMultiNudge = Nothing
                                End If
                                If Not IsDBNull(dr("Field3")) Then
                                    xx.LastMultiNudgeIndex = dr("Field3")
                                Else
                                    xx.LastMultiNudgeIndex = 0
                                End If
                                If intMNCount > 0 Then
                                    xx.MultiNudge = xx.ListofMultiNudge.Item(xx.LastMultiNudgeIndex)
                                Else
                                    xx.MultiNudge = Nothing
                                End If
                            Catch ex As Exception
                                LogException(ex, "", "")
                            End Try

                            ' Field1 is kept verbatim as NotUseSurveys, or as an empty string when
                            ' null.
                            If Not IsDBNull(dr("Field1")) Then
                                xx.NotUseSurveys = dr("Field1")
                            Else
                                xx.NotUseSurveys = ""
                            End If

                        Else
                            ' Takes Field1 as compressed survey text unless it is empty or holds
                            ' an XML DataTable starting with "<DocumentElement>"; in those cases
                            ' the stations are read from the table instead.
                            If (Not IsDBNull(dr.Item("Field1"))) AndAlso (Not dr.Item("Field1") = "") AndAlso
                                    Not dr.Item("Field1").ToString.StartsWith("<DocumentElement>") Then

                                Dim strSurveys As String = dr.Item("Field1")
                                Dim intFlag As Integer = 0
                                'When the compressed surveys is received, it deompress to the surveys, if "" is return, then deompress again.
                                'Max 3 times
                                Dim strSurvey As String = DeCompressData(strSurveys, False)
                                ' The loop exits once intFlag passes 3, so DeCompressData runs at
                                ' most five times, four of them as retries after GC.Collect.
                                Do While strSurvey = ""
                                    intFlag = intFlag + 1
                                    GC.Collect()
                                    strSurvey = DeCompressData(strSurveys, False)
                                    If intFlag > 3 Then
                                        Exit Do
                                    End If
                                Loop

                                strSurvey = ""
                                If strSurvey <> "" Then
                                    Dim stringReader As TextReader = New StringReader(strSurvey)
                                    blnGetSurveys = False
                                    ' A final station that has inclination and azimuth but zero
                                    ' NS, EW and TVD is taken as never calculated. The stations
                                    ' are then reloaded from the table and the well is recorded as
                                    ' modified.
                                    If Not xx.XSurvey.Count < 2 Then
                                        Dim lastSurvey As Surveys.Survey = xx.XSurvey(xx.XSurvey.Count - 1)
                                        If (lastSurvey.Inc > 0 And lastSurvey.Azm > 0) AndAlso
                                                (lastSurvey.NS = 0 And lastSurvey.EW = 0 And lastSurvey.TVD = 0) Then
                                            blnGetSurveys = True
                                            GetDataTableForXSurv(dr.Item("Well_ID"), xx.XSurvey)
                                            strModifiedWells = strModifiedWells & dr.Item("Well_ID") & ","
                                        End If
                                        lastSurvey = Nothing
                                    End If
                                Else
                                    ' Stations are reloaded from the table and the well is listed
                                    ' as modified.
                                    GetDataTableForXSurv(dr.Item("Well_ID"), xx.XSurvey)
                                    strModifiedWells = strModifiedWells & dr.Item("Well_ID") & ","
                                End If

                            Else
                                GetDataTableForXSurv(dr.Item("Well_ID"), xx.XSurvey)
                                strModifiedWells = strModifiedWells & dr.Item("Well_ID") & ","
                            End If
                        End If

                        ' If project Turn_on_Structures finds the well's structID, then turn on, otherwise, turn off the well
                        If CurProject.TurnOnStructures <> "~" Then
                            ' "~" means no structure filter. The id is wrapped in commas, so
                            ' StructID 1 does not match ",12,", and the stored list must start and
                            ' end with a comma to match its first and last ids.
                            If CurProject.TurnOnStructures.Contains("," & dr("StructID") & ",") = True Then
                                xx.plotflag = IIf(IsDBNull(dr("DisplayFlags")) = True, 0, dr("DisplayFlags"))
                            Else
                                xx.plotflag = False
                            End If
                        Else
                            ' Without a structure filter, the stored display flags decide
                            ' visibility, with 0 when null.
                            xx.plotflag = IIf(IsDBNull(dr("DisplayFlags")) = True, 0, dr("DisplayFlags"))
                        End If

                        xx.Labelflag = IIf(IsDBNull(dr("Label_Flags")) = True, 0, dr("Label_Flags"))
                        xx.Units = dr("Feet/Meters")
                        xx.CalculationType = IIf(IsDBNull(dr("Method_of_Calculation")) = True, 0, dr("Method_of_Calculation"))
                        xx.LINEWIDTH = 0
                        ' A null VSP becomes 0.0000001 rather than 0.
                        xx.VSP = IIf(IsDBNull(dr("VSP")) = True, 0.0000001, dr("VSP"))

                        xx.DIP = IIf(IsDBNull(dr("MDip")) = True, 0, dr("MDip"))
                        xx.Line_direction = 0
                        xx.RKBTVD = 0
                        xx.Ellipsemodel = 0
                        xx.Ellipse_Flag = IIf(IsDBNull(dr("Ellipse_Flag")) = True, 0, dr("Ellipse_Flag"))

                        ' With ELEVATION 25, SlotElevation 5 and project RefTVDToMSL 10, Subsea is
                        ' 20, Rkb is 25 and RefTVDtosubsea is 30. These feed the tie-in station's
                        ' depths: a TieTVD of 100 gives AbsoluteTVD 100 - (30 - 10) = 80 and
                        ' SubSea 70.
                        Dim elev As Double = IIf(IsDBNull(dr("ELEVATION")) = True, 0, dr("ELEVATION"))
                        Dim slotElev As Double = IIf(IsDBNull(dr("SlotElevation")) = True, 0, dr("SlotElevation"))
                        xx.Subsea = elev + slotElev - CurProject.RefTVDToMSL
                        xx.Rkb = elev
                        xx.RefTVDtosubsea = elev + slotElev

                        xx.VsRef = 0

                        xx.FIELDID = dr("FieldID")
                        xx.STRUCTID = dr("StructID")
                        xx.SlotID = dr("SlotID")
                        xx.Project_ID = ProjectID

                        xx.WellTargets = New TARGWELLS
                        xx.BittoSen = 0

                        xx.LabelFrequency = IIf(IsDBNull(dr("Label_Frequency")) = True, 0, dr("Label_Frequency"))
                        ' A null JobNO becomes a single space, so such wells share the job number
                        ' " " when BHA numbers are matched.
                        strSurvName = IIf(IsDBNull(dr("JobNO")) = True, " ", dr("JobNO"))

                        xx.Jobno = strSurvName
                        xx.CASING_FLAG = IIf(IsDBNull(dr("Casing_Flag")) = True, 0, dr("Casing_Flag"))
                        xx.FNLFSL = IIf(IsDBNull(dr("FNLFSL")) = True, 0, dr("FNLFSL"))
                        xx.FELFWL = IIf(IsDBNull(dr("FELFWL")) = True, 0, dr("FELFWL"))
                        xx.NORTHREFERENCE = IIf(IsDBNull(dr("NorthReference")) = True, 0, dr("NorthReference"))
                        xx.IndexCurve = indexCurve

                        ' The stored tie-in offsets are converted twice.
                        ' GetLocalTieInFromTrueNorth gives the local TieEW and TieNS. NorthRefXY
                        ' with the negated convergence gives grid offsets, which are added to the
                        ' slot coordinates for the first station's easting and northing.
                        Dim tiens As Double = IIf(IsDBNull(dr.Item("Tie_in_NS")) = True, 0, dr.Item("Tie_in_NS"))
                        Dim tieew As Double = IIf(IsDBNull(dr.Item("Tie_in_EW")) = True, 0, dr.Item("Tie_in_EW"))

                        Dim ew As Double
                        Dim ns As Double
                        GetLocalTieInFromTrueNorth(CurProject.NorthRef, 0, 0, tieew, tiens, CurProject.Convergence, 0, 0, ew, ns)

                        xx.TieEW = ew
                        xx.TieNS = ns
                        xx.TieTVD = IIf(IsDBNull(dr.Item("Tie_in_TVD")) = True, 0, dr.Item("Tie_in_TVD"))

                        Dim ew1 As Double
                        Dim ns1 As Double
                        NorthRefXY(True, -1, 0, 0, tieew, tiens, -CurProject.Convergence, 0, 0, ew1, ns1)
                        xx.FirstSurveyEasting = ew1 + dr.Item("SlotsEasting")
                        xx.FirstSurveyNorthing = ns1 + dr.Item("SlotsNorthing")

                        xx.Easting = dr.Item("SlotsEasting")
                        xx.Northing = dr.Item("SlotsNorthing")

                        xx.ReferenceEasting = CurProject.OriginEasting
                        xx.ReferenceNorthing = CurProject.OriginNorthing
                        ' A null MagDate becomes the current time.
                        xx.MagDate = IIf(IsDBNull(dr.Item("MagDate")) = True, Now, dr.Item("MagDate"))
                        xx.Latitude = IIf(IsDBNull(dr.Item("Lat")) = True, 0, dr.Item("Lat"))
                        xx.Magnetic_Declination = IIf(IsDBNull(dr.Item("Magnetic_Declination")) = True, 0, dr.Item("Magnetic_Declination"))
                        xx.BField = IIf(IsDBNull(dr.Item("BField")) = True, 0, dr.Item("BField"))
                        xx.MDip = IIf(IsDBNull(dr.Item("MDip")) = True, 0, dr.Item("MDip"))

                        ' Settings is split on backticks: 0 curve parameters, 1 look-at
                        ' projection, 2 projection string, and optional 3 current flag, 4 lith
                        ' direction and 5 marks. Fewer than three parts makes the index access
                        ' throw into the outer handler.
                        Dim settings As String = IIf(IsDBNull(dr.Item("Settings")) = True, "", dr.Item("Settings"))
                        Dim strCurveParms As String = ""
                        Dim strUserLOokAtAndProjection As String = ""
                        Dim strProjectionString As String = ""
                        Dim strMarks As String = ""
                        Dim fCurrent As Boolean = False
                        Dim douLithDirection As Double = -999.99

                        If settings = "" Then
                            ' Defaults give LookAtMD 0, LookAtStation 0, CamRadius 20, CamAngle
                            ' 0.8, CamVerAngle -1.1, ShowSight 1, FreeRotAnnotations 1 and
                            ' TurnOnComments 1. The leading index field is never read back.
                            strCurveParms = xx.IndexCurve & "|0|0|20|0.8|-1.1|1|1|1"
                            strUserLOokAtAndProjection = constLookAtProjection
                            If blnReadingWinSERVEFile Then
                                strProjectionString = strLastLookAtAndProjection
                            Else
                                strProjectionString = constProjectionString
                            End If

                            strMarks = "10|10|10|10"

                        Else
                            Dim strArray() As String = settings.Split("`")
                            strCurveParms = strArray(0)
                            strUserLOokAtAndProjection = strArray(1)
                            strProjectionString = strArray(2)
                            ' Missing trailing parts default to not current, lith direction 0 and
                            ' marks "10|10|10|10". The -999.99 lith direction only survives when
                            ' there is no Settings value at all.
                            If strArray.GetUpperBound(0) > 2 Then
                                fCurrent = strArray(3)
                            Else
                                fCurrent = False
                            End If
                            If strArray.GetUpperBound(0) > 3 Then
                                douLithDirection = strArray(4)
                            Else
                                douLithDirection = 0
                            End If

                            If strArray.GetUpperBound(0) > 4 Then
                                strMarks = strArray(5)
                            Else
                                strMarks = "10|10|10|10"
                            End If

                        End If

                        ' Marks must hold at least four pipe-separated values, in the order X VSP,
                        ' Y VSP, X top view, Y top view.
                        Dim strG As String() = strMarks.Split("|")
                        xx.XVSPMarks = strG(0)
                        xx.YVSPMarks = strG(1)
                        xx.XTopViewMarks = strG(2)
                        xx.YTopViewMarks = strG(3)

                        ' Strings are converted implicitly to the property types, so a non-numeric
                        ' field throws into the outer handler.
                        Dim strSetting() As String = strCurveParms.Split("|")
                        xx.DatabaseType = 2
                        xx.GroupID = ProjectID
                        xx.LookAtMD = strSetting(1)
                        xx.LookAtStation = strSetting(2)
                        xx.CamRadius = strSetting(3)
                        xx.CamAngle = strSetting(4)
                        xx.CamVerAngle = strSetting(5)
                        xx.ShowSight = strSetting(6)
                        ' Fields 7 and 8 are optional. Blank values default to 1 and 0, and an
                        ' absent field leaves the property at its XSurv default.
                        If strSetting.GetUpperBound(0) > 6 Then
                            xx.FreeRotAnnotations = IIf(strSetting(7) Is Nothing Or strSetting(7) = "", 1, strSetting(7))
                        End If
                        If strSetting.GetUpperBound(0) > 7 Then
                            xx.TurnOnComments = IIf(strSetting(8) Is Nothing Or strSetting(8) = "", 0, strSetting(8))
                        End If

                        xx.LookAtProjection = strUserLOokAtAndProjection
                        xx.ProjectionString = strProjectionString
                        xx.IsCurrent = fCurrent
                        xx.LithDirection = douLithDirection

                        xx.ParentWellID = IIf(IsDBNull(dr.Item("parent_well_id")) = True, 0, dr.Item("parent_well_id"))

                        xx.TA = IIf(IsDBNull(dr.Item("TargetList")) = True, "", dr.Item("TargetList"))

                        'XML well data
                        If (intViewer = TypeUsage.Field) <> True Then
                            xx.WellUid = IIf(IsDBNull(dr.Item("Welluid")) = True, "", dr.Item("Welluid"))
                            xx.WellboreUid = IIf(IsDBNull(dr.Item("text1")) = True, "", dr.Item("text1"))
                            xx.WellboreName = IIf(IsDBNull(dr.Item("text2")) = True, "", dr.Item("text2"))
                            xx.TrajUid = IIf(IsDBNull(dr.Item("trajectoryuid")) = True, "", dr.Item("trajectoryuid"))
                            xx.TrajName = IIf(IsDBNull(dr.Item("extradata_compass")) = True, "", dr.Item("extradata_compass"))
                            xx.dTimLastChange = IIf(IsDBNull(dr.Item("field2")) = True, "", dr.Item("field2"))
                        End If

                        If Not IsDBNull(dr("int1")) Then
                            xx.ToolGroup = dr("int1")
                        Else
                            xx.ToolGroup = 0
                        End If

                        ' Called only after ToolGroup and the stations have been assigned.
                        xx.CheckIncOnlyTool()

                        If Not IsDBNull(dr("int2")) Then
                            xx.RootPlanID = dr("int2")
                        Else
                            xx.RootPlanID = 0
                        End If

                        ' Keyed by SurveyID; an existing entry with the same key is kept and not
                        ' replaced.
                        If CurXSurveys.IsContain(xx.SurveyID) = False Then
                            CurXSurveys.Add(xx, xx.SurveyID)
                        End If

                        ' Adds a separator if the list lacks one, then appends the id with a
                        ' trailing comma, so wells 5 and 7 give "5,7,".
                        If GeneralModule.strWellIDs.Length > 1 AndAlso GeneralModule.strWellIDs.EndsWith(",") = False Then GeneralModule.strWellIDs = GeneralModule.strWellIDs & ","
                        GeneralModule.strWellIDs = GeneralModule.strWellIDs & dr.Item("Well_ID") & ","

                        ' Each distinct job number is added once; this list is what
                        ' GetBHANoForXSurvs receives.
                        If strJobno.Contains("`" & strSurvName & "`") = False Then
                            strJobno = strJobno & strSurvName & "`"
                        End If

                    Else
                        ' Refreshing an existing well starts by destroying its 3D annotations.
                        ' Each station with a non-negative annotation index has its text meshes
                        ' and mark destroyed and the slots cleared, so the well can be rebuilt
                        ' without leftover objects.
                        intSurveycount = CurXSurveys(CStr(NewWellID)).XSurvey.Count - 1
                        For i1 As Integer = 0 To intSurveycount
                            Dim ianno As Integer = 0
                            If IsDBNull(CurXSurveys(CStr(NewWellID)).XSurvey(i1).IndexOfAnno) = True Then
                                ianno = 0
                            Else
                                ianno = CInt(CurXSurveys(CStr(NewWellID)).XSurvey(i1).IndexOfAnno)
                            End If

                            If ianno >= 0 Then
                                If AnnotationText(ianno) IsNot Nothing Then
                                    ' The tag holds pipe-separated mesh names, and the loop stops
                                    ' before the last element: "a|b|" splits into a, b and "", and
                                    ' destroys a and b.
                                    Dim strArray() As String = AnnotationText(ianno).Tag.Split("|")
                                    If Not strArray.GetUpperBound(0) < 1 Then
                                        For indx As Integer = 0 To strArray.GetUpperBound(0) - 1
                                            Dim objMesh As TrueVision3D.TVMesh
                                            objMesh = TrueVision3D_Stuffs.TVGlobalsForForm3D.GetMesh(strArray(indx))
                                            If objMesh IsNot Nothing Then
                                                objMesh.Destroy()
                                                objMesh = Nothing
                                            End If
                                        Next
                                    End If
                                    AnnotationText(ianno) = Nothing
                                End If
                                If AnnotationMark(ianno) IsNot Nothing Then
                                    AnnotationMark(ianno).Destroy()
                                    AnnotationMark(ianno) = Nothing
                                End If
                            End If
                        Next

                        ' Stations are reloaded only when requested; the tie-in values are always
                        ' recomputed from the current row.
                        If blnReloadXsurv = True Then GetDataTableForXSurv(NewWellID, CurXSurveys(CStr(NewWellID)).XSurvey)
                        With CurXSurveys(CStr(NewWellID))
                            Dim tiens As Double = IIf(IsDBNull(dr.Item("Tie_in_NS")) = True, 0, dr.Item("Tie_in_NS"))
                            Dim tieew As Double = IIf(IsDBNull(dr.Item("Tie_in_EW")) = True, 0, dr.Item("Tie_in_EW"))
                            Dim ew As Double
                            Dim ns As Double
                            GetLocalTieInFromTrueNorth(CurProject.NorthRef, 0, 0, tieew, tiens, CurProject.Convergence, 0, 0, ns, ew)

                            .TieEW = ns
                            .TieNS = ew
                            .TieTVD = IIf(IsDBNull(dr.Item("Tie_in_TVD")) = True, 0, dr.Item("Tie_in_TVD"))
                            Dim ew1 As Double
                            Dim ns1 As Double
                            NorthRefXY(True, -1, 0, 0, tieew, tiens, -CurProject.Convergence, 0, 0, ew1, ns1)
                            .FirstSurveyEasting = ew1 + dr.Item("SlotsEasting")
                            .FirstSurveyNorthing = ns1 + dr.Item("SlotsNorthing")


                        End With

                        ' The stored position lets the refreshed well use the same integer-indexed
                        ' placement and calculation as a new one.
                        indexCurve = CurXSurveys(CStr(NewWellID)).IndexCurve
                    End If

                    If CurXSurveys(indexCurve).XSurvey IsNot Nothing Then
                        Dim sc As Integer = CurXSurveys(indexCurve).XSurvey.Count
                        ' The tie-in station takes its place from the curve's tie-in (its slot and tie
                        ' offsets); the stations after it are calculated from there.
                        If sc >= 1 Then
                            With CurXSurveys(indexCurve)

                                Dim ns As Double
                                Dim ew As Double
                                NorthRefXY(False, CurProject.NorthRef, .ReferenceEasting, .ReferenceNorthing,
                                           .FirstSurveyEasting, .FirstSurveyNorthing, CurProject.Convergence, 0, 0, ew, ns)
                                ' Values are formatted to two decimals before assignment, so the
                                ' stored tie-in coordinates are rounded to hundredths. A curve
                                ' with a single station is not recalculated below, so it is marked
                                ' modified here to be saved.
                                .XSurvey.Item(0).EW = Format(ew, "0.00")
                                .XSurvey.Item(0).NS = Format(ns, "0.00")
                                .XSurvey.Item(0).Easting = Format(.FirstSurveyEasting, "0.00")
                                .XSurvey.Item(0).Northing = Format(.FirstSurveyNorthing, "0.00")
                                .XSurvey.Item(0).TVD = Format(.TieTVD, "0.00")
                                .XSurvey.Item(0).AbsoluteTVD = .TieTVD - (.RefTVDtosubsea - CurProject.RefTVDToMSL)
                                .XSurvey.Item(0).SubSea = .TieTVD - .RefTVDtosubsea
                                .XSurvey.Item(0).CourseLength = 0
                                If sc = 1 Then .IsModified = True
                            End With
                        End If
                        ' With two or more stations the whole path is recalculated on the project's
                        ' north reference, which the update after the loop writes for these wells. It is
                        ' captured beforehand so that a change during calculation marks the curve for saving.
                        If sc > 1 Then
                            ' This local list, unlike GeneralModule.strWellIDs, holds only wells
                            ' with more than one station and drives the north-reference update.
                            WellId = CurXSurveys(indexCurve).Well_ID
                            strWellIDs &= WellId & ","

                            CurXSurveys(indexCurve).NORTHREFERENCE = CurProject.NorthRef
                            Dim blnAzm As Boolean = CurXSurveys(indexCurve).NORTHREFERENCE
                            ' Calculates from station 0 to the last station and then refreshes the
                            ' curve's table data from the result.
                            Xsurveycalculation(0, CurXSurveys(indexCurve), sc - 1, False, True)
                            CurXSurveys(indexCurve).GetDataFortbldata()
                            If CurXSurveys(indexCurve).NORTHREFERENCE <> blnAzm Then
                                CurXSurveys(indexCurve).IsModified = True
                            End If

                        End If

                    End If


                Loop
            End If
            ' Closed here because the same connection object is reopened for the update that
            ' follows.
            dr.Close()
            dbconn.Close()

            If NewWellID = -999 OrElse blnNewWell Then
                ' The 3D arrays are sized by MaxNoCurves. When, for example, StationMesh's upper
                ' bound is 100 and indexCurve reaches 101, MaxNoCurves becomes 151, leaving room
                ' for 50 more.
                If indexCurve > StationMesh.GetUpperBound(1) Then
                    MaxNoCurves = indexCurve + 50
                    ReDimensionSomeArrays()
                End If
            End If

            If NewWellID = -999 Or blnNewWell = True Then

                ' GetBHANoForXSurvs fills a two-row table: row 0 holds job numbers and row 1 the
                ' matching BHA numbers. Every curve in the collection, not only the new one, takes
                ' the BHA number of the first matching job, and a curve with no match keeps its
                ' current ListBHANo.
                Dim arrString As String(,) = Nothing
                'Saving BHA Numbers to XSURV object
                GetBHANoForXSurvs(arrString, strJobno, False)
                Dim indx2 As Integer = 0
                Dim indx1 As Integer = 0
                Dim intTotalCurves As Integer = CurXSurveys.Count
                For modifiedXSurveynumber As Integer = 1 To intTotalCurves
                    indx1 = arrString.GetUpperBound(1)
                    For indx2 = 0 To indx1
                        If CurXSurveys(modifiedXSurveynumber).Jobno = arrString(0, indx2) Then
                            CurXSurveys(modifiedXSurveynumber).ListBHANo = arrString(1, indx2)
                            Exit For
                        End If
                    Next
                Next
            End If

            If NewWellID = -999 Then

                UpdateContentfrmProgress("Updating data for curves """, 0)
                If strWellIDs.Length > 0 Then

                    Dim blnModifiedNorthReference As Boolean = False
                    ' Only the first curve in the collection is compared with the project's north
                    ' reference.
                    If CurXSurveys(1).NORTHREFERENCE <> CurProject.NorthRef Then
                        blnModifiedNorthReference = True
                    End If

                    ' Drops the trailing comma so the IN list is well formed: "3,8," becomes
                    ' "3,8".
                    strWellIDs = strWellIDs.TrimEnd(",")
                    dt = Now
                    dbconn.Open()
                    SQL = "UPDATE Survinfo SET NorthReference = " & CurProject.NorthRef & " WHERE WELL_ID in (" & strWellIDs & ")"
                    cmd = New System.Data.SqlClient.SqlCommand(SQL, dbconn)
                    Dim i4 As Integer = cmd.ExecuteNonQuery()
                    dbconn.Close()

                    ' UpdateSurveysTable is called once for each well that was recalculated.
                    If blnModifiedNorthReference = True Then

                        Dim strArray() As String = strWellIDs.Split(",")
                        For ind As Integer = 0 To strArray.GetUpperBound(0)
                            UpdateSurveysTable(strArray(ind))
                        Next

                    End If

                End If

                ' Targets are built only after all curves exist, and the target checkboxes are
                ' created from them.
                BuildXTargets(ProjectID)
                CreateCheckBoxTargets()
            End If


            dt = Now

            ' Built after every curve and its stations are in place. The same well and reload
            ' flags are passed on so that only the affected path is rebuilt.
            CreateWellPath("waterfall_color.bmp", 0.0#, 0.0#, 0.0#, True, NewWellID, blnNewWell, blnReloadXsurv, blnChangeColor, 0, False)
            dt = Now

            dt = Now

            ' Slidings and casings follow the well path and take the same project, well and
            ' new-well arguments.
            CreateXSlidings(ProjectID, NewWellID, blnNewWell)

            UpdateContentfrmProgress("Loading casings", 0)
            CreateXCasings(ProjectID, NewWellID, blnNewWell)

            UpdateContentfrmProgress("Loading annotations", 0)

            ' A full load reloads all project annotations. A single well instead gets its tree
            ' node and, when refreshed, its 3D comments.
            If NewWellID = -999 Then
                LoadAnnotationsForProject()
            Else

                If blnCreateCurveNode Then
                    ' When the selected node is not a slot node (tag prefix "SLO"), SearchSlotNode
                    ' is called with the well's structure and slot ids before CreateCurveNode uses
                    ' selectedNode.
                    If selectedNode Is Nothing OrElse selectedNode.Tag.ToString.StartsWith("SLO") = False Then
                        SearchSlotNode(CurXSurveys(CStr(NewWellID)).STRUCTID, CurXSurveys(CStr(NewWellID)).SlotID)
                    End If

                    CreateCurveNode(selectedNode, CurProject.CurSlotReference, True, NewWellID, blnNewWell)
                End If

                ' Only a refreshed well needs this, since its annotations were destroyed at the
                ' start of the refresh.
                If Not blnNewWell Then
                    CreateCurveCommentOn3D(NewWellID)
                End If

            End If

        Catch ex As Exception
            LogException(ex, "", "")
            ' WellId is 0 here unless a multi-station curve was reached before the failure.
            MessageBox.Show("WellID = " & WellId & vbCrLf &
                            ex.Message & vbCrLf &
                            ex.StackTrace, "Error in GetInputFromWinsurv3DUsingXSurv()")

        Finally
            ' Runs on both success and failure, so the connection is closed even after an
            ' exception.
            CloseSQL_Connection(dbconn)
        End Try

    End Sub
End Class
