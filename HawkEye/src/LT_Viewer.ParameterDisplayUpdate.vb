' Refreshes the logger screen's parameter readouts from the newest time-log row and the latest
' survey, and handles related WITSML and message chores. UpdateTimeLogForNewPanel drives the
' refresh: it reloads the channel readouts when needed, shows the row's date, time and interval,
' then calls UpdateLogCntrl for every control in pnlChannels. UpdateLogCntrl writes each control's
' display text back into arrChannels, and the activity step then reads those formatted strings
' rather than raw log values. GetOutputUnit and GetChannelValue use the same unit-override and
' multiplier rules from the info tables for other log types. The remaining routines push
' trajectory properties to a WITSML store, find the newest stored message time in tblMessage, and
' prepend RTF-formatted messages to the display buffers.
Imports GemBox.Spreadsheet
Imports Xceed.Grid
Imports Xceed.Grid.Printing
Imports System.Data.SqlClient
Imports HawkEye.CleanString
Imports Newtonsoft.Json

Partial Module LT_Viewer

    Public Sub UpdateLogCntrl(ByVal Control As LT_cntrl_ParmDisplay)
        ' ind stays -1 when the Tag is missing or has no second "|" part, and that sends the
        ' control to the survey branch below.
        Dim ind As Integer = -1
        Dim ControlType As String = ""
        Dim CntrlIndex As Integer = -1
        If (Control Is Nothing) Then
            Return
        End If
        If Control.ControlIndex >= 0 Then
            CntrlIndex = Control.ControlIndex
        End If
        Try
            If (Not Control.Tag Is Nothing) Then
                ' The Tag is read as "index|type", so "12|INC" gives ind 12 and ControlType "INC";
                ' a non-numeric first part fails the implicit Integer conversion and lands in
                ' Catch.
                Dim ArrTag As String() = Control.Tag.ToString.Split("|")
                If Not ArrTag Is Nothing Then
                    If ArrTag.GetUpperBound(0) >= 1 Then
                        ind = ArrTag(0)
                        ControlType = ArrTag(1)
                    End If
                End If
            End If
            ' A control whose index is -1, such as one tagged "-1|TVD", shows a field of the last
            ' survey on the working curve instead of a time-log channel.
            If ind = -1 Then
                Dim blnHasSurvey As Boolean = False
                Dim indexTmp As String
                ' When indexWorkCurve is -1, blnHasSurvey stays False and the control's text is
                ' left as it was.
                If Not indexWorkCurve = -1 Then
                    indexTmp = indexWorkCurve
                    blnHasSurvey = curXSurveys.IsContain(indexTmp)
                    indexWorkCurve = indexTmp
                End If
                If blnHasSurvey AndAlso Not curXSurveys(CStr(indexWorkCurve)).xSurvey Is Nothing AndAlso curXSurveys(CStr(indexWorkCurve)).xSurvey.Count > 0 Then
                    ' Only the last survey in the curve's list (Count - 1) is shown.
                    Dim TmpSur As Surveys.Survey = curXSurveys(CStr(indexWorkCurve)).xSurvey(curXSurveys(CStr(indexWorkCurve)).xSurvey.Count - 1)
                    ' If there was no Tag, ControlType is "" and falls to Case Else, which shows
                    ' "-".
                    Select Case ControlType.ToUpper
                        Case "MD_MWD"
                            Control.txtParmValue.Text = Format(TmpSur.MD, "0.0")
                            ' When lenunit is True, lengths are labelled in feet and DLS in
                            ' Deg/100ft; otherwise metres and Deg/30m are used.
                            Control.txtParmUnit.Text = IIf(lenunit, "ft", "m")
                        Case "TVD_MWD"
                            Control.txtParmValue.Text = Format(TmpSur.TVD, "0.0")
                            Control.txtParmUnit.Text = IIf(lenunit, "ft", "m")
                        Case "TVD"
                            Control.txtParmValue.Text = Format(TmpSur.TVD, "0.0")
                            Control.txtParmUnit.Text = IIf(lenunit, "ft", "m")
                        Case "NS"
                            Control.txtParmValue.Text = Format(TmpSur.NS, "0.0")
                            Control.txtParmUnit.Text = IIf(lenunit, "ft", "m")
                        Case "EW"
                            Control.txtParmValue.Text = Format(TmpSur.EW, "0.0")
                            Control.txtParmUnit.Text = IIf(lenunit, "ft", "m")
                        Case "DLS"
                            Control.txtParmValue.Text = Format(TmpSur.DLS, "0.0")
                            Control.txtParmUnit.Text = IIf(lenunit, "Deg/100ft", "Deg/30m")
                        Case "VS"
                            Control.txtParmValue.Text = Format(TmpSur.VS, "0.0")
                            Control.txtParmUnit.Text = IIf(lenunit, "ft", "m")
                        Case "INC"
                            Control.txtParmValue.Text = Format(TmpSur.Inc, "0.0")
                            Control.txtParmUnit.Text = "Deg"
                        Case "AZM"
                            Control.txtParmValue.Text = Format(TmpSur.Azm, "0.0")
                            Control.txtParmUnit.Text = "Deg"
                        Case Else
                            Control.txtParmValue.Text = "-"
                    End Select
                    TmpSur = Nothing
                End If
                ' Exit Sub still runs Finally, but ind is -1 here, so arrChannels is not written.
                Exit Sub
            End If
            ' ind must be inside all three parallel arrays (values, null markers, units). If it is
            ' not, nothing is displayed, but Finally still stores the control's current text in
            ' arrChannels(ind).
            If (Not ind > arrTimeLog.GetUpperBound(0)) AndAlso (Not ind > arrTimeNull.GetUpperBound(0)) AndAlso (Not ind > arrTimeUnit.GetUpperBound(0)) Then
                Dim upind As Integer = CurveInfos.GetUpperBound(0)
                Dim upind1 As Integer = CurveInfos.GetUpperBound(1)
                ' CurveInfos is read by row: 6 is a unit override, 5 a multiplier, and 7 and 8 the
                ' low and high alert limits, with columns taken by CntrlIndex. A non-blank row-6
                ' unit replaces the log's own unit.
                If (upind >= 6) AndAlso (Not upind1 < CntrlIndex) Then
                    Dim TmpUnit As Object = CurveInfos(6, CntrlIndex)
                    If Not TmpUnit Is Nothing Then
                        If Not TmpUnit.Trim = "" Then
                            Control.txtParmUnit.Text = TmpUnit
                        Else
                            Control.txtParmUnit.Text = arrTimeUnit(ind)
                        End If
                    Else
                        Control.txtParmUnit.Text = arrTimeUnit(ind)
                    End If
                Else
                    Control.txtParmUnit.Text = arrTimeUnit(ind)
                End If
                ' A value is shown only if it differs from the channel's null marker, is non-empty
                ' and numeric, and is above -9999. For example, "-10000" or a value equal to its
                ' null marker both show "-".
                If (arrTimeLog(ind) <> arrTimeNull(ind)) AndAlso (arrTimeLog(ind) <> "") AndAlso IsNumeric(arrTimeLog(ind)) AndAlso (CDbl(arrTimeLog(ind)) > -9999) Then
                    Dim logValue As Double = CDbl(arrTimeLog(ind))
                    If (upind >= 5) AndAlso (Not upind1 < CntrlIndex) Then
                        Dim Mltpl As Object = CurveInfos(5, CntrlIndex)
                        If Not Mltpl Is Nothing Then
                            If IsNumeric(Mltpl) Then
                                ' The multiplier scales the raw reading, so a raw 2.5 with
                                ' multiplier 1000 shows as 2500.0.
                                logValue = logValue * CDbl(Mltpl)
                            End If
                        End If
                    End If
                    Select Case ControlType
                        ' Density channels get two decimals, so 1.234 shows "1.23", while other
                        ' channels get one, so 12.34 shows "12.3".
                        Case "Flow Out Density", "Flow In Density"
                            Control.txtParmValue.Text = Format(logValue, "0.00")
                        Case Else
                            Control.txtParmValue.Text = Format(logValue, "0.0")
                    End Select
                    ' The last plausible INC (at most 180) and AZM (at most 360) are kept for
                    ' filling later gaps. Toolface is kept in LastValidTF only while curActivity
                    ' is "Sliding". These checks apply after the multiplier.
                    Select Case ControlType
                        Case "INC"
                            If logValue <= 180 Then
                                PreInc = logValue
                            Else
                                Dim TmpStr As String = ""
                            End If
                        Case "AZM"
                            If logValue <= 360 Then
                                PreAzm = logValue
                            Else
                                Dim TmpStr As String = ""
                            End If
                        Case "Gravity Toolface", "Magnetic Toolface"
                            If curActivity = "Sliding" Then
                                LastValidTF = logValue
                            Else
                            End If
                    End Select
                Else
                    ' When the reading is invalid, INC and AZM fall back to the remembered value
                    ' unless it is still the -9999.9999 sentinel.
                    Control.txtParmValue.Text = "-"
                    Select Case ControlType
                        Case "INC"
                            If PreInc <> -9999.9999 Then
                                Control.txtParmValue.Text = Format(PreInc, "0.0")
                            End If
                        Case "AZM"
                            If PreAzm <> -9999.9999 Then
                                Control.txtParmValue.Text = Format(PreAzm, "0.0")
                            End If
                    End Select
                End If
                ' The alert check uses the rounded display text, so with limits 0 and 100 a value
                ' of 100.04 shows "100.0" and is not flagged. A "-" is not numeric, so it leaves
                ' AlertFlag unchanged.
                If IsNumeric(Control.txtParmValue.Text) Then
                    Dim txtval As Double = CDbl(Control.txtParmValue.Text)
                    If txtval < CurveInfos(7, CntrlIndex) OrElse txtval > CurveInfos(8, CntrlIndex) Then
                        Control.AlertFlag = True
                    Else
                        Control.AlertFlag = False
                    End If
                End If
            End If
        Catch ex As Exception
            LogException(ex)
        Finally
            ' Finally runs even after an exception, so arrChannels always holds exactly what the
            ' control shows, including "-".
            If Not ind < 0 Then
                'When ind = -1 we are updating Survey control (part of WITSML), thus don't need to update arrChannels
                arrChannels(ind) = Control.txtParmValue.Text
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns the unit for channel Ind of a "Time", "Depth" or "SurfaceDepth" log. DefaultValue is
    ''' returned when Ind is -1, the type is unknown, any source array is Nothing, or the channel
    ''' maps to curve -1.
    ''' </summary>
    Public Function GetOutputUnit(ByVal Ind As Integer, ByVal LogType As String, ByVal DefaultValue As String) As String
        Dim OutUnit As String = DefaultValue
        If Ind = -1 Then
            Return OutUnit
        End If
        Dim TmpArrUnit As String() = Nothing
        Dim TmpArrIndex As Integer() = Nothing
        Dim TmpArrInfos As String(,) = Nothing
        Dim UpInd As Integer
        Dim UpInd1 As Integer
        Dim CurveInd As Integer
        ' Each log type supplies three matching arrays: per-channel units, a map from channel to
        ' info-table column, and the info table itself.
        Select Case LogType
            Case "Time"
                TmpArrUnit = arrTimeUnit
                TmpArrIndex = arrTimeIndex
                TmpArrInfos = CurveInfos
            Case "Depth"
                TmpArrUnit = arrDepthUnit
                TmpArrIndex = arrDepthIndex
                TmpArrInfos = DepthInfos
            Case "SurfaceDepth"
                TmpArrUnit = arrSurfDepthUnit
                TmpArrIndex = arrSurfDepthIndex
                TmpArrInfos = SurfDepthInfos
        End Select
        If TmpArrUnit Is Nothing OrElse TmpArrIndex Is Nothing OrElse TmpArrInfos Is Nothing Then
            Return OutUnit
        End If
        UpInd = TmpArrInfos.GetUpperBound(0)
        UpInd1 = TmpArrInfos.GetUpperBound(1)
        ' Unlike UpdateLogCntrl, the info-table column comes from the index map and not from a
        ' control index.
        CurveInd = TmpArrIndex(Ind)
        If (UpInd >= 6) AndAlso Not (UpInd1 < CurveInd) Then
            If CurveInd = -1 Then
                Return OutUnit
            End If
            Dim TmpUnit As Object = TmpArrInfos(6, CurveInd)
            If Not TmpUnit Is Nothing Then
                ' As for time controls, a non-blank row-6 unit overrides the log's unit, and a
                ' blank or missing one falls back to the log's unit.
                If Not TmpUnit.Trim = "" Then
                    OutUnit = TmpUnit
                Else
                    OutUnit = TmpArrUnit(Ind)
                End If
            Else
                OutUnit = TmpArrUnit(Ind)
            End If
        Else
            OutUnit = TmpArrUnit(Ind)
        End If
        Return OutUnit
    End Function
    ''' <summary>
    ''' Converts ArrValue(Ind) to Double, multiplies it by arr(5, ControlIndex) when that entry is
    ''' numeric, and returns the result as text, so "3" with multiplier "0.5" gives "1.5".
    ''' </summary>
    Public Function GetChannelValue(ByVal Ind As Integer, ByVal ControlIndex As Integer, ByVal arr As String(,), ByVal ArrValue As String()) As String
        Dim intTmp As String = ""
        Try
            Dim UpInd As Integer = arr.GetUpperBound(0)
            Dim UpInd1 As Integer = arr.GetUpperBound(1)
            ' A non-numeric value throws here; Catch logs it and returns "" because intTmp has not
            ' been set yet.
            Dim DoubleValue As Double = ArrValue(Ind)
            If (UpInd >= 5) AndAlso Not (UpInd1 < ControlIndex) Then
                Dim Mltpl As Object = arr(5, ControlIndex)
                If Not Mltpl Is Nothing Then
                    If IsNumeric(Mltpl) Then
                        intTmp = DoubleValue * CDbl(Mltpl)
                    Else
                        intTmp = DoubleValue
                    End If
                Else
                    intTmp = DoubleValue
                End If
            Else
                intTmp = DoubleValue
            End If
            Return intTmp
        Catch ex As Exception
            LogException(ex)
            Return intTmp
        End Try
    End Function
    ''' <summary>
    ''' Refreshes the logger screen for the current time-log row. It does nothing without a screen,
    ''' when updates are disabled, or while channels are already loading.
    ''' </summary>
    Public Sub UpdateTimeLogForNewPanel()
        If LoggerScreen Is Nothing Then Return
        If blnUpdateTimeLog = False Then Return
        If LoadingChannels Then Return
        Try
            ' An open screen made before the time log's columns were mapped (a job's first rows) makes its readouts for them.
            If LoggerScreen.Visible AndAlso LoggerScreen.TimeIndex IsNot arrTimeIndex Then
                LoadingChannels = True
                LoggerScreen.LoadChannels()
                LoadingChannels = False
            End If
            ' This Return is inside Try, so Finally still runs the proximity update.
            If Not (TS.HoleDepth <= arrTimeLog.GetUpperBound(0)) Then Return
            ' The array is grown to 115 entries and keeps its contents, so the Finally writes in
            ' UpdateLogCntrl have slots for channel indices up to 114.
            ReDim Preserve arrChannels(114)
            Dim tmpDt As Date
            If IsStrDate(arrTimeLog(TS.DateTime)) Then
                ' The row's time is converted with GetUtcTime and then shifted by both OffsetHours
                ' and DeltaHours.
                tmpDt = GetUtcTime(arrTimeLog(TS.DateTime))
                tmpDt = tmpDt.AddHours(OffsetHours)
                tmpDt = tmpDt.AddHours(DeltaHours)
                ' On the first row preLocalTime takes the same time, so the first interval shows
                ' "0 s".
                If preLocalTime = DefaultDate Then
                    preLocalTime = tmpDt
                End If
                ' The value is rebuilt as Local kind before its short date string is shown.
                Dim tmpLocDate As New Date(tmpDt.Year, tmpDt.Month, tmpDt.Day, tmpDt.Hour, tmpDt.Minute, tmpDt.Second, DateTimeKind.Local)
                LoggerScreen.txtDate2.Text = tmpLocDate.ToShortDateString
                LoggerScreen.txtTime2.Text = tmpDt.ToLongTimeString
                Dim tmpSpan As TimeSpan = tmpDt - preLocalTime
                ' Only the Hours, Minutes and Seconds parts are shown, so a span of 1 h 0 m 5 s
                ' shows "1 h 5 s", and a 25-hour span shows "1 h" because whole days are dropped.
                LoggerScreen.lblInterval.Text = IIf(tmpSpan.Hours = 0, "", tmpSpan.Hours.ToString & " h ") & IIf(tmpSpan.Minutes = 0, "", tmpSpan.Minutes.ToString & " m ") & IIf(tmpSpan.Seconds = 0, "0 s", tmpSpan.Seconds.ToString & " s")
                preLocalTime = tmpDt
            Else
                LoggerScreen.txtDate2.Text = "-"
                LoggerScreen.txtTime2.Text = "-"
                LoggerScreen.lblInterval.Text = "-"
            End If
            ' Every control is refreshed first, so arrChannels holds current display text before
            ' the activity check below reads it.
            For i = 0 To LoggerScreen.pnlChannels.Controls.Count - 1
                With LoggerScreen.pnlChannels
                    UpdateLogCntrl(.Controls(i))
                End With
            Next
            ' Activity is checked only when the hole depth, bit depth, RPM, WOB, flow and torque
            ' channels are all mapped.
            If (TS.HoleDepth <> -1) AndAlso (TS.BitDepth <> -1) AndAlso (TS.RPM <> -1) AndAlso (TS.WOB <> -1) AndAlso (TS.FlowRate <> -1) AndAlso (TS.Torque <> -1) Then
                With LoggerScreen
                    If IsNumeric(arrChannels(TS.HoleDepth)) AndAlso IsNumeric(arrChannels(TS.BitDepth)) AndAlso IsNumeric(arrChannels(TS.RPM)) AndAlso IsNumeric(arrChannels(TS.WOB)) AndAlso IsNumeric(arrChannels(TS.Torque)) Then
                        Dim UnavFlow As Boolean = True
                        Dim tmpFlow As Double = 0
                        ' When flow is missing or equals its null marker, a calculated flow is
                        ' used if BHAHydraulics.GetFlow is set. UnavFlow stays True in that case
                        ' too, because it starts as True.
                        If Not IsNumeric(arrChannels(TS.FlowRate)) OrElse arrChannels(TS.FlowRate) = arrTimeNull(TS.FlowRate) Then
                            If BHAHydraulics.GetFlow Then
                                tmpFlow = CalculateFlowRate()
                            Else
                                UnavFlow = True
                                tmpFlow = 0
                            End If
                        Else
                            UnavFlow = False
                            tmpFlow = CDbl(arrChannels(TS.FlowRate))
                        End If
                        Dim Act As String = GetActivity3(CDbl(arrChannels(TS.HoleDepth)), CDbl(arrChannels(TS.BitDepth)), CDbl(arrChannels(TS.RPM)), CDbl(arrChannels(TS.WOB)), CDbl(arrChannels(TS.Torque)), UnavFlow, tmpFlow)
                    End If
                    ' The activity label and curActivity are copied from frm3D even when the
                    ' numeric check above fails. curActivity then controls the Sliding toolface
                    ' capture in UpdateLogCntrl.
                    .txtActivity2.Text = frm3D.txtActivity2.Text
                    curActivity = frm3D.txtActivity2.Text
                End With
            End If
        Catch ex As Exception
            LogException(ex)
        Finally
            ' Proximity calculation is turned on and refreshed after every refresh that gets past
            ' the three guards at the top, including ones that stop early or fail inside Try.
            If blnCalculateProximity = False Then
                blnCalculateProximity = True
            End If
            frm3D.UpdateProximity()
        End Try
    End Sub
    
    ''' <summary>
    ''' Parses fixed positions of a "yyyy-MM-ddTHH:mm:ss"-shaped string as UTC and converts it to
    ''' local time. Separator characters, fractions and any offset suffix are ignored, and a string
    ''' shorter than 19 characters throws.
    ''' </summary>
    Public Function GetUTCtoLocalTime(strUTC As String) As Date
        Dim dt As Date = Date.MinValue
        Dim strYear As Integer = CInt(strUTC.Substring(0, 4))
        Dim strMonth As Integer = CInt(strUTC.Substring(5, 2))
        Dim strDay As Integer = CInt(strUTC.Substring(8, 2))
        Dim strHour As Integer = CInt(strUTC.Substring(11, 2))
        Dim strMinute As Integer = CInt(strUTC.Substring(14, 2))
        Dim strSecond As Integer = CInt(strUTC.Substring(17, 2))
        Dim UHour As Date = New Date(strYear, strMonth, strDay, strHour, strMinute, strSecond, DateTimeKind.Utc)
        Return UHour.ToLocalTime
    End Function
    ''' <summary>
    ''' Pushes the name, wellbore details, curve type, RKB and line color of trajectory i to the
    ''' WITSML store, but only while connected, for slot 1, and when the trajectory has a uid.
    ''' </summary>
    Public Sub UpdateSomePropertiesForTrajectory(i As Integer)
        If ConnectedToWITSML = False Then
            Return
        End If
        Try
            If curXSurveys(i).SlotID <> 1 Then
                Exit Sub
            End If
            If curXSurveys(i).TrajUid = "" Then Exit Sub
            Dim tmpWitsmls As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)
            Dim Trajs As New WITSML_1_3_1_1.obj_trajectorys
            ' The request holds a single trajectory, which is identified by the job's well uid,
            ' its wellbore uid and its own uid.
            ReDim Trajs.trajectory(0)
            Trajs.trajectory(0) = New WITSML_1_3_1_1.obj_trajectory
            With Trajs.trajectory(0)
                .uidWell = curJob.welluid
                .uidWellbore = curXSurveys(i).WellboreUid
                .uid = curXSurveys(i).TrajUid
                .nameWellbore = curXSurveys(i).WellboreName
                .name = curXSurveys(i).Curvename
                Dim IS1 As New WITSML_1_3_1_1.ItemState
                If curXSurveys(i).SurveyType = "SURVEY" Then
                    IS1 = WITSML_1_3_1_1.ItemState.actual
                Else
                    IS1 = WITSML_1_3_1_1.ItemState.plan
                End If
                GetCurveTypeInCommon(.commonData, curXSurveys(i).SurveyType)
                GetCurvePropertiesInCustom(.customData, curXSurveys(i).SurveyType, curXSurveys(i).Rkb, curXSurveys(i).LineColor)
            End With
            ' The object is serialized to XML and sent through WMLS_UpdateInStore; any exception
            ' is logged and not raised again.
            Dim strCommand As String = Program.SerializeObject(Trajs, GetType(WITSML_1_3_1_1.obj_trajectorys))
            Dim Results As String = ""
            Dim Start As Date = Now
            Dim Status As Short = tmpWitsmls.WMLS_UpdateInStore("trajectory", strCommand, "", "", Results)
            If Status = 1 Then
                Dim Dummy As String = ""
            End If
        Catch ex As Exception
            LogException(ex)
            Dim Dummy As String = ""
        End Try
    End Sub
    ''' <summary>
    ''' Syncs time-log remarks to the database. It is skipped while tblMessage is updating, in
    ''' playback mode, without a WITSML connection, or when intMSType is 1.
    ''' </summary>
    Public Sub GetLog_Time_Remarks()
        If UpdatingTblMessage Then Return
        If IsPlaybackMode Then Return
        If ConnectedToWITSML = False Then Return

        Dim strTmp As String
        If intMSType = 1 Then
            Return
        End If
        ' The next sync starts one second after the newest stored message for this sender and
        ' type. If none is stored, it starts from MaxTimeRemarks.
        strTmp = GetMaxDateForTimeLog(strMSSender, strMSType)
        If strTmp <> "" Then
            strMaxMSTime = CDate(strTmp).AddSeconds(1)
        Else
            strMaxMSTime = MaxTimeRemarks
        End If

        UpdateTimeRemarksToDB(strMSSender, strMSReceiver, strMSType)

    End Sub
    ''' <summary>
    ''' Returns the newest MSTime in tblMessage for the current job, sender and type as text, or ""
    ''' when there is no match, the value is NULL, or the query fails.
    ''' </summary>
    Public Function GetMaxDateForTimeLog(strSender As String, MSType As String) As String
        Dim strResults As String
        Dim dateProc As Date = Now

        Dim strTime As String = ""
        Try
            Using SqlC As New SqlClient.SqlConnection(RTConnect)
                Dim strSQL As String
                OpenSQL_Connection(SqlC)
                strSQL = "SELECT max(MSTime) AS MaxTime FROM tblMessage WHERE ID = @ID AND Sender = @Sender AND MSType = @MSType "
                Using SqlCM As New SqlCommand(strSQL, SqlC)
                    ' Null arguments are passed as "", so they match only rows stored with empty
                    ' values.
                    SqlCM.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                    SqlCM.Parameters.AddWithValue("@Sender", If(strSender, ""))
                    SqlCM.Parameters.AddWithValue("@MSType", If(MSType, ""))
                    Using dr As SqlDataReader = SqlCM.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()
                            If Not IsDBNull(dr.Item("MaxTime")) Then
                                ' The date becomes text through implicit conversion and is parsed
                                ' back with CDate by the caller, so both steps rely on the current
                                ' culture.
                                strTime = dr.Item("MaxTime")
                            End If
                        End If
                    End Using
                End Using
                CloseSQL_Connection(SqlC)
            End Using
            strResults = strTime
            Return strResults

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "GetMaxDateForTimeLog")
            strResults = strTime
            Return strResults
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Prepends an RTF message to strMessageShow and to the buffer for its type, so the newest
    ''' message appears first. An unknown type changes nothing.
    ''' </summary>
    Public Sub GetMessageStr(strMSType As String, strContent As String, strDateTime As String, strSender As String, strColor As String)
        Select Case strMSType
            Case "Log"
                ' The content goes on first and the header second, so after both prepends the
                ' header sits above its content. \cfN picks color-table entry N and \par ends a
                ' paragraph.
                strMessageShow = "\cf3\b " + strContent + "\par" + vbCrLf + "\par" + strMessageShow
                strMessageShow = "\cf1\b " + strDateTime + "\cf2  " + strSender + ":\cf0\b0" + "\par" + strMessageShow
                RemarksMessages = "\cf3\b " + strContent + "\par" + vbCrLf + "\par" + RemarksMessages
                RemarksMessages = "\cf1\b " + strDateTime + "\cf2  " + strSender + ":\cf0\b0" + "\par" + RemarksMessages

            Case "Chat"
                ' Chat content uses the caller's color index in strColor and resets to color 0
                ' after its blank paragraph.
                strMessageShow = "\cf" + strColor + "\b " + strContent + "\b0" + "\par" + vbCrLf + "\cf0\par" + strMessageShow
                strMessageShow = "\cf1\b " + strDateTime + "\cf2  " + strSender + ":\cf0\b0" + "\par" + strMessageShow
                ChatMessages = "\cf" + strColor + "\b " + strContent + "\b0" + "\par" + vbCrLf + "\cf0\par" + ChatMessages
                ChatMessages = "\cf1\b " + strDateTime + "\cf2  " + strSender + ":\cf0\b0" + "\par" + ChatMessages
            Case "NAV"
                strMessageShow = "\cf3\b " + strContent + "\b0" + "\par" + vbCrLf + "\cf0\par" + strMessageShow
                strMessageShow = "\cf1\b " + strDateTime + "\cf2  " + strSender + ":\cf0\b0" + "\par" + strMessageShow
                NAVMessages = "\cf3\b " + strContent + "\b0" + "\par" + vbCrLf + "\cf0\par" + NAVMessages
                NAVMessages = "\cf1\b " + strDateTime + "\cf2  " + strSender + ":\cf0\b0" + "\par" + NAVMessages

            Case Else

        End Select

    End Sub

End Module
