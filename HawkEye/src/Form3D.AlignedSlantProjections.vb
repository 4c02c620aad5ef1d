' Finds a kick-off depth for an aligned projection, and fits slant and aligned well curves from a
' tie-in station to a target. ProcessAlignedKOP tries a series of KOP depths. At each one it
' re-ties projection slot 6, calls AlignedProjection and compares the inclination where building
' stops with the expected hold inclination. SlantProjection_DD and AlignedProjection_DD take a
' curve whose first station is the tie-in, solve the path with xPROJECTDLS or NewAligned_BOT, and
' replace the curve's stations with the result. They share target slot 20, the scratch curves
' xMDLSCurv and xScratchcurve, and the RMIN and UserBuild fields, so each call overwrites what the
' previous one left.
Option Explicit On
Imports HawkEye.GeneralModule
Imports Surveys
Imports HawkEye.modSPE84246

Partial Public Class Form3D
	Inherits System.Windows.Forms.Form

	Friend WithEvents AZM As System.Windows.Forms.GroupBox
	''' <summary>
	''' When checked, each KOP trial ties into the existing well path at the trial depth; otherwise
	''' it ties to a vertical point at that depth with zero inclination, azimuth and offsets.
	''' </summary>
	Friend WithEvents radWellPath As System.Windows.Forms.RadioButton
	Friend WithEvents Slant As System.Windows.Forms.Button
	Friend WithEvents Aligned As System.Windows.Forms.Button
	''' <summary>
	''' In the DLS-driven slant mode this holds the build rate actually used after clamping, not the
	''' caller's Dls, which that mode leaves unchanged.
	''' </summary>
	Public UserBuild As Double
	Private RMIN As Double ' find rmin to determine if the inc>rmin 
	Public TieTVD() As Double
	Private NORTHREFERENCE As Double

	''' <summary>
	''' Returns False when the first target is unusable or the search gives up, and True once the
	''' inclination mismatch is within 0.004.
	''' </summary>
	Private Function ProcessAlignedKOP() As Boolean
		KOPMD = -9999.999999
		' -1 and -2 mean no target is chosen; the first entry of XTARGETS is substituted if any
		' exist.
		If ClassProjection.Target_1 = -1 OrElse ClassProjection.Target_1 = -2 Then
			If XTARGETS.Count > 0 Then
				ClassProjection.Target_1 = XTARGETS(1).TargetInfo.TARG_ID
			Else
				MessageBox.Show("Please select the first target.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Return False
			End If
		Else
			If Not XTARGETS.IsContain(CStr(ClassProjection.Target_1)) OrElse XTARGETS(CStr(ClassProjection.Target_1)).IsDeleted Then
				MessageBox.Show("Please select the first target.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Return False
			End If
		End If
		' A missing or deleted second target quietly switches off alignment to it and the
		' next-target extension instead of aborting.
		If ClassProjection.AligntoTarget2Flag = 1 Then
			If ClassProjection.Target_2 = -1 OrElse ClassProjection.Target_2 = -2 Then
				ClassProjection.AligntoTarget2Flag = 0
				ClassProjection.AlignExtensionNextTargetFlag = 0
			Else
				If Not XTARGETS.IsContain(CStr(ClassProjection.Target_2)) OrElse XTARGETS(CStr(ClassProjection.Target_2)).IsDeleted Then
					ClassProjection.AligntoTarget2Flag = 0
					ClassProjection.AlignExtensionNextTargetFlag = 0
				End If
			End If
		End If

		Call OpenfrmProgress("Please wait while HawkEye is calculating this solution ...", True)


		Application.DoEvents()
		RenderTV(0, False)

		Dim bFlagSolutionSuccess As Boolean = False
		Dim Retries As Double = 1000
		Dim RetriesForOutofRange As Double = 100
		Dim Finished As Boolean = False
		' The first trial KOP depth is 1000 + 100 = 1100, and Retries is the current depth step.
		Dim cutunder As Double = Retries + RetriesForOutofRange
		Dim a As Double = 0
		Dim startinc As Double = KOPAlignedInc
		Dim IncFound As Double = 0
		Dim lowerBoundKOP As Double = 0
		Dim ValueF As Double = 10000
		Dim ValueLastLoop As Double = 10000
		Dim badcount As Integer = 0
		Dim samecount As Integer
		Dim Converger As Boolean = False
		Dim tmpTVD As Double

		Dim tArr() As String

		Dim iNorthRef As Integer
		Dim tmpStr As String

		Dim iExtBef As Integer
		Dim iExtAfter As Integer

		Dim tmpFirstSurvNor As Double
		Dim tmpFirstSurvEast As Double

		Dim trialTieTVD As Double

		' Grid convergence at the current curve's reference point; every pass passes it to
		' InpNorthRefXY to turn tie offsets into first-survey grid coordinates.
		Geo.Grid_Easting_X = CurXSurveys.Item(indexCurrentCurve).ReferenceEasting
		Geo.Grid_Northing_Y = CurXSurveys.Item(indexCurrentCurve).ReferenceNorthing
		Geo.DoGeodeticCalculations(False)
		Dim convergence As Double = Geo.Convergence

		' ExtraData holds "north ref|extension before|extension after", and an empty value
		' defaults to 1|0|0; iExtBef is used as the key of the survey to tie into.
		tmpStr = DataSet_Target.tblWellPlanning.Rows(0)("ExtraData")
		If tmpStr = "" Then tmpStr = "1|0|0"
		tArr = tmpStr.Split("|")

		iNorthRef = CInt(tArr(0))
		iExtBef = CInt(tArr(1))
		iExtAfter = CInt(tArr(2))


		frmProgress.ProgressBar1.Value = 5

		Dim PotentialKOP As Double
		PotentialKOP = cutunder

		' ValueF starts at 10000, so at least one pass runs.
		Do While Math.Abs(ValueF) > 0.004
			a += 1
			frmProgress.ProgressBar1.Value = a

			Dim MDTemp As Double
			Dim NSTemp As Double
			Dim EWTemp As Double
			Dim TVDTemp As Double
			Dim INCTemp As Double
			Dim AZMTemp As Double

			' Trims projection 6 to its tie row so each trial rebuilds from row 0 alone.
			If curXProjections(6).XSurvey.Count > 1 Then
				For j As Integer = (curXProjections(6).XSurvey.Count - 1) To 1 Step -1
					curXProjections(6).XSurvey.RemoveAt(j)
				Next
			End If

			If Me.radWellPath.Checked Then
				Dim tmpXSurv As New XSurv
				' The interpolated station is read back from the last row of xScratchcurve, not
				' from tmpXSurv.
				xLookforMD(0, CurXSurveys(CStr(iExtBef)), PotentialKOP, tmpXSurv)
				With xScratchcurve.XSurvey.Item(xScratchcurve.XSurvey.Count - 1)
					MDTemp = Math.Round(.MD, 2)
					INCTemp = Math.Round(.Inc, 2)
					AZMTemp = Math.Round(.Azm, 2)

					TVDTemp = Math.Round(.TVD, 2)
					NSTemp = Math.Round(.NS, 2)
					EWTemp = Math.Round(.EW, 2)
				End With

			Else
				MDTemp = 0
				INCTemp = 0
				AZMTemp = 0

				TVDTemp = PotentialKOP
				NSTemp = 0
				EWTemp = 0

			End If

			' Shifts the tie depth by the difference between the well's reference-to-subsea and
			' the project's reference-to-MSL, putting it in the project datum.
			curXProjections(6).TieTVD = TVDTemp - _
										(CurXSurveys.Item(indexCurrentCurve).RefTVDtosubsea - CurProject.RefTVDToMSL)


			InpNorthRefXY(CurProject.NorthRef, EWTemp, NSTemp, CurProject.OriginEasting, CurProject.OriginNorthing, _
						  tmpFirstSurvEast, convergence, tmpFirstSurvNor)

			curXProjections(6).FirstSurveyEasting = tmpFirstSurvEast
			curXProjections(6).FirstSurveyNorthing = tmpFirstSurvNor

			tmpTVD = PotentialKOP
			trialTieTVD = tmpTVD

			curXProjections(6).XSurvey.Item(0).TVD = TVDTemp
			curXProjections(6).XSurvey.Item(0).MD = PotentialKOP
			curXProjections(6).XSurvey.Item(0).Inc = INCTemp
			curXProjections(6).XSurvey.Item(0).Azm = AZMTemp


			' False means no aligned solution exists from this tie depth.
			Finished = AlignedProjection(False)

			If Finished Then


				Dim IncFromDLS As Integer = 0
				' The first station after the tie whose DLS rounds to zero marks the end of the
				' build; if none does, IncFound keeps the previous pass's value.
				For IncFromDLS = 1 To (curXProjections(6).XSurvey.Count - 1)
					If Math.Round(curXProjections(6).XSurvey.Item(IncFromDLS).DLS, 0) = 0 Then
						IncFound = Math.Round(curXProjections(6).XSurvey.Item(IncFromDLS).Inc, 4)
						Exit For
					End If
				Next

				' if I get the same problem instead of adjusting the DLS, try another incrimental Setting
				If ValueF = startinc - IncFound Then samecount += 1
				ValueF = startinc - IncFound

				' After more than five identical mismatches, the reached inclination becomes the
				' new goal and the DLS limits are taken from the stations on either side of the
				' hold start; the guard stops a read past the last station.
				If samecount > 5 Then

					samecount = 0
					startinc = Math.Round(IncFound, 2)
					ClassProjection.AlignDLS1Proj = Math.Round(curXProjections(6).XSurvey.Item(IncFromDLS - 1).DLS, 2)
					If Not IncFromDLS + 1 > curXProjections(6).XSurvey.Count - 1 Then ClassProjection.AlignDLS2Proj = Math.Round(curXProjections(6).XSurvey.Item(IncFromDLS + 1).DLS, 2)

				End If

				' Positive ValueF moves deeper: it steps 1000 until a negative result sets
				' Converger, then halves. Example: 1100 gives positive, so 2100 is tried; 2100
				' gives negative, so lower bound 1100, step 500, next 1600; 1600 gives positive,
				' so step 500, lower bound 1600, next 1850.
				If ValueF > 0 Then
					If Not Converger Then
						Retries = 1000
						lowerBoundKOP = PotentialKOP
						PotentialKOP = lowerBoundKOP + Retries
					Else
						Retries = (PotentialKOP - lowerBoundKOP)
						lowerBoundKOP = PotentialKOP
						PotentialKOP = lowerBoundKOP + (Retries / 2)
					End If
				ElseIf ValueF < 0 Then
					Converger = True
					lowerBoundKOP = PotentialKOP - Retries
					Retries /= 2
					PotentialKOP = lowerBoundKOP + Retries
				Else
					bFlagSolutionSuccess = True
					frmProgress.Hide()
				End If
				ValueLastLoop = ValueF
				KOPAlignedInc = IncFound
				badcount = 0
			Else
				' A failed projection is treated like an overshoot and the step is halved back;
				' from the third consecutive failure both DLS limits rise by 5 on each pass.
				Converger = True

				lowerBoundKOP = PotentialKOP - Retries
				Retries /= 2
				PotentialKOP = lowerBoundKOP + Retries

				If badcount > 1 Then
					ClassProjection.AlignDLS1Proj += 5
					ClassProjection.AlignDLS2Proj += 5
				End If
				badcount += 1
			End If

			bFlagSolutionSuccess = True

			' KOPMD records the depth tried in this pass, before PotentialKOP moves, so on exit it
			' is the depth that produced the accepted inclination.
			KOPMD = trialTieTVD
			' After 50 passes the DLS limits are set to 19.99 and 17.99 and the search runs again
			' once, its result being this one's; if they already hold those values it gives up,
			' leaving KOPMD at -9999.999999 and the inclination at 30.
			If a > 50 Then
				If ClassProjection.AlignDLS1Proj <> 19.99 AndAlso ClassProjection.AlignDLS2Proj <> 17.99 Then
					ClassProjection.AlignDLS1Proj = 19.99
					ClassProjection.AlignDLS2Proj = 17.99
					' The recursive call restarts everything, including target checks, the
					' progress form and the pass counter.
					Return ProcessAlignedKOP()
				Else
					bFlagSolutionSuccess = False
					frmProgress.Hide()
					Dim strMsg As String = "Program could not find a KOP for Aligned projection." & vbCrLf & "Please increase DLS1 or DLS2 value."
					HidefrmProgress(strMsg)
					KOPMD = -9999.999999
					KOPAlignedInc = 30
					Return False
				End If
			End If
		Loop

		frmProgress.Hide()
		Return True
	End Function


	''' <summary>
	''' In DLS mode (InputIsDLS) it clamps the build rate and returns the resulting hold angle
	''' through ANGLE. In angle mode it checks ANGLE against limits, then bisects for the DLS that
	''' yields it and returns it through Dls. On success InputCurve's stations are replaced.
	''' </summary>
	Public Function SlantProjection_DD(ByVal InputCurve As XSurv, ByVal InputIsDLS As Boolean, _
									   ByRef Dls As Double, ByRef ANGLE As Double, _
									   ByVal TarTVD As Double, ByVal TarNS As Double, ByVal TarEW As Double, _
									   ByRef outMinAngle As Double, ByRef outMaxAngle As Double _
									  ) As Boolean

		' Slot 20 of the target arrays is the one the xPROJECTDLS calls below address through
		' their argument 20.
		targetTVD(20) = TarTVD
		targetEW(20) = TarEW
		targetNS(20) = TarNS

		xMDLSCurv = New XSurv
		xMDLSCurv.ReferenceEasting = curXProjections(5).ReferenceEasting
		xMDLSCurv.ReferenceNorthing = curXProjections(5).ReferenceNorthing
		xMDLSCurv.FirstSurveyEasting = curXProjections(5).FirstSurveyEasting
		xMDLSCurv.FirstSurveyNorthing = curXProjections(5).FirstSurveyNorthing

		' find rmin to determine if the inc>rmin All Curves go through autoproject- NOTIE to avoid tie...then 
		UserBuild = Dls
		If InputIsDLS Then

			Dim MaxSlantBuild As Double = 200
			' The call with -1 and mode 1 yields RMIN, the minimum build the code accepts for
			' reaching the target.
			RMIN = xPROJECTDLS(-1, xMDLSCurv, 0, InputCurve, 20, 1, Whatunit, 0, 0)

			UserBuild = IIf(IsNothing(UserBuild), 0, UserBuild)
			' When blnFindKOP is set, the lower clamp is skipped and only the cap of 200 applies.
			If blnFindKOP = False Then
				If UserBuild <= RMIN Then
					UserBuild = RMIN
					Dim Temp As String = "The DLS value defined is lower than the initial DLS value to reach the BUR target," & vbCrLf & _
										 "the minimum possible build value " & FormatNumber(RMIN) & " is considered."
				End If
			End If
			If UserBuild >= MaxSlantBuild Then
				UserBuild = MaxSlantBuild
				Dim Temp As String = "The DLS value defined is higher than 100 degrees per 30 meters," & vbCrLf & _
									 "the maximum possible build value " & 100 & " is considered."
			End If

			xMDLSCurv = New XSurv
			' Mode 7 returns the hold angle reached with the given build, rounded here to two
			' decimals.
			Dim tmpAngle As Double = Math.Round(xPROJECTDLS(UserBuild, xMDLSCurv, 0, InputCurve, 20, _
														7, Whatunit, 0, 0), 2)
			ANGLE = tmpAngle
			xMDLSCurv = New XSurv
			xMDLSCurv.ReferenceEasting = InputCurve.ReferenceEasting
			xMDLSCurv.ReferenceNorthing = InputCurve.ReferenceNorthing
			xMDLSCurv.FirstSurveyEasting = InputCurve.FirstSurveyEasting
			xMDLSCurv.FirstSurveyNorthing = InputCurve.FirstSurveyNorthing
			' The final call fills a fresh xMDLSCurv carrying the input's reference and
			' first-survey coordinates, and its stations then replace InputCurve's.
			RMIN = xPROJECTDLS(UserBuild, xMDLSCurv, 0, InputCurve, 20, 0, 20, 0, 0)
			InputCurve.XSurvey = xMDLSCurv.XSurvey
			Return True

		Else
			'Begin check input angle is within tab/tan range
			Dim vUserInc As Double = ANGLE

			Dim NS_KOP As Double = InputCurve.XSurvey.Item(0).NS
			Dim TVD_KOP As Double = InputCurve.XSurvey.Item(0).TVD
			Dim EW_KOP As Double = InputCurve.XSurvey.Item(0).EW

			Dim NS_TARGET As Double = targetNS(20)
			Dim TVD_TARGET As Double = targetTVD(20)
			Dim EW_TARGET As Double = targetEW(20)

			Dim DistanceBetween As Double = Math.Sqrt(Math.Pow(NS_TARGET - NS_KOP, 2) + _
													  Math.Pow(TVD_TARGET - TVD_KOP, 2) + Math.Pow(EW_TARGET - EW_KOP, 2))
			Dim tmpAngleTab As Double = 360
			If DistanceBetween = 0 Then
				tmpAngleTab = 0
			Else
				' Inclination of the straight line from KOP to target. Example: a 1000 TVD drop
				' with a 1000 horizontal offset gives a distance of 1414.2 and Acos(0.7071) = 45
				' degrees.
				tmpAngleTab = System.Math.Acos((TVD_TARGET - TVD_KOP) / DistanceBetween) / DTR 'The Acos function returns the ArcCos, which is the angle
			End If


			Dim tmpAngleTan As Double
			' The lower limit is the larger of the straight-line angle and the angle reached with
			' a build of 200; the upper limit is the angle reached with RMIN. Both are nudged by
			' 0.00001 so an exact boundary value counts as out of range.
			tmpAngleTan = xPROJECTDLS(200, xMDLSCurv, 0, InputCurve, 20, 7, Whatunit, 0, 0)

			Dim maxVal As Double
			maxVal = Math.Max(tmpAngleTab, tmpAngleTan)
			Dim AngleMinLimit As Double = Math.Round(maxVal + 0.00001, 5)

			Dim AngleMaxLimit As Double = 0

			RMIN = xPROJECTDLS(-1, xMDLSCurv, 0, InputCurve, 20, 1, Whatunit, 0, 0)
			xMDLSCurv = New XSurv
			xMDLSCurv.ReferenceEasting = InputCurve.ReferenceEasting
			xMDLSCurv.ReferenceNorthing = InputCurve.ReferenceNorthing
			xMDLSCurv.FirstSurveyEasting = InputCurve.FirstSurveyEasting
			xMDLSCurv.FirstSurveyNorthing = InputCurve.FirstSurveyNorthing
			Dim tmpMaxAngle As Double = xPROJECTDLS(RMIN, xMDLSCurv, 0, InputCurve, 20, 7, Whatunit, 0, 0)

			AngleMaxLimit = Math.Round(tmpMaxAngle - 0.00001, 5)

			If AngleMaxLimit < 0 Then AngleMaxLimit = 360 - AngleMaxLimit
			If AngleMinLimit < 0 Then AngleMinLimit = 360 - AngleMinLimit

			outMinAngle = AngleMinLimit
			outMaxAngle = AngleMaxLimit

			' An angle on or outside either limit is replaced by the upper limit, reported, and
			' handed back through ANGLE.
			If vUserInc >= AngleMaxLimit Or vUserInc <= AngleMinLimit Then
				vUserInc = AngleMaxLimit
				MessageBox.Show("Slant 'Hold Angle' must be between values: " & Format(AngleMinLimit, "0.00") & _
								Chr(176) & " and " & Format(AngleMaxLimit, "0.00") & Chr(176) & ".", "Slant Projection Hold Angle Limits", MessageBoxButtons.OK, MessageBoxIcon.Information)
				ANGLE = vUserInc
			End If

			'End check input angle is within tab/tan range

			Dim LowDLS As Double = 0
			Dim MidDLS As Double = 0
			Dim HighDLS As Double = 1000
			Dim Iteration As Integer = 0
			' Bisection on DLS over 0..1000, never below RMIN. A calculated angle at or above the
			' wanted one raises the low bound, so higher DLS is taken to give a lower hold angle.
			' It stops on a match within 0.00001; otherwise it ends after 101 passes and returns
			' False.
			Do
				MidDLS = (LowDLS + HighDLS) / 2
				If MidDLS < RMIN Then MidDLS = RMIN
				xMDLSCurv = New XSurv
				Dim CalcAngle As Double = xPROJECTDLS(MidDLS, xMDLSCurv, 0, InputCurve, 20, 7, Whatunit, 0, 0)
				If Math.Abs(vUserInc - CalcAngle) < 0.00001 Then
					Dls = MidDLS
					ANGLE = CalcAngle
					xMDLSCurv = New XSurv
					xMDLSCurv.ReferenceEasting = InputCurve.ReferenceEasting
					xMDLSCurv.ReferenceNorthing = InputCurve.ReferenceNorthing
					xMDLSCurv.FirstSurveyEasting = InputCurve.FirstSurveyEasting
					xMDLSCurv.FirstSurveyNorthing = InputCurve.FirstSurveyNorthing
					' Unlike the DLS branch, this final build also copies RefTVDtosubsea from the
					' input.
					xMDLSCurv.RefTVDtosubsea = InputCurve.RefTVDtosubsea
					RMIN = xPROJECTDLS(MidDLS, xMDLSCurv, 0, InputCurve, 20, 0, 20, 0, 0)
					InputCurve.XSurvey = xMDLSCurv.XSurvey
					Return True
				End If
				If CalcAngle >= vUserInc Then
					LowDLS = MidDLS
				ElseIf CalcAngle < vUserInc Then
					HighDLS = MidDLS
				End If
				Iteration += 1
			Loop While Iteration <= 100

			If Iteration > 100 Then
				MessageBox.Show("Fail to project to target with current setting. Please adjust Hold Angle!")
				Return False
			End If

		End If


	End Function


	''' <summary>
	''' Returns False on an empty curve, no solution, a solution needing more DLS than allowed, or
	''' any exception; on success InputCurve's stations are replaced by the solved path plus any
	''' straight extensions.
	''' </summary>
	Public Function AlignedProjection_DD(ByVal InputCurve As XSurv, ByVal inputDLS1 As Double, ByVal inputDLS2 As Double, _
										 ByVal TarTVD As Double, ByVal TarNS As Double, ByVal TarEW As Double, _
										 ByVal TarInc As Double, ByVal TarAzm As Double, _
										 ByVal AlignExtBefore As Double, ByVal AlignExtAfter As Double) As Boolean

		If InputCurve Is Nothing OrElse InputCurve.XSurvey.Count = 0 Then
			Return False
		End If

		Dim IO_time1 As Date
		IO_time1 = Now

		Dim sText As String = ""

		Dim iSolutionType As Double = 0


		Dim bSolFound As Boolean = False

		Try

			' A floor of 0.01 keeps the solver away from zero or negative build limits.
			If inputDLS1 < 0.01 Then inputDLS1 = 0.01
			If inputDLS2 < 0.01 Then inputDLS2 = 0.01

			Dim KOPMDTemp As Double = 0
			Dim tmpBottom As Double = 0.001

			If InputCurve.XSurvey.Count = 0 Then
				Return False
			End If

			Dim m_KOP As SurvPoint
			Dim m_Target As SurvPoint

			' The vectors use x = EW, y = NS and z = -TVD, so z increases upward.
			With InputCurve.XSurvey(0)
				m_KOP.PVector.x = .EW
				m_KOP.PVector.y = .NS
				m_KOP.PVector.z = -.TVD
				m_KOP.MD = .MD
				m_KOP.INC = .Inc
				m_KOP.AZM = .Azm
			End With

			With m_Target
				' With an extension before the target, the aim point is moved back from the target
				' by the deltas LineDeltas gives for that length along the target inclination and
				' azimuth, so the curve ends where the straight extension begins.
				If AlignExtBefore > 0 Then
					Dim tmpDifTVD As Double
					Dim tmpDifEW As Double
					Dim tmpDifNS As Double

					Dim tmpDelta As Double = LineDeltas(AlignExtBefore, TarInc, TarAzm, tmpDifTVD, tmpDifEW, tmpDifNS)
					.PVector.x = TarEW - tmpDifEW
					.PVector.y = TarNS - tmpDifNS
					.PVector.z = -(TarTVD - tmpDifTVD)
				Else
					.PVector.x = TarEW
					.PVector.y = TarNS
					.PVector.z = -TarTVD
				End If
				.INC = Math.Round(TarInc, 4)
				.AZM = Math.Round(TarAzm, 4)

				Dim tmpDls3 As Double = inputDLS1
				Dim tmpDls4 As Double = inputDLS2
				' The solver gets copies of the DLS limits and may raise them; a result above the
				' caller's limits is rejected just below.
				bSolFound = NewAligned_BOT(InputCurve, False, m_KOP, m_Target, KOPMDTemp, tmpBottom, tmpDls3, tmpDls4, iSolutionType)

				If bSolFound = True Then
					If tmpDls3 > inputDLS1 OrElse tmpDls4 > inputDLS2 Then
						Return False
					End If

					Dim addExtention As Boolean = False
					xScratchcurve.NORTHREFERENCE = CurProject.NorthRef
					' The solved path is in xScratchcurve and is recomputed here with the project
					' north reference.
					Xsurveycalculation(0, xScratchcurve, xScratchcurve.XSurvey.Count - 1, False, True)

					' Extensions are appended as rows continuing the last station's inclination
					' and azimuth, the after-extension starting from the end of the
					' before-extension. Their lengths come from ClassProjection, not from the
					' AlignExt parameters.
					If ClassProjection.AlignExtensionBefore > 0 Then
						addExtention = True
						With xScratchcurve.XSurvey.Item(xScratchcurve.XSurvey.Count - 1)
							xScratchcurve.AddRow(.MD + ClassProjection.AlignExtensionBefore, .Inc, .Azm, 0, "", "", "")
						End With
					End If

					If ClassProjection.AlignExtensionAfter > 0 Then
						addExtention = True
						With xScratchcurve.XSurvey.Item(xScratchcurve.XSurvey.Count - 1)
							xScratchcurve.AddRow(.MD + ClassProjection.AlignExtensionAfter, .Inc, .Azm, 0, "", "", "")
						End With
					End If

					If addExtention Then
						xScratchcurve.NORTHREFERENCE = CurProject.NorthRef
						Xsurveycalculation(0, xScratchcurve, xScratchcurve.XSurvey.Count - 1, False, True)
					End If
					InputCurve.XSurvey = xScratchcurve.XSurvey


				Else
					Return False
				End If
			End With

			Return True
		Catch ex As Exception
			LogException(ex, "", "")
			If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
			Return False
		Finally
			blnCancelCalculateProj = False
		End Try

	End Function

End Class
