Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Xml.Serialization
Imports System.IO
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Data.OleDb
Imports System.Math

Imports System.Reflection

Imports Microsoft.Reporting.WinForms
Imports System.Drawing.Drawing2D
Imports Gnostice.Documents.Core
Imports Newtonsoft.Json
Imports System.Runtime.CompilerServices

Imports System.Drawing.Printing
Imports System.Reflection.Emit
Imports System.Data.SqlClient

Imports Microsoft.Office.Interop

Imports HawkEye.CoreWMLS
Imports System.Security.Cryptography

Partial Module LT_Viewer

    Public Sub ProcessObjectChanges()
        Dim arr() As String
        Dim strBoreUid As String
        Dim intBoreID As String
        Dim strBoreInfor As String
        Dim strTypeSurvey As String
        Dim strSurveyUid As String


        ' Each queued entry must hold at least three pipe-separated parts: wellbore uid, bore id,
        ' and "kind [uid]". For example "wb1|7|Trajectory Updated [tr9]" gives kind "trajectory
        ' updated" and uid "tr9". An entry with no "[" is skipped.
        StartTime = Now
        For i = 0 To arrObjectNeedReload.GetUpperBound(0)
            arr = arrObjectNeedReload(i).Split("|")
            strBoreUid = arr(0)
            intBoreID = arr(1)
            strBoreInfor = arr(2)
            Dim arr1() As String
            Dim curvId As String = ""

            arr1 = strBoreInfor.Split("[")
            ' Only the text before the first "[" decides the case, after lowercasing and trimming,
            ' so the notification kind does not depend on letter case.
            If arr1.GetUpperBound(0) < 1 Then Continue For

            strTypeSurvey = arr1(0).ToLower.Trim
            strSurveyUid = arr1(1).TrimEnd("]")

            Select Case strTypeSurvey
                Case "trajectory added"
                    'Add well path to the list.
                    Dim intColor As Integer = -Color.Blue.ToArgb
                    Dim newSlotID As Integer = colWells.GetWellWithWellUid(strBoreUid).SlotID
                    ' The new path goes into the current well's slot and is named "Curve" plus one
                    ' more than the survey count, so with 3 surveys it becomes "Curve4".
                    Dim intNewCurveId As Integer = frm3D.AddNewWellPath(0, 0, 0, newSlotID, CurProject.GeoMagnetics, "Proposal", False, "Curve" & CStr(CurXSurveys.Count + 1), intColor, " ", False, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0, 0, 0, True, True)
                    'Get data to draw.
                    frm3D.GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, intNewCurveId, True, True, False, True, False)
                    'Put this well path into the re draw list.
                    Dim u As Integer = CurveOpenArray.GetUpperBound(0)
                    ' The new curve id is added to the redraw list before the server fetch, so the
                    ' list grows by one for every "trajectory added" entry, whatever id was
                    ' returned.
                    ReDim Preserve CurveOpenArray(u + 1)
                    CurveOpenArray(u + 1) = intNewCurveId
                    If intNewCurveId > 0 Then
                        Dim result As WITSML_1_3_1_1.obj_trajectorys
                        'Get specify trajectory Information.
                        result = GetDataFromServer(strBoreUid, intBoreID, strSurveyUid,
                                                           "", "one_trajectory", "")
                        ' Stations are applied only when the server returns exactly one
                        ' trajectory; an empty or ambiguous reply leaves the new curve as drawn
                        ' from local data.
                        If result IsNot Nothing AndAlso result.trajectory.Count = 1 Then
                            'Advance insert.
                            UpdateFromWITSML(intNewCurveId, result, False, 0, False)
                        End If
                    End If
                Case "trajectory updated"
                    'Reload the changed well path from the server.
                    Dim cuog As XSurv
                    Dim iCuogID As Integer = 0
                    Dim count As Integer = CurXSurveys.Count
                    ' CurXSurveys is searched 1-based, in order, for the first survey whose
                    ' TrajUid matches the notified uid. iCuogID stays 0 when nothing matches, and
                    ' the reload is then skipped.
                    For j As Integer = 1 To count
                        cuog = CurXSurveys(j)
                        If cuog.TrajUid = strSurveyUid Then
                            iCuogID = cuog.SurveyID
                            Exit For
                        End If
                    Next
                    If iCuogID > 0 Then
                        StartTime = Now
                        Dim result As WITSML_1_3_1_1.obj_trajectorys
                        'Get specify trajectory Information.
                        result = GetDataFromServer(strBoreUid, intBoreID, strSurveyUid,
                                                           "", "one_trajectory", "")
                        If result IsNot Nothing AndAlso result.trajectory.Count = 1 Then
                            'Advance insert.
                            UpdateFromWITSML(iCuogID, result, False, 0, False)
                        End If
                    End If
                Case "trajectory deleted"
                    'Delete current trajectory from the grid.
                    Dim cuog As XSurv
                    Dim iCuogID As Integer = 0

                    Dim count As Integer = CurXSurveys.Count
                    ' Same first-match search as the update case. Here iCuogID is passed to
                    ' DeleteSelectedCurve as found, including 0 when no survey matches.
                    For j As Integer = 1 To count
                        cuog = CurXSurveys(j)
                        If cuog.TrajUid = strSurveyUid Then
                            iCuogID = cuog.SurveyID
                            Exit For
                        End If
                    Next
                    frm3D.DeleteSelectedCurve(iCuogID, False)
                Case "target added"
                    ' The server reply is cast to a target list and loaded with the flag False for
                    ' an add and True for an update, so both cases share one loader.
                    Dim oTargets = CType(GetDataFromServer(strBoreUid, intBoreID, strSurveyUid,
                                                        "", "targets", ""), WITSML_1_3_1_1.obj_targets)
                    LoadTargetFromTargetList_Modified(oTargets, False)
                Case "target updated"
                    Dim oTargets = CType(GetDataFromServer(strBoreUid, intBoreID, strSurveyUid,
                                                        "", "targets", ""), WITSML_1_3_1_1.obj_targets)
                    LoadTargetFromTargetList_Modified(oTargets, True)
                Case "target deleted"
                    Dim count As Integer = frm3D.XTARGETS.Count
                    ' Only the first target that is not deleted, has a non-null uid and matches is
                    ' removed. DeleteSelectedTarget receives only a flag, so the shared IndTarget
                    ' is set to that target's index just before the call.
                    For idx As Integer = 1 To count
                        Dim drr As XTarget = frm3D.XTARGETS(idx)
                        If Not drr.IsDeleted AndAlso Not IsDBNull(drr.TargetUid) AndAlso drr.TargetUid = strSurveyUid Then
                            IndTarget = drr.Index
                            frm3D.DeleteSelectedTarget(False)
                            Exit For
                        End If
                        drr = Nothing
                    Next

            End Select
        Next
    End Sub

