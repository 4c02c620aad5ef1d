Imports System.IO.UnmanagedMemoryStream
Imports System.Math
Imports TrueVision3D
Imports HawkeyeCommandLine
Imports System.Management
Imports System.Xml.Serialization


Partial Public Class Form3D
    Inherits System.Windows.Forms.Form


#Region "Datagrid data lookup routines"

    Private Sub CtrlCOMMANDLINE1_CheckCommand(ByVal strCommand As String) Handles CtrlCOMMANDLINE1.CheckCommand
        Dim intCommaIndex As Integer
        Dim intColonIndex As Integer
        Dim strToken As String
        Dim strTargetName As String
        Dim strCurrentToken As String
        Dim intTokenCount As Integer
        Dim strCmnd As String = Mid(Me.CtrlCOMMANDLINE1.Typearray(Me.CtrlCOMMANDLINE1.Parmcnt - 1), 3, Me.CtrlCOMMANDLINE1.Typearray(Me.CtrlCOMMANDLINE1.Parmcnt - 1).Length - 3).ToUpper
        Me.CtrlCOMMANDLINE1.arrObject = New String(200) {}
        intTokenCount = -1

        Select Case strCmnd

            Case "TARGET"
                'SURVEY** - 5/26/09 
                Me.CtrlCOMMANDLINE1.COMMANDS = strCommand.Split("|")

                If Me.CtrlCOMMANDLINE1.COMMANDS.GetUpperBound(0) > 0 Then
                    strTargetName = ""

                    For i = 0 To Me.CtrlCOMMANDLINE1.COMMANDS.GetUpperBound(0)
                        strToken = Me.CtrlCOMMANDLINE1.COMMANDS(i)

                        If strToken <> "" Then
                            intColonIndex = InStr(strToken, ":")
                            strCurrentToken = strToken.Substring(0, Max(intColonIndex - 1, 0))

                            Select Case strCurrentToken
                                Case "TARGETDEF1", "T1", "TNSEW", "TARGETDEF2", "T2", "TCLDIR", "TARGETDEF3", "T3", "TLATLONG", "TARGETDEF4", "T4", "TGRIDYX"
                                    'target name will be first entry on target line m
                                    intCommaIndex = InStr(strToken, ",")
                                    strTargetName = strToken.Substring(intColonIndex, intCommaIndex - intColonIndex - 1)
                                    intTokenCount = intTokenCount + 1
                                    GrowCommandObjects(intTokenCount)
                                    Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = strTargetName

                                Case Else

                            End Select

                        End If

                    Next i

                End If

                If Me.CtrlCOMMANDLINE1.strSelectedOption = "SLOT" Then
                    Dim cntXTARGETS As Integer = XTARGETS.Count
                    For indXTargets As Integer = 1 To cntXTARGETS
                        Dim targetsrow As Dataset_Target.TARGETSRow = XTARGETS(indXTargets).TargetInfo
                        If XTARGETS(indXTargets).IsDeleted = False Then
                            If targetsrow.SLOT_Assigned = CurProject.LastDrillingSite Then
                                If targetsrow.TARGETTYPE = "SHAPE" Then
                                    If targetsrow.SHAPE <> "HARD LINE" And targetsrow.SHAPE <> "LEASE LINE" Then
                                        intTokenCount = intTokenCount + 1
                                        GrowCommandObjects(intTokenCount)
                                        Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = XTARGETS(indXTargets).TargetInfo.NAME
                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    Dim cntXTARGETS As Integer
                    If Me.CtrlCOMMANDLINE1.COMMANDS.GetUpperBound(0) >= 0 Then
                        For i As Integer = 0 To Me.CtrlCOMMANDLINE1.COMMANDS.GetUpperBound(0)

                            strToken = Me.CtrlCOMMANDLINE1.COMMANDS(i)
                            intColonIndex = InStr(strToken, ":")
                            strCurrentToken = strToken.Substring(0, Max(intColonIndex - 1, 0))

                            Select Case strCurrentToken
                                Case "J", "SLANTDLS", "SLANT", "SLANTWELL"
                                    intTokenCount = intTokenCount + 1
                                    GrowCommandObjects(intTokenCount)
                                    Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = "Target Array"
                                    Exit For
                                Case "SLANTKOP", "SK"
                                    cntXTARGETS = XTARGETS.Count
                                    For indXTargets As Integer = 1 To cntXTARGETS
                                        Dim targetsrow As Dataset_Target.TARGETSRow = XTARGETS(indXTargets).TargetInfo
                                        If XTARGETS(indXTargets).IsDeleted = False Then
                                            If targetsrow.Struct_ID = CurProject.LastStructure Then
                                                If targetsrow.TARGETTYPE = "PLANE" Then
                                                    If targetsrow.SHAPE = "LITH" Then
                                                        intTokenCount = intTokenCount + 1
                                                        GrowCommandObjects(intTokenCount)
                                                        Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = XTARGETS(indXTargets).TargetInfo.NAME
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                Case Else
                            End Select

                        Next i
                    End If

                    cntXTARGETS = XTARGETS.Count
                    For indXTargets As Integer = 1 To cntXTARGETS
                        Dim targetsrow As Dataset_Target.TARGETSRow = XTARGETS(indXTargets).TargetInfo
                        If XTARGETS(indXTargets).IsDeleted = False Then
                            If targetsrow.Struct_ID = CurProject.LastStructure Then
                                If targetsrow.TARGETTYPE = "SHAPE" Then
                                    If targetsrow.SHAPE <> "HARD LINE" And targetsrow.SHAPE <> "LEASE LINE" Then
                                        intTokenCount = intTokenCount + 1
                                        GrowCommandObjects(intTokenCount)
                                        Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = XTARGETS(indXTargets).TargetInfo.NAME
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)
                Exit Select 'SURVEY**

            Case "TARGETPLANE"

                Dim cntXTARGETS As Integer = XTARGETS.Count
                For indXTargets As Integer = 1 To cntXTARGETS
                    Dim targetsrow As Dataset_Target.TARGETSRow = XTARGETS(indXTargets).TargetInfo
                    If XTARGETS(indXTargets).IsDeleted = False Then


                        If targetsrow.SHAPE = "LITH" Then

                            intTokenCount = intTokenCount + 1
                            GrowCommandObjects(intTokenCount)
                            Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = XTARGETS(indXTargets).TargetInfo.NAME
                        End If
                    End If
                Next

                If intTokenCount = -1 Then
                    Me.CtrlCOMMANDLINE1.arrObject(0) = "None"
                    intTokenCount = 0
                End If
                ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)
                Exit Select


            Case "WELLPATH"

                'DO NOT EDIT THE FOLLOWING 12 LINES BELOW - LOOK UP STRFILEDISPLAY - 9/20/2011
                For ind As Integer = 1 To CurXSurveys.Count
                    If CurXSurveys(ind).SlotID = CurProject.LastDrillingSite Then
                        If CurXSurveys(ind).IsDeleted = False Then
                            intTokenCount = intTokenCount + 1
                            GrowCommandObjects(intTokenCount)
                            Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = CurXSurveys(ind).Curvename
                        End If
                    End If
                Next

                ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)
                Exit Select




            Case "STRUCTURE"

                Me.StructTableAdapter.Connection.ConnectionString = ConnectString

                Me.StructTableAdapter.ClearBeforeFill = True

                Me.StructTableAdapter.FillByProjectID(Me.DataSet_Target.Struct, CType(CurProject.Project_ID, Integer?))

                For i = 0 To Me.DataSet_Target.Struct.Rows.Count - 1
                    intTokenCount = intTokenCount + 1
                    GrowCommandObjects(intTokenCount)
                    Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = CStr(Me.DataSet_Target.Struct.Rows(i).Item("Structure_Name"))
                Next i

                ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)
                Exit Select

            Case "SLOT"

                Me.SlotsTableAdapter.Connection.ConnectionString = ConnectString

                Me.SlotsTableAdapter.ClearBeforeFill = True

                Me.SlotsTableAdapter.FillByProjectID(Me.DataSet_Target.Slots, CType(CurProject.Project_ID, Integer?))

                For i = 0 To Me.DataSet_Target.Slots.Rows.Count - 1
                    intTokenCount = intTokenCount + 1
                    GrowCommandObjects(intTokenCount)
                    Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = CStr(Me.DataSet_Target.Slots.Rows(i).Item("Slot_Name"))
                Next i

                ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)
                Exit Select

            Case "JOB"

                Me.TblJOBTableAdapter.Connection.ConnectionString = ConnectString

                Me.TblJOBTableAdapter.ClearBeforeFill = True

                Me.TblJOBTableAdapter.Fill(Me.DataSet_Target.tblJOB)

                For i = 0 To Me.DataSet_Target.tblJOB.Rows.Count - 1
                    intTokenCount = intTokenCount + 1
                    GrowCommandObjects(intTokenCount)
                    Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = CStr(Me.DataSet_Target.tblJOB.Rows(i).Item("Job ID"))
                Next i

                ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)

                Exit Select

            Case "PROJECT"

                Me.TblProjectsTableAdapter.Connection.ConnectionString = ConnectString
                Me.TblProjectsTableAdapter.ClearBeforeFill = True
                Me.TblProjectsTableAdapter.FillByFieldID(Me.DataSet_Target.tblProjects, CurProject.FieldID)

                For i = 0 To Me.DataSet_Target.tblProjects.Rows.Count - 1
                    intTokenCount = intTokenCount + 1
                    GrowCommandObjects(intTokenCount)
                    Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = CStr(Me.DataSet_Target.tblProjects.Rows(i).Item("Project_Name"))
                Next i

                ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)

                Exit Select

            Case "OBJECT"

                Select Case Me.CtrlCOMMANDLINE1.strSelectedOption

                    Case "COMPANY/FIELD"
                        Me.CtrlCOMMANDLINE1.arrObject(0) = ""
                        ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(0)
                        Exit Select

                    Case "PROJECT"
                        Me.TblProjectsTableAdapter.Connection.ConnectionString = ConnectString
                        Me.TblProjectsTableAdapter.ClearBeforeFill = True
                        Me.TblProjectsTableAdapter.FillByFieldID(Me.DataSet_Target.tblProjects, CurProject.FieldID)

                        For i = 0 To Me.DataSet_Target.tblProjects.Rows.Count - 1
                            If Me.DataSet_Target.tblProjects.Rows(i).Item("ProjectID") <> CurProject.Project_ID Then
                                intTokenCount = intTokenCount + 1
                                GrowCommandObjects(intTokenCount)
                                Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = CStr(Me.DataSet_Target.tblProjects.Rows(i).Item("Project_Name"))
                            End If
                        Next i

                        If intTokenCount = -1 Then
                            Me.CtrlCOMMANDLINE1.arrObject(0) = "None"
                            intTokenCount = 0
                        End If

                        ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)
                        Exit Select


                    Case "STRUCTURE/PAD"

                        Me.StructTableAdapter.Connection.ConnectionString = ConnectString
                        Me.StructTableAdapter.ClearBeforeFill = True

                        Me.StructTableAdapter.FillByProjectID(Me.DataSet_Target.Struct, CType(CurProject.Project_ID, Integer?))

                        For i = 0 To Me.DataSet_Target.Struct.Rows.Count - 1
                            If Me.DataSet_Target.Struct.Rows(i).Item("Struct_ID") <> CurProject.LastStructure Then
                                intTokenCount = intTokenCount + 1
                                GrowCommandObjects(intTokenCount)
                                Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = CStr(Me.DataSet_Target.Struct.Rows(i).Item("Structure_Name"))
                            End If
                        Next i
                        If intTokenCount = -1 Then
                            Me.CtrlCOMMANDLINE1.arrObject(0) = "None"
                            intTokenCount = 0
                        End If
                        ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)
                        Exit Select

                    Case "SLOT/SITE"
                        Me.SlotsTableAdapter.Connection.ConnectionString = ConnectString
                        Me.SlotsTableAdapter.ClearBeforeFill = True
                        Me.SlotsTableAdapter.FillByProjectID(Me.DataSet_Target.Slots, CType(CurProject.Project_ID, Integer?))

                        For i = 0 To Me.DataSet_Target.Slots.Rows.Count - 1
                            If Me.DataSet_Target.Slots.Rows(i).Item("SLOT_ID") <> CurProject.LastDrillingSite Then
                                intTokenCount = intTokenCount + 1
                                GrowCommandObjects(intTokenCount)
                                Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = CStr(Me.DataSet_Target.Slots.Rows(i).Item("Slot_Name"))
                            End If
                        Next i

                        If intTokenCount = -1 Then
                            Me.CtrlCOMMANDLINE1.arrObject(0) = "None"
                            intTokenCount = 0
                        End If
                        ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)
                        Exit Select


                    Case "WELLPATH"

                        For i = 1 To CurXSurveys.Count
                            If CurXSurveys(i).IsDeleted = False Then
                                intTokenCount = intTokenCount + 1
                                GrowCommandObjects(intTokenCount)
                                Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = CurXSurveys(i).Curvename
                            End If
                        Next i
                        If intTokenCount = -1 Then
                            Me.CtrlCOMMANDLINE1.arrObject(0) = "None"
                            intTokenCount = 0
                        End If

                        ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)
                        Exit Select

                    Case "TARGET"
                        Dim cntXTARGETS As Integer = XTARGETS.Count
                        For indXTargets As Integer = 1 To cntXTARGETS
                            Dim targetsrow As Dataset_Target.TARGETSRow = XTARGETS(indXTargets).TargetInfo
                            If XTARGETS(indXTargets).IsDeleted = False Then
                                If targetsrow.TARGETTYPE = "SHAPE" Then
                                    If targetsrow.SHAPE <> "HARD LINE" And targetsrow.SHAPE <> "LEASE LINE" Then
                                        intTokenCount = intTokenCount + 1
                                        GrowCommandObjects(intTokenCount)
                                        Me.CtrlCOMMANDLINE1.arrObject(intTokenCount) = XTARGETS(indXTargets).TargetInfo.NAME
                                    End If
                                End If
                            End If
                        Next

                        If intTokenCount = -1 Then
                            Me.CtrlCOMMANDLINE1.arrObject(0) = "None"
                            intTokenCount = 0
                        End If
                        ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intTokenCount)
                        Exit Select
                End Select

        End Select

    End Sub

    Private Sub GrowCommandObjects(ByVal intIndex As Integer)
        If intIndex > Me.CtrlCOMMANDLINE1.arrObject.GetUpperBound(0) Then
            ReDim Preserve Me.CtrlCOMMANDLINE1.arrObject(intIndex * 2)
        End If
    End Sub

    Private Sub mnuStructureManager_Click(sender As System.Object, e As System.EventArgs)
        Dim frm = New frmStructure
        frm.ShowDialog()
    End Sub

