' Holds the viewer's shared state as module-level fields: data ranges, log arrays, timers,
' threads, connection flags, RTF message templates and WITSML settings. It also has a few helpers
' that read or reset that state. The helpers map target shapes to and from WITSML target scopes
' and pull coordinates and a map projection from a WITSML well. Others write those values into the
' first project row and save it, map TimeLogData's fields by name and index, fill TS's fields
' through reflection, compute the local UTC offset, and clear the chat buffers and both message
' boxes. Every field is module-wide, so code here and elsewhere shares the same values, and many
' initial values act as "not yet set" markers.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Enum
Imports System.Math
Imports System.Timers
Imports System.IO
Imports System.Xml
Imports System.Globalization
Imports System.Threading
Imports SurConReader
Imports GemBox.Spreadsheet

Partial Module LT_Viewer
    Public GaugeImage As System.Drawing.Image
    Public SQLHits As SqlHitCounter
    Public RTDataRange As DataRange
    Public RTDataScope As DataScope
    Public RTStartDepth As Single
    Public RTEndDepth As Single
    Public RTStartTime, RTEndTime As DateTime
    Public OffsetHours As Integer '08282019
    Public SumDailyFile As LT_LASFile
    Public clsSumDaily As LT_SumDaily
    Public RTDailyItem As System.ComponentModel.BindingList(Of LT_SumDaily_Item)
    Public BigLogo, SlimLogo As Image
    Public TestThread As System.Threading.Thread
    Public OPCServerThread As System.Threading.Thread
    Public AddCommentTime As DateTime
    Public RTTimer As DateTime
    Public strMaxMSTime As DateTime
    Public TimeLogDictbyname As Dictionary(Of String, Integer)
    Public TimelogDictbyndx As Dictionary(Of Integer, String)
    Public startTimeLog As DateTime
    Public strTimeLog As String
    Public strTrajLog As String
    Public strMessages As String
    Public AnchorTime As DateTime  'To match with the curret time log. The time to start query to sql to get messages
    Public maxTimeLog, minTimeLog As DateTime
    Public arrTimeData, arrDepthData, arrTimeLog, arrPreTimeLog As String()

    Public arrTimeLog2 As String()

    Public arrDepthLog, arrDepthNull, arrDepthUnit As String()
    Public arrDepthIndex As Integer()
    Public arrSurfDepthLog, arrSurfDepthNull, arrSurfDepthUnit As String()
    Public arrSurfDepthIndex As Integer()
    Public LengthUnit As WITSML_1_3_1_1.lengthUom
    Public SecondSplitDist, ThirdSplitDist, FourthSplitDist, FifthSplitDist As Double
    Public CurrentServer As WITSML.ServerClass
    Public WellListTable As DataTable
    Public tableLogTemplates As DataTable
    Public tblAllLogCurveInfos As DataTable
    Public arrTimeValues() As String
    Public arrTime2Values() As String
    Public arrDepthValues() As String
    Public arrSurfDepthValues() As String
    Public tblWellbore, tblTrajectory As DataTable
    Public LogListTable As DataTable
    Public TimerOPCServerThread As System.Timers.Timer
    Public Timer1Thread As System.Timers.Timer
    Public TimerWS2 As System.Timers.Timer
    Public ThreadMessages As Thread
    Public Timer_Chat As System.Timers.Timer
    Public Timer_Remarks As System.Timers.Timer
    Public Timer_RotateBit As System.Timers.Timer
    Public Timer_TimeLog24hours As System.Timers.Timer
    Public Timer_TimeLogCsvAllDays As System.Timers.Timer
    Public Timer_GetActiveDD As System.Timers.Timer
    Public Traj_MDIssued() As Double
    Public MOVINGFLAG As DRILLINGDIRECTION
    Private WitsActivities As WITS0Activities
    Private DictofLimits As Dictionary(Of String, DataLimits)
    Public arrChannels() As String 'containing cleaned channel name. Used for processing list of channels
    Private ThreadGetDrillingDays As Thread
    Public AvgVect As DxVBLibA.D3DVECTOR
    Public DMD As Double

    ''' <summary>
    ''' When False, GetOverTime returns at once, so timing calls cost nothing unless this is
    ''' switched on.
    ''' </summary>
    Public ShowOverTime As Boolean = False
    ''' <summary>
    ''' Start of the current timing interval; GetOverTime measures from here and then moves it
    ''' forward to the moment of the call.
    ''' </summary>
    Public OverTime As DateTime = Now
    Public RunSimulator As Boolean = False
    Public UsingComputerTime As Boolean = False
    Public HaveCompressDepthLog As Boolean = False
    Public DeltaHours As Double = 0
    Public DeltaHours2 As Double = 0
    Public FolderKPIData_HawkEyeRT As String = "\KPIData_For_HawkEyeRT\"
    Public ReadyForTFPointer As Boolean = False
    Public LogSize As Integer = -999
    Public intRTPumpLogType As Integer = 0
    Public IamCollecter As Boolean = False
    Public MyMAC As String = ""
    Public JobStatus As String = "Unknown"
    ''' <summary>
    ''' Year-1000 UTC sentinel meaning "no date yet"; preLocalTime, T1, T2 and LatestValidDateTime
    ''' start from it, so compare against DefaultDate rather than Nothing.
    ''' </summary>
    Public DefaultDate As DateTime = New DateTime(1000, 1, 1, 0, 0, 0, DateTimeKind.Utc)
    Public LoadingChannels As Boolean = True
    ''' <summary>
    ''' Maximum and minimum depth start at opposite extremes (max very low, min very high), so any
    ''' real depth in the plus or minus 99999 range lies above the start max and below the start
    ''' min.
    ''' </summary>
    Public curMaxDepth As Double = -99999.99999
    Public curMinDepth As Double = 99999.99999
    Public strNotSet As String = "- Not Set -"
    Public intAddMode As Integer = 0
    Public preLocalTime As DateTime = DefaultDate
    Public DrawingLog As Boolean = False
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 201 survey collections, indexes 0 to 200.
    ''' </summary>
    Public arrRTTraj(200) As Surveys.SurveyCollection
    Public IsInitializingData As Boolean = False
    Public ConnectedToWITSML As Boolean = False
    Public ConnectedToSQL As Boolean = False
    Public ConnectedToXnBox As Boolean = False
    Public StartValidTime As String = ""
    Public EndValidTime As String = ""
    Public UpdatingChangesFromServer As Boolean = False
    Public intMSType As Integer = 0
    Public strTablesTime As String = ""
    ''' <summary>
    ''' Thirty years before module load, so MaxChatTime is earlier than any chat time until
    ''' ResetMessageVar sets it.
    ''' </summary>
    Public MaxChatTime As DateTime = Now.AddYears(-30)
    Public strMSSender As String = "Time_Remarks"
    Public strMSReceiver As String = "All"
    Public strMSType As String = "Log"
    Public LogRemarksUID As String = "Time_Remarks"

    ''' <summary>
    ''' Measures the time since the previous call: it passes the last OverTime and the label to
    ''' GetTimeSpan, then restarts the interval at Now, so consecutive calls give back-to-back
    ''' durations.
    ''' </summary>
    Public Sub GetOverTime(ByVal strInput As String)
        If Not ShowOverTime Then Exit Sub
        GetTimeSpan(OverTime, strInput)
        OverTime = Now
    End Sub

#Region "Dealing withh chats"

    ''' <summary>
    ''' Puts the chat state back to a first-run state, with maxDateTime as both the newest chat time
    ''' and the lower bound for message times. Both message boxes then show only the default
    ''' placeholder.
    ''' </summary>
    Public Sub ResetMessageVar(ByVal maxDateTime As DateTime)
        Try
            FirstTimeRunGetMessages = True
            MaxChatTime = maxDateTime
            minDateTimeMessage = maxDateTime
            strMessageShow = ""
            ' cf4 and cf5 select the fourth and fifth entries of the colour table declared in
            ' strPrefix.
            strRtfDefault = "\cf4 __\cf5 ...."
            ChatMessages = ""
            RemarksMessages = ""
            NAVMessages = ""
            'Clear control
            Dim strDefault As String = strPrefix & "}"
            ' strPrefix leaves its RTF group open, so the closing brace is added here to make the
            ' document complete before it is given to the control.
            frm3D.txtMessagesList.Rtf = strPrefix & strRtfDefault & "}"
            Dim dummy As String = frm3D.txtMessagesList.Rtf
            ' Clear control
            frm3D.txtMessagesList2.Rtf = frm3D.txtMessagesList.Rtf
            Dim dummy2 As String = frm3D.txtMessagesList2.Rtf
            Dim strEmpty As String = ""
        Catch ex As Exception
            ' Errors are logged and shown only in DebugMode; the variables set before the failure
            ' keep their new values.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ResetMessageVar")
        End Try
    End Sub

