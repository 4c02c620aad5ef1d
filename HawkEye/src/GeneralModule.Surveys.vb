Option Strict Off
Imports Surveys

''' <summary>The computed columns of a curve's stations, by the minimum curvature method.</summary>
Partial Module GeneralModule
    ''' <summary>
    ''' Recomputes stations StartIndex (at least 1) to EndIndex of Curve from the station before each:
    ''' TVD, NS, EW, course length, DLS, build, turn and toolface (also as TFA of the station before, the course's start); with blnFull also the vertical
    ''' section (along Curve.VSP, from the reference, as the charts and report take it), closure (from the slot), subsea and absolute depth (from the project's datum) and grid easting/northing.
    ''' Station 0 holds the tie-in and is kept. blnFlagModified marks the curve changed.
    ''' </summary>
    Public Sub Xsurveycalculation(ByVal StartIndex As Long, ByVal Curve As XSurv, ByVal EndIndex As Long,
                                  Optional ByVal blnFlagModified As Boolean = False, Optional ByVal blnFull As Boolean = True)
        If Curve Is Nothing OrElse Curve.XSurvey Is Nothing OrElse Curve.XSurvey.Count = 0 Then Exit Sub
        Dim S As SurveyCollection = Curve.XSurvey
        Dim d2r As Double = Math.PI / 180, unit As Double = Whatunit()
        Dim s0 As Survey = S(0)
        Dim slotNS As Double = s0.NS - Curve.TieNS, slotEW As Double = s0.EW - Curve.TieEW
        EndIndex = Math.Min(EndIndex, S.Count - 1)
        For i As Integer = CInt(Math.Max(StartIndex, 0)) To CInt(EndIndex)
            Dim b As Survey = S(i)
            If i > 0 Then
                Dim a As Survey = S(i - 1)
                Dim i1 As Double = a.Inc * d2r, i2 As Double = b.Inc * d2r, dA As Double = (b.Azm - a.Azm) * d2r
                Dim cl As Double = b.MD - a.MD
                Dim dl As Double = Math.Acos(Math.Max(-1, Math.Min(1, Math.Cos(i2 - i1) - Math.Sin(i1) * Math.Sin(i2) * (1 - Math.Cos(dA)))))
                Dim rf As Double = If(dl < 0.0000001, 1, 2 / dl * Math.Tan(dl / 2))
                b.TVD = a.TVD + cl / 2 * (Math.Cos(i1) + Math.Cos(i2)) * rf
                b.NS = a.NS + cl / 2 * (Math.Sin(i1) * Math.Cos(a.Azm * d2r) + Math.Sin(i2) * Math.Cos(b.Azm * d2r)) * rf
                b.EW = a.EW + cl / 2 * (Math.Sin(i1) * Math.Sin(a.Azm * d2r) + Math.Sin(i2) * Math.Sin(b.Azm * d2r)) * rf
                b.CourseLength = cl
                Dim turn As Double = b.Azm - a.Azm
                If turn > 180 Then turn -= 360
                If turn < -180 Then turn += 360
                b.DLS = If(cl > 0, dl / d2r / cl * unit, 0)
                b.Build = If(cl > 0, (b.Inc - a.Inc) / cl * unit, 0)
                b.Turn = If(cl > 0, turn / cl * unit, 0)
                b.TF = If(dl < 0.0000001, 0, QuickSurveyCalculator.CourseTF(a.Inc, a.Azm, b.Inc, b.Azm))
                a.TFA = b.TF
            End If
            If blnFull Then
                Dim ns As Double = b.NS - slotNS, ew As Double = b.EW - slotEW
                b.VS = b.NS * Math.Cos(Curve.VSP * d2r) + b.EW * Math.Sin(Curve.VSP * d2r) + Curve.VsRef
                DataModule.CalcVS(ew, ns, b.Closure, b.ClDir)
                b.SubSea = b.TVD - Curve.RefTVDtosubsea
                b.AbsoluteTVD = b.SubSea + If(CurProject Is Nothing, 0, CurProject.RefTVDToMSL)
                If i > 0 Then
                    Dim gE As Double, gN As Double
                    InpNorthRefXY(Curve.NORTHREFERENCE, b.EW - s0.EW, b.NS - s0.NS, s0.Easting, s0.Northing, gE, Geo.Convergence, gN)
                    b.Easting = gE
                    b.Northing = gN
                End If
            End If
        Next
        Curve.MinX = S.Min(Function(v) v.NS) : Curve.MaxX = S.Max(Function(v) v.NS) : Curve.MinY = S.Min(Function(v) v.TVD) : Curve.MaxY = S.Max(Function(v) v.TVD)
        Curve.MinZ = S.Min(Function(v) -v.EW) : Curve.MaxZ = S.Max(Function(v) -v.EW) : Curve.MinVS = S.Min(Function(v) v.VS) : Curve.MaxVS = S.Max(Function(v) v.VS)
        If blnFlagModified Then Curve.IsModified = True
    End Sub

    ''' <summary>
    ''' Starts Curve anew as a curve of its own tied at one station: MD, Inc, Azm at local NS/EW/TVD
    ''' and grid Easting/Northing, with the reference, datum and colour given.
    ''' </summary>
    Public Sub InitiliazeXCurve(ByRef Curve As XSurv, ByVal Easting As Double, ByVal Northing As Double, ByVal RefEasting As Double, ByVal RefNorthing As Double,
                                ByVal NorthRef As Integer, ByVal TieTVD As Double, ByVal LineColor As Integer, ByVal Rkb As Double, ByVal RKBTVD As Double,
                                ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal NS As Double, ByVal EW As Double, ByVal TVD As Double,
                                ByVal RefTVDtosubsea As Double, ByVal Name As String, ByVal Subsea As Double)
        Curve = New XSurv With {.Curvename = Name, .Easting = Easting, .Northing = Northing, .FirstSurveyEasting = Easting, .FirstSurveyNorthing = Northing,
                                .ReferenceEasting = RefEasting, .ReferenceNorthing = RefNorthing, .NORTHREFERENCE = NorthRef, .TieTVD = TieTVD,
                                .LineColor = LineColor, .Rkb = Rkb, .RKBTVD = RKBTVD, .RefTVDtosubsea = RefTVDtosubsea, .Subsea = Subsea}
        Curve.AddRow(MD, Inc, Azm, 0, "", "", "")
        With Curve.XSurvey(0)
            .NS = NS : .EW = EW : .TVD = TVD : .Easting = Easting : .Northing = Northing : .SubSea = TVD - RefTVDtosubsea
        End With
    End Sub

    ''' <summary>
    ''' The point of Curve at MD, on the arc between the stations around it (past the last station the
    ''' hole is held straight). Leg gets the station before MD and the point, fully computed, and
    ''' becomes the stations of xScratchcurve, whose last station callers read. The search starts at
    ''' LowIndex, which is left on the station before MD, so rising MDs are found quickly.
    ''' </summary>
    Public Sub xLookforMD(ByRef LowIndex As Integer, ByVal Curve As XSurv, ByVal MD As Double, ByVal Leg As XSurv)
        Dim S As SurveyCollection = Curve.XSurvey
        If S Is Nothing OrElse S.Count = 0 Then Exit Sub
        Dim i As Integer = Math.Max(0, Math.Min(LowIndex, S.Count - 1))
        If S(i).MD > MD Then i = 0
        Do While i < S.Count - 1 AndAlso S(i + 1).MD <= MD
            i += 1
        Loop
        If i = S.Count - 1 AndAlso i > 0 AndAlso S(i).MD >= MD Then i -= 1
        LowIndex = i
        Dim a As Survey = S(i).Clone, inc As Double = a.Inc, azm As Double = a.Azm
        If i < S.Count - 1 AndAlso MD > a.MD Then
            Dim b As Survey = S(i + 1), d2r As Double = Math.PI / 180
            Dim v1() As Double = {Math.Sin(a.Inc * d2r) * Math.Cos(a.Azm * d2r), Math.Sin(a.Inc * d2r) * Math.Sin(a.Azm * d2r), Math.Cos(a.Inc * d2r)}
            Dim v2() As Double = {Math.Sin(b.Inc * d2r) * Math.Cos(b.Azm * d2r), Math.Sin(b.Inc * d2r) * Math.Sin(b.Azm * d2r), Math.Cos(b.Inc * d2r)}
            Dim f As Double = (MD - a.MD) / (b.MD - a.MD)
            Dim dl As Double = Math.Acos(Math.Max(-1, Math.Min(1, v1(0) * v2(0) + v1(1) * v2(1) + v1(2) * v2(2))))
            Dim w1 As Double = If(dl < 0.0000001, 1 - f, Math.Sin((1 - f) * dl) / Math.Sin(dl))
            Dim w2 As Double = If(dl < 0.0000001, f, Math.Sin(f * dl) / Math.Sin(dl))
            Dim n As Double = w1 * v1(0) + w2 * v2(0), e As Double = w1 * v1(1) + w2 * v2(1), v As Double = w1 * v1(2) + w2 * v2(2)
            inc = Math.Atan2(Math.Sqrt(n * n + e * e), v) / d2r
            azm = If(Math.Abs(n) + Math.Abs(e) < 0.0000001, b.Azm, Math.Atan2(e, n) / d2r)
            If azm < 0 Then azm += 360
        End If
        Dim p As New Survey(Math.Max(MD, S(0).MD), inc, azm)
        Leg.XSurvey = New SurveyCollection From {a, p}
        Leg.VSP = Curve.VSP : Leg.VsRef = Curve.VsRef : Leg.RefTVDtosubsea = Curve.RefTVDtosubsea : Leg.NORTHREFERENCE = Curve.NORTHREFERENCE
        Leg.TieNS = a.NS - (S(0).NS - Curve.TieNS)
        Leg.TieEW = a.EW - (S(0).EW - Curve.TieEW)
        Xsurveycalculation(1, Leg, 1)
        xScratchcurve.XSurvey = Leg.XSurvey
    End Sub
End Module
