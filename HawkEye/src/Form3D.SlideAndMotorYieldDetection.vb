' Partial Form3D code that keeps a gauge picture box square and centred, detects slide intervals
' along the virtual curve, derives a value from survey pairs split into rotate and slide parts,
' computes differential pressure, and colours a text box against a cut-off. The slide routines
' share the working curve's dictionaries SlideStuff, SlideTag and Slide3D in
' CurXSurveys(indexWorkCurve), keyed by MD, with -9999.95 used as the key for virtual-curve
' slides. LoadSlideDataForVirtualCurve runs BuildSlideTagForVC to fill that key from all virtual
' surveys. CheckNewSlideTFFromVirtualCurve then scans the history surveys from a start MD taken
' from the last slide mesh's Tag. Both routines skip their work while CollectingSlideData is set.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Drawing.Design
Imports System.Threading.Thread
Imports Microsoft.VisualBasic.PowerPacks
Imports Controls
Imports System.Windows.Forms
Imports HawkeyeCommandline.FastSerializer
Imports OuelletConvexHull
Imports System.Data
Imports Surveys.SurveyCalculations
Imports GemBox.Spreadsheet
Imports ZipForge
Imports Geo_Hawk.HawkSATFiveManaged
Imports Newtonsoft.Json
Imports Xceed.Grid
Imports WorkWithWS2.WispSocket
Imports System.Net.Sockets

Imports Gnostice.Documents
Imports Gnostice.Documents.Framework
Imports Ab3d.Visuals
Imports Ab3d.Vrml
Imports Ab3d.Controls
Imports Ab3d.Cameras
Imports Ab3d.DirectX.Controls
Imports Ab3d.Common.EventManager3D
Imports System.Math
Imports Gnostice.Documents.Drawing
Imports Gnostice.Documents.XPS
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports Ab3d.DXEngine
Imports Ab3d.Common
Imports System.Windows.Xps.Packaging
Imports System.Drawing.Printing
Imports System.Deployment.Application
Imports System.Diagnostics
Imports TrueVision3D
Imports ProLat.Portable
Imports Ab3d.Utilities
Imports Ab3d

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "DefineSAGDControls"

#End Region

    ''' <summary>
    ''' Picture box holding the 2D gauges; positionpic2dGauges resizes and centres it within its
    ''' parent.
    ''' </summary>
    Friend WithEvents pic2DGauges As System.Windows.Forms.PictureBox

#Region "ResizeGauges"
    ''' <summary>
    ''' Makes the gauge box a square whose side is the smaller parent dimension, then centres it in
    ''' the parent.
    ''' </summary>
    Private Sub positionpic2dGauges()
        Try
            ' When called off the UI thread, the same method is re-invoked on the control's thread
            ' through the Thisiswhatitdoes delegate, so the sizing below only runs on the UI
            ' thread.
            If frm3D.pic2DGauges.InvokeRequired Then
                Dim d As New Thisiswhatitdoes(AddressOf positionpic2dGauges)
                frm3D.pic2DGauges.Invoke(d)
            Else
                With Me.pic2DGauges
                    Dim iSize As System.Drawing.Size = .Parent.Size
                    ' For a landscape parent the height limits the square, otherwise the width
                    ' does, so the box always fits without clipping.
                    If iSize.Width > iSize.Height Then
                        .Size = New System.Drawing.Size(iSize.Height, iSize.Height)
                    Else
                        .Size = New System.Drawing.Size(iSize.Width, iSize.Width)
                    End If
                    ' Centres the square, e.g. parent 800x600 gives a 600x600 box at (100, 0);
                    ' .Size is set first because this line reads the new width and height.
                    .Location = New System.Drawing.Point(iSize.Width / 2 - Me.pic2DGauges.Width / 2, iSize.Height / 2 - Me.pic2DGauges.Height / 2)
                End With
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

#End Region