#End Region
    Public DS As TimeLogData
    Public SD As TimeLogData
    Public TDPntr As TimeLogData
#Region "Define name and ndx of timeLog data type"
    ''' <summary>
    ''' Builds a two-way map between each public field of TimeLogData and its position in the order
    ''' reflection returns them. For example, the third field returned gets index 2 in both
    ''' dictionaries. Both dictionaries are created on first use and cleared on every call, so a
    ''' rerun rebuilds them from scratch.
    ''' </summary>
    Public Sub EnumerateTimeLogData()
        If TimeLogDictbyname Is Nothing Then TimeLogDictbyname = New Dictionary(Of String, Integer)
        If TimelogDictbyndx Is Nothing Then TimelogDictbyndx = New Dictionary(Of Integer, String)
        Dim DataPoint As Type = GetType(TimeLogData)
        Dim ndx As Integer = 0
        TimeLogDictbyname.Clear()
        TimelogDictbyndx.Clear()
        For Each field As System.Reflection.FieldInfo In DataPoint.GetFields()
            ' ndx rises on every field, so the index map never sees a duplicate key after Clear;
            ' the name guard only skips a field name that is already present.
            If Not TimeLogDictbyname.ContainsKey(field.Name) Then Call TimeLogDictbyname.Add(field.Name, ndx)
            If Not TimelogDictbyndx.ContainsKey(ndx) Then Call TimelogDictbyndx.Add(ndx, field.Name)
            ndx += 1
        Next
    End Sub
