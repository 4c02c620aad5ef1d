' Repositions lithology target planes in the 3D scene, either following the current point or back
' to fixed positions. When blnDynamicLithology is set, each visible, non-deleted LITHOLOGY target
' is placed relative to the current point, using its dip direction, dip and Yoffset, and is then
' rotated. Otherwise every such target is reset through SetTargetPosition. The shared flag
' blnFixedTargetPlanes makes that reset run once after dynamic mode ends, not on every call.
Imports System.Timers
Imports System.Math
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Xml.Serialization
Imports HawkeyeViewPoint
Imports Microsoft.ReportingServices
Imports Microsoft.Reporting.WinForms
Imports GemBox.Spreadsheet
Imports Ab3d.DirectX.Materials

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' LithRot goes straight into each mesh's Y rotation; any exception is logged instead of being
    ''' raised.
    ''' </summary>
    Private Sub ProcessUpdateTargetPlanes(ByVal LithRot As Double)
        Try
            If blnTargetListWorking Then Exit Sub
            If blnDynamicLithology Then
                ' Clearing the flag arms the one-time reset in the Else branch for when dynamic
                ' mode is switched off.
                blnFixedTargetPlanes = False
                If XTARGETS.Count > 0 Then
                    For i As Integer = 1 To XTARGETS.Count
                        Dim trow As Dataset_Target.TARGETSRow = XTARGETS.Item(i).TargetInfo
                        If XTARGETS.Item(i).IsDeleted Then
                        ElseIf trow.TARGETTYPE = "LITHOLOGY" Then
                            If trow.Visible Then
                                Dim rkbdir As Double
                                ' When NorthRef is -1, RKB_DIRECTION is used as stored; otherwise
                                ' Convergence is subtracted, e.g. 90 with a convergence of 1.5
                                ' gives 88.5.
                                If CurProject.NorthRef = -1 Then
                                    rkbdir = trow.RKB_DIRECTION
                                Else
                                    rkbdir = trow.RKB_DIRECTION - CurProject.Convergence
                                End If
                                ' Both angles come from the same plane direction and dip,
                                ' evaluated along the point's azimuth and along CLDir.
                                Dim AzimInc = GetStrikeInc(curPoint.Azm, rkbdir, trow.RKB_DIP)
                                Dim CLDirInc = GetStrikeInc(curPoint.CLDir, rkbdir, trow.RKB_DIP)
                                'Calculate change to TVD and EW change due to dip
                                Dim dTVD = curPoint.CLDist * (Math.Cos(DTR * (90 - CLDirInc)) + Math.Cos(DTR * (90 + AzimInc)))
                                'Calculate change to TVD and Ew change due to Z offsets below the EOM
                                Dim dy = trow.Yoffset * Math.Cos(curPoint.Azm * DTR) * Math.Sin((AzimInc + 90) * DTR)
                                ' Yoffset is split by the angle AzimInc+90 into north, vertical
                                ' and east parts; the vertical part is later subtracted from
                                ' depth.
                                Dim dTVDoff = trow.Yoffset * Math.Cos((AzimInc + 90) * DTR)
                                Dim dx = trow.Yoffset * Math.Sin(curPoint.Azm * DTR) * Math.Sin((AzimInc + 90) * DTR)

                                ' The point is stepped CLDist opposite its azimuth because of the
                                ' added 180.
                                Dim ax = curPoint.NS + (curPoint.CLDist * Math.Cos(DTR * (180 + curPoint.Azm))) + dy
                                ' Scene axes are x = north-south, y = negated depth and z =
                                ' negated east-west.
                                Dim ay = -(trow.TVD + dTVD - dTVDoff)
                                Dim az = -(curPoint.EW + (curPoint.CLDist * Math.Sin(DTR * (180 + curPoint.Azm))) + dx)
                                ' All coordinates are scaled by 0.05 before conversion to Single,
                                ' e.g. 200 becomes 10.
                                XTARGETS.Item(i).TargetMesh.SetPosition(CSng(ax * 0.05), CSng(ay * 0.05), CSng(az * 0.05))
                                XTARGETS.Item(i).TargetMesh.SetRotation(0, CSng(LithRot), CSng(-AzimInc))
                            Else
                            End If
                        End If
                        trow = Nothing
                    Next
                End If
            Else
                ' Once the reset has run, later calls do nothing until dynamic mode clears the
                ' flag again.
                If blnFixedTargetPlanes Then
                Else
                    If XTARGETS.Count > 0 Then
                        For i As Integer = 1 To XTARGETS.Count
                            Dim trow As Dataset_Target.TARGETSRow = XTARGETS.Item(i).TargetInfo
                            ' Deleted and non-lithology targets are skipped in both branches.
                            If XTARGETS.Item(i).IsDeleted Then
                            ElseIf trow.TARGETTYPE = "LITHOLOGY" Then
                                XTARGETS.Item(i).SetTargetPosition(XTARGETS.Item(i).TargetMesh, trow.Side_B, trow.Side_A, 1)
                            Else
                            End If
                            trow = Nothing
                        Next
                    End If
                    blnFixedTargetPlanes = True
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub


End Class
