' Pulls the current job's surface depth log from the WITSML server and, on the first good read,
' builds per-column null-value, unit and curve mappings for it. The same partial form also takes
' motor yield, walk rate and build rate values from NAV into text boxes, and detects surveys
' posted past the last analysed motor-yield interval. It also projects virtual surveys from
' on-bottom drilling readings through QuickSurveyCalculator. State is shared through form fields
' such as curJob, SD, HaveSurfDepthLog, BuildSurfDepthLogCurveInfos and intDrillMode. Each method
' logs its own exceptions and shows them only in DebugMode.
Imports System.Math
Imports Ab3d.Visuals
Imports Xceed.Grid

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Public Sub GetSurfDepthLog()
        Try
            ' Nothing is requested unless a surface depth log uid is set and a WITSML connection
            ' exists.
            If curJob.surfdepthloguid = "" Then Return
            If ConnectedToWITSML = False Then Exit Sub
            ' Start index and row count go to the server as strings, so the request starts at
            ' index 0 and asks for up to 10000 rows.
            Dim Sndx = "0"
            Dim logCount = "10000"
            Dim bhalog As WITSML_1_3_1_1.obj_logs
            bhalog = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.surfdepthloguid, Sndx, "GetLog_StartAndEndIndex", logCount)

            ' Each level is checked before log(0) and logData are used below, so an empty reply
            ' leaves HaveSurfDepthLog unchanged.
            If bhalog Is Nothing OrElse bhalog.log Is Nothing OrElse bhalog.log.Count = 0 OrElse bhalog.log(0).logData Is Nothing OrElse bhalog.log(0).logData.Count = 0 Then
                Exit Sub
            End If
            ' This is set as soon as data exists, even if the LAS fill or the curve mapping later
            ' fails.
            HaveSurfDepthLog = True

            Try
                ' The LAS fill runs only when no WF curve query is in progress, the WF curve data
                ' is valid and the newest-depth flag is on. Its own Try keeps a failure here from
                ' blocking the curve-info build below.
                If blnQueryingWFCurveData = False AndAlso HaveValidWFCurveData AndAlso GetNewestDepthLogForWFCurveData Then
                    Dim kRow = FillDepthDataForLASFile(bhalog, SD, FileIndex.CurrentDepthndx)

                    ' A positive row count means rows were written into SD, and only then is a
                    ' visible logger screen refreshed.
                    If kRow > 0 Then
                        Try
                            If LoggerScreen IsNot Nothing AndAlso LoggerScreen.Visible Then
                                HawkeyeLog.Updatelog()
                            End If
                        Catch ex As Exception
                            LogException(ex)
                        End Try
                    End If
                End If
            Catch ex As Exception
                LogException(ex)
            End Try

            ' Curve infos are built once: the flag is cleared only after the whole loop finishes,
            ' so an exception outside the per-curve Try leaves it set and the build runs again on
            ' the next call.
            If BuildSurfDepthLogCurveInfos AndAlso bhalog.log(0).logCurveInfo IsNot Nothing AndAlso bhalog.log(0).logCurveInfo.Count > 0 Then
                ' The arrays get one slot per curve and are indexed by columnIndex - 1, because
                ' columnIndex is 1-based. For example, 5 curves with columnIndex 1..5 fill slots
                ' 0..4.
                ReDim arrSurfDepthNull(bhalog.log(0).logCurveInfo.Count - 1)
                ReDim arrSurfDepthUnit(bhalog.log(0).logCurveInfo.Count - 1)
                ReDim arrSurfDepthIndex(bhalog.log(0).logCurveInfo.Count - 1)

                Try
                    SD.Initialize()

                    With bhalog.log(0)
                        For i = 0 To .logCurveInfo.Count - 1
                            Dim curInfo = .logCurveInfo(i)
                            ' A missing null value is stored as an empty string. A missing unit
                            ' leaves that slot as it was after ReDim.
                            If curInfo.nullValue Is Nothing Then
                                arrSurfDepthNull(curInfo.columnIndex - 1) = ""
                            Else
                                arrSurfDepthNull(curInfo.columnIndex - 1) = curInfo.nullValue
                            End If

                            If curInfo.unit IsNot Nothing Then
                                arrSurfDepthUnit(curInfo.columnIndex - 1) = curInfo.unit
                            End If
                            Try
                                ' Mnemonics are upper-cased before mapping. Each curve has its own
                                ' Try, so one bad curve does not stop the others or the flag
                                ' reset.
                                MapLogCurveInfos(curInfo.uid, curInfo.mnemonic.ToUpper(), curInfo.columnIndex - 1, curJob.arrSurfDepth, "SurfaceDepth")
                            Catch ex As Exception
                                LogException(ex)
                            End Try
                        Next
                    End With

                    BuildSurfDepthLogCurveInfos = False
                    CheckTemplates()
                Catch ex As Exception
                    LogException(ex)
                End Try

            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the apply button red with "Approve" so the user sees new NAV values are waiting. Motor
    ''' yield is shown only when it is non-negative. Build rate falls back to curNAVBR when it is
    ''' zero or less, so BRValue 0 with curNAVBR 3.456 shows "3.46".
    ''' </summary>
    Public Sub HasNewMY_WR_BR_FromNAV(ByVal MYValue As Double, ByVal WRValue As Double, ByVal BRValue As Double, ByVal TFBiasValue As Double)
        Try
            NAV_Module.ChangeButtonProperties(btnDDApply, "Approve", Color.Red)

            If MYValue >= 0 Then
                txtMYCur.Text = Format(MYValue, "0.0")
            End If

            txtWRCur.Text = Format(WRValue, "0.00")

            If BRValue > 0 Then
                txtBRCur.Text = Format(BRValue, "0.00")
            Else
                txtBRCur.Text = Format(curNAVBR, "0.00")
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "HasNewMY_WR_BR_FromNAV")
        End Try
    End Sub

    ''' <summary>
    ''' Runs only in the NAV viewer with a working curve of at least two surveys. The -99999.99
    ''' sentinel stays when NavSurveysAnalysis has no rows, and then nothing is started. For
    ''' example, a largest EndSurvey of 5000 and a last survey at 5090 starts
    ''' CreateThread_NewSurveyPosted(5000, 5090).
    ''' </summary>
    Public Sub CheckAndAddNewRowToMotorYieldTabPage()
        Try
            If intViewer = TypeUsage.NAV Then
                If indexWorkCurve <> -1 AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count >= 2 Then
                    Dim LastSurveyMD = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD

                    Dim MaxedMD As Double = -99999.99

                    If RTDataSet.NavSurveysAnalysis.Rows.Count > 0 Then
                        For i = RTDataSet.NavSurveysAnalysis.Rows.Count - 1 To 0 Step -1
                            MaxedMD = Math.Max(RTDataSet.NavSurveysAnalysis.Rows(i)("EndSurvey"), MaxedMD)
                        Next
                    End If

                    If MaxedMD <> -99999.99 Then
                        If LastSurveyMD > MaxedMD Then
                            CreateThread_NewSurveyPosted(MaxedMD, LastSurveyMD)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CheckAndAddNewRowToMotorYieldTabPage")
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when a new virtual survey was projected. A tie-in, an on-bottom reading
    ''' and a hole depth no deeper than MaxDepthOfVC are all required first.
    ''' </summary>
    Public Function LoadNewPointForVirtualSurveys(ByVal OnBottom As Boolean, ByVal HoleDepth As Double, ByVal TF As Double, ByVal RPM As Double, ByVal Torque As Double, ByVal ROP As Double, ByVal strDateTime As String, ByVal IsGTF As Boolean) As Boolean
        If HadTieInForVirtualSurveys = False Then
            Return False

        End If

        Dim HaveNewReading As Boolean = False

        If OnBottom = False Then
            Return False
        End If

        If HoleDepth > MaxDepthOfVC Then
            Return False
        End If

        Try
            ' DeltaMD is how far the hole has moved past the last virtual survey. It is the length
            ' projected below.
            Dim DeltaMD = HoleDepth - QuickSurveyCalculator.LastVS_MD
            ' This sentinel inclination is passed on when the working curve has no surveys.
            Dim surveyINC As Double = -9999.95

            If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) Then
                If CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then
                    surveyINC = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Inc
                End If
            End If
            ' With no depth change there is nothing to project. The drill mode is still classified
            ' once if it is unknown (-1), so later readings start from a known mode.
            If Math.Abs(DeltaMD) < 0.001 Then
                If intDrillMode = -1 Then
                    QuickSurveyCalculator.SearchDrillMode(QuickSurveyCalculator.HistoryVirtSurveys, intDrillMode, QuickSurveyCalculator.HistoryVirtSurveys.Count - 1, HoleDepth, RPM, Torque, ROP, VC_AverageRPM, VC_AverageTorque, VC_AverageROP, VC_intLastMode, VC_PreAvgRotRPM, VC_PreAvgRotTorque, VC_PreAvgRotROP, VC_PreAvgSlideRPM, VC_PreAvgSlideTorque, VC_PreAvgSlideROP, surveyINC, VC_DeltaHLConnection, VC_DeltaHLRotToSlide)

                End If

                Return False
            End If
            ' Mode 0 is treated as rotating and any other value as sliding in the projection call.
            Dim intMode As Integer = 0
            QuickSurveyCalculator.SearchDrillMode(QuickSurveyCalculator.HistoryVirtSurveys, intMode, QuickSurveyCalculator.HistoryVirtSurveys.Count - 1, HoleDepth, RPM, Torque, ROP, VC_AverageRPM, VC_AverageTorque, VC_AverageROP, VC_intLastMode, VC_PreAvgRotRPM, VC_PreAvgRotTorque, VC_PreAvgRotROP, VC_PreAvgSlideRPM, VC_PreAvgSlideTorque, VC_PreAvgSlideROP, surveyINC, VC_DeltaHLConnection, VC_DeltaHLRotToSlide)

            intDrillMode = intMode

            Dim k As Integer = 0
            Dim strLastSurveyy As String = ""
            Dim xx As Double, yy As Double, zz As Double

            Dim MotorYield As Double = curNAVMotorYield
            ' Projects DeltaMD ahead using the toolface and current NAV motor yield. The reading
            ' time is converted to UTC for the new survey.
            QuickSurveyCalculator.QuijaProjectionForRandom_NAV(DeltaMD, 1, TF, MotorYield, clsQuickSurvey.SurveyStyle.Trajectory, IIf(intMode = 0, clsQuickSurvey.Survgenmode.Rotate, clsQuickSurvey.Survgenmode.Slide), False, xx, yy, zz, k, strLastSurveyy, IsGTF, True, GetUtcTime(strDateTime))
            ' The newest history entry is stamped with this reading's UTC time.
            If QuickSurveyCalculator.HistoryVirtSurveys.Count > 0 Then
                QuickSurveyCalculator.HistoryVirtSurveys(QuickSurveyCalculator.HistoryVirtSurveys.Count - 1).TimeStamp = GetUtcTime(strDateTime)
            End If

            Dim MD = QuickSurveyCalculator.VirtualSurveys(QuickSurveyCalculator.VirtualSurveys.Count - 1).MD

            Dim INC = QuickSurveyCalculator.VirtualSurveys(QuickSurveyCalculator.VirtualSurveys.Count - 1).INC
            Dim AZM = QuickSurveyCalculator.VirtualSurveys(QuickSurveyCalculator.VirtualSurveys.Count - 1).AZM
            Dim NS = QuickSurveyCalculator.VirtualSurveys(QuickSurveyCalculator.VirtualSurveys.Count - 1).NS
            Dim EW = QuickSurveyCalculator.VirtualSurveys(QuickSurveyCalculator.VirtualSurveys.Count - 1).EW

            Dim TVD = QuickSurveyCalculator.VirtualSurveys(QuickSurveyCalculator.VirtualSurveys.Count - 1).TVD


            Dim PreINC As Double = 0
            ' The check runs only once more than four virtual surveys exist. A jump over 1.5
            ' between the last two, such as 30.0 to 31.8, only raises a debug message, and the
            ' reading is still reported as new.
            If QuickSurveyCalculator.VirtualSurveys.Count > 4 Then
                PreINC = QuickSurveyCalculator.VirtualSurveys(QuickSurveyCalculator.VirtualSurveys.Count - 2).INC
                If Math.Abs(INC - PreINC) > 1.5 Then
                    If DebugMode Then MessageBox.Show("Something is wrong about generating the current Virtual Survey.")
                End If
            End If
            HaveNewReading = True
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "LoadNewPointForVirtualSurveys")
            Return False
        End Try

        Return HaveNewReading
    End Function

    ''' <summary>
    ''' Shows "n/a" in the date and time boxes when the WITSML log returns no data.
    ''' </summary>
    Public Sub UpdateWITSMLPanelWhenNoLogData()
        Try
            Dim strNA = "n/a"
            NAV_Module.SetControlText(txtDate2, strNA)
            NAV_Module.SetControlText(txtTime2, strNA)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateWITSMLPanelWhenNoLogData")
        Finally

        End Try
    End Sub

End Class
