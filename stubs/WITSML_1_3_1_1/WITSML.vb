' Stand-in for the in-house WITSML query library: the program asks for WITSML objects by query
' name with "key|value" qualifiers; each name stands for the elements asked for and the options,
' the query goes through the WMLS client and the answer is read into the type the caller gives.
Imports System.IO
Imports System.Security
Imports HawkEye

Public Class WITSML

    Public Class ServerClass
        Public Name, URL, Username, Password As String
        Public QuerySizeTime, QuerySizeDepth As Double
    End Class

    Private Const All As String = "returnElements=all"
    Private Const LogRange As String = "<dataRowCount/><startIndex/><endIndex/><startDateTimeIndex/><endDateTimeIndex/>"
    Private Const LogList As String = "<nameWell/><nameWellbore/><name/><indexType/><startIndex/><endIndex/><startDateTimeIndex/><endDateTimeIndex/>"
    Private Const Comments As String = "<name/><commonData><comments/></commonData>"

    ''' <summary>Query name: the elements asked for, and OptionsIn.</summary>
    Private Shared ReadOnly Queries As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
        {"GetWell_List", {"<name/>", ""}}, {"GetWellList", {"<name/>", ""}}, {"GetWell", {"", All}}, {"GetWellAll", {"", All}}, {"GetWellMessages", {"", All}},
        {"GetWellbore_List", {"<nameWell/><name/>", ""}}, {"GetWellbore", {"", All}}, {"GetWellbore_Messages", {Comments, ""}}, {"GetWellboreHavingMessages", {Comments, ""}},
        {"GetTrajectory_List", {"<nameWell/><nameWellbore/><name/><commonData><itemState/></commonData>", ""}},
        {"GetAllTrajectorys", {"", All}}, {"GetTrajectory", {"", All}}, {"GetTrajectory_ReqAll", {"", All}},
        {"GetTarget_List", {"", All}}, {"GetTarget_List_2", {"", All}}, {"Gettarget", {"", All}},
        {"GetMessage_List", {"<name/><dTim/><messageText/>", ""}}, {"GetMessage", {"", All}}, {"GetMessage_ReqAll", {"", All}},
        {"GetFormationMarker_List", {"", All}}, {"GetLithology", {"", All}}, {"GetWBGeometry_List", {"", All}}, {"GetwbGeometry", {"", All}},
        {"GetLog_List", {LogList, ""}}, {"GetLog_List_2", {LogList, ""}}, {"GetLog", {"", All}}, {"get_log_header", {"", "returnElements=header-only"}},
        {"GetLog_StartEndRows", {"<name/><dataRowCount/><indexType/><startIndex/><endIndex/><startDateTimeIndex/><endDateTimeIndex/><indexCurve/>", ""}},
        {"GetLog_StartTime", {LogRange, All}}, {"GetLog_StartTime_NoLogData", {LogRange, "returnElements=header-only"}},
        {"GetLog_StartAndEndTime", {LogRange, All}}, {"GetLog_StartAndEndTime_Full", {LogRange, All}}, {"GetLog_StartTimeAndNumRows", {LogRange, All}},
        {"GetLog_StartIndex", {LogRange, All}}, {"GetLog_StartAndEndIndex", {LogRange, All}}, {"GetLog_StartAndEndIndex_Full", {LogRange, All}},
        {"GetLog_StartIndexAndNumRows", {LogRange, All}}}

    ''' <summary>
    ''' Sends the named query and returns the answer read into resultType, or Nothing when the
    ''' store returns no object. result is the store's return value (1 for success), message its
    ''' supplementary message, prefixed with callerTag when the call fails.
    ''' </summary>
    Public Function GetObject(objectType As String, queryName As String, url As String, username As String, password As String, resultType As Type,
                              ByRef result As Integer, ByRef message As String, qualifiers As String(), callerTag As String) As Object
        Dim query As String() = Queries(queryName)
        Dim xmlOut As String = ""
        result = New WMLS(url, username, password).WMLS_GetFromStore(objectType, BuildQuery(objectType, resultType, query(0), qualifiers), query(1), "", xmlOut, message)
        If result <> 1 Then message = callerTag & " " & message
        If result <> 1 OrElse String.IsNullOrEmpty(xmlOut) Then Return Nothing
        Return New XmlSerializer(resultType).Deserialize(New StringReader(xmlOut))
    End Function

    ''' <summary>Deletes the object the uid qualifiers name; the program always passes count 1.</summary>
    Public Sub DeleteObject(objectType As String, queryName As String, url As String, username As String, password As String, resultType As Type,
                            ByRef status As Short, ByRef message As String, qualifiers As String(), count As Integer)
        status = New WMLS(url, username, password).WMLS_DeleteFromStore(objectType, BuildQuery(objectType, resultType, "", qualifiers), "", "", message)
    End Sub

    ''' <summary>
    ''' The plural element of resultType holding one objectType element: uidWell, uidWellbore
    ''' and the object's own uid (any other "uid..." key) become attributes, other qualifiers fill
    ''' the element of their name in the body, or are added after it.
    ''' </summary>
    Private Shared Function BuildQuery(objectType As String, resultType As Type, body As String, qualifiers As String()) As String
        Dim attributes As String = ""
        For Each qualifier As String In qualifiers
            Dim key As String = qualifier.Split("|"c)(0), value As String = SecurityElement.Escape(qualifier.Substring(key.Length + 1))
            If key.StartsWith("uid", StringComparison.OrdinalIgnoreCase) Then
                If Not (key = "uidWell" OrElse key = "uidWellbore") OrElse key.Equals("uid" & objectType, StringComparison.OrdinalIgnoreCase) Then key = "uid"
                attributes &= " " & key & "=""" & value & """"
            ElseIf body.Contains("<" & key & "/>") Then
                body = body.Replace("<" & key & "/>", "<" & key & ">" & value & "</" & key & ">")
            Else
                body &= "<" & key & ">" & value & "</" & key & ">"
            End If
        Next
        Dim root As XmlRootAttribute = Attribute.GetCustomAttribute(resultType, GetType(XmlRootAttribute))
        Return "<" & root.ElementName & " xmlns=""" & WITSML_1_3_1_1.NS & """ version=""" & WITSML_1_3_1_1.Version & """><" & objectType & attributes & ">" & body & "</" & objectType & "></" & root.ElementName & ">"
    End Function

End Class
