' Manages four groups of projection input boxes and report buttons, and the actions around them:
' saving and creating target curves, building a drill curve from aligned segments, and trimming
' it. Each checkbox carries a tag from 10 to 13, which maps to a group index of 0, -1, -2 or -3;
' it sets the matching ClassProjection flag and records latest_BOT_SSES. If projection "7" is
' already in curXProjections, it is rebuilt with CreateXProjections and ActivateBOT_SSES. A report
' button's tag is checked against ID_SSES, then the survey report dialog opens over the work
' curve. CreateSeriesOfAligned appends segments to DrillCurve, and RemoveSurveyFromDrillCurve cuts
' it back by measured depth.
Imports Surveys
Imports CommonHawkeyeClasses
Imports System.Math

Partial Public Class Form3D
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Each group has two DLS boxes, a min-distance box, a tangent box and a report button; the
  ''' current group has no min-distance box.
  ''' </summary>
  Friend WithEvents tbtBOTDLS12 As System.Windows.Forms.TextBox
  Friend WithEvents tbtBOTDLS22 As System.Windows.Forms.TextBox
  Friend WithEvents txtBOTTangent As System.Windows.Forms.TextBox
  Friend WithEvents chkBOTSameDLS As System.Windows.Forms.CheckBox
  Friend WithEvents BOTDLS2 As System.Windows.Forms.TextBox
  Friend WithEvents BOTDLS1 As System.Windows.Forms.TextBox
  Friend WithEvents BOTMinDist As System.Windows.Forms.TextBox
  Friend WithEvents TCLDLS2 As System.Windows.Forms.TextBox
  Friend WithEvents TCLDLS1 As System.Windows.Forms.TextBox
  Friend WithEvents TCLMinDist As System.Windows.Forms.TextBox
  Friend WithEvents TOTDLS2 As System.Windows.Forms.TextBox
  Friend WithEvents TOTDLS1 As System.Windows.Forms.TextBox
  Friend WithEvents TOTMinDist As System.Windows.Forms.TextBox
  Friend WithEvents BOTTangent As System.Windows.Forms.TextBox
  Friend WithEvents TCLTangent As System.Windows.Forms.TextBox
  Friend WithEvents TOTTangent As System.Windows.Forms.TextBox
  Friend WithEvents btnCurrentReport As System.Windows.Forms.Button
  Friend WithEvents btnBOTReport As System.Windows.Forms.Button
  Friend WithEvents btnTCLReport As System.Windows.Forms.Button
  Friend WithEvents btnTOTReport As System.Windows.Forms.Button

  ''' <summary>
  ''' Only indices 0, -1, -2 and -3 do anything; any other value falls through the Select. Enabling
  ''' sets each box to "0" and colours it. Disabling clears the text and greys the box.
  ''' </summary>
  Public Sub SetSSESGroup(ByVal indGroup As Integer, ByVal blnValue As Boolean)
    ' The same-DLS checkbox is read once per call, so changing it later does not recolour the
    ' boxes until this runs again.
    Dim blnAutoCalc As Boolean = chkBOTSameDLS.Checked

    Select Case indGroup
      Case 0  'show/hide current SSES controls

        btnCurrentReport.Visible = blnValue
        tbtBOTDLS12.Enabled = blnValue
        If Not blnValue Then
          tbtBOTDLS12.Text = ""
          tbtBOTDLS12.BackColor = Color.LightGray
        Else
          tbtBOTDLS12.Text = CStr(0)
          Call SetBOTControl(tbtBOTDLS12, blnAutoCalc, IIf(blnAutoCalc, Color.PaleGreen, Color.White))
        End If
        tbtBOTDLS22.Enabled = blnValue
        If Not blnValue Then
          tbtBOTDLS22.Text = ""
          tbtBOTDLS22.BackColor = Color.LightGray
        Else
          tbtBOTDLS22.Text = CStr(0)
          Call SetBOTControl(tbtBOTDLS22, blnAutoCalc, IIf(blnAutoCalc, Color.PaleGreen, Color.White))
        End If
        txtBOTTangent.Enabled = blnValue
        If Not blnValue Then
          txtBOTTangent.Text = ""
          txtBOTTangent.BackColor = Color.LightGray
        Else
          txtBOTTangent.Text = CStr(0)
          ' The tangent box gets the inverted flag and colour. With same-DLS checked, the DLS
          ' boxes are PaleGreen and the tangent is White; unchecked, it is the reverse.
          Call SetBOTControl(txtBOTTangent, Not blnAutoCalc, IIf(blnAutoCalc, Color.White, Color.PaleGreen))
        End If
      Case -1  'BOT TOT groupbox
        btnTOTReport.Visible = blnValue
        TOTDLS1.Enabled = blnValue
        If Not blnValue Then
          TOTDLS1.Text = ""
          TOTDLS1.BackColor = Color.LightGray
        Else
          TOTDLS1.Text = CStr(0)
          Call SetBOTControl(TOTDLS1, blnAutoCalc, IIf(blnAutoCalc, Color.PaleGreen, Color.White))
        End If
        TOTDLS2.Enabled = blnValue
        If Not blnValue Then
          TOTDLS2.Text = ""
          TOTDLS2.BackColor = Color.LightGray
        Else
          TOTDLS2.Text = CStr(0)
          Call SetBOTControl(TOTDLS2, blnAutoCalc, IIf(blnAutoCalc, Color.PaleGreen, Color.White))
        End If
        TOTMinDist.Enabled = blnValue
        If Not blnValue Then
          TOTMinDist.Text = ""
          TOTMinDist.BackColor = Color.LightGray
        Else
          TOTMinDist.Text = CStr(0)
          ' Min distance is set straight to PaleGreen and does not depend on the same-DLS
          ' checkbox.
          TOTMinDist.BackColor = Color.PaleGreen
        End If
        TOTTangent.Enabled = blnValue
        If Not blnValue Then
          TOTTangent.Text = ""
          TOTTangent.BackColor = Color.LightGray
        Else
          TOTTangent.Text = CStr(0)
          Call SetBOTControl(TOTTangent, Not blnAutoCalc, IIf(blnAutoCalc, Color.White, Color.PaleGreen))
        End If
      Case -2  'BOT_TCL_groupbox
        btnTCLReport.Visible = blnValue
        TCLDLS1.Enabled = blnValue
        If Not blnValue Then
          TCLDLS1.Text = ""
          TCLDLS1.BackColor = Color.LightGray
        Else
          TCLDLS1.Text = CStr(0)
          Call SetBOTControl(TCLDLS1, blnAutoCalc, IIf(blnAutoCalc, Color.PaleGreen, Color.White))
        End If
        TCLDLS2.Enabled = blnValue
        If Not blnValue Then
          TCLDLS2.Text = ""
          TCLDLS2.BackColor = Color.LightGray
        Else
          TCLDLS2.Text = CStr(0)
          Call SetBOTControl(TCLDLS2, blnAutoCalc, IIf(blnAutoCalc, Color.PaleGreen, Color.White))
        End If
        TCLMinDist.Enabled = blnValue
        If Not blnValue Then
          TCLMinDist.Text = ""
          TCLMinDist.BackColor = Color.LightGray
        Else
          TCLMinDist.Text = CStr(0)
          TCLMinDist.BackColor = Color.PaleGreen
        End If
        TCLTangent.Enabled = blnValue
        If Not blnValue Then
          TCLTangent.Text = ""
          TCLTangent.BackColor = Color.LightGray
        Else
          TCLTangent.Text = CStr(0)
          Call SetBOTControl(TCLTangent, Not blnAutoCalc, IIf(blnAutoCalc, Color.White, Color.PaleGreen))
        End If
      ' BOT/BOT group, reached from checkbox tag 13.
      Case -3
        btnBOTReport.Visible = blnValue
        BOTDLS1.Enabled = blnValue
        If Not blnValue Then
          BOTDLS1.Text = ""
          BOTDLS1.BackColor = Color.LightGray
        Else
          BOTDLS1.Text = CStr(0)
          Call SetBOTControl(BOTDLS1, blnAutoCalc, IIf(blnAutoCalc, Color.PaleGreen, Color.White))
        End If
        BOTDLS2.Enabled = blnValue
        If Not blnValue Then
          BOTDLS2.Text = ""
          BOTDLS2.BackColor = Color.LightGray
        Else
          BOTDLS2.Text = CStr(0)
          Call SetBOTControl(BOTDLS2, blnAutoCalc, IIf(blnAutoCalc, Color.PaleGreen, Color.White))
        End If
        BOTMinDist.Enabled = blnValue
        If Not blnValue Then
          BOTMinDist.Text = ""
          BOTMinDist.BackColor = Color.LightGray
        Else
          BOTMinDist.Text = CStr(0)
          BOTMinDist.BackColor = Color.PaleGreen
        End If
        BOTTangent.Enabled = blnValue
        If Not blnValue Then
          BOTTangent.Text = ""
          BOTTangent.BackColor = Color.LightGray
        Else
          BOTTangent.Text = CStr(0)
          Call SetBOTControl(BOTTangent, Not blnAutoCalc, IIf(blnAutoCalc, Color.White, Color.PaleGreen))
        End If
    End Select
  End Sub

  ''' <summary>
  ''' The sender is late-bound, so its tag and checked state are read at run time; nothing happens
  ''' while the form is loading.
  ''' </summary>
  Private Sub chkTOT_CheckedChanged(sender As System.Object, e As System.EventArgs)
    If blnForm3DLoading Then Exit Sub
    Select Case sender.tag
      Case 10 'current SSES
        SetSSESGroup(0, sender.checked)
      Case 11 'BOT/TOT
        ' The projection flag is set before the group is redrawn, for each of tags 11 to 13.
        ClassProjection.BOT_TOT_Flag = sender.checked
        SetSSESGroup(-1, sender.checked)
        ' latest_BOT_SSES changes only when a box is checked, so unchecking one leaves the
        ' previous value in place.
        If sender.checked Then
          latest_BOT_SSES = 11
        End If
      Case 12 'BOT/TCL
        ClassProjection.BOT_TCL_Flag = sender.checked
        SetSSESGroup(-2, sender.checked)
        If sender.checked Then
          latest_BOT_SSES = 12
        End If
      Case 13 'BOT/BOT
        ClassProjection.BOT_BOT_Flag = sender.checked
        SetSSESGroup(-3, sender.checked)
        If sender.checked Then
          latest_BOT_SSES = 13
        End If
    End Select
    ' Projection 7 is rebuilt only if it already exists; this handler does not check its plot
    ' flag.
    If curXProjections IsNot Nothing AndAlso curXProjections.IsContain(CStr(7)) Then
      CreateXProjections(7, False, -1000, 0, 0, 0, 0, 0, False, True)
      ActivateBOT_SSES()
    End If
  End Sub

  ''' <summary>
  ''' Acts only when the button becomes checked, and not during loading or while SettingradBOTFixed
  ''' is set.
  ''' </summary>
  Private Sub radBOTFixed_CheckedChanged(sender As System.Object, e As System.EventArgs)
    If blnForm3DLoading Then Exit Sub
    If SettingradBOTFixed Then Exit Sub
    If sender.checked = False Then Exit Sub
    ' The two auto-calc states are captured before SwitchCurve and put back after it.
    ' chkBOTAutoCalc2 is only ever restored to True, while chkBitAutoCalc2 gets its exact earlier
    ' value.
    Dim blnPreviousChecked As Boolean = chkBOTAutoCalc2.Checked
    Dim blnPreviousChecked0 As Boolean = chkBitAutoCalc2.Checked
    SwitchCurve(True)
    If blnPreviousChecked Then chkBOTAutoCalc2.Checked = True
    chkBitAutoCalc2.Checked = blnPreviousChecked0
    ' The bit-to-sensor group pops up only for the work or proposal curve; the BOT projection
    ' group always pops up.
    If indexCurrentCurve = indexWorkCurve OrElse indexCurrentCurve = indexProposalCurve Then PopupGroup(BittoSensor, BittoSensorGroup)
    PopupGroup(BOT, BOTPROJECTIONGROUP)
  End Sub

  ''' <summary>
  ''' Skips text that is not numeric and read-only boxes. It rebuilds projection 7 only when it
  ''' exists and its plotflag is set.
  ''' </summary>
  Private Sub BOT_SSES_Leave(sender As System.Object, e As System.EventArgs)
    If Not IsNumeric(sender.text) Then Exit Sub
    If sender.readonly = True Then Exit Sub
    If curXProjections IsNot Nothing AndAlso curXProjections.IsContain(CStr(7)) AndAlso
      curXProjections(CStr(7)).plotflag Then
      CreateXProjections(7, False, -1000, 0, 0, 0, 0, 0, False, True)
      ActivateBOT_SSES()
    End If
  End Sub

  Private Sub btnCurrentReport_Click(sender As System.Object, e As System.EventArgs)
    ActivateReportForSSES(sender.tag)
  End Sub
  ''' <summary>
  ''' Tag 7 selects the proposal curve. Tags 11, 12 and 13 need ID_SSES entries 0, 1 and 2 to exist
  ''' and be positive, or the report is not shown; other tags fall through.
  ''' </summary>
  Public Sub ActivateReportForSSES(ByVal intTag As Integer)
    Dim indx As Integer = indexProposalCurve
    Select Case intTag
      Case 7  'BOT Target
        indx = indexProposalCurve
      Case 11
        If ID_SSES IsNot Nothing AndAlso ID_SSES.GetUpperBound(0) >= 0 AndAlso ID_SSES(0) > 0 Then
          indx = ID_SSES(0)
        Else
          Exit Sub
        End If
      Case 12
        If ID_SSES IsNot Nothing AndAlso ID_SSES.GetUpperBound(0) >= 1 AndAlso ID_SSES(1) > 0 Then
          indx = ID_SSES(1)
        Else
          Exit Sub
        End If
      Case 13
        If ID_SSES IsNot Nothing AndAlso ID_SSES.GetUpperBound(0) >= 2 AndAlso ID_SSES(2) > 0 Then
          indx = ID_SSES(2)
        Else
          Exit Sub
        End If
    End Select
    With frmSurveyReport
      ' The report is given the tag and the work curve, and magnetics are computed for that curve.
      ' A screenshot of the 3D view is written to LastCoverSnapshot.bmp under the Snapshots
      ' folder, replacing any earlier file.
      curTurnOnProjection = intTag
      .Curve = CurXSurveys(CStr(indexWorkCurve))
      .SelectProjectionOnly = True
      CalculateMagneticsForCurve(indexWorkCurve)
      Dim strSnapFileName As String = ApplicationPath & "\Snapshots\LastCoverSnapshot.bmp"
      TV8.ScreenShot(strSnapFileName)
    End With
    ' The dialog is modal, and the form reference is cleared once it closes.
    frmSurveyReport.ShowDialog()
    frmSurveyReport = Nothing
  End Sub

  Private Sub BHAInput_Click(sender As System.Object, e As System.EventArgs) Handles BHAInput.Click
    My.Forms.BHAInput.Show()
  End Sub

  ''' <summary>
  ''' Needs a DD envelope and a projection "14" with at least two stations. The Targets and
  ''' TargetCurves lists are created when missing.
  ''' </summary>
  Private Sub btnSaveTL_Click(sender As System.Object, e As System.EventArgs)

    If frmmodDD.DDEnvelope Is Nothing Then Exit Sub

    Try

      If curXProjections(CStr(14)) IsNot Nothing Then
        If curXProjections(CStr(14)).XSurvey.Count > 1 Then
          If frmmodDD.DDEnvelope.Targets Is Nothing Then frmmodDD.DDEnvelope.Targets = New List(Of DD_Target)
          If frmmodDD.DDEnvelope.TargetCurves Is Nothing Then frmmodDD.DDEnvelope.TargetCurves = New List(Of DD_TargetCurve)
          'save tie-on records
          Dim TR As New DD_Target
          ' The last station of projection 14 becomes the tie-on target record.
          With curXProjections(CStr(14)).XSurvey(curXProjections(CStr(14)).XSurvey.Count - 1)
            TR.MD = .MD
            TR.Inc = .Inc
            TR.Azm = .Azm
            TR.TVD = .TVD
            TR.NS = .NS
            TR.EW = .EW
          End With
          If frmmodDD.DDEnvelope IsNot Nothing Then frmmodDD.DDEnvelope.Targets.Add(TR)
          'save tie-on curve
          Dim TC As New DD_TargetCurve
          ' The whole projection, not just the last station, is stored as the tie-on curve.
          TC.TargetCurve.AddRange(curXProjections(CStr(14)).XSurvey)
          frmmodDD.DDEnvelope.TargetCurves.Add(TC)
        End If
      End If

      ' Any exception is logged; the message and stack trace are shown only in debug mode.
      If frmmodDD.DDEnvelope IsNot Nothing Then frmmodDD.UpdateData()
    Catch ex As Exception
      LogException(ex, "", "")
      If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Save TL to DDEnvelope")
    End Try
  End Sub

  Private Sub btnCreateTargetCurve_Click(sender As System.Object, e As System.EventArgs)
    Dim SW As DateTime
    SW = Now
    Try

      ' A new PROPOSAL well path starts from projection 14's tie point, and target points are then
      ' made from the target curve.
      If curXProjections.IsContain(CStr(14)) AndAlso curXProjections(CStr(14)) IsNot Nothing Then
        With curXProjections(CStr(14))
          AddNewWellPath(.TieNS, .TieEW, .TieTVD, CurProject.CurSlotReference, CurProject.GeoMagnetics, "PROPOSAL", True, "*** Target Curve", 12550016, " ", False, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0, 0, 0, False, True)
        End With
        GetTimeSpan(SW, "Create Target Curve")
        'create target points
        CreateTargetPointsFromTargetCurve(1, 12, 12, True, False)
      End If
    Catch ex As Exception
      LogException(ex, "", "")
    Finally
    End Try
  End Sub

  ''' <summary>
  ''' Splits the span from StartMD to EndMD into NumSec equal steps and shoots one aligned segment
  ''' per step from the drill curve's current end. For example, 1000 to 1600 with NumSec 3 gives
  ''' steps of 200 at MD 1200, 1400 and 1600. A NumSec of zero or less, an empty DrillCurve or an
  ''' exception returns 0. If AlignedProjection_DD returns False, the result is NumSec - 1 at
  ''' whichever step that happens.
  ''' </summary>
  Public Function CreateSeriesOfAligned(ByVal RootCurve As XSurv, ByVal NumSec As Integer, ByVal StartMD As Double, ByVal EndMD As Double, ByVal Ext As Double, ByVal DLS1 As Double, ByVal DLS2 As Double) As Integer
    If NumSec <= 0 Then Exit Function
    Dim isCalculationTimeRequired As Boolean = False
    Dim sw As DateTime = Now
    Dim stringTime As String = ""
    Try

      If DrillCurve Is Nothing OrElse DrillCurve.XSurvey.Count <= 0 Then Return CreateSeriesOfAligned
      Dim InterMDS As Double = Abs(EndMD - StartMD) / NumSec

      For ind As Integer = 1 To NumSec
        Dim CurMd As Double = StartMD + ind * InterMDS
        ' PartCurve restarts at the drill curve's last station each pass, so every segment chains
        ' onto the one before it.
        Dim LastSurvey = DrillCurve.XSurvey(DrillCurve.XSurvey.Count - 1)
        InitiliazeXCurve(PartCurve, LastSurvey.Easting, LastSurvey.Northing, DrillCurve.ReferenceEasting, DrillCurve.ReferenceNorthing, DrillCurve.NORTHREFERENCE, LastSurvey.TVD, -(Color.Pink.ToArgb), DrillCurve.Rkb, DrillCurve.RKBTVD, LastSurvey.MD, LastSurvey.Inc, LastSurvey.Azm, LastSurvey.NS, LastSurvey.EW, LastSurvey.TVD, DrillCurve.RefTVDtosubsea, "Part Curve", DrillCurve.Subsea)
        Dim IndexPosition As Integer
        Dim InfSta As InfoStation = New InfoStation()
        ' The root-curve point interpolated at CurMd gives the TVD, NS, EW, Inc and Azm that the
        ' aligned projection must reach.
        GetInterpolatedSSES(CurMd, IndexPosition, InfSta, RootCurve.XSurvey, Nothing, True)
        Dim MinDist As Double = 0
        Dim Tangent As Double = 0
        Dim TVD As Double = InfSta.TVD
        Dim NS As Double = InfSta.NS
        Dim EW As Double = InfSta.EW
        Dim INC As Double = InfSta.Inc
        Dim AZM As Double = InfSta.Azm
        Dim _Fail As Boolean = AlignedProjection_DD(PartCurve, DLS1, DLS2, TVD, NS, EW, INC, AZM, MinDist, Tangent)
        If Not _Fail Then
          Dim _Msg As String = ""
          Return NumSec - 1
        End If
        ' Segments of two stations or fewer are not appended. Index 0 is skipped because PartCurve
        ' was started at the drill curve's last station.
        If PartCurve.XSurvey.Count > 2 Then
          For index_part As Integer = 1 To PartCurve.XSurvey.Count - 1
            Dim _xSurv As Survey = PartCurve.XSurvey(index_part)
            DrillCurve.AddRow(_xSurv.MD, _xSurv.Inc, _xSurv.Azm, 0, "", "", "")
          Next
          ' After the last segment only, a hold station Ext further on is added with the same Inc
          ' and Azm. For example, an end at MD 1600 with Ext 30 adds MD 1630.
          If ind = NumSec AndAlso Ext > 0 Then
            Dim indLast As Integer = DrillCurve.XSurvey.Count - 1
            Dim EndSurv As Survey = DrillCurve.XSurvey(indLast)
            DrillCurve.AddRow(EndSurv.MD + Ext, EndSurv.Inc, EndSurv.Azm, 0, "", "", "")
          End If
          ' Positions are recalculated before the next pass so that its LastSurvey carries updated
          ' coordinates.
          Xsurveycalculation(0, DrillCurve, DrillCurve.XSurvey.Count - 1, False, True)
        End If
        ' Timing is off, since isCalculationTimeRequired is fixed at False.
        If isCalculationTimeRequired Then GetInterval("Shoot Aligned Projection, ind = " & ind, sw, stringTime)
      Next
      Return NumSec

    Catch ex As Exception
      LogException(ex, "", "")
      If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CreateSeriesOfAligned")
    Finally
      If isCalculationTimeRequired Then MessageBox.Show(stringTime)
    End Try
  End Function

  ''' <summary>
  ''' Walks back from the end, removing stations deeper than inputMD, and stops at the first one
  ''' that is not; station 0 is never removed. With MDs 0, 500, 1000 and 1500 and an input of 900,
  ''' it removes 1500 and then 1000 and stops at 500. Positions are not recalculated here.
  ''' </summary>
  Public Sub RemoveSurveyFromDrillCurve(ByVal inputMD As Double)
    For ind As Integer = DrillCurve.XSurvey.Count - 1 To 1 Step -1
      If DrillCurve.XSurvey(ind).MD > inputMD Then
        DrillCurve.XSurvey.RemoveAt(ind)
      Else
        Exit For
      End If
    Next
  End Sub

End Class
