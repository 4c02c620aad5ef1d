Option Strict Off
Imports System.Data.SqlClient
Imports Surveys
Imports DxVBLibA

' The Form3D-bound parts of the anti-collision work: the proximity station, saving an edited curve's info,
' the least distance scans (Proximity) and the travelling cylinder image (DataModule).
''' <summary>The hole the proximity panel measures from, and the saving of an edited curve's info.</summary>
Partial Module GeneralModule
    ''' <summary>Inclination and azimuth of the hole at the proximity station (0/0: north and east).</summary>
    Public ProximityInc, ProximityAzm As Double

    ''' <summary>The least distances that follow are given high side (up) and right of a hole at Inc/Azm; at 0/0 north (up) and east (right).</summary>
    Public Sub WorkWithProximityStation(ByVal Inc As Double, ByVal Azm As Double)
        ProximityInc = Inc : ProximityAzm = Azm
    End Sub

    ''' <summary>
    ''' Gives curve WellID its name, job, calculation method, elevation (RKB), colour, tie-in, VS
    ''' direction and slot elevation, recalculates it, keeps them in its survinfo row (the tie-in
    ''' turned to true north) and saves its stations; the survey grid showing it shows them again.
    ''' </summary>
    Public Sub ProcessEditingSelectedCurve(ByVal WellID As Integer, ByVal CurveName As String, ByVal JobNo As String, ByVal CalculationType As Integer,
                                           ByVal Elevation As Double, ByVal LineColor As Integer, ByVal TieEW As Double, ByVal TieNS As Double,
                                           ByVal TieTVD As Double, ByVal VSP As Double, ByVal SlotElevation As Double)
        If Not CurXSurveys.IsContain(CStr(WellID)) Then Exit Sub
        Dim x As XSurv = CurXSurveys(CStr(WellID))
        With x
            .Curvename = CurveName : .Jobno = JobNo : .CalculationType = CalculationType : .LineColor = LineColor : .VSP = VSP
            .TieEW = TieEW : .TieNS = TieNS : .TieTVD = TieTVD
            .Rkb = Elevation : .RefTVDtosubsea = Elevation + SlotElevation : .Subsea = .RefTVDtosubsea - CurProject.RefTVDToMSL
        End With
        If x.XSurvey.Count > 0 Then Xsurveycalculation(0, x, x.XSurvey.Count - 1, True, True)
        If ConnectString = "" Then Exit Sub
        Dim TrueEW, TrueNS As Double
        ConvertLocalTieInToTrueNorth(CurProject.NorthRef, 0, 0, TieEW, TieNS, CurProject.Convergence, 0, 0, TrueEW, TrueNS)
        Using con As New SqlConnection(ConnectString)
            If Not OpenSQL_Connection(con) Then Exit Sub
            Using cmd As New SqlCommand("UPDATE survinfo SET Wellpath_NAME = @n, JobNO = @j, Method_of_Calculation = @m, ELEVATION = @e, AutoCadColor = @c, " &
                                        "TIE_IN_NS = @tn, TIE_IN_EW = @te, TIE_IN_TVD = @tv, VSP = @v WHERE Well_ID = @id", con)
                With cmd.Parameters
                    .AddWithValue("@n", CurveName) : .AddWithValue("@j", If(JobNo, "")) : .AddWithValue("@m", CalculationType) : .AddWithValue("@e", Elevation)
                    .AddWithValue("@c", LineColor) : .AddWithValue("@tn", TrueNS) : .AddWithValue("@te", TrueEW) : .AddWithValue("@tv", TieTVD)
                    .AddWithValue("@v", VSP) : .AddWithValue("@id", WellID)
                End With
                cmd.ExecuteNonQuery()
            End Using
        End Using
        LT_Viewer.frm3D.ReadAndUpdateSurvey(WellID)
        If CStr(LT_Viewer.frm3D.GridWellData.Tag) = CStr(WellID) Then LT_Viewer.frm3D.FillGrids(WellID)
    End Sub
End Module

''' <summary>The least distance scans that fill the proximity panel, the ladder table and the info box.</summary>
Partial Public Module Proximity
    ''' <summary>
    ''' Least distances from curve RefCurve to the other loaded curves (CompCurve only, when not 0).
    ''' blnLadder False: from Point (x east, y TVD less the curve's Subsea, z north), at MD and station
    ''' RefStation, to each plotted curve (and AnalysisCurve) within MaxScale, into TrueDistRecs by
    ''' curve position, the offsets in the frame WorkWithProximityStation set. blnLadder True: from
    ''' each station of RefCurve from StartStation on, one tblLadderPlot row a curve and station,
    ''' with distance, separation factor and ToMD in QuickProximity.
    ''' </summary>
    Public Sub ScanLeastDistances(ByVal blnLadder As Boolean, ByVal ProximityType As Integer, ByVal CurveSide As Single, ByVal Point As D3DVECTOR,
                                  ByVal CompCurve As Integer, ByVal RefCurve As Integer, ByVal RefStation As Integer, ByVal AnalysisCurve As Integer,
                                  ByVal MD As Double, ByVal StartStation As Integer)
        If Not blnLadder Then
            ReDim TrueDistRecs(CurXSurveys.Count)
            For i As Integer = 0 To TrueDistRecs.GetUpperBound(0) : TrueDistRecs(i).Info = New mindist : Next   ' no curve measured: ToCurve 0
        End If
        If Not CurXSurveys.IsContain(CStr(RefCurve)) Then Exit Sub
        Dim ref As XSurv = CurXSurveys(CStr(RefCurve))
        If ref.XSurvey.Count = 0 Then Exit Sub
        Dim tbl As DataTable = LT_Viewer.frm3D.tblLadderPlot
        For c As Integer = 1 To CurXSurveys.Count
            Dim off As XSurv = CurXSurveys(c)
            If off.SurveyID = CStr(RefCurve) OrElse off.XSurvey.Count = 0 OrElse (CompCurve <> 0 AndAlso off.Well_ID <> CompCurve) Then Continue For
            Dim r1, r2 As Double
            If Not blnLadder Then
                If Not off.plotflag AndAlso off.Well_ID <> AnalysisCurve Then Continue For
                Dim m As mindist = Measure(Point.z, Point.x, Point.y, ProximityInc, ProximityAzm, ref.XSurvey(Math.Min(Math.Max(RefStation, 0), ref.XSurvey.Count - 1)), off, r1, r2)
                If m.distance > MaxScale Then Continue For
                m.MDFrom = MD : m.Fromcurve = RefCurve : m.TypeDist = "True"
                TrueDistRecs(c) = New DistRec With {.Info = m, .FromName = ref.Curvename, .ToName = off.Curvename, .Typedist = "True"}
                Continue For
            End If
            For k As Integer = Math.Max(0, StartStation) To ref.XSurvey.Count - 1
                Dim s As Survey = ref.XSurvey(k)
                Dim hs As Boolean = s.Inc >= MagnetictoHighSide
                Dim near As Survey = Nothing
                Dim m As mindist = Measure(s.NS, s.EW, s.TVD - ref.Subsea, If(hs, s.Inc, 0), If(hs, s.Azm, 0), s, off, r1, r2, near)
                Dim row As DataRow = tbl.NewRow
                row("MD") = s.MD : row("Dist") = m.distance : row("CurveID") = off.Well_ID : row("ToMD") = m.MDTo
                row("ErrorSigma") = Sigma2D : row("Sigma1") = r1 : row("Sigma2") = r2 : row("SepFactor") = m.SP
                row("Rad1") = If(Sigma2D = 0, 0, r1 / Sigma2D) : row("Rad2") = If(Sigma2D = 0, 0, r2 / Sigma2D)
                row("SigmaSurf") = Math.Sqrt(row("Rad1") ^ 2 + row("Rad2") ^ 2)
                row("Criticality") = If(m.SP < 1, 5, If(m.SP < 1.25, 4, If(m.SP < 1.5, 3, If(m.SP < 2, 2, 1))))
                row("Curvename") = off.Curvename : row("CurveColor") = -off.LineColor
                row("NS1") = s.NS : row("EW1") = s.EW : row("TVD1") = s.TVD : row("INC1") = s.Inc : row("AZM1") = s.Azm
                row("NS2") = m.ToVector.z : row("EW2") = m.ToVector.x : row("TVD2") = m.ToVector.y + off.Subsea : row("INC2") = near.Inc : row("AZM2") = near.Azm
                row("NSUD") = m.ud : row("EWLR") = m.lr : row("SlotID") = off.SlotID : row("StructID") = off.STRUCTID
                tbl.Rows.Add(row)
                If QuickProximity IsNot Nothing AndAlso c <= QuickProximity.GetUpperBound(1) AndAlso k <= QuickProximity.GetUpperBound(2) Then
                    QuickProximity(0, c, k) = m.distance : QuickProximity(1, c, k) = m.SP : QuickProximity(2, c, k) = m.MDTo
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' With the least distances of the current station shown: for each of their curves, the point
    ''' of the reference curve that comes nearest to it (its critical point), listed in RICHINFO
    ''' under "Critical points:" in place of the earlier list.
    ''' </summary>
    Public Sub scanCriticaPoints()
        If TrueDistRecs Is Nothing Then Exit Sub
        Dim txt As New System.Text.StringBuilder("Critical points:")
        For Each r As DistRec In TrueDistRecs
            If r.Info Is Nothing OrElse Not CurXSurveys.IsContain(CStr(r.Info.Fromcurve)) OrElse Not CurXSurveys.IsContain(CStr(r.Info.ToCurve)) Then Continue For
            Dim ref As XSurv = CurXSurveys(CStr(r.Info.Fromcurve)), off As XSurv = CurXSurveys(CStr(r.Info.ToCurve))
            Dim best As mindist = Nothing, bestMD As Double
            For Each s As Survey In ref.XSurvey
                Dim m As mindist = NearestOnStations(off.XSurvey, s.NS, s.EW, s.TVD - ref.Subsea + off.Subsea)
                If best Is Nothing OrElse m.distance < best.distance Then best = m : bestMD = s.MD
            Next
            If best IsNot Nothing Then txt.Append(vbLf & String.Format("{0}: {1:0.00} at MD {2:0.00} (its MD {3:0.00})", r.ToName, best.distance, bestMD, best.MDTo))
        Next
        With LT_Viewer.frm3D.RICHINFO
            Dim k As Integer = .Text.IndexOf("Critical points:")
            .Text = If(k < 0, .Text & vbLf, .Text.Substring(0, k)) & txt.ToString
        End With
    End Sub
End Module

Partial Public Module DataModule
    ''' <summary>
    ''' The travelling cylinder of the current station to TCImagePath (a file in the temp folder
    ''' when unset), as the TC mesh shows it, 1024 units across: each other plotted curve's stations
    ''' within 512 of the station, on the plane square to the hole (high side up, right to the
    ''' right; north up and east right below MagnetictoHighSide), with rings every 128, on white,
    ''' which the texture keys out.
    ''' </summary>
    Public Sub DrawTCToFile()
        Dim f As Form3D = LT_Viewer.frm3D
        If f Is Nothing OrElse Not CurXSurveys.IsContain(CStr(indexCurrentCurve)) Then Exit Sub
        Dim p As InfoStation = f.curPoint, sub0 As Double = CurXSurveys(CStr(indexCurrentCurve)).Subsea
        Dim hs As Boolean = p.Inc > MagnetictoHighSide
        Dim inc As Double = If(hs, p.Inc, 0), azm As Double = If(hs, p.Azm, 0)
        Const R As Double = 512, Px As Integer = 512
        Dim k As Single = CSng(Px / (2 * R))
        If String.IsNullOrEmpty(f.TCImagePath) Then f.TCImagePath = IO.Path.Combine(IO.Path.GetTempPath(), "HawkEyeTC.bmp")
        Using bmp As New Bitmap(Px, Px), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            For ring As Integer = 1 To 4
                g.DrawEllipse(Pens.Gray, Px / 2.0F - ring * 128 * k, Px / 2.0F - ring * 128 * k, 2 * ring * 128 * k, 2 * ring * 128 * k)
            Next
            g.DrawLine(Pens.Black, Px / 2.0F, 0, Px / 2.0F, Px / 2.0F)
            For c As Integer = 1 To CurXSurveys.Count
                Dim off As Surveys.XSurv = CurXSurveys(c)
                If off.SurveyID = CStr(indexCurrentCurve) OrElse Not off.plotflag Then Continue For
                Dim pts As New List(Of PointF)
                Using pen As New Pen(Color.FromArgb(-off.LineColor), 3)
                    For Each s As Surveys.Survey In off.XSurvey
                        Dim dn As Double = s.NS - p.NS, de As Double = s.EW - p.EW, dv As Double = (s.TVD - off.Subsea) - (p.TVD - sub0)
                        If dn * dn + de * de + dv * dv <= R * R Then
                            Dim ud, lr As Double
                            GetHighSideRight(dn, de, dv, inc, azm, ud, lr)
                            pts.Add(New PointF(CSng(Px / 2 + lr * k), CSng(Px / 2 - ud * k)))
                        End If
                        If pts.Count > 0 AndAlso (dn * dn + de * de + dv * dv > R * R OrElse s Is off.XSurvey(off.XSurvey.Count - 1)) Then
                            If pts.Count > 1 Then g.DrawLines(pen, pts.ToArray) Else g.FillEllipse(pen.Brush, pts(0).X - 3, pts(0).Y - 3, 6, 6)
                            pts.Clear()
                        End If
                    Next
                End Using
            Next
            bmp.Save(f.TCImagePath, Imaging.ImageFormat.Bmp)
        End Using
    End Sub
End Module
