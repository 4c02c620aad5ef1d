' Trims and persists the virtual-curve survey history, and runs a drilling analysis of the work
' curve's latest station against that history. Both routines read the shared HistoryVirtSurveys
' list and the last station of the work curve CurXSurveys(indexWorkCurve). The save routine first
' drops history points lying well above the current depth. It then serializes what remains, stores
' it with its deepest MD, and records that depth in LastSavedDepthForHistoryVirt. Errors in either
' routine are logged, and are shown in a message box only in debug mode.
Imports Surveys
Imports System.Drawing.Drawing2D
Imports Gnostice.Documents
Imports Ab3d.PowerToys.Charts
Imports System.Windows.Forms.VisualStyles
Imports Ab3d.Controls
Imports Utility
Imports System.Deployment
Imports Microsoft.ReportingServices
Imports Xceed.Editors
Imports Geo_Hawk.Station


Partial Module NAV_Module


    ''' <summary>
    ''' Deepest MD of the history list at the last completed save. It is left unchanged when a save
    ''' exits early or fails.
    ''' </summary>
    Public LastSavedDepthForHistoryVirt As Double

    Public Sub SaveHistoryVirtToFastSerializedCol()
        Dim StartShow As DateTime = Now
        Dim StrShow As String = ""

        ' ShowTime is always False here, so every timing GetInterval call and the final message
        ' box are skipped.
        Dim ShowTime As Boolean = False
        Try

            ' Fewer than two history points, or a work curve without a station yet, means nothing
            ' is trimmed or saved.
            If HistoryVirtSurveys Is Nothing OrElse HistoryVirtSurveys.Count < 2 OrElse CurXSurveys(indexWorkCurve).XSurvey.Count = 0 Then Exit Sub

            ' The current depth is taken as the MD of the work curve's last station.
            Dim curMD = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD
            If curMD <= 0 Then Exit Sub


            Dim curHistSvyCnt As Integer = HistoryVirtSurveys.Count - 1
            Dim HistStartMD As Double
            Dim HistEndMD As Double
            HistStartMD = HistoryVirtSurveys(0).MD
            HistEndMD = HistoryVirtSurveys(curHistSvyCnt).MD
            ' The history must reach at least the current depth. A history ending above it is
            ' neither trimmed nor saved.
            If HistEndMD < curMD Then Exit Sub

            If CurXSurveys(indexWorkCurve).XSurvey.Count > 4 Then
                If HistoryVirtSurveys.Count > 0 And CurXSurveys(indexWorkCurve).XSurvey.Count > 4 Then

                    ' The cutoff is the MD of the third-from-last station, so history covering the
                    ' last stretch of the work curve is kept.
                    Dim curMDMinThree As Double = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 3).MD
                    Dim curHistStartMD = HistoryVirtSurveys(0).MD
                    Dim curHistEndMD = HistoryVirtSurveys(HistoryVirtSurveys.Count - 1).MD

                    If ShowTime Then GetInterval("Before Searching", StartShow, StrShow)

                    ' When no point lies deeper than the cutoff, Find returns Nothing and IndexOf
                    ' gives -1. The loop below leaves that value in place, so nothing is removed.
                    Dim foundSvy As clsQuickSurvey = HistoryVirtSurveys.Find(Function(s) s.MD > curMDMinThree)

                    Dim foundIndex As Integer = HistoryVirtSurveys.IndexOf(foundSvy)
                    If ShowTime Then GetInterval("After finding index", StartShow, StrShow)

                    Dim maxSearch As Integer = curHistSvyCnt
                    ' Repeats the search by index; when a match exists it yields the same index as
                    ' Find.
                    For i = 0 To maxSearch
                        If HistoryVirtSurveys(i).MD > curMDMinThree Then
                            foundIndex = i
                            Exit For

                        End If
                    Next
                    If ShowTime Then GetInterval("Search by For Loop", StartShow, StrShow)

                    ' Example: the last stations are at 900, 950 and 1000, and the history runs
                    ' 800, 820 … 1000 in steps of 20. The first point deeper than 900 is 920 at
                    ' index 6, so indices 0 to 5 are removed. A found index of 3 or less removes
                    ' nothing.
                    If foundIndex > 3 Then
                        HistoryVirtSurveys.RemoveRange(0, foundIndex) ' Delete all surveys that are no longer needed
                    End If
                    If ShowTime Then GetInterval("RemoveRange", StartShow, StrShow)

                End If


            End If

            Dim HistoryIndex As Integer
            HistoryIndex = HistoryVirtSurveys.Count - 1

            Dim DBFastSerNewData() As Byte
            ' The whole remaining list is serialized under the job's well name and the "Vcurve"
            ' tag.
            DBFastSerNewData = WriteFastSerializer(HistoryVirtSurveys, LT_Viewer.curJob.wellname, "Vcurve", "", True, False)
            If ShowTime Then GetInterval("WriteFastSerializer", StartShow, StrShow)
            ' The data is stored together with the deepest history MD, which is recorded in the
            ' field below only after this call returns.
            UpdateNAVVirtualCurve_FastSerializedData(DBFastSerNewData, True, HistoryVirtSurveys(HistoryIndex).MD)
            If ShowTime Then GetInterval("Update DB", StartShow, StrShow)

            LastSavedDepthForHistoryVirt = HistoryVirtSurveys(HistoryVirtSurveys.Count - 1).MD

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SaveHistoryVirtToFastSerializedCol")
        Finally
            If ShowTime Then MessageBox.Show(StrShow)
        End Try

    End Sub

    ''' <summary>
    ''' Runs only in the NAV viewer. It reads the work curve's last station as the current depth,
    ''' inclination and azimuth, and gathers averaged drilling parameters at that depth. When those
    ''' averages are available, it hands them to the fast survey analysis together with the history.
    ''' </summary>
    Public Sub GetDrillModeForVC()
        Try

        
        Dim curMD As Double
        If intViewer <> TypeUsage.NAV Then Exit Sub
        curMD = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD
        Dim PrevInc As Double, PrevAzm As Double
        PrevInc = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Inc
        PrevAzm = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Azm
        Dim DebugOutput As String
        Dim ShowResult As Boolean = False
        DebugOutput = ""

        ' The -9999.95 values, and -1 for MDUsedForPressure, mark parameters as unset before
        ' GetAvgValuesForSurveysAnalysis is called.
        Dim Dia As Double = -9999.95
        Dim Tmp As Double = -9999.95

        Dim RPM As Double = -9999.95
        Dim Psi As Double = -9999.95
        Dim ECD As Double = -9999.95
        Dim GPM As Double = -9999.95
        Dim AvgTPT As Double = -9999.95


        Dim MDUsedForPressure As Integer = -1
        Dim WOH As Double = -9999.95
        Dim WOB As Double = -9999.95
        Dim WOB_AutoDriller As Double = -9999.95
        Dim WOB_MeasurementWhileDrilling As Double = -9999.95



        ' The analysis runs only when averaged values were obtained for curMD.
        If QuickSurveyCalculator.GetAvgValuesForSurveysAnalysis(curMD, RPM, Psi, Dia, Tmp, WOH, WOB, MDUsedForPressure, AvgTPT, ECD, GPM, WOB_AutoDriller, WOB_MeasurementWhileDrilling) = True Then
            Dim HistSvysCount As Integer = HistoryVirtSurveys.Count - 1
            Dim CurvTorque As Double
            Dim CurvDrag As Double
            Dim CurvBHA_DP_Weight As Double
            Dim CurvBuoyancyFactor As Double
            Dim CurvSideForce As Double
            Dim AnalysisValue1 As Double, AnalysisValue4 As Double, AnalysisValue2 As Double, AnalysisValue5 As Double, AnalysisValue3 As Double, AnalysisValue6 As Double
            ' The history list and its deepest MD are given alongside the current station's MD,
            ' inclination and azimuth and the averaged parameters.
            QuickSurveyCalculator.GetSurveyAnalysis_FastMode(curMD, PrevInc, PrevAzm, HistoryVirtSurveys(HistSvysCount).MD, 0, 0, HistoryVirtSurveys, CurvTorque, CurvDrag, CurvBHA_DP_Weight, CurvBuoyancyFactor, CurvSideForce, 0, 1, "", False, AnalysisValue1, AnalysisValue2, AnalysisValue3, AnalysisValue4, AnalysisValue5, AnalysisValue6, False, Tmp, WOH, WOB, RPM, Psi, Dia, MDUsedForPressure, AvgTPT, ECD, GPM, WOB_AutoDriller, WOB_MeasurementWhileDrilling)

        End If
        Catch ex As Exception
        LogException(ex, "", "")
        If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetDrillModeForVC")
        End Try
    End Sub

End Module