#End Region
#Region "Initialize timeLogData as type of structure datapoint to read data" '08272014
    ''' <summary>
    ''' Every public field of the time log's TimeLogData (TS) is set to the same InitValue.
    ''' </summary>
    Public Sub InitializeTimeLogData(ByVal InitValue As Integer)
        Dim customers As Type = GetType(TimeLogData)
        ' Assigning TS to a ValueType variable boxes one copy, so every SetValue below writes into
        ' that same boxed instance. Setting fields on TS directly would change temporary copies
        ' and be lost.
        Dim Data As ValueType = TS
        For Each field As System.Reflection.FieldInfo In customers.GetFields()
            ' Each field receives the Integer InitValue, so every public field of TimeLogData must
            ' accept an Integer.
            field.SetValue(Data, InitValue)
        Next
        ' Copies the updated boxed value back into TS; without this the whole loop would have no
        ' effect.
        TS = Data
    End Sub
#End Region
#Region "Check Security for Field" '09162014
    ''' <summary>
    ''' DecryptData runs only when intViewer equals TypeUsage.Field; in any other mode this does
    ''' nothing.
    ''' </summary>
    Public Sub CheckSecurity()
        If TypeUsage.Field = (intViewer) Then
            Call classHasp.DecryptData(2, False)
        Else

        End If


    End Sub
    ''' <summary>
    ''' In Field mode the result comes from DecryptData for the given feature. In any other mode the
    ''' feature is reported as available (OutValue = True).
    ''' </summary>
    Public Sub CheckSecurity(ByVal FeatureID As Integer, ByRef OutValue As Boolean)
        If TypeUsage.Field = (intViewer) Then
            Call classHasp.DecryptData(FeatureID, OutValue)
        Else
            OutValue = True
        End If

    End Sub

#End Region


    Public Function GetTypeTargetScope(ByVal strInput As Object) As WITSML_1_3_1_1.TargetScope
        ' Unmatched input, including OTHER, gives unknown.
        Select Case strInput
            Case "CUBE" : Return WITSML_1_3_1_1.TargetScope.Item3Dvolume
            Case "ELLIPSOID" : Return WITSML_1_3_1_1.TargetScope.ellipsoid
            Case "ELLIPSE" : Return WITSML_1_3_1_1.TargetScope.elliptical
            ' CYLINDER and ELLIPSE both map to elliptical, so a round trip through
            ' GetTargetShapeFromWITSML turns CYLINDER into ELLIPSE. Likewise, POLYGON goes to
            ' irregular and comes back as OTHER.
            Case "CYLINDER" : Return WITSML_1_3_1_1.TargetScope.elliptical
            Case "HARD LINE" : Return WITSML_1_3_1_1.TargetScope.hardLine
            Case "POLYGON" : Return WITSML_1_3_1_1.TargetScope.irregular
            Case "LEASE LINE" : Return WITSML_1_3_1_1.TargetScope.leaseline
            Case "LITH" : Return WITSML_1_3_1_1.TargetScope.plane
            Case "POINT" : Return WITSML_1_3_1_1.TargetScope.point
            Case "RECTANGLE" : Return WITSML_1_3_1_1.TargetScope.rectangular
            Case "OTHER" : Return WITSML_1_3_1_1.TargetScope.unknown
            Case Else : Return WITSML_1_3_1_1.TargetScope.unknown
        End Select
    End Function
    ''' <summary>
    ''' Get the offset hours between local time and UTC. In SoCal, the offset is -7.
    ''' Ex: UTC time for 9:00 is 16:00. The offsets hours = -7
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetOffsetHours() As Integer
        ' The two clock reads happen a few ticks apart, so the difference is not an exact number
        ' of hours; CInt rounds it.
        Dim LOCALTIME As DateTime = DateTime.Now
        Dim GREENWICHTIME As DateTime = DateTime.UtcNow
        Dim ddd As TimeSpan = LOCALTIME - GREENWICHTIME
        ' CInt rounds halves to even: a +5.5 hour zone gives 6 and a -3.5 hour zone gives -4.
        ' Local 9:00 against UTC 16:00 gives -7.
        Return CInt(ddd.TotalHours)
    End Function
