' Builds the traveling-cylinder records by stepping down the reference curve by MD and
' interpolating its position and direction with PointAt. At each depth it finds where the courses
' of each plotted offset curve cross the plane normal to the reference. Each crossing within range
' becomes a DistRec holding high-side/right and north/east offsets, and TC_GetArrPoints then
' groups the record indices by offset curve. ShowTC_EllipticalCylinders reads the shared
' TC_DistRecs to toggle 3D cylinders, and CalculateEllipseForTC gives the outline drawn around a
' point.
Imports System.Math

''' <summary>
''' Traveling-cylinder data of the quick plot: distances from the reference curve to every other
''' plotted curve, measured in the plane normal to the reference curve.
''' </summary>
Public Module QP_TC
    Public TC_DistRecs() As Proximity.DistRec
    Public TC_TrueRecs() As Proximity.DistRec
    Public arrTC() As String
    Public MNudgeStart As Point
    Public StartMD_BitProj As Double = -99999.99999
    Public StartMD_OtherProj As Double = -99999.99999
    Public intSecondProj As Integer
    Public TC_Normal_Mesh As TrueVision3D.TVMesh
    Public TC_Normal_Scale As Single = 1

    ''' <summary>Station values at MD on a curve, interpolated between its stations.</summary>
    Private Function PointAt(ByVal Crv As XSurv, ByVal MD As Double, ByRef N As Double, ByRef E As Double, ByRef V As Double, ByRef Inc As Double, ByRef Azm As Double) As Boolean
        Dim s = Crv.XSurvey
        For k As Integer = 1 To s.Count - 1
            ' Interpolates linearly inside the first course whose lower station reaches MD; e.g.
            ' stations at MD 1000 and 1100 with MD 1025 give f = 0.25, and repeated MDs give f = 0
            ' rather than a division by zero.
            If s.Item(k).MD >= MD Then
                Dim a = s.Item(k - 1), b = s.Item(k)
                Dim f As Double = If(b.MD = a.MD, 0, (MD - a.MD) / (b.MD - a.MD))
                ' Depths above the first station are rejected; depths past the last station reach
                ' the final False.
                If MD < a.MD Then Return False
                N = a.NS + f * (b.NS - a.NS) : E = a.EW + f * (b.EW - a.EW) : V = a.TVD + f * (b.TVD - a.TVD)
                Inc = a.Inc + f * (b.Inc - a.Inc) : Azm = a.Azm + f * (b.Azm - a.Azm)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Fills Recs with one record per reference depth (FromMD to ToMD every StepMD) and offset
    ''' curve whose normal-plane crossing lies within MaxDist. lr/ud are high-side offsets,
    ''' LR_NorthRef/UD_NorthRef east/north offsets.
    ''' </summary>
    Public Sub GetNormalDist_TC(ByRef Recs() As Proximity.DistRec, ByVal RefCurve As Integer, ByVal Scope As QP_frmPlot.CommScope, ByVal FromMD As Double, ByVal ToMD As Double,
                                ByVal StepMD As Double, ByVal MaxDist As Double, ByVal strType As String)
        Dim lst As New List(Of Proximity.DistRec)
        Dim Ref As XSurv = CurXSurveys(CStr(RefCurve))
        ' A ToMD not past FromMD means scanning down to the reference's last station.
        If ToMD <= FromMD AndAlso Ref.XSurvey.Count > 0 Then ToMD = Ref.XSurvey.Item(Ref.XSurvey.Count - 1).MD
        Dim D2R As Double = PI / 180
        For md As Double = FromMD To ToMD Step StepMD
            Dim rn, re, rv, ri, ra As Double
            If Not PointAt(Ref, md, rn, re, rv, ri, ra) Then Continue For
            ' t is the tangent, h the high-side and r the right unit vector, each in (north, east,
            ' down) order to match NS, EW and TVD.
            Dim t() As Double = {Sin(ri * D2R) * Cos(ra * D2R), Sin(ri * D2R) * Sin(ra * D2R), Cos(ri * D2R)}
            Dim h() As Double = {Cos(ri * D2R) * Cos(ra * D2R), Cos(ri * D2R) * Sin(ra * D2R), -Sin(ri * D2R)}
            Dim r() As Double = {-Sin(ra * D2R), Cos(ra * D2R), 0}
            For i As Integer = 1 To CurXSurveys.Count
                Dim Off As XSurv = CurXSurveys.Item(i)
                If Not Off.plotflag OrElse CInt(Off.SurveyID) = RefCurve Then Continue For
                Dim s = Off.XSurvey
                For k As Integer = 1 To s.Count - 1
                    Dim a = s.Item(k - 1), b = s.Item(k)
                    Dim da As Double = (a.NS - rn) * t(0) + (a.EW - re) * t(1) + (a.TVD - rv) * t(2)
                    Dim db As Double = (b.NS - rn) * t(0) + (b.EW - re) * t(1) + (b.TVD - rv) * t(2)
                    ' da and db are the signed distances of the course ends from the normal plane;
                    ' equal nonzero signs mean the course does not cross it, while an end lying on
                    ' the plane is kept.
                    If Sign(da) = Sign(db) AndAlso da <> 0 Then Continue For
                    ' f is where the sign changes: da = -3 and db = 1 give f = 3/4 along the
                    ' course; da = db only gets here with both zero, and then the start station is
                    ' used.
                    Dim f As Double = If(da = db, 0, da / (da - db))
                    Dim d() As Double = {a.NS + f * (b.NS - a.NS) - rn, a.EW + f * (b.EW - a.EW) - re, a.TVD + f * (b.TVD - a.TVD) - rv}
                    Dim dist As Double = Sqrt(d(0) ^ 2 + d(1) ^ 2 + d(2) ^ 2)
                    If dist > MaxDist Then Continue For
                    Dim rec As New Proximity.DistRec
                    rec.Info = New Proximity.mindist
                    rec.Typedist = strType : rec.FromName = Ref.Curvename : rec.ToName = Off.Curvename
                    With rec.Info
                        .MDFrom = md : .MDTo = a.MD + f * (b.MD - a.MD) : .distance = dist : .FromInc = ri : .FromAzm = ra
                        .Fromcurve = RefCurve : .ToCurve = CInt(Off.SurveyID) : .intColor = Off.LineColor : .TypeDist = strType
                        ' ud and lr project the offset onto the high-side and right axes; r has no
                        ' vertical part, so d(2) drops out of lr.
                        .ud = d(0) * h(0) + d(1) * h(1) + d(2) * h(2) : .lr = d(0) * r(0) + d(1) * r(1)
                        .LR_NorthRef = d(1) : .UD_NorthRef = d(0) : .Rot_NorthRef = ra
                        .MajorAxis = a.MajorAxis + f * (b.MajorAxis - a.MajorAxis) : .MinorAxis = a.MinorAxis + f * (b.MinorAxis - a.MinorAxis) : .RotMaj = 0
                        .From = New DxVBLibA.D3DVECTOR With {.x = CSng(re), .y = CSng(rv), .z = CSng(rn)}
                        .ToVector = New DxVBLibA.D3DVECTOR With {.x = CSng(re + d(1)), .y = CSng(rv + d(2)), .z = CSng(rn + d(0))}
                    End With
                    lst.Add(rec)
                Next
            Next
        Next
        Recs = lst.ToArray()
        ' An empty result still leaves one default record whose Info is Nothing; TC_GetArrPoints
        ' and ShowTC_EllipticalCylinders skip such records.
        If Recs.Length = 0 Then ReDim Recs(0)
    End Sub

    ''' <summary>Groups the record indices by offset curve, one comma list per curve, in depth order.</summary>
    Public Sub TC_GetArrPoints(ByRef arr() As String, ByVal Recs() As Proximity.DistRec, ByVal blnReset As Boolean)
        Dim byCurve As New Dictionary(Of Integer, String)
        If Not blnReset AndAlso arr IsNot Nothing Then Exit Sub
        For i As Integer = 0 To Recs.GetUpperBound(0)
            If Recs(i).Info Is Nothing Then Continue For
            Dim key As Integer = CInt(Recs(i).Info.ToCurve)
            ' Indices are appended with a trailing comma, e.g. "0,3,7,"; within a list they ascend
            ' because records are visited in index order.
            byCurve(key) = If(byCurve.ContainsKey(key), byCurve(key), "") & i & ","
        Next
        arr = byCurve.Values.ToArray()
    End Sub

    ''' <summary>Ellipse outline of nPts points: row 0 holds y, row 1 holds x, major axis rotated by RotMaj degrees.</summary>
    Public Sub CalculateEllipseForTC(ByVal Major As Double, ByVal Minor As Double, ByVal RotMaj As Double, ByVal nPts As Integer, ByRef Xf(,) As Single)
        ' nPts + 1 points are made so the last (angle 2π) repeats the first and closes the
        ' outline; nPts = 4 gives 0, 90, 180, 270 and 360 degrees.
        ReDim Xf(1, nPts)
        Dim rot As Double = RotMaj * PI / 180
        For i As Integer = 0 To nPts
            Dim a As Double = 2 * PI * i / nPts
            Dim x As Double = Major * Cos(a), y As Double = Minor * Sin(a)
            ' Each point of the axis-aligned ellipse is rotated by RotMaj, with x going into row 1
            ' and y into row 0.
            Xf(1, i) = CSng(x * Cos(rot) - y * Sin(rot))
            Xf(0, i) = CSng(x * Sin(rot) + y * Cos(rot))
        Next
    End Sub

    ''' <summary>Shows the uncertainty cylinders in 3D for every curve the traveling cylinder shows.</summary>
    Public Sub ShowTC_EllipticalCylinders()
        If TC_DistRecs Is Nothing Then Exit Sub
        ' Each offset curve is toggled once, however many records it has.
        For Each id In TC_DistRecs.Where(Function(x) x.Info IsNot Nothing).Select(Function(x) CInt(x.Info.ToCurve)).Distinct()
            LT_Viewer.frm3D.ToggleISCWSACylinders(True, 8, id, CurXSurveys(CStr(id)).XSurvey.Count - 2)
        Next
    End Sub
End Module