#Region "CheckNewSlideFromVirtualCurve"
    ''' <summary>
    ''' Extends the virtual curve's slide list by running RPM/torque slide detection on the history
    ''' surveys, starting where the last known slide mesh ends, and stores the detected stations and
    ''' tags under the -9999.95 key.
    ''' </summary>
    Public Sub CheckNewSlideTFFromVirtualCurve()
        Try
            ' Skipped while slide data is being collected or a real-time 3D slide pass is running,
            ' so the shared dictionaries are not changed mid-pass.
            If CollectingSlideData = True Then Exit Sub
            If GeneralModule.Processing3DSlideRT Then Exit Sub

            Me.cntTestVC += 1
            ' All three dictionaries must hold the -9999.95 key before the lookups below, which
            ' index it directly and would otherwise throw.
            If Not CurXSurveys(indexWorkCurve).SlideStuff.ContainsKey(-9999.95) Then
                CurXSurveys(indexWorkCurve).SlideStuff.Add(-9999.95, New Collections.Generic.List(Of RTSlideStation))
            End If
            If Not CurXSurveys(indexWorkCurve).SlideTag.ContainsKey(-9999.95) Then
                CurXSurveys(indexWorkCurve).SlideTag.Add(-9999.95, New Collections.Generic.List(Of String))
            End If
            If Not CurXSurveys(indexWorkCurve).Slide3D.ContainsKey(-9999.95) Then
                CurXSurveys(indexWorkCurve).Slide3D.Add(-9999.95, New Collections.Generic.List(Of TrueVision3D.TVMesh))
            End If

            ' Stays at the -9999.95 sentinel unless a usable mesh Tag is found; the check after
            ' both branches falls back to the last survey MD.
            Dim tmpMDToDetectSlide As Double = -9999.95

            ' With no virtual-curve meshes yet, the start is taken from the last mesh stored under
            ' the MD of the curve's final survey, if there is one.
            If CurXSurveys(indexWorkCurve).Slide3D(-9999.95) Is Nothing OrElse CurXSurveys(indexWorkCurve).Slide3D(-9999.95).Count < 1 Then
                Dim MDLastSurvey As Double = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD
                If CurXSurveys(indexWorkCurve).Slide3D.ContainsKey(MDLastSurvey) AndAlso Not CurXSurveys(indexWorkCurve).Slide3D(MDLastSurvey) Is Nothing AndAlso CurXSurveys(indexWorkCurve).Slide3D(MDLastSurvey).Count >= 1 Then
                    Dim cnt As Integer = CurXSurveys(indexWorkCurve).Slide3D(MDLastSurvey).Count
                    If cnt >= 1 Then
                        Dim SlideMesh As TrueVision3D.TVMesh = CurXSurveys(indexWorkCurve).Slide3D(MDLastSurvey)(cnt - 1)
                        If SlideMesh IsNot Nothing AndAlso SlideMesh.Tag IsNot Nothing AndAlso Not SlideMesh.Tag = "" Then
                            Dim separators() As Char = {"|"c}
                            Dim words() As String = SlideMesh.Tag.Split(separators)
                            If words IsNot Nothing AndAlso Not words.GetUpperBound(0) < 2 Then
                                ' The Tag needs at least three '|'-separated fields; the start MD
                                ' is field 1 plus field 2, e.g. "a|1200.5|30" gives 1230.5.
                                tmpMDToDetectSlide = CDbl(words(1)) + CDbl(words(2))
                            End If
                        End If
                    End If
                End If
            Else
                Dim cnt As Integer = CurXSurveys(indexWorkCurve).Slide3D(-9999.95).Count
                If cnt >= 1 Then
                    Dim SlideMesh As TrueVision3D.TVMesh = CurXSurveys(indexWorkCurve).Slide3D(-9999.95)(cnt - 1)
                    If SlideMesh IsNot Nothing AndAlso SlideMesh.Tag IsNot Nothing AndAlso Not SlideMesh.Tag = "" Then
                        Dim separators() As Char = {"|"c}
                        Dim words() As String = SlideMesh.Tag.Split(separators)
                        If words IsNot Nothing AndAlso Not words.GetUpperBound(0) < 2 Then
                            tmpMDToDetectSlide = CDbl(words(1)) + CDbl(words(2))
                        End If
                    End If
                End If
            End If

            ' No mesh Tag could be parsed, so detection starts at the last survey's MD.
            If tmpMDToDetectSlide = -9999.95 Then
                tmpMDToDetectSlide = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD
            End If
            ' The final True argument is also passed by BuildSlideTagForVC; an empty or Nothing
            ' result leaves all stored slide data unchanged.
            Dim newListSlide As List(Of RTSlideStation) = GetSlideListFromDataPts_UseRPMandTorque(QuickSurveyCalculator.HistoryVirtSurveys, tmpMDToDetectSlide, True)
            Dim before As Integer = 0
            Dim aftert As Integer = 0
            If newListSlide IsNot Nothing AndAlso newListSlide.Count > 0 Then
                CurXSurveys(indexWorkCurve).SlideStuff(-9999.95) = newListSlide
                Dim Start1 As Double = newListSlide(0).MD
                Dim End1 As Double = newListSlide(newListSlide.Count - 1).MD
                ' NewSlideTags is the same List object held in SlideTag(-9999.95), so
                ' Create3DSlideFromList, RemoveRange and AddRange below all act directly on the
                ' stored tag list.
                Dim NewSlideTags As List(Of String) = CurXSurveys(indexWorkCurve).SlideTag(-9999.95)
                If Not NewSlideTags Is Nothing Then
                    Dim CurListCount As Int32 = NewSlideTags.Count - 1
                    before = NewSlideTags.Count
                    Create3DSlideFromList(NewSlideTags, newListSlide, False)
                    If (Not NewSlideTags Is Nothing) Then
                        If Not CurListCount < 0 AndAlso Not CurListCount > NewSlideTags.Count - 1 Then
                            NewSlideTags.RemoveRange(0, CurListCount) 'delete all old slides
                        End If
                    End If
                    Dim NewSlideTagsCount As Int32 = NewSlideTags.Count

                    If Not NewSlideTags Is Nothing AndAlso NewSlideTags.Count > 0 Then
                        CurXSurveys(indexWorkCurve).SlideTag(-9999.95).AddRange(NewSlideTags)
                    End If
                    aftert = NewSlideTags.Count

                    Dim tst As Integer = CurXSurveys(indexWorkCurve).SlideTag(-9999.95).Count
                    Dim iiii As String = ""
                End If
            End If

            ' The call counter wraps to zero whenever it reaches a multiple of 10.
            If cntTestVC Mod 10 = 0 Then
                cntTestVC = 0
            End If

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CheckNewSlideFromVirtualCurve")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' One-time loader: builds the virtual-curve slide tags only after slide meshes have been
    ''' processed and only until LoadedSlideForVC has been set.
    ''' </summary>
    Public Sub LoadSlideDataForVirtualCurve()
        Try
            If CollectingSlideData = True Then Exit Sub
            If Not AlreadyRunProcessSlideMesh Then Exit Sub
            If LoadedSlideForVC Then Exit Sub

            BuildSlideTagForVC()
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "LoadSlideDataForVirtualCurve")
        End Try
    End Sub
    ''' <summary>
    ''' Detects slides over the full virtual survey set and replaces the working curve's -9999.95
    ''' slide stations and tags with the new result.
    ''' </summary>
    Public Sub BuildSlideTagForVC()
        Dim StartTime As DateTime = Now
        Dim blnDebugCode As Boolean = False
        Try

            ' Both the virtual curve and the virtual survey list need more than two stations
            ' before detection runs; otherwise nothing is stored and the loaded flag stays False.
            If Not GeneralModule.VirtualCurve Is Nothing Then
                If GeneralModule.VirtualCurve.XSurvey.Count > 2 Then
                    If Not QuickSurveyCalculator.VirtualSurveys Is Nothing AndAlso QuickSurveyCalculator.VirtualSurveys.Count > 2 Then
                        Dim newListSlide As List(Of RTSlideStation) = GetSlideListFromDataPts_UseRPMandTorque(QuickSurveyCalculator.VirtualSurveys, -9999.95, True)
                        ' Count >= 0 holds for every non-Nothing list, so an empty detection
                        ' result still replaces the stored data and marks the load as done.
                        If Not newListSlide Is Nothing AndAlso newListSlide.Count >= 0 Then
                            If GeneralModule.indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) Then
                                If Not CurXSurveys(indexWorkCurve).SlideStuff.ContainsKey(-9999.95) Then
                                    CurXSurveys(indexWorkCurve).SlideStuff.Add(-9999.95, newListSlide)
                                Else
                                    CurXSurveys(indexWorkCurve).SlideStuff(-9999.95) = newListSlide
                                End If

                                If Not CurXSurveys(indexWorkCurve).SlideTag.ContainsKey(-9999.95) Then
                                    ' The old tag list is cleared to Nothing first; a fresh list
                                    ' is filled by Create3DSlideFromList and stored afterwards.
                                    CurXSurveys(indexWorkCurve).SlideTag.Add(-9999.95, Nothing)
                                Else
                                    CurXSurveys(indexWorkCurve).SlideTag(-9999.95) = Nothing
                                End If

                                Dim tmpListTag As New Collections.Generic.List(Of String)
                                Create3DSlideFromList(tmpListTag, newListSlide, False)
                                CurXSurveys(indexWorkCurve).SlideTag(-9999.95) = tmpListTag
                            End If
                            ' Set even when indexWorkCurve is -1 or not in CurXSurveys, so in that
                            ' case LoadSlideDataForVirtualCurve will not retry.
                            LoadedSlideForVC = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "BuildSlideTagForVC")
        Finally
            ' Setting blnDebugCode to True passes the start time and method name to GetTimeSpan
            ' when the method finishes, including after an exception.
            If blnDebugCode = True Then
                GetTimeSpan(StartTime, "BuildSlideTagForVC")
            End If

        End Try
    End Sub

#Region "New system to calculator MyYaw"
    ''' <summary>
    ''' Returns the value FastSurvey produces, choosing between the whole survey-to-survey interval
    ''' and only the slide part, based on which rotate and slide lengths are zero or positive.
    ''' </summary>
    Public Function DetectMYFromSurveys(ByVal MD1 As Double,
                                        ByVal Inc1 As Double,
                                        ByVal Azm1 As Double,
                                        ByVal TVD1 As Double,
                                        ByVal NS1 As Double,
                                        ByVal EW1 As Double,
                                        ByVal MD2 As Double,
                                        ByVal Inc2 As Double,
                                        ByVal Azm2 As Double,
                                        ByVal TVD2 As Double,
                                        ByVal NS2 As Double,
                                        ByVal EW2 As Double,
                                        ByVal Rotate1Len As Double,
                                        ByVal Slide1Len As Double,
                                        ByVal Rotate2Len As Double,
                                        ByVal Slide2Len As Double,
                                        ByRef WasRotateOnly As Boolean,
                                        Optional ByVal MY1 As Double = 0.0,
                                        Optional ByVal TFAtFirstSlide As Double = 0.0) As Double
        Dim distOutput As Double
        Dim aNewMY As Double = 0.0# 'att
        Try
            Dim aTVD As Double = 0.0# 'attTotal
            Dim aNS As Double = 0.0# 'attTotal
            Dim aEW As Double = 0.0# 'attTotal
            Dim aMY As Double = 0.0#
            ' Baseline: station 1 projected to station 2 over the full MD difference, starting
            ' from station 1's TVD/EW/NS; aMY is the default result for every case below.
            QuickSurveyCalculator.FastSurvey(Inc1, Inc2, Azm1, Azm2, Azm2 - Azm1, MD2 - MD1, TVD1, EW1, NS1, aTVD, aEW, aNS, aMY)

            Dim TVDCheckLenth As Double = TVD2 - aTVD
            Dim NSCheckLenth As Double = NS2 - aNS
            Dim EWCheckLenth As Double = EW2 - aEW

            aNewMY = aMY

            Dim msgc As String = ""
            ' A pure slide (only Slide1Len > 0) or pure rotate (only Rotate1Len > 0) keeps the
            ' full-interval value, e.g. 0/30/0/0 returns aMY unchanged.
            If Rotate1Len = 0 AndAlso Slide1Len > 0 AndAlso Rotate2Len = 0 AndAlso Slide2Len = 0 Then
                aNewMY = aMY
            ElseIf Rotate1Len > 0 AndAlso Slide1Len = 0 AndAlso Rotate2Len = 0 AndAlso Slide2Len = 0 Then
                aNewMY = aMY

            ElseIf Rotate1Len = 0 AndAlso Slide1Len > 0 AndAlso Rotate2Len > 0 AndAlso Slide2Len > 0 Then
                'Only need collectTF at two value not three value
                Dim aTVD3 As Double = 0.0#
                Dim aNS3 As Double = 0.0#
                Dim aEW3 As Double = 0.0#

                Dim aTVD4 As Double = 0.0#
                Dim aNS4 As Double = 0.0#
                Dim aEW4 As Double = 0.0#
                Dim aNewMY4 As Double = 0.0#

                ' This slide-rotate-slide case changes the result only when MY1 is positive;
                ' otherwise the full-interval value is returned.
                If MY1 > 0.0# Then
                    QuickSurveyCalculator.QuickQuija(TFAtFirstSlide, MY1, Slide1Len, Inc1, Azm1, aTVD3, aNS3, aEW3)
                    Dim Start1 As Double = MD1 + Slide1Len + Rotate2Len

                    Dim tmpTVD3 As Double = aTVD3
                    Dim tmpNS3 As Double = aNS3
                    Dim End1 As Double = MD2

                    Dim tmpInc4 As Double = Inc2
                    Dim tmpAz4 As Double = Azm2

                    QuickSurveyCalculator.FastSurvey(tmpTVD3, tmpInc4, tmpNS3, tmpAz4, tmpAz4 - tmpNS3, Slide2Len, 0.0#, 0.0#, 0.0#, aTVD4, aEW4, aNS4, aNewMY4)
                    aNewMY = aNewMY4
                    Dim msg3 As String = ""
                End If

            ElseIf Rotate1Len = 0 AndAlso Slide1Len > 0 AndAlso Rotate2Len > 0 AndAlso Slide2Len = 0 Then
                Dim Md3 As Double = MD1
                Dim Inc3 As Double = Inc1
                Dim Az3 As Double = Azm1

                Dim Md4 As Double = MD2 - Rotate2Len
                Dim Inc4 As Double = Inc2
                Dim Az4 As Double = Azm2

                Dim TVD5 As Double
                Dim NS5 As Double
                Dim EW5 As Double
                Dim MY5 As Double
                Dim mo As Double = Inc3
                Dim bgInc As Double = Inc4
                Dim Aznew As Double = Az3
                Dim bgAz As Double = Az4
                ' The full change in inclination and azimuth between the two surveys is assigned
                ' to the Slide1Len course length alone, starting from a zero origin, so the
                ' rotated footage does not dilute the result.
                QuickSurveyCalculator.FastSurvey(mo, bgInc, Aznew, bgAz, bgAz - Aznew, Slide1Len, 0.0#, 0.0#, 0.0#, TVD5, EW5, NS5, MY5)
                aNewMY = MY5

            ElseIf Rotate1Len > 0 AndAlso Slide1Len > 0 AndAlso Rotate2Len > 0 AndAlso Slide2Len = 0 Then
                Dim Md3 As Double = MD1 + Rotate1Len
                Dim Inc3 As Double = Inc1
                Dim Az3 As Double = Azm1

                Dim Md4 As Double = MD2 - Rotate2Len
                Dim Inc4 As Double = Inc2
                Dim Az4 As Double = Azm2

                Dim EW5 As Double
                Dim NS5 As Double
                Dim TVD5 As Double
                Dim MY5 As Double
                Dim mo As Double = Inc3
                Dim bgInc As Double = Inc4
                Dim Aznew As Double = Az3
                Dim bgAz As Double = Az4
                QuickSurveyCalculator.FastSurvey(mo, bgInc, Aznew, bgAz, bgAz - Aznew, Slide1Len, 0.0#, 0.0#, 0.0#, TVD5, EW5, NS5, MY5)
                aNewMY = MY5

            ElseIf Rotate1Len > 0 AndAlso Slide1Len > 0 AndAlso Rotate2Len = 0 AndAlso Slide2Len = 0 Then
                Dim Md3 As Double = MD1 + Rotate1Len
                Dim Inc3 As Double = Inc1
                Dim Az3 As Double = Azm1

                Dim Md4 As Double = MD2
                Dim Inc4 As Double = Inc2
                Dim Az4 As Double = Azm2

                Dim EW5 As Double
                Dim NS5 As Double
                Dim TVD5 As Double
                Dim MY5 As Double
                Dim mo As Double = Inc3
                Dim bgInc As Double = Inc4
                Dim Aznew As Double = Az3
                Dim bgAz As Double = Az4
                QuickSurveyCalculator.FastSurvey(mo, bgInc, Aznew, bgAz, bgAz - Aznew, Slide1Len, 0.0#, 0.0#, 0.0#, TVD5, EW5, NS5, MY5)
                aNewMY = MY5

            Else
                ' Any other pattern of lengths, including all zero, falls back to the
                ' full-interval value.
                aNewMY = aMY
            End If

            distOutput = aNewMY
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "DetectMYFromSurveys")
        End Try

        ' If an exception is caught before distOutput is set, the function returns 0.
        Return distOutput
    End Function
    Public Function LoadSurveysToMD(ByVal InputMD As Double) As Boolean
        Dim distOutput As Boolean

        Dim blnDebugTime As Boolean = False
        Try

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "LoadSurveysToMD")
            distOutput = False
        End Try

        Return distOutput
    End Function


#End Region
#End Region

#Region "DifPress"
    ''' <summary>
    ''' Returns on-bottom minus off-bottom pipe pressure, or -9999.25 when OPC data is being read, a
    ''' required channel is missing or non-numeric, or either pressure is still unknown.
    ''' </summary>
    Public Function CalculateDiffPressure() As Double
        Const InvalidValue As Double = -9999.25
        Dim DiffPress As Double = InvalidValue

        If ReadOPCData Then
            CalculateDiffPressure = InvalidValue
        Else
            Try
                ' tS fields are column indices into arrTimeLog; a negative index means the channel
                ' is absent, and flow rate needs an index above zero.
                If LT_Viewer.tS.HoleDepth >= 0 AndAlso LT_Viewer.tS.BitDepth >= 0 AndAlso LT_Viewer.tS.PipePress >= 0 AndAlso LT_Viewer.tS.FlowRate > 0 Then
                    If IsNumeric(LT_Viewer.arrTimeLog(LT_Viewer.tS.HoleDepth)) AndAlso IsNumeric(LT_Viewer.arrTimeLog(LT_Viewer.tS.BitDepth)) AndAlso IsNumeric(LT_Viewer.arrTimeLog(LT_Viewer.tS.PipePress)) AndAlso IsNumeric(LT_Viewer.arrTimeLog(LT_Viewer.tS.FlowRate)) Then
                        ' The latest time-log sample is offered first; the loops below run only
                        ' while PressOnBottom or PressOffBottom is still -9999.25.
                        LT_Viewer.GetOnOffBottomPress(LT_Viewer.arrTimeLog(LT_Viewer.tS.HoleDepth), LT_Viewer.arrTimeLog(LT_Viewer.tS.BitDepth), LT_Viewer.arrTimeLog(LT_Viewer.tS.PipePress), LT_Viewer.arrTimeLog(LT_Viewer.tS.FlowRate))
                        'need to find Pressure on and off bottom 

                        If LT_Viewer.tS.PipePress > 0 AndAlso LT_Viewer.tS.FlowRate > 0 AndAlso GeneralModule.PressOnBottom = InvalidValue AndAlso LT_Viewer.arrTimeLog(LT_Viewer.tS.PipePress) > 5 AndAlso LT_Viewer.arrTimeLog(LT_Viewer.tS.FlowRate) > 5 Then
                            Dim ctr As Int32 = 0
                            ' Searches WF(0) history from the newest sample back, passing each
                            ' sample to GetOnOffBottomPress until PressOnBottom changes from
                            ' InvalidValue.
                            With WF(0)
                                ' The loop length comes from the DateTime curve, so the depth,
                                ' pressure and flow curves must have at least as many samples.
                                For ii As Int32 = .CurveData(LT_Viewer.tS.DateTime).LASCurveData.Count - 1 To 0 Step -1
                                    ctr += 1
                                    ' Samples where bit or hole depth equals the -999.25 LAS null
                                    ' are skipped; this null marker differs from the function's
                                    ' own -9999.25 value.
                                    If Not .CurveData(LT_Viewer.tS.BitDepth).LASCurveData(ii).Value = -999.25 Then
                                        If Not .CurveData(LT_Viewer.tS.HoleDepth).LASCurveData(ii).Value = -999.25 Then
                                            LT_Viewer.GetOnOffBottomPress(.CurveData(LT_Viewer.tS.HoleDepth).LASCurveData(ii).Value, .CurveData(LT_Viewer.tS.BitDepth).LASCurveData(ii).Value, .CurveData(LT_Viewer.tS.PipePress).LASCurveData(ii).Value, .CurveData(LT_Viewer.tS.FlowRate).LASCurveData(ii).Value)
                                        End If
                                    End If
                                    If Not GeneralModule.PressOnBottom = InvalidValue Then
                                        Exit For
                                    End If
                                    ' Limits the search to at most 20001 samples, since ctr is
                                    ' incremented before this check.
                                    If ctr > 20000 Then
                                        Dim dateXX As String = .CurveData(LT_Viewer.tS.DateTime).LASCurveData(ii).Value.ToString
                                        Exit For
                                    End If
                                Next
                            End With

                        End If
                        ' Same backward search, this time stopping once PressOffBottom is found.
                        If LT_Viewer.tS.PipePress > 0 AndAlso LT_Viewer.tS.FlowRate > 0 AndAlso GeneralModule.PressOffBottom = InvalidValue AndAlso LT_Viewer.arrTimeLog(LT_Viewer.tS.PipePress) > 5 AndAlso LT_Viewer.arrTimeLog(LT_Viewer.tS.FlowRate) > 5 Then
                            Dim ctr As Int32 = 0
                            With WF(0)
                                For ii As Int32 = .CurveData(LT_Viewer.tS.DateTime).LASCurveData.Count - 1 To 0 Step -1
                                    ctr += 1
                                    If Not .CurveData(LT_Viewer.tS.BitDepth).LASCurveData(ii).Value = -999.25 Then
                                        If Not .CurveData(LT_Viewer.tS.HoleDepth).LASCurveData(ii).Value = -999.25 Then
                                            Dim currentBitPos As Single = .CurveData(LT_Viewer.tS.BitDepth).LASCurveData(ii).Value
                                            LT_Viewer.GetOnOffBottomPress(.CurveData(LT_Viewer.tS.HoleDepth).LASCurveData(ii).Value, .CurveData(LT_Viewer.tS.BitDepth).LASCurveData(ii).Value, .CurveData(LT_Viewer.tS.PipePress).LASCurveData(ii).Value, .CurveData(LT_Viewer.tS.FlowRate).LASCurveData(ii).Value)
                                        End If
                                    End If
                                    If Not GeneralModule.PressOffBottom = InvalidValue Then
                                        Exit For
                                    End If
                                    If ctr > 20000 Then
                                        Dim DateXX As String = .CurveData(LT_Viewer.tS.DateTime).LASCurveData(ii).Value.ToString
                                        Exit For
                                    End If
                                Next
                            End With

                        End If

                        ' Both pressures must be known, e.g. on-bottom 2500 and off-bottom 2200
                        ' give 300; otherwise DiffPress stays -9999.25.
                        If GeneralModule.PressOffBottom <> InvalidValue AndAlso Not GeneralModule.PressOnBottom = InvalidValue Then
                            DiffPress = GeneralModule.PressOnBottom - GeneralModule.PressOffBottom
                        End If
                    End If
                End If

                ' If an exception is thrown before this line, the function returns
                ' InvalidValue.
                CalculateDiffPressure = DiffPress

                Return CalculateDiffPressure
            Catch ex As Exception
                LogException(ex)
                CalculateDiffPressure = InvalidValue
                If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
            Finally
            End Try
        End If
    End Function
#End Region

#Region "Cut-Off"

    ''' <summary>
    ''' Colours a numeric text box against a cut-off: green above it, orange from 0 up to and
    ''' including it, red below 0.
    ''' </summary>
    Public Sub ChangeBackColor(ByRef inputControl As System.Windows.Forms.TextBox, ByVal CutOff As Double)
        ' Non-numeric text, including an empty box, leaves the current colour unchanged.
        If IsNumeric(inputControl.Text) = False Then Exit Sub
        Dim workValue As Double = CDbl(inputControl.Text)
        ' With CutOff 10, "12" is green, "10" or "0" is orange, and "-1" is red; with a negative
        ' CutOff such as -5, -3 is already green.
        If workValue > CutOff Then
            inputControl.BackColor = System.Drawing.Color.Green
        ElseIf workValue <= CutOff AndAlso workValue >= 0.0 Then
            inputControl.BackColor = System.Drawing.Color.Orange
        Else
            inputControl.BackColor = System.Drawing.Color.Red
        End If
    End Sub
#End Region


End Class