#Region "Get TargetShape Function" '05.25.2011

    Public Function GetTargetShapeFromWITSML(ByVal strInput As Object) As String
        ' Assigning the function name first makes OTHER the result for any input no Case matches,
        ' including irregular, line and unknown.
        GetTargetShapeFromWITSML = "OTHER"
        Select Case strInput
            Case "Item3Dvolume" : GetTargetShapeFromWITSML = "CUBE"
            Case "ellipsoid" : GetTargetShapeFromWITSML = "ELLIPSOID"
            Case "elliptical" : GetTargetShapeFromWITSML = "ELLIPSE"

            Case "hardLine" : GetTargetShapeFromWITSML = "HARD LINE"
            Case "irregular" : GetTargetShapeFromWITSML = "OTHER"
            Case "leaseline" : GetTargetShapeFromWITSML = "LEASE LINE"
            Case "line" : GetTargetShapeFromWITSML = "OTHER"
            Case "plane" : GetTargetShapeFromWITSML = "LITH"
            Case "point" : GetTargetShapeFromWITSML = "POINT"
            Case "rectangular" : GetTargetShapeFromWITSML = "RECTANGLE"
            Case "unknown" : GetTargetShapeFromWITSML = "OTHER"
        End Select
    End Function

#End Region

#Region "Get Geo Data for DB 15 Input" '03/13/2012
    ''' <summary>
    ''' Reads coordinates and the map projection of a WITSML well into the ByRef arguments. An
    ''' argument the well does not supply keeps the value the caller passed, which is -1 or "" by
    ''' default. strGeoDetics is not written here.
    ''' </summary>
    Public Sub GetGeoForCurWell(ByVal RefWell As WITSML_1_3_1_1.obj_well _
                                , Optional ByRef dblLat As Double = -1 _
                                , Optional ByRef dblLong As Double = -1 _
                                , Optional ByRef dblEasting As Double = -1 _
                                , Optional ByRef dblNorthing As Double = -1 _
                                , Optional ByRef mapProjName As String = "" _
                                , Optional ByRef mapProjCode As String = "" _
                                , Optional ByRef strGeoDetics As String = "")

        ' In Field mode nothing is read, and every ByRef argument stays as passed.
        If TypeUsage.Field = (intViewer) Then Exit Sub
        Try
            With RefWell
                If Not .wellLocation Is Nothing AndAlso .wellLocation.Count > 0 Then ' Has wellLocation
                    ' Coordinates come from the last wellLocation entry, while the CRS reference
                    ' below is read from the first entry (index 0).
                    With .wellLocation(.wellLocation.Count - 1)
                        Dim strUid As String
                        Dim strValue As String
                        If .Items.Count > 0 Then
                            For i = 0 To .Items.Count - 1

                                Select Case .ItemsElementName(i).ToString
                                    ' Items are matched by element name and converted to Double;
                                    ' if a name appears more than once, the later item wins.
                                    Case "latitude" : dblLat = .Items(i).Value
                                    Case "longitude" : dblLong = .Items(i).Value
                                    Case "easting" : dblEasting = .Items(i).Value
                                    Case "northing" : dblNorthing = .Items(i).Value
                                End Select
                            Next
                        End If '### Have items

                        strUid = ""
                        strValue = ""
                        ' Without a wellCRS reference, strUid and strValue stay empty, and only a
                        ' wellCRS with an empty uid or name can match below.
                        If RefWell.wellLocation(0).wellCRS IsNot Nothing Then
                            strUid = RefWell.wellLocation(0).wellCRS.uidRef
                            strValue = RefWell.wellLocation(0).wellCRS.Value
                        End If

                        Dim strGeoUid As String = ""
                        Dim strGeoName As String = ""
                        Dim ProjClass As WITSML_1_3_1_1.cs_projectionx = Nothing
                        Dim GeoClass As WITSML_1_3_1_1.cs_geodeticModel = Nothing
                        If (Not RefWell.wellCRS Is Nothing) AndAlso RefWell.wellCRS.Count > 0 Then ' Has WELLCRS
                            For mi As Integer = 0 To RefWell.wellCRS.Count - 1
                                ' A wellCRS matches on either the referenced uid or the referenced
                                ' name; the first match ends the search (Exit For below).
                                If RefWell.wellCRS(mi).uid = strUid OrElse RefWell.wellCRS(mi).name = strValue Then

                                    strGeoUid = strUid
                                    strGeoName = RefWell.wellCRS(mi).name
                                    ' The item's runtime type name identifies a projection; only
                                    ' then are the projection code and name taken from nameCRS.
                                    If RefWell.wellCRS(mi).Item IsNot Nothing AndAlso RefWell.wellCRS(mi).Item.GetType.ToString = "HawkEye.WITSML_1_3_1_1+cs_projectionx" Then
                                        ProjClass = RefWell.wellCRS(mi).Item
                                        mapProjCode = ProjClass.nameCRS.code
                                        mapProjName = ProjClass.nameCRS.Value
                                    Else
                                        ' For a non-projection CRS, only the name is taken, and
                                        ' only when it was the name that matched; mapProjCode
                                        ' keeps its incoming value.
                                        If Not RefWell.wellCRS(mi) Is Nothing Then
                                            If RefWell.wellCRS(mi).name = strValue Then
                                                mapProjName = strValue
                                            End If
                                        End If
                                    End If
                                    Exit For
                                End If '#CRS found
                            Next 'end loop for checking CRS
                        Else
                            ' With no wellCRS list, the projection name and code are cleared. If
                            ' the list exists but nothing matches, they keep the caller's values.
                            mapProjCode = ""
                            mapProjName = ""
                        End If ' #### Has wellCRS

                    End With ' ## has wellLocation
                Else
                    ' A well with no location clears the projection name and code; the coordinate
                    ' arguments keep their incoming values.
                    mapProjCode = ""
                    mapProjName = ""
                End If
            End With
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetGeoForCurWell")
        End Try

    End Sub

    ''' <summary>
    ''' Writes geomagnetics and the grid origin into project 1 and saves the row. North and length
    ''' units come from the module-wide WITSML project settings.
    ''' </summary>
    Public Sub UpdateProjectRT(ByVal strGeoDetics As String, ByVal dblEasting As Double, ByVal dblNorthing As Double)
        Dim intProjectID As Integer = 1
        ' Loads only project 1 into the typed dataset, so Rows(0) below is that project's row.
        frm3D.TblProjectsTableAdapter.FillByProjectID(frm3D.DataSet_Target.tblProjects, 1)

        ' If project 1 does not exist, nothing is written or saved.
        If frm3D.DataSet_Target.tblProjects.Rows.Count >= 1 Then
            With frm3D.DataSet_Target.tblProjects.Rows(0)
                .Item("GEOMAGNETICS") = strGeoDetics
                .Item("OriginEasting") = dblEasting
                .Item("OriginNorthing") = dblNorthing
                ' A geomagnetics string containing "None|None|" forces NorthRef 0; otherwise the
                ' module setting is used.
                If strGeoDetics.Contains("None|None|") Then .Item("NorthRef") = 0
                ' The module-setting values are -1 until the project WITSML
                ' settings have been set up.
                If Not strGeoDetics.Contains("None|None|") Then .Item("NorthRef") = ProjectWITSMLNorthRef
                ' LenUnit is written as-is, so -1 is stored while ProjectWITSMLUnit is still at
                ' its "not set up" value.
                .Item("LenUnit") = ProjectWITSMLUnit
            End With
            ' Sends only this changed row back through the table adapter; the edits above stay
            ' local until this call.
            frm3D.TblProjectsTableAdapter.Update(frm3D.DataSet_Target.tblProjects.Rows(0))
        End If
    End Sub

#End Region

#Region "Individual TimeLog Data Setup"
    Public NeedSave As Boolean = False
    Public strTimeLogList As String = ""
    Public strTimeLogList2 As String = ""
    Public strDepthLogList As String = ""
    Public strSurfDepthLogList As String = ""
    ''' <summary>
    ''' Exactly the mnemonic placeholder inside strLogCurveInfo, so replacing this text in the
    ''' template fills in that element.
    ''' </summary>
    Public strNeedReplace As String = "<mnemonic/>"
    ''' <summary>
    ''' Template for one logCurveInfo element with an empty uid and empty child elements, one per
    ''' line, ready for its values to be filled in.
    ''' </summary>
    Public strLogCurveInfo As String = "<logCurveInfo uid="""">" & vbCrLf & "<mnemonic/>" & vbCrLf & "<unit/>" & vbCrLf & "<nullValue/>" & vbCrLf & "<columnIndex/>" & vbCrLf & "<curveDescription/>" & vbCrLf & "<typeLogData/>" & vbCrLf & "</logCurveInfo>"

    Public TimeLogIndexFile As Integer = 0
    Public FoundIndTimeLog As Integer = -1
    Public ChangeFileTimeLog As Boolean = True
    Public StationIndex As Integer = 0
    Public PreviousStationInd As Integer = 0
    ''' <summary>
    ''' Year-100 sentinel, separate from DefaultDate (year 1000); compare each variable with the
    ''' sentinel it was set from.
    ''' </summary>
    Public DefaultTime As Date = #1/1/0100 12:12:12 PM#
    Public currentTime As Date = #1/1/0100 12:12:12 PM#
    Public T1 As Date = DefaultDate, T2 As Date = DefaultDate
    Public txtSpeed As String = "1 min"
    ''' <summary>
    ''' Matches the "1 min" in txtSpeed: 60 seconds.
    ''' </summary>
    Public speedInterval As Integer = 60 'Second
    Public arrTime() As String = {"datetime", "date", "time"}