#Region "Target"
    ''' <summary>
    ''' Sends target i of frm3D.XTARGETS to the store: 1 adds, 2 updates, 3 deletes, and 0 returns
    ''' at once. A single obj_target inside an obj_targets wrapper is always sent. The row's
    ''' TargetInfo is read for every activity, including deletes.
    ''' </summary>
    Public Sub AddUpdateDelete_Target(ByVal w As WMLS, ByVal i As Integer, ByVal WellID As String, ByVal intActivity As Integer)
        If intActivity = 0 Then Exit Sub

        Dim specTarget As New WITSML_1_3_1_1.obj_targets
        specTarget.target = New WITSML_1_3_1_1.obj_target() {New WITSML_1_3_1_1.obj_target}
        Dim drXT As Dataset_Target.TARGETSRow = frm3D.XTARGETS(i).TargetInfo

        Select Case intActivity
            Case 1, 2
                With specTarget.target(0)
                    '-----------------Begin Mandatory information---------------------------------------
                    .uidWell = WellID
                    ' The row's Field2 holds the wellbore uid and Field3 the target uid. An add
                    ' creates both and an update reads them back, so an update is only correct
                    ' after an add has stored them.
                    Select Case intActivity
                        Case 1
                            'For new target.
                            .uidWellbore = CurXSurveys(CStr(indexCurrentCurve)).WellboreUid
                            drXT.Field2 = .uidWellbore
                            Dim ExistName As Boolean = False
                            Dim count As Integer = frm3D.XTARGETS.Count
                            ' A target uid is made unique by name: if any other target shares this
                            ' name, the uid becomes NAME_i. For example, a second "T1" at index 3
                            ' gets "T1_3", while a lone "T1" keeps "T1". The row itself is
                            ' excluded from the check.
                            For j As Integer = 1 To count
                                If j <> i Then
                                    If frm3D.XTARGETS(j).TargetInfo.NAME = drXT.NAME Then
                                        ExistName = True
                                    End If
                                End If
                            Next
                            If ExistName Then .uid = drXT.NAME & "_" & i Else .uid = drXT.NAME
                            drXT.Field3 = .uid
                            .nameWell = curJob.wellname
                            .nameWellbore = CurXSurveys(CStr(indexCurrentCurve)).WellboreName
                            .name = drXT.NAME
                            'Field2 = wellbore uid, Field3 = target uid.
                        Case 2
                            .uidWellbore = drXT.Field2
                            .uid = drXT.Field3
                            .name = drXT.NAME
                    End Select
                    Call AssignLengthMeasure(.dispNsCenter, drXT.Northing)
                    Call AssignLengthMeasure(.dispEwCenter, drXT.Easting)
                    Call AssignVerticalDepth(.tvd, drXT.TVD)
                    Call AssignLengthMeasure(.dispNsOffset, 0.0)
                    Call AssignLengthMeasure(.dispEwOffset, 0.0)
                    ' Thickness is split evenly above and below the target plane, so a thickness
                    ' of 20 sends 10 and 10.
                    Call AssignLengthMeasure(.thickAbove, drXT.Thickness / 2.0)
                    Call AssignLengthMeasure(.thickBelow, drXT.Thickness / 2.0)
                    Call AssignAngleMeasure(.dip, drXT.RKB_DIP)
                    Call AssignAngleMeasure(.strike, drXT.RKB_DIRECTION)
                    Call AssignAngleMeasure(.rotation, drXT.Rotation)
                    ' Side_A and Side_B are full side lengths and are halved into the semi-axis
                    ' fields. For hardline and leaseline shapes the minor axis is later
                    ' overwritten with Field5.
                    Call AssignLengthMeasure(.lenMajorAxis, drXT.Side_A / 2.0)
                    Call AssignLengthMeasure(.widMinorAxis, drXT.Side_B / 2.0)

                    .typeTargetScope = GetTypeTargetScope(drXT.SHAPE)
                    .typeTargetScopeSpecified = True
                    ' The azimuth reference flag is True whenever the project north reference is
                    ' anything other than NSAT_GTN.
                    Call AssignAziRef(.aziRef, CurProject.NorthRef <> North.NSAT_GTN)
                    Call AssignTargetCategory(.catTarg)

                    ' iX and iY are not assigned anywhere in this method, so the section origin
                    ' and the location are sent with their default value 0.
                    Dim iX As Double, iY As Double
                    If .typeTargetScope = WITSML_1_3_1_1.TargetScope.hardLine OrElse .typeTargetScope = WITSML_1_3_1_1.TargetScope.leaseline Then
                        Call AssignLengthMeasure(.dispNsSectOrig, iX)
                        Call AssignLengthMeasure(.dispEwSectOrig, iY)
                    End If
                    Call GetLocation(.location, iX, iY)
                    '-----------------End Mandatory information---------------------------------------
                    Try
                        If (.typeTargetScope = WITSML_1_3_1_1.TargetScope.hardLine OrElse .typeTargetScope = WITSML_1_3_1_1.TargetScope.leaseline) Then
                            Call AssignLengthMeasure(.widMinorAxis, drXT.Field5)
                            ' The buffer has 501 slots (0 to 500). Polygon sections are written
                            ' only when the points table has at least two rows.
                            Dim arrSection(500) As WITSML_1_3_1_1.cs_targetSection
                            If frm3D.XTARGETS(i).PointsTable IsNot Nothing AndAlso frm3D.XTARGETS(i).PointsTable.Rows.Count > 1 Then
                                Dim j As Integer
                                ' Each point row becomes one numbered section "ts-n" holding one
                                ' location "loc-n", with localX and localY taken from the "X
                                ' Point" and "Y Point" columns. The length unit is ft when LENUNIT
                                ' is set and m otherwise.
                                For j = 0 To frm3D.XTARGETS(i).PointsTable.Rows.Count - 1 'save change
                                    arrSection(j) = New WITSML_1_3_1_1.cs_targetSection
                                    arrSection(j).sectNumber = j + 1
                                    arrSection(j).uid = "ts-" & j + 1
                                    Dim oTargetSectionLoc(0) As WITSML_1_3_1_1.cs_location
                                    oTargetSectionLoc(0) = New WITSML_1_3_1_1.cs_location
                                    With oTargetSectionLoc(0)
                                        .uid = "loc-" & j + 1
                                        Dim oLocItemsElementName(1) As WITSML_1_3_1_1.ItemsChoiceType
                                        oLocItemsElementName(0) = New WITSML_1_3_1_1.ItemsChoiceType
                                        oLocItemsElementName(0) = WITSML_1_3_1_1.ItemsChoiceType.localX
                                        oLocItemsElementName(1) = New WITSML_1_3_1_1.ItemsChoiceType
                                        oLocItemsElementName(1) = WITSML_1_3_1_1.ItemsChoiceType.localY
                                        .ItemsElementName = oLocItemsElementName
                                        Dim tagetSectLocItemsVal(1) As WITSML_1_3_1_1.lengthMeasure
                                        tagetSectLocItemsVal(0) = New WITSML_1_3_1_1.lengthMeasure
                                        tagetSectLocItemsVal(0).uom = IIf(LENUNIT, WITSML_1_3_1_1.lengthUom.ft, WITSML_1_3_1_1.lengthUom.m)
                                        tagetSectLocItemsVal(0).Value = CDbl(frm3D.XTARGETS(i).PointsTable.Rows(j).Item("X Point"))

                                        tagetSectLocItemsVal(1) = New WITSML_1_3_1_1.lengthMeasure
                                        tagetSectLocItemsVal(1).uom = IIf(LENUNIT, WITSML_1_3_1_1.lengthUom.ft, WITSML_1_3_1_1.lengthUom.m)
                                        tagetSectLocItemsVal(1).Value = CDbl(frm3D.XTARGETS(i).PointsTable.Rows(j).Item("Y Point"))

                                        .Items = tagetSectLocItemsVal
                                    End With

                                    arrSection(j).location = oTargetSectionLoc
                                Next
                                ' After the For loop, j equals the row count, so the buffer is
                                ' trimmed to exactly the filled sections. With 4 rows, j is 4 and
                                ' the array keeps indices 0 to 3.
                                ReDim Preserve arrSection(j - 1)
                                .targetSection = arrSection
                            End If
                        End If
                    Catch ex As Exception
                        ' A failure while building sections is logged, and shown only in
                        ' DebugMode. The rest of the target is still sent, without sections.
                        Call LogException(ex, "", "")
                        If (DebugMode) Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
                    End Try

                    ' Field6 is defaulted to 0 in the row itself so that CInt never sees DBNull
                    ' when it is passed as IsInner.
                    If IsDBNull(drXT.Field6) Then
                        drXT.Field6 = 0
                    End If
                    Call GetCustomDataForTarget(.customData, drXT.Texture_Name, drXT.Color,
                        drXT.Translucency, CInt(drXT.Field6))
                End With
            Case 3
                ' A deleted target's row is gone by now, so its wellbore comes from the server's
                ' copy of the uid the target kept.
                Dim stored As WITSML_1_3_1_1.obj_targets = CType(GetDataFromServer(WellID, "", "", "", "GetTarget_List_2", ""), WITSML_1_3_1_1.obj_targets)
                If stored Is Nothing OrElse stored.target Is Nothing Then Exit Sub
                ' The stored target is matched by the local TargetUid. If the server does not know
                ' it, nothing is deleted.
                Dim storedTarget As WITSML_1_3_1_1.obj_target = stored.target.FirstOrDefault(Function(t) t.uid = frm3D.XTARGETS(i).TargetUid)
                If storedTarget Is Nothing Then Exit Sub
                With specTarget.target(0)
                    .uidWell = WellID
                    .uidWellbore = storedTarget.uidWellbore
                    .uid = storedTarget.uid
                End With
        End Select

        ' The same serialized object serves all three store calls. Only the WMLS method chosen
        ' below differs.
        Dim objString As String = Program.SerializeObject(specTarget, GetType(WITSML_1_3_1_1.obj_targets))
        Dim msg As String = ""
        Dim returnValue As Short = -1
        Select Case intActivity
            Case 1  'Added
                returnValue = w.WMLS_AddToStore("target", objString, "", "", msg)
                ' A return value of 1 means success, and msg then carries the uid the server
                ' assigned. It replaces the locally built uid in both Field3 and the target's
                ' TargetUid.
                If returnValue = 1 Then
                    drXT("Field3") = msg
                    frm3D.XTARGETS(i).TargetUid = msg 'TargetUid
                    '-----------------------------Add into method------------------------------
                    SearchAndAdd(strUpdatedTargetUids, ("`" + drXT.Field3 + "`"), False, "`"c)
                Else

                End If
            Case 2  'Updated
                returnValue = w.WMLS_UpdateInStore("target", objString, "", "", msg)
                If returnValue = 1 Then
                    '-----------------------------Add into method------------------------------
                    SearchAndAdd(strUpdatedTargetUids, ("`" + drXT.Field3 + "`"), False, "`"c)
                Else

                End If
            Case 3  'Deleted
                ' The result of the delete is not checked, and the local row is not changed here.
                returnValue = w.WMLS_DeleteFromStore("target", objString, "", "", msg)
        End Select
    End Sub
#End Region

#Region "Message"
    ''' <summary>
    ''' Returns up to ten message uids, newest first: the server list is walked from its last entry
    ''' backwards, and uids starting with "HERT_Message" are skipped.
    ''' </summary>
    Public Function GetMessageList(ByVal WellID As String, ByVal WellboreUid As String) As String()
        Dim lstMessage(10) As String
        Dim resultMessage As WITSML_1_3_1_1.obj_messages
        'Get Message (formation) Information.

        resultMessage = GetDataFromServer(WellID, WellboreUid, "", "", "GetMessage_List", "")

        ' A missing list, or a list of at most one message, yields a one-element array holding
        ' Nothing rather than an empty array.
        If resultMessage Is Nothing OrElse resultMessage.message Is Nothing OrElse resultMessage.message.Count <= 1 Then
            ReDim lstMessage(0)
            lstMessage(0) = Nothing
            Return lstMessage
        Else
            Dim j As Integer = -1
            Dim count As Integer = resultMessage.message.Count - 1
            For i As Integer = count To 0 Step -1
                If Not resultMessage.message(i).uid.StartsWith("HERT_Message") Then
                    j += 1
                    lstMessage(j) = resultMessage.message(i).uid

                    ' Scanning stops once ten uids are collected (j = 9). With 15 messages, only
                    ' the last ten that are not HERT messages are kept.
                    If j = 9 Then
                        Exit For
                    End If
                End If
            Next
            ' The array is trimmed to the uids actually found. If every message was skipped, j
            ' stays -1 and the result is empty.
            ReDim Preserve lstMessage(j)
            Return lstMessage
        End If
    End Function
    ''' <summary>
    ''' Writes one message (log event) under the given wellbore. The requested activity may be
    ''' switched according to whether the message already exists on the server, so the caller's
    ''' 1/2/3 is a request rather than a fixed operation.
    ''' </summary>
    Public Sub AddUpdateDelete_Message(ByVal w As WMLS, ByVal WellID As String, ByVal WellboreUid As String, ByVal MessageUid As String, ByVal strContent As String, ByVal intActivity As Integer)
        If intActivity = 0 Then Exit Sub
        If colWells.Count = 0 Then Exit Sub

        'Add object well and Wellbore into the server before add, edit or delete trajectory.
        Dim result As Boolean = AddWellboreToServer(WellID, colWells(1).WellName, WellboreUid, WellboreUid, "", "", "")
        If Not result Then Exit Sub

        'Get current message information.
        Dim resultGet As WITSML_1_3_1_1.obj_messages = GetDataFromServer(WellID, WellboreUid, MessageUid, "", "GetMessage_ReqAll", "")
        'If we don't have any message in list
        If resultGet Is Nothing OrElse resultGet.message Is Nothing OrElse resultGet.message.Count = 0 Then
            'Next we only delete Message/Log Event
            If intActivity = 3 Then
                Exit Sub
                'Next when we edit Message/Log Event
                'that mean need add this new/modified Message/Log Event back
            ElseIf intActivity = 2 Then
                intActivity = 1
            End If
        Else
            'when we add a new Message/Log Event
            'If exist that then we will update on it
            If intActivity = 1 Then
                intActivity = 2
            End If
        End If

        Dim result1 As New WITSML_1_3_1_1.obj_messages
        result1.message = New WITSML_1_3_1_1.obj_message() {New WITSML_1_3_1_1.obj_message}
        With result1.message(0)
            '-----------------Begin Mandatory information---------------------------------------
            .uidWell = WellID
            .uidWellbore = WellboreUid
            .uid = MessageUid
            ' The timestamp is the current UTC time in ISO form, with up to three fractional
            ' digits (FFF drops trailing zeros), ending in Z.
            .dTim = Format(Now.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")

            Select Case intActivity
                Case 1
                    .nameWell = colWells(1).WellName
                    .nameWellbore = WellboreUid
                    .name = MessageUid
                    .messageText = strContent
                Case 2
                    .messageText = strContent
                    ' An update changes the text, and sets the name only for the message with uid
                    ' "HERT_Message1".
                    If MessageUid = "HERT_Message1" Then .name = MessageUid
            End Select
        End With

        Dim objString As String = Program.SerializeObject(result1, GetType(WITSML_1_3_1_1.obj_messages))
        Dim msg As String = ""
        Dim returnValue As Short = -1
        Select Case intActivity
            Case 1  'Added
                returnValue = w.WMLS_AddToStore("message", objString, "", "", msg)
                If returnValue = 1 Then
                Else

                End If
            Case 2  'Updated
                returnValue = w.WMLS_UpdateInStore("message", objString, "", "", msg)
                If returnValue = 1 Then
                Else

                End If
            Case 3  'Deleted
                ' The delete sends the server's own copy fetched above rather than the object
                ' built here, so the request carries the stored message's full identity.
                objString = Program.SerializeObject(resultGet, GetType(WITSML_1_3_1_1.obj_messages))
                returnValue = w.WMLS_DeleteFromStore("message", objString, "", "", msg)
                If returnValue = 1 Then
                    MessageBox.Show(msg)
                Else

                End If
        End Select
    End Sub
#End Region

#Region "Formation Layer"
    ''' <summary>
    ''' Writes every row of workingFormation as formation markers in one request. The marker array
    ''' is sized to the row count, and each row i maps to marker i.
    ''' </summary>
    Public Sub AddUpdateLayers(ByVal w As WMLS, ByVal ID As Integer, ByVal WellID As String, ByVal WellboreID As String,
                               ByVal intActivity As Integer, ByRef workingFormation As DataTable)
        If intActivity = 0 Then Exit Sub
        If workingFormation.Rows.Count = 0 Then Exit Sub

        Dim intFrom As Integer = 0
        Dim intTo As Integer = workingFormation.Rows.Count - 1

        Dim specLayer As New WITSML_1_3_1_1.obj_formationMarkers
        specLayer.formationMarker = New WITSML_1_3_1_1.obj_formationMarker(intTo) {}
        Dim specWell As Well = colWells.GetWellWithWellUid(WellID)

        Dim WellName As String = ""
        Dim BoreName As String = ""
        ' Well and wellbore names are filled only for adds whose survey ID is in CurXSurveys;
        ' otherwise they are sent as empty strings.
        If intActivity = 1 AndAlso CurXSurveys.IsContain(CStr(ID)) Then
            WellName = colWells(1).WellName
            BoreName = CurXSurveys(CStr(ID)).WellboreName
        End If

        Select Case intActivity
            Case 1, 2
                For i As Integer = intFrom To intTo
                    specLayer.formationMarker(i) = New WITSML_1_3_1_1.obj_formationMarker
                    With specLayer.formationMarker(i)
                        '-----------------Begin Mandatory information---------------------------------------
                        .uidWell = WellID
                        .uidWellbore = WellboreID
                        Select Case intActivity
                            Case 1
                                ' On add, uids are positional: row 0 becomes "Layer-1", row 1
                                ' "Layer-2", and so on. Updates instead use the uid kept in each
                                ' row's Field6.
                                .uid = "Layer-" & i + 1
                                .nameWell = WellName
                                .nameWellbore = BoreName
                            Case 2
                                .uid = workingFormation.Rows(i).Item("Field6")
                        End Select
                        .name = workingFormation.Rows(i).Item("Name")
                        Call AssignVerticalDepth(.tvdPrognosed, workingFormation.Rows(i).Item("Top"))
                        Call AssignMeasuredDepthCoord(.mdTopSample, 0)
                        ' Bed thickness is the absolute distance between Top and Bottom, so Top
                        ' 1200 and Bottom 1150 give 50 whichever order they are in.
                        Dim dblThick As Double = Abs(workingFormation.Rows(i).Item("Bottom") - workingFormation.Rows(i).Item("Top"))
                        Call AssignLengthMeasure(.thicknessBed, dblThick)
                        Call AssignAngleMeasure(.dip, workingFormation.Rows(i).Item("Dip_Angle"))
                        Call AssignAngleMeasure(.dipDirection, workingFormation.Rows(i).Item("Dip_Direction"))
                        .nameFormation = workingFormation.Rows(i).Item("Pattern")
                        .description = workingFormation.Rows(i).Item("description")
                        '-----------------End Mandatory information---------------------------------------
                    End With
                Next
        End Select

        Dim objString As String = Program.SerializeObject(specLayer, GetType(WITSML_1_3_1_1.obj_formationMarkers))
        ' Any "utf-16" text in the serialized string, such as an encoding declaration, is
        ' rewritten to "utf-8" before the string goes to the store.
        objString = objString.Replace("utf-16", "utf-8")

        Dim msg As String = ""
        Dim returnValue As Short
        Select Case intActivity
            Case 1  'Added
                returnValue = w.WMLS_AddToStore("formationMarker", objString, "", "", msg)
                If returnValue = 1 Then
                Else

                End If
            Case 2  'Updated
                returnValue = w.WMLS_UpdateInStore("formationMarker", objString, "", "", msg)
            Case 3  'Deleted
                returnValue = w.WMLS_DeleteFromStore("formationMarker", objString, "", "", msg)
        End Select
    End Sub
    ''' <summary>
    ''' Writes the single formation row ind, unlike AddUpdateLayers, which sends the whole table. On
    ''' add the server assigns the uid.
    ''' </summary>
    Public Sub AddUpdateDelete_FormationLayer(ByVal w As WMLS, ByVal ID As Integer, ByVal ind As Integer,
                ByVal WellID As String, ByVal WellboreID As String, ByVal TrajectoryUid As String, ByVal intActivity As Integer, ByRef workingFormation As DataTable)
        If intActivity = 0 Then Exit Sub

        Dim specLayer As New WITSML_1_3_1_1.obj_formationMarkers
        specLayer.formationMarker = New WITSML_1_3_1_1.obj_formationMarker() {New WITSML_1_3_1_1.obj_formationMarker}
        Select Case intActivity
            Case 1, 2
                With specLayer.formationMarker(0)
                    '-----------------Begin Mandatory information---------------------------------------
                    .uidWell = WellID
                    .uidWellbore = WellboreID
                    ' An add sends no uid, so the server chooses one. Updates and deletes need the
                    ' uid saved in Field6 by an earlier successful add.
                    If intActivity = 2 Then
                        .uid = workingFormation.Rows(ind).Item("Field6")
                    End If
                    .name = workingFormation.Rows(ind).Item("Name")
                    Call AssignVerticalDepth(.tvdPrognosed, workingFormation.Rows(ind).Item("Top"))
                    Dim dblThick As Double = Abs(workingFormation.Rows(ind).Item("Bottom") - workingFormation.Rows(ind).Item("Top"))
                    Call AssignLengthMeasure(.thicknessBed, dblThick)
                    Call AssignAngleMeasure(.dip, workingFormation.Rows(ind).Item("Dip_Angle"))
                    Call AssignAngleMeasure(.dipDirection, workingFormation.Rows(ind).Item("Dip_Direction"))
                    .nameFormation = workingFormation.Rows(ind).Item("Pattern")
                    .description = workingFormation.Rows(ind).Item("description")
                    ' GetSessionID only makes sure customData exists. GetTrajectoryUid then
                    ' records which trajectory this layer belongs to.
                    Call GetSessionID(.customData)
                    Call GetTrajectoryUid(.customData, TrajectoryUid)
                    '-----------------End Mandatory information---------------------------------------
                End With
            Case 3
                With specLayer.formationMarker(0)
                    .uidWell = WellID
                    .uidWellbore = WellboreID
                    .uid = workingFormation.Rows(ind).Item("Field6")
                End With
        End Select

        Dim objString As String = Program.SerializeObject(specLayer, GetType(WITSML_1_3_1_1.obj_formationMarkers))
        Dim msg As String = ""
        Dim returnValue As Short
        Select Case intActivity
            Case 1  'Added
                returnValue = w.WMLS_AddToStore("formationMarker", objString, "", "", msg)
                If returnValue = 1 Then
                    ' The server's uid is stored in the row's Field6, and later update and delete
                    ' calls for this row rely on it.
                    workingFormation.Rows(ind).Item("Field6") = msg
                Else

                End If
            Case 2  'Updated
                returnValue = w.WMLS_UpdateInStore("formationMarker", objString, "", "", msg)
            Case 3  'Deleted
                returnValue = w.WMLS_DeleteFromStore("formationMarker", objString, "", "", msg)
        End Select
    End Sub

    ''' <summary>
    ''' customData is ByRef, so a newly created object replaces the caller's Nothing field before
    ''' trajectoryuid is set on it.
    ''' </summary>
    Public Sub GetTrajectoryUid(ByRef customData As WITSML_1_3_1_1.cs_customData, ByVal trajectoryuid As String)
        If customData Is Nothing Then customData = New WITSML_1_3_1_1.cs_customData
        customData.trajectoryuid = trajectoryuid
    End Sub
    ''' <summary>
    ''' Only allocates customData when it is Nothing; an existing object is left untouched.
    ''' </summary>
    Public Sub GetSessionID(ByRef customData As WITSML_1_3_1_1.cs_customData)
        If customData Is Nothing Then
            customData = New WITSML_1_3_1_1.cs_customData
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Records a target's display settings (texture, color, translucency and the inner flag) in
    ''' customData, creating it first if needed and overwriting these four fields.
    ''' </summary>
    Public Sub GetCustomDataForTarget(ByRef customData As WITSML_1_3_1_1.cs_customData, ByVal strTexture As String, ByVal intColor As Integer, ByVal intTranslucency As Integer, ByVal intIsInner As Integer)
        If customData Is Nothing Then
            customData = New WITSML_1_3_1_1.cs_customData
        End If
        With customData
            .Texture = strTexture
            .Color = intColor
            .Translucency = intTranslucency
            .IsInner = intIsInner
        End With
    End Sub
    ''' <summary>
    ''' Records the curve type, RKB and color in customData, creating it when it is Nothing. The
    ''' four target fields above are left as they are.
    ''' </summary>
    Public Sub GetCurvePropertiesInCustom(ByRef customData As WITSML_1_3_1_1.cs_customData,
        ByVal strCurveType As String, ByVal dblRKB As Double, ByVal intColor As Integer)
        If customData Is Nothing Then
            customData = New WITSML_1_3_1_1.cs_customData
        End If
        With customData
            .curveType = strCurveType
            .curveRKB = dblRKB
            .Color = intColor
        End With
    End Sub
End Module
