' Builds a WITSML server connection from the 3D form's settings and turns short request keys into
' WITSML queries against that server. GetServer must run before GetDataFromServer; it fills the
' shared CurrentServer that every request reads for URL and credentials. GetDataFromServer maps a
' request key to an object type, a named query, a target result type and a list of "name|value"
' filters built from its key arguments, then hands these to WITSML.GetObject. Callers receive an
' untyped Object, or Nothing when there is no connection, no server, no matching key or an
' exception.
Partial Module LT_Viewer
    ''' <summary>
    ''' Builds a new CurrentServer each call, replacing any earlier one, so later requests use the
    ''' URL, username and password the form holds at that moment.
    ''' </summary>
    Sub GetServer()
        CurrentServer = New WITSML.ServerClass
        CurrentServer.Name = "WITSML Server"
        CurrentServer.URL = frm3D.frmURL
        CurrentServer.Username = frm3D.frmUsername
        CurrentServer.Password = frm3D.frmPassword
        ' 60 * 60 * 24 evaluates to 86400; both limits are fixed here and are not read from the
        ' form.
        CurrentServer.QuerySizeTime = (60 * 60 * 24)
        CurrentServer.QuerySizeDepth = 25000
    End Sub

    ''' <summary>
    ''' Picks a query by strObject, an exact string from the Select Case below. The keys fill
    ''' filters by position: key1 is always the well uid and key2 the wellbore uid. key3 is the
    ''' trajectory, target, message or log uid. key4 and key5 are only used by the log range cases.
    ''' For example, "GetLog_StartAndEndIndex" with keys "W1", "WB1", "L1", "100", "200" sends
    ''' {"uidWell|W1", "uidWellbore|WB1", "uidLog|L1", "startIndex|100", "endIndex|200"}.
    ''' </summary>
    Public Function GetDataFromServer(ByVal key1 As String, ByVal key2 As String, ByVal key3 As String, ByVal key4 As String, ByVal strObject As String, Optional ByVal key5 As String = "") As Object
        Dim obj As Object = Nothing
        ' Start values for the error outputs passed to GetObject; they are reset on every call.
        Dim lngErrorCode As Integer = -1
        Dim strErrorMessage As String = ""
        ' Local timestamp; only the "offsetwells" case passes it on, to GetTimeSpan.
        Dim EndTime As DateTime = Now
        ' Runs before the connection checks, so memory is released even when the call returns
        ' Nothing straight away.
        ReleaseMemory()
        Try
            ' Both guards return Nothing without a message, the same result as an unknown key or a
            ' caught exception, so callers cannot tell these cases apart.
            If ConnectedToWITSML = False Then Return Nothing

            If CurrentServer Is Nothing Then Return Nothing
            Dim wit As New WITSML
            ' There is no Case Else: an unrecognised strObject skips every query and the function
            ' returns the initial Nothing.
            Select Case strObject
                Case "offsetwells"
                    ' The timestamp is taken just before the request so GetTimeSpan measures the
                    ' GetWell_List round trip.
                    EndTime = Now
                    ' The empty filter array means this query takes no keys, and key1 to key4 are
                    ' ignored.
                    obj = wit.GetObject("well", "GetWell_List", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wells), lngErrorCode, strErrorMessage, New String() {}, "")
                    GetTimeSpan(EndTime, "GetWell_List")
                Case "wells"
                    EndTime = Now
                    obj = wit.GetObject("well", "GetWell", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wells), lngErrorCode, strErrorMessage, {"uidWell|" & key1}, "")
                Case "allwells"
                    EndTime = Now
                    obj = wit.GetObject("well", "GetWellAll", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wells), lngErrorCode, strErrorMessage, New String() {}, "")
                Case "welllist"
                    EndTime = Now
                    obj = wit.GetObject("well", "GetWellList", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wells), lngErrorCode, strErrorMessage, New String() {}, "")
                Case "wellMessages"
                    EndTime = Now
                    obj = wit.GetObject("well", "GetWellMessages", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wells), lngErrorCode, strErrorMessage, {"uidWell|" & key1}, "")

                ' "wellboreMessages" and "wellbore_Messages" send the same query with the same
                ' filters, so a change to one usually belongs in the other.
                Case "wellboreMessages"
                    EndTime = Now
                    obj = wit.GetObject("wellbore", "GetWellbore_Messages", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wellbores), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")
                Case "wellbores"
                    EndTime = Now
                    obj = wit.GetObject("wellbore", "GetWellbore", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wellbores), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")
                Case "wellbore_Messages"
                    EndTime = Now
                    obj = wit.GetObject("wellbore", "GetWellbore_Messages", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wellbores), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")

                Case "GetWellbore_List"
                    ' Sets the shared StartTime rather than the local EndTime, so the value stays
                    ' visible after this function returns.
                    StartTime = Now
                    obj = wit.GetObject("wellbore", "GetWellbore_List", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wellbores), lngErrorCode, strErrorMessage, {"uidWell|" & key1}, "")
                Case "GetWellboreHavingMessages"
                    StartTime = Now
                    obj = wit.GetObject("wellbore", "GetWellboreHavingMessages", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wellbores), lngErrorCode, strErrorMessage, {"uidWell|" & key1}, "")

                Case "GetTrajectory_List"
                    obj = wit.GetObject("trajectory", "GetTrajectory_List", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_trajectorys), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")

                ' "trajectorys_modified" and "trajectorys_test" share the GetAllTrajectorys query.
                ' The first filters by well only; the second also filters by wellbore.
                Case "trajectorys_modified"
                    EndTime = Now
                    obj = wit.GetObject("trajectory", "GetAllTrajectorys", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_trajectorys), lngErrorCode, strErrorMessage, {"uidWell|" & key1}, "")
                Case "trajectorys_test"
                    EndTime = Now
                    obj = wit.GetObject("trajectory", "GetAllTrajectorys", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_trajectorys), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")

                Case "one_trajectory"
                    ' Filter names are not uniform across object types: trajectories use
                    ' "uidtrajectory", targets "uidtarget", messages "uid" and logs "uidLog". A
                    ' new case must copy the spelling that its query expects.
                    obj = wit.GetObject("trajectory", "GetTrajectory", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_trajectorys), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidtrajectory|" & key3}, "")
                Case "onetrajectoryonly"
                    obj = wit.GetObject("trajectory", "GetTrajectory_ReqAll", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_trajectorys), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidtrajectory|" & key3}, "")

                Case "GetTarget_List"
                    obj = wit.GetObject("target", "GetTarget_List", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_targets), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")
                Case "GetTarget_List_2"
                    obj = wit.GetObject("target", "GetTarget_List_2", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_targets), lngErrorCode, strErrorMessage, {"uidWell|" & key1}, "")
                Case "targets"
                    obj = wit.GetObject("target", "Gettarget", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_targets), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidtarget|" & key3}, "")
                Case "GetMessage_List"
                    obj = wit.GetObject("message", "GetMessage_List", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_messages), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")

                Case "GetMessage"
                    obj = wit.GetObject("message", "GetMessage", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_messages), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uid|" & key3}, "")
                Case "GetMessage_ReqAll"
                    obj = wit.GetObject("message", "GetMessage_ReqAll", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_messages), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uid|" & key3}, "")

                Case "GetFormationMarker_List"
                    obj = wit.GetObject("formationMarker", "GetFormationMarker_List", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_formationMarkers), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")
                ' The "formationMarkers" key runs the query named GetLithology, not a
                ' formation-marker-named query.
                Case "formationMarkers"
                    obj = wit.GetObject("formationMarker", "GetLithology", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_formationMarkers), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")

                Case "GetWBGeometry_List"
                    obj = wit.GetObject("wbGeometry", "GetWBGeometry_List", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wbGeometrys), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")
                Case "wbGeometrys"
                    obj = wit.GetObject("wbGeometry", "GetwbGeometry", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_wbGeometrys), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")

                Case "GetLog_List"
                    obj = wit.GetObject("log", "GetLog_List", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2}, "")
                Case "GetLog_List_2"
                    obj = wit.GetObject("log", "GetLog_List_2", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1}, "")

                Case "GetLog"
                    obj = wit.GetObject("log", "GetLog", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3}, "")
                Case "get_log_header"
                    obj = wit.GetObject("log", "get_log_header", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3}, "")
                Case "GetLog_StartEndRows"
                    obj = wit.GetObject("log", "GetLog_StartEndRows", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3}, "")

                ' key4 is inserted as given, so the caller is responsible for the date-time text
                ' format of startDateTimeIndex.
                Case "GetLog_StartTime"
                    obj = wit.GetObject("log", "GetLog_StartTime", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3, "startDateTimeIndex|" & key4}, "")
                Case "GetLog_StartTime_NoLogData"
                    obj = wit.GetObject("log", "GetLog_StartTime_NoLogData", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3, "startDateTimeIndex|" & key4}, "")

                Case "GetLog_StartAndEndTime"
                    ' key5 is optional and defaults to "", so calling a range case without it
                    ' sends a filter such as "endDateTimeIndex|" with an empty value.
                    obj = wit.GetObject("log", "GetLog_StartAndEndTime", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3, "startDateTimeIndex|" & key4, "endDateTimeIndex|" & key5}, "")
                Case "GetLog_StartAndEndTime_Full"
                    obj = wit.GetObject("log", "GetLog_StartAndEndTime_Full", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3, "startDateTimeIndex|" & key4, "endDateTimeIndex|" & key5}, "")

                Case "GetLog_StartTimeAndNumRows"
                    ' In the NumRows variants, key5 carries a row count as text (for example "500"
                    ' gives "dataRowCount|500") instead of an end bound.
                    obj = wit.GetObject("log", "GetLog_StartTimeAndNumRows", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3, "startDateTimeIndex|" & key4, "dataRowCount|" & key5}, "")

                ' Index-based log cases use startIndex/endIndex in place of
                ' startDateTimeIndex/endDateTimeIndex; otherwise they mirror the time-based cases
                ' above.
                Case "GetLog_StartIndex"
                    obj = wit.GetObject("log", "GetLog_StartIndex", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3, "startIndex|" & key4}, "")

                Case "GetLog_StartAndEndIndex"
                    obj = wit.GetObject("log", "GetLog_StartAndEndIndex", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3, "startIndex|" & key4, "endIndex|" & key5}, "")
                Case "GetLog_StartAndEndIndex_Full"
                    obj = wit.GetObject("log", "GetLog_StartAndEndIndex_Full", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3, "startIndex|" & key4, "endIndex|" & key5}, "")

                Case "GetLog_StartIndexAndNumRows"
                    obj = wit.GetObject("log", "GetLog_StartIndexAndNumRows", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_logs), lngErrorCode, strErrorMessage, {"uidWell|" & key1, "uidWellbore|" & key2, "uidLog|" & key3, "startIndex|" & key4, "dataRowCount|" & key5}, "")

            End Select
            ' The caller must cast the result to the type passed to GetObject for that case, such
            ' as obj_logs for the log queries.
            Return obj
        Catch ex As Exception
            ' A failure is logged and then shown in a modal message box, which blocks the calling
            ' thread until the user dismisses it; after that the caller gets Nothing.
            LogException(ex, "", "")
            MsgBox(ex.Message & " in " & ex.TargetSite.ToString)
            Return Nothing
        Finally
        End Try
    End Function

End Module