#End Region
#Region "TimeLog Setup"
    Public FirstTimeRunLog As Boolean = True ' Run "Opened" Event only
    Public UpdateBitAndExtensionProj As Boolean = False
    Public intTimer1Thread As Integer = 0
    Public ChatMessages As String = ""
    Public RemarksMessages As String = ""
    Public NAVMessages As String = ""
    Public LogComments As String = ""
    ''' <summary>
    ''' Inclusive bounds give 6 rows (0 to 5) and 1001 columns (0 to 1000).
    ''' </summary>
    Public arrLogComments(5, 1000) As String '#0:time; #1:comment; #2: Nav Remarks; #3: well Remarks; #4: Chats; #5:Admin Updates
    Public strMessageShow As String = ""
    Public strRtfDefault As String = ""
    ''' <summary>
    ''' RTF header with an Arial font table and a colour table. It ends with \par and no closing
    ''' brace, so every user appends the content and then a "}".
    ''' </summary>
    Public strPrefix As String = "{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1033\deflangfe1033{\fonttbl{\f0\fswiss\fprq2\fcharset0 Arial;}}{\colortbl ;\red255\green255\blue255;\red255\green255\blue0;\red0\green255\blue255;\red255\green99\blue71;\red1\green255\blue255;}" & _
       "{\*\generator Riched20 6.2.9200}{\*\mmathPr\mdispDef1\mwrapIndent1440 }\viewkind4\uc1\pard\nowidctlpar\li144\sl240\slmult1\f0\fs20\lang9\par"
    Public strPrefixMod As String = ""
    ''' <summary>
    ''' Header for the log-comment RTF: colour entries cf1 and cf2, bold, size 18. It too leaves the
    ''' group open for content and a closing brace.
    ''' </summary>
    Public PrefixLogComments As String = "{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1033{\fonttbl{\f0\fnil\fcharset0 Arial;}}{\colortbl ;\red0\green176\blue80;\red255\green0\blue0;}" & _
        "{\*\generator Riched20 6.2.9200}\viewkind4\uc1 \pard\sl240\slmult1\cf1\b\fs18\lang9 "
    Public WellboreUid_Message As String = "RT_HE_Messages"
    Public DefaultWellboreUid As String = "RT_HE_WB"
    Public DefaultWellboreName As String = "Wellbore 1"

    Public WellMessage As String = ""
    Public LastValidTF As Double = 0
    Public PreviousHoleDepth As Double = 0
    Public PreviousBitDepth As Double = 0
    Public BitInfo, HoleInfo As InfoStation
    Public TurnOnProjection9 As Boolean = False: Public BitToSensorProj9 As Double = 0
    Public TurnOnProjection10 As Boolean = False: Public BitToSensorProj10 As Double = 0
    Public TurnOnMultiNudge As Boolean = False
    Public TimeLogInterval As Integer = 5 'minute 
    ''' <summary>
    ''' At -6 the look-back reaches one minute further than the 5-minute TimeLogInterval.
    ''' </summary>
    Public BackwardMinutes As Integer = -6 ' to go back beyond the last activity to reduce the probability of an activity going in between the last time log and prev time log

    Public HaveTimeLog As Boolean = False
    Public HaveTimeLog2 As Boolean = False
    Public HaveDepthLog As Boolean = False
    Public HaveSurfDepthLog As Boolean = False
    Public NeedBuilLogCurveInfos As Boolean = True
    Public NeedBuilLogCurveInfos2 As Boolean = True
    Public BuildDepthLogCurveInfoflag As Boolean = True
    Public BuildSurfDepthLogCurveInfos As Boolean = True
    Public blnUpdateTimeLog As Boolean = False
    Public blnUpdateMessagesBox As Boolean = False
    Public blnUpdateTrajectory As Boolean = False
    Public blnDoThread As Boolean = True
    Public indvalidwellbore = -1
    Public arrTraj(5, 100)
    Public HadLengthUnit As Boolean = False

    '===========For updating Time Log Server from client =================
    Public MySessionID As String = ""
    Public SaveManuallyOnServer As Boolean = True
    Public AskBeforeDeletingOnServer As Boolean = True
    Public MessageFromTime As String = ""

    Public TurnOnHELPmenu As Boolean = True ' set to Flase to turn off functionality

    '=====================================================================


    Public UseMessageObjectForDataSet As Boolean = False 'Use new web service to get messages by XML file, not by dataset