#End Region

#Region "3D Graphics"

    Private Sub Timer1_Tick(sender As Object, e As EventArgs)
        If curObjectUsingTimer1 = "" Then Exit Sub
        Dim strObjectName As String = curObjectUsingTimer1
        Select Case strObjectName


            Case "XTargets"

                Timer1.Stop()
                Timer1.Enabled = False

                If XTARGETS(IndTarget).TargetMesh Is Nothing = False Then


                    If XTARGETS(IndTarget).TargetMesh Is Nothing = False Then


                        CreateHardLine(XTARGETS(IndTarget).TargetMesh, XTARGETS(IndTarget).PointsTable, CurTarget.WallThickness, XTARGETS(IndTarget).TargetInfo.Polysides,
                                     CBool(CurTarget.IsInner), False)

                        'this is to set the polysides in case it changed inside CreateHardLine
                        XTARGETS(IndTarget).PolySides = XTARGETS(IndTarget).TargetInfo.Polysides
                    End If

                End If
                blnRotationUpdownMouseWheelActive = False
            Case "chlProComparedCurves"
                DealWithCheckListBox(chlProComparedCurves, Timer1)

            Case "chlCompared_Alerts"
                DealWithCheckListBox(Me.chlCompared_Alerts, Me.Timer1)

        End Select

    End Sub

    Public Sub DealWithCheckListBox(curChlb As System.Windows.Forms.CheckedListBox, Timer1 As System.Windows.Forms.Timer)

        If blnExtend Then 'keeps the check list box in the extended mode so that all buttons and checkboxes can be seen
            curChlb.Height = chlProComparedCurvesHeight
        Else

            Dim boxTopLeft As New Point(0, 0)
            Dim boxBottomRight As New Point(curChlb.Width, curChlb.Height)

            Dim boxTopLeftOnDisplay As Point = curChlb.PointToScreen(boxTopLeft)
            Dim boxBottomRightOnDisplay As Point = curChlb.PointToScreen(boxBottomRight)

            If (Cursor.Position.X > boxTopLeftOnDisplay.X AndAlso
                    Cursor.Position.Y > boxTopLeftOnDisplay.Y) And
                    (Cursor.Position.X < boxBottomRightOnDisplay.X AndAlso
                    Cursor.Position.Y < boxBottomRightOnDisplay.Y) Then
            Else
                curChlb.Height = 19
                Timer1.Stop()
                Timer1.Enabled = False
            End If
        End If

    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Stop()
        Timer2.Enabled = False

        BlnScaledOnceFlag = False

        If blnProcessForWholeCurve = False Then
            If ClickedMesh Is Nothing = False Then


                Dim s As String = ClickedMesh.GetMeshName.Substring(0, 6)

                Select Case Strings.Left(ClickedMesh.GetMeshName, 6)

                    Case "Cylind", "Projec"
                        ClickedMesh.ScaleMesh(ClickedMesh.GetMeshScale.x / 2, ClickedMesh.GetMeshScale.y, ClickedMesh.GetMeshScale.z / 2)


                    Case "Casing"
                        ClickedMesh.ScaleMesh(ClickedMesh.GetMeshScale.x / 2, ClickedMesh.GetMeshScale.y, ClickedMesh.GetMeshScale.z / 2)

                    Case "Target"
                        ClickedMesh.ScaleMesh(ClickedMesh.GetMeshScale.x / 2, ClickedMesh.GetMeshScale.y / 2, ClickedMesh.GetMeshScale.z / 2)

                End Select
            End If
        Else
            If ScaleCurveID > 0 Then

                For i = 0 To CurXSurveys(CStr(ScaleCurveID)).xsurvey.Count - 2
                    Dim curmesh = StationMesh(i, CurXSurveys(CStr(ScaleCurveID)).IndexCurve)
                    With curmesh
                        .ScaleMesh(.GetMeshScale.x / 2, .GetMeshScale.y, .GetMeshScale.z / 2)
                    End With
                Next
                blnProcessForWholeCurve = False
            End If


        End If

    End Sub

    Private Sub Timer3_Tick(sender As Object, e As EventArgs)
        Timer3.Stop()
        Timer3.Enabled = False
        blnTimer3Waiting = False
    End Sub
#End Region



End Class