#End Region

#Region "RT Job Setup"
    Public FolderRTJob As String = ""
    Public FolderLogDefinitions As String = ""
    Public Folderanalitics As String = "" 'new cjeck for target side

    Public strDeletedTargetUids As String = ""
    Public strUpdatedTargetUids As String = ""
    '=====CurveInfos variable contains information from LogCurveInfos[i] such as mnemonic, unit, nullValue of each well ======================
    Public intReturnCode As Integer = 0
    Public curReferencedSlotName As String = ""
    Public ListWelluid As String = ""
    '-----------
    Public NoDataForWell As Boolean = False ' No data found for initial well 
    Public ProjectWITSMLUnit As Integer = -1 '-1 means not setup yet
    Public ProjectWITSMLNorthRef As Integer = -1
    ''' <summary>
    ''' Each table has inclusive bounds, giving 11 rows by 115 columns of strings.
    ''' </summary>
    Public CurveInfos(10, 114), CurveInfos2(10, 114), DepthInfos(10, 114), SurfDepthInfos(10, 114) As String

    Public JobStartDate As String = "", JobEndDate As String = ""
    Public JobStartDate2 As String = "", JobEndDate2 As String = ""
    ''' <summary>
    ''' Start and end indexes are kept as strings, starting at "0".
    ''' </summary>
    Public JobStartInd As String = CStr(0), JobEndInd As String = CStr(0)
    Public SurfDepthStartInd As String = CStr(0), SurfDepthEndInd As String = CStr(0)
    Private curLastRowOfTimeLog As String = ""
    Private strNoLogDates As String = ""
    Private NeedUpdateNoLogDates As Boolean = False
    Private arrKeyWords() As String = {"inc", "azm", "azi", "grav", "mag", "toolface", "tf", "gamma"}
#End Region

#Region "Job Parameters"
    Public NeedSaveMaxRow As Boolean = False
    Public DONEtOQueryCriticalDataForTimeLog As Boolean = False
    Public resettingLWDDepth As Boolean = False
    Public curMinDate, curMaxDate As DateTime '08272014 New variables for reading data from EMTimeLog First Group Object


    Public curMaxRow As Integer = 0  'Max row of EMTimeLog First Group. This is the place from which we start incremently to add value to dataset and table

    Public JobMaxRow As Integer = 0 'Max row of JobParameter grid

    Public curMinDate2, curMaxDate2 As DateTime '08272014 New variables for reading data from EMTimeLog First Group Object

    Public curMaxRow2 As Integer = 0  'Max row of EMTimeLog First Group. This is the place from which we start incremently to add value to dataset and table

    Public JobMaxRow2 As Integer = 0 'Max row of JobParameter grid


#End Region

#Region "Additional Setup For Drilling Lab data" '8/8/2013
    ''' <summary>
    ''' Fixed en-US culture, independent of the machine's regional settings.
    ''' </summary>
    Private MyCultureInfo As New System.Globalization.CultureInfo("en-US")
    Public EndSearchLog As Boolean = False
    Public maxSurveyDepthProcessing As Double = -9999.95 '08272018

#End Region

#Region "RT DD Database Dimesion Change 08272014"
    Public PreTimeFilePath As String = ""
#End Region


#Region "Function Generic Chart X and Series"
    Public minDateTimeMessage As DateTime = #1/1/1975 1:01:01 AM# ' This datetime applied for both message comments (All comments in GroupDT () and logComments() ) 
    Public CvsAllDaysRunning As Boolean = False
    Public CvsAllDaysDone As Boolean = False
    Public countArrTableIsNothing As Integer = 0
    Public countTimeLog24hours As Integer = 0
    Public dblRotateValue As Double = -5 '206/09/2015 ' to make the rotation of hole(plan B by 5 degrees before the value is detemined by whether or not changed
    Public curBitAngle As Double = 0 '06/09/2015
    Public CountBadResult As Integer = 0 '06/16/2015
    Public CountSkip As Integer = 0 '06/16/2015
    Public TimesT1T2 As String = "" '12102015 'To make sure that is T1 T2 not changed when it helps curve modes
#End Region
#Region "Get RTChanges" '08262021
    ''' <summary>
    ''' 11 by 201 strings; HaveRTChanges has no initialiser and starts False.
    ''' </summary>
    Public arrRTChanges(10, 200) As String, HaveRTChanges As Boolean  '08262021

    Public ProcessingRTChanges As Boolean = False
    ''' <summary>
    ''' Holds 10001 entries (0 to 10000); indProcessChanged starts at -1, before the first slot.
    ''' </summary>
    Public ProcessedEvent(10000) As String '08262021
    Public indProcessChanged As Integer = -1
    Public countRead As Integer = 0
#End Region

    Private FirstTimeRunGetMessages As Boolean = True

#Region "New Information from 2nd server for data reconcilliation"
    ''' <summary>
    ''' Read from the stored application settings under the WITSML section, falling back to a
    ''' built-in endpoint when nothing is stored.
    ''' </summary>
    Public SecondURL As String = GetSetting(strAppName, "WITSML", "SecondURL", "https://interact.slb.com/Witsml/Store/Store.asmx")
    Public SecondUN As String = "witsml_user"
    Public SecondPS As String = "YOUR_PASSWORD"
    Public SecondWelluid As String = ""
    Public SecondWellboreuid As String = ""
    Public SecondTrajuid As String = ""
    Public SecondLoguid As String = ""

#End Region

#Region "Multi curves"
    Private RTWorkingCurveID As Integer = 0
    Public TestSmoothCurve As Integer = 0
    Public countLoopCheckTrajChanged As Integer = 0
    Private cntTestMinus As Integer = 5
    ''' <summary>
    ''' Holds 101 entries, 0 to 100.
    ''' </summary>
    Public arrObjectNeedReload(100) As String
    Public AzmNorthRefForViewer As Integer = -2

#End Region

#Region "Issue Updated Gyro DATA" '10102017
    Public LastBitDepth As Double = 0 'bit depth of the bit position of the previous Survey depth.

    Private countErr As Integer = 0
    Private PreviousDistToNext As Double = -9999.95
#End Region

#Region "Speed Up"
    Public PreInc As Double = -9999.9999
    Public PreAzm As Double = -9999.9999
    Public WrongCount As Integer = 0
#End Region

    Public LatestValidDateTime As Date = DefaultDate
    Private countTestMaxDate As Integer = 0
    Public curActivity As String = ""

    Public HaveMessageData As Boolean = False
    Public MaxTimeRemarks As Date = #1/1/1975 12:00:00 AM#
    Private countTest As Integer = 0
    Public UpdatingTblMessage As Boolean = False

#Region "12102015 Set up multi-drillingData in DB"
    Public DepthPageCount As Integer = 2
    Public HaveMACRec As Boolean = False ' period of checking whether or not the table of Datalog_Up_Down_Channel is empty or not
    Public maxDepthLog As Double = 0 'To delete all the point with depth is greater than the max depth of the list for history
#End Region
#Region "New Variables to define limits of searching log"
    Public maxIndexFile As Integer = 37 '34 30 34 -- for 6 zeus file counting from 0
    Public numberOfRows As Integer = 167 '10072015 -1 here can decrease 1 day '; Incease 1 day from 164 to 165
    Public MaxLoop As Integer = 500
    ''' <summary>
    ''' Six entries, 0 to 5.
    ''' </summary>
    Public arrMaxLoop(5) As Integer
    Public countCheck As Integer = 0 '10012015
    Public countWholeDepth As Integer = 0 '10012015
    Public RequeryDepthLog As Boolean = False
    Public maxLWDDepth As Double = -99999.0 '06/02/2016
#End Region
#Region "Testing TimeLogQuery"
    Public CurDepthLog As WITSML_1_3_1_1.obj_logs = Nothing
    ''' <summary>
    ''' Allocates 1,000,001 string slots when the module is first used, whether or not LWD data is
    ''' ever loaded.
    ''' </summary>
    Public arrLWDData(1000000) As String
    Private countPopup As Integer = 0 '03/29/16 ; Use to check whether or not the error happens
#End Region
End Module
