' Helpers of the survey report form that turn station coordinates into report figures, draw the
' printed headers and text sections, and export the report to GemBox workbooks. Geometric results
' come from UnitVectors, which gives each station a frame of tangent, highside and right, and from
' xLookforMD, which leaves its interpolated point in xScratchcurve for the bisection and
' golden-section searches to read. Column layout depends on the header arrays HD0, HD1, HD2, HD11
' and HD22 and on the captions chosen in ListBox2, which GetArrayofColumns maps back to HD1
' indices. ShowAvailableFields, which passes HD1 and HD2 to FillHeader, needs to run before the
' column helpers. GetHeader fills the strings that BuildGeoData prints, and ScanforSurveytools
' fills the survey program that PrintToolTypes prints. The geodetic helpers share the Geo
' projection object and set its inputs; CalculateGeodeticForSurveys restores the four values it
' changes.
Imports System.Drawing.Printing
Imports System.Math
Imports GemBox.Spreadsheet
Imports Surveys

Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    ' Header captions; the value column is sized from the longest of each layout.
    Const ReportSiteError As String = "Site Error: "
    Const ReportWellError As String = "Well Error: "
    Const ReportMagModel As String = "Magnetic Model: "
    Const ReportMagField As String = "Magnetic Field: "
    Const ReportDipAngle As String = "Dip Angle: "
    Const ReportMagDecl As String = "Declination: "
    Const ReportLatLong As String = "Lat/Long: "
    Const ReportDate As String = "Date: "
    Const ReportElevation As String = "Elevation: "
    Const ReportSystem As String = "System: "
    Const ReportGroup As String = "Group: "
    Const ReportDatum As String = "Datum: "
    Const ReportGridConv As String = "Grid Convergence: "

    ''' <summary>Logos are scaled to fit the 105 high header band.</summary>
    Private intSideMax As Integer = 105
    Private blnCreatingLeastDist As Boolean
    ''' <summary>Kept for the next report of the session.</summary>
    Private Shared blnShowProjOnLeastDist As Boolean
    ''' <summary>Set by the caller to open the form on the critical points report.</summary>
    Public blnShowCPReport As Boolean = False
    ''' <summary>Sign of the printed UD/LR offsets: +1 gives them from the plan, as strUDNS and strLREW say.</summary>
    Private intUDLR As Integer = 1

    ''' <summary>Separation of an offset station from a reference station.</summary>
    Public Structure ProximityStuff
        ''' <summary>
        ''' Straight-line separation, the square root of the offset vector dotted with itself.
        ''' </summary>
        Dim Distance As Double
        ''' <summary>Along-hole component (-/+ N-Plane).</summary>
        Dim AH As Double
        ''' <summary>Highside toolface from the reference to the offset station, degrees.</summary>
        Dim Toolface As Double
    End Structure

    ''' <summary>
    ''' Converts degrees to radians and returns three orthonormal vectors in (N, E, Down). For Inc
    ''' 90 and Azm 0, the tangent is (1,0,0) and the highside is (0,0,-1), pointing up. The right
    ''' vector is (0,1,0), pointing east. For Inc 0 the tangent is straight down, and the highside
    ''' and right vectors then follow the azimuth alone.
    ''' </summary>
    Private Shared Function UnitVectors(Inc As Double, Azm As Double) As Double()()
        Dim i As Double = Inc * PI / 180, a As Double = Azm * PI / 180
        ' (N, E, Down): tangent, highside, right
        Return {New Double() {Sin(i) * Cos(a), Sin(i) * Sin(a), Cos(i)}, New Double() {Cos(i) * Cos(a), Cos(i) * Sin(a), -Sin(i)}, New Double() {-Sin(a), Cos(a), 0}}
    End Function

    ''' <summary>
    ''' Uses only the first three elements, so both arrays need at least three.
    ''' </summary>
    Private Shared Function Dot(a() As Double, b() As Double) As Double
        Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
    End Function

    ''' <summary>
    ''' Projects the offset from Up to Lo onto Up's frame. AH is positive when Lo lies ahead along
    ''' the hole. The toolface is the angle of the cross-hole part, measured from highside toward
    ''' right. For example, Up at Inc 90, Azm 0 with Lo 10 east gives d = (0,10,0): Distance 10, AH
    ''' 0, highside part 0 and right part 10, so the toolface is 90. Coincident stations give
    ''' Atan2(0,0) = 0.
    ''' </summary>
    Public Function GetProximityInfo(ByVal Up As InfoStation, ByVal Lo As InfoStation) As ProximityStuff
        Dim P As New ProximityStuff
        Dim d() As Double = {Lo.NS - Up.NS, Lo.EW - Up.EW, Lo.TVD - Up.TVD}
        Dim v = UnitVectors(Up.Inc, Up.Azm)
        P.Distance = Sqrt(Dot(d, d))
        P.AH = Dot(d, v(0))
        Dim tf As Double = Atan2(Dot(d, v(2)), Dot(d, v(1))) * 180 / PI
        ' Atan2 returns -180 to 180. Adding 360 to negatives gives 0 to 360, so a pure left offset
        ' of -90 becomes 270.
        P.Toolface = If(tf < 0, tf + 360, tf)
        Return P
    End Function

    ''' <summary>Linear interpolation of a value between two stations at MD.</summary>
    Private Function GetComponent(MD1 As Double, MD2 As Double, MD As Double, V1 As Double, V2 As Double) As Double
        ' Equal MDs would divide by zero, so V1 is returned. Otherwise MD1 100, MD2 200, MD 150,
        ' V1 10, V2 20 gives 15. MD outside the pair is extrapolated along the same line.
        If MD2 = MD1 Then Return V1
        Return V1 + (V2 - V1) * (MD - MD1) / (MD2 - MD1)
    End Function

    ''' <summary>"Structure-Slot-Wellname" of a curve.</summary>
    Private Function GetWellNames(ByVal CurveID As Integer) As String
        ' Curves are keyed by their ID as a string. A slot or structure not found leaves its part
        ' empty, so the separators still appear, as in "--Name".
        Dim C As XSurv = CurXSurveys(CStr(CurveID))
        Dim slot As Dataset_Target.SlotsRow = frm3D.DataSet_Target.Slots.FindBySLOT_ID(CInt(C.SlotID))
        Dim struc As Dataset_Target.StructRow = frm3D.DataSet_Target.Struct.FindByStruct_ID(CInt(C.STRUCTID))
        Return If(struc Is Nothing, "", struc.Structure_Name) & "-" & If(slot Is Nothing, "", slot.Slot_Name) & "-" & C.Curvename
    End Function

    ''' <summary>
    ''' Nothing counts as already present, so a caller treats it the same as a duplicate.
    ''' </summary>
    Private Function AlreadyThere(ByVal Item As Object, ByVal List As ListBox) As Boolean
        Return Item Is Nothing OrElse List.Items.Contains(Item)
    End Function

    ''' <summary>Fills the list of available columns for the report type.</summary>
    Private Sub ShowAvailableFields()
        ' Without a curve, ListBox1 keeps its old items.
        If Curve Is Nothing Then Exit Sub
        FillHeader(Curve, HD1, HD2)
        ListBox1.Items.Clear()
        ' Empty captions are not listed, so ListBox1 positions need not match HD1 indices. This is
        ' why GetArrayofColumns matches captions by text.
        For i As Integer = 0 To HD1.GetUpperBound(0)
            If Not String.IsNullOrEmpty(HD1(i).Itemstr) Then ListBox1.Items.Add(HD1(i).Itemstr)
        Next
    End Sub

    ''' <summary>The HD1 index of each column chosen in ListBox2, in list order.</summary>
    Private Sub GetArrayofColumns(ByRef Cols() As Integer)
        ' Bounded by both the array and the list, so neither overflows. When two HD1 entries share
        ' a caption, the first one wins. A caption with no match leaves its slot unchanged, which
        ' is 0 in a fresh array.
        For j As Integer = 0 To Math.Min(Cols.GetUpperBound(0), ListBox2.Items.Count - 1)
            For i As Integer = 0 To HD1.GetUpperBound(0)
                If HD1(i).Itemstr = CStr(ListBox2.Items(j)) Then Cols(j) = i : Exit For
            Next
        Next
    End Sub

    ''' <summary>
    ''' Loads the report header strings from the curve, its job row, its slot's elevation and the
    ''' current Geo projection.
    ''' </summary>
    Private Sub GetHeader(ByVal Crv As XSurv)
        If Crv Is Nothing Then Exit Sub
        JOBID = Crv.Jobno : LEASE_WELL = Crv.Curvename : VSP = Format(Crv.VSP, "0.00") : RKB = Crv.Rkb.ToString
        MAGDATE = Format(Crv.MagDate, "MM/dd/yyyy") : DECLINATION = Format(Crv.Magnetic_Declination, "0.00")
        BFIELD = Format(Crv.BField, "0.00") : DIPANGLE = Format(Crv.MDip, "0.00")
        EASTING = Format(Crv.Easting, "0.00") : NORTHING = Format(Crv.Northing, "0.00")
        ' The loop does not exit on a match, so the last matching job row wins. With no match, the
        ' company and location fields keep their previous values.
        For Each r As DataRow In frm3D.DataSet_Target.tblJOB.Rows
            If CStr(r("Job ID")) <> CStr(Crv.Jobno) Then Continue For
            OILCOMPANY = r("Company").ToString : strLocation = r("Location").ToString : APINAME = r("API JOB #").ToString
            RIGNAME = r("Rig Name").ToString : STATE = r("State/Province").ToString : COUNTY = r("County/Parish").ToString : COUNTRY = r("Country").ToString
        Next
        Dim slot As Dataset_Target.SlotsRow = frm3D.DataSet_Target.Slots.FindBySLOT_ID(CInt(Crv.SlotID))
        ' A missing slot or a null elevation is printed as "0".
        STRUCTELEVATION = If(slot IsNot Nothing AndAlso Not IsDBNull(slot("ELEVATION")), CDbl(slot("ELEVATION")), 0).ToString
        PROJECTIONSYSTEM = Geo.Proj_System : PROJECTIONGROUP = Geo.Proj_Group : PROJECTIONDATUM = Geo.DatumID
        CONVERGENCE = Format(Geo.Convergence, "0.00")
    End Sub

    ''' <summary>Asks for a logo image: index 0 the company logo, 1 the client logo.</summary>
    Private Sub SelectLogoForQuickPlot(ByVal Where As String, ByVal Index As Integer)
        Using dlg As New OpenFileDialog With {.Title = "Select the " & Where & " logo", .Filter = "Images|*.bmp;*.jpg;*.jpeg;*.png;*.gif|All files|*.*"}
            ' Cancelling leaves both logo filenames unchanged.
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            If Index = 0 Then CompanyLogoFilename = dlg.FileName Else ClientLogoFilename = dlg.FileName
        End Using
    End Sub

    ''' <summary>Distance, plan azimuth and vertical angle from point 1 to point 2 (north, vertical, east).</summary>
    Private Sub CalcDirDist(N1 As Single, V1 As Single, E1 As Single, N2 As Single, V2 As Single, E2 As Single, ByRef Dist As Double, ByRef Azm As Double, ByRef Vec As Double)
        ' Azm is the plan bearing clockwise from north. For dN 0 and dE -5, Atan2 gives -90, which
        ' becomes 270. Vec divides the vertical offset by the full 3D distance through Atan2, so a
        ' purely vertical offset of 10 gives Atan2(10,10) = 45.
        Dim dN As Double = N2 - N1, dE As Double = E2 - E1, dV As Double = V2 - V1
        Dist = Sqrt(dN * dN + dE * dE + dV * dV)
        Azm = Atan2(dE, dN) * 180 / PI
        If Azm < 0 Then Azm += 360
        Vec = Atan2(dV, Dist) * 180 / PI
    End Sub

    ''' <summary>
    ''' Each entry is "depth,text"; a station is put on the curve at that MD (or at the first MD
    ''' reaching that TVD) and the text added to its comment.
    ''' </summary>
    Public Sub InterPolateSurveysFromList(ByVal List() As String, ByVal DepthType As String, ByRef Crv As XSurv, ByVal AddComment As Boolean)
        ' Entries without a comma or with a non-numeric depth are skipped. Everything after the
        ' first comma is kept as the text, including any further commas.
        If List Is Nothing Then Exit Sub
        For Each entry As String In List
            If String.IsNullOrEmpty(entry) OrElse Not entry.Contains(",") Then Continue For
            Dim k As Integer = entry.IndexOf(","c)
            If Not IsNumeric(entry.Substring(0, k)) Then Continue For
            Dim depth As Double = CDbl(entry.Substring(0, k)), text As String = entry.Substring(k + 1)
            Dim S As SurveyCollection = Crv.XSurvey
            Dim md As Double = depth
            ' In TVD mode the first leg whose end TVDs bracket the depth is used (their
            ' differences have a product of 0 or less). Flat legs are skipped because no MD on
            ' them changes TVD.
            If DepthType = "TVD" Then
                md = Double.NaN
                For i As Integer = 1 To S.Count - 1
                    If (S(i - 1).TVD - depth) * (S(i).TVD - depth) <= 0 AndAlso S(i).TVD <> S(i - 1).TVD Then
                        ' Bisection on the arc between the two stations
                        Dim a As Double = S(i - 1).MD, b As Double = S(i).MD, up As Boolean = S(i).TVD > S(i - 1).TVD, low As Integer = i - 1
                        ' Bisects MD until the bracket is under 0.001. Each trial point is
                        ' computed by xLookforMD and its TVD is read from station 1 of
                        ' xScratchcurve.
                        Do While b - a > 0.001
                            md = (a + b) / 2
                            xLookforMD(low, Crv, md, New XSurv)
                            ' up says whether TVD grows along the leg. For a leg from 1000 to 1100
                            ' TVD and a target of 1050, a trial at 1020 is below the target with
                            ' up True, so a moves to the trial MD.
                            If (xScratchcurve.XSurvey(1).TVD < depth) = up Then a = md Else b = md
                        Loop
                        Exit For
                    End If
                Next
                ' No bracketing leg means this depth never occurs on the curve, so the entry is
                ' dropped.
                If Double.IsNaN(md) Then Continue For
            End If
            ' Depths outside the curve's MD range are skipped rather than extrapolated.
            If md < S(0).MD OrElse md > S(S.Count - 1).MD Then Continue For
            ' A station within 0.01 of the MD is reused, so repeated depths add text to it instead
            ' of duplicating the station.
            Dim idx As Integer = S.FindIndex(Function(x) Abs(x.MD - md) < 0.01)
            ' The new station is a copy of the last station of xScratchcurve, with its comment
            ' cleared. Covariance is interpolated only when a following station exists. The
            ' station is inserted at low + 1, using low as it stands after xLookforMD.
            If idx < 0 Then
                Dim low As Integer = 0
                xLookforMD(low, Crv, md, New XSurv)
                Dim s1 As New Survey(xScratchcurve.XSurvey(xScratchcurve.XSurvey.Count - 1))
                s1.Comment = ""
                If low + 1 <= S.Count - 1 Then GetInterpolatedCov(s1, low, Crv, md)
                idx = low + 1
                S.Insert(idx, s1)
            End If
            ' The text is appended directly, with no separator.
            If AddComment Then S(idx).Comment = S(idx).Comment & text
        Next
    End Sub

    ''' <summary>Up/down and left/right of survey station Index from the nearest point of the plan.</summary>
    Private Sub CalculateUDLRForSurvey(ByVal WellID As Integer, ByVal PlanIndex As Integer, ByVal Index As Integer, ByVal Crv As XSurv)
        ' A missing plan leaves the station unchanged. A plan of fewer than two stations sets the
        ' -999999.999999 sentinel, which both print routines show as "-".
        If Not CurXSurveys.IsContain(CStr(PlanIndex)) Then Exit Sub
        Dim Plan As XSurv = CurXSurveys(CStr(PlanIndex))
        Dim s As Survey = Crv.XSurvey(Index)
        If Plan.XSurvey.Count < 2 Then
            s.Upordown = -999999.999999 : s.LeftorRight = -999999.999999 : Exit Sub
        End If
        Dim leg As New XSurv, low As Integer = 0
        ' Squared distance from station s to the plan point at md. It has the same minimum as the
        ' true distance without a square root. It also leaves that point in xScratchcurve.
        Dim dist = Function(md As Double) As Double
                       xLookforMD(low, Plan, md, leg)
                       Dim p As Survey = xScratchcurve.XSurvey(xScratchcurve.XSurvey.Count - 1)
                       Return (p.NS - s.NS) ^ 2 + (p.EW - s.EW) ^ 2 + (p.TVD - s.TVD) ^ 2
                   End Function
        Dim j As Integer = 0, best As Double = Double.MaxValue
        ' Coarse pass over the plan stations. On ties the earlier station keeps the lead.
        For i As Integer = 0 To Plan.XSurvey.Count - 1
            Dim p As Survey = Plan.XSurvey(i)
            Dim d As Double = (p.NS - s.NS) ^ 2 + (p.EW - s.EW) ^ 2 + (p.TVD - s.TVD) ^ 2
            If d < best Then best = d : j = i
        Next
        ' Golden section search for the nearest MD around the nearest plan station
        Dim a As Double = Plan.XSurvey(Max(j - 1, 0)).MD, b As Double = Plan.XSurvey(Min(j + 1, Plan.XSurvey.Count - 1)).MD
        Dim g As Double = (Sqrt(5) - 1) / 2
        Do While b - a > 0.001
            Dim c As Double = b - g * (b - a), d As Double = a + g * (b - a)
            ' Each step keeps about 61.8% of the interval. With a = 1000 and b = 1100, c is about
            ' 1038.2 and d about 1061.8.
            If dist(c) < dist(d) Then b = d Else a = c
        Loop
        ' This last call leaves the nearest plan point in xScratchcurve, so it must come just
        ' before P0 is read.
        dist((a + b) / 2)
        Dim P0 As Survey = xScratchcurve.XSurvey(xScratchcurve.XSurvey.Count - 1)
        Dim dv() As Double = {s.NS - P0.NS, s.EW - P0.EW, s.TVD - P0.TVD}
        ' The threshold is tested against the station's inclination, but the frame comes from the
        ' plan point. Above it the offsets are the highside and right components of station minus
        ' plan; otherwise they are the plain north and east offsets.
        If s.Inc > MagnetictoHighSide Then
            Dim v = UnitVectors(P0.Inc, P0.Azm)
            s.Upordown = Dot(dv, v(1))
            s.LeftorRight = Dot(dv, v(2))
        Else
            s.Upordown = dv(0)
            s.LeftorRight = dv(1)
        End If
    End Sub

    ''' <summary>Latitude and longitude of the stations from StartIndex on, from their grid coordinates.</summary>
    Private Sub CalculateGeodeticForSurveys(ByVal Crv As XSurv, ByVal StartIndex As Integer)
        ' Saves the Geo inputs that the loop overwrites and restores them after the loop. A
        ' StartIndex past the last station converts nothing.
        Dim e0 As Double = Geo.Grid_Easting_X, n0 As Double = Geo.Grid_Northing_Y, la As Double = Geo.Input_DecLatitude, lo As Double = Geo.Input_DecLongitude
        For i As Integer = StartIndex To Crv.XSurvey.Count - 1
            Dim s As Survey = Crv.XSurvey(i)
            Geo.Grid_Easting_X = s.Easting : Geo.Grid_Northing_Y = s.Northing
            Geo.DoGeodeticCalculations(False)
            s.Latitude = Geo.Input_DecLatitude : s.Longitude = Geo.Input_DecLongitude
            s.LatitudeDMS = Geo.DecimaltoDMS(s.Latitude, True) : s.LongitudeDMS = Geo.DecimaltoDMS(s.Longitude, False)
        Next
        Geo.Grid_Easting_X = e0 : Geo.Grid_Northing_Y = n0 : Geo.Input_DecLatitude = la : Geo.Input_DecLongitude = lo
    End Sub

    ''' <summary>
    ''' Position of a slot from its geodetic string: NS/EW from the project reference (Local) or its
    ''' grid northing/easting, latitude/longitude in DMS and grid convergence.
    ''' </summary>
    Private Sub GetNSEWLatLong(ByVal G As Geo_Hawk.clsGEOProjection, ByVal GeoString As String, ByRef NS As Double, ByRef EW As Double,
                               ByRef Latitude As String, ByRef Longitude As String, ByVal Local As Boolean, ByRef Convergence As Double)
        ' isLL tests whether the fifteenth pipe-separated field is "1". A Nothing string counts as
        ' empty, giving False.
        Dim trs As Boolean, isLL = Function(g0 As String) If(g0, "").Split("|"c).ElementAtOrDefault(14) = "1"
        G.InitGeodetics(GeoString, strMagFile, trs)
        G.DoGeodeticCalculations(isLL(GeoString))
        Dim N As Double = G.Grid_Northing_Y, E As Double = G.Grid_Easting_X
        Latitude = G.DecimaltoDMS(G.Input_DecLatitude, True)
        Longitude = G.DecimaltoDMS(G.Input_DecLongitude, False)
        Dim conv As Double = G.Convergence
        ' The project's own geodetics are left in G, as the other callers expect.
        G.InitGeodetics(CurProject.GeoMagnetics, strMagFile, trs)
        G.DoGeodeticCalculations(isLL(CurProject.GeoMagnetics))
        ' With Local, a slot northing of 5000 against a project northing of 4800 gives NS 200.
        ' Without Local, NS is 5000.
        NS = N - If(Local, G.Grid_Northing_Y, 0)
        EW = E - If(Local, G.Grid_Easting_X, 0)
        Convergence = conv
    End Sub

    Private Sub GetLatLongAndMapForTarget(ByVal G As Geo_Hawk.clsGEOProjection, ByVal Northing As Double, ByVal Easting As Double, ByRef strLat As String, ByRef strLon As String,
                                          ByRef MapX As String, ByRef MapY As String, ByRef MapData As String)
        ' G keeps the target's grid values after the call.
        G.Grid_Easting_X = Easting : G.Grid_Northing_Y = Northing
        G.DoGeodeticCalculations(False)
        strLat = G.DecimaltoDMS(G.Input_DecLatitude, True)
        strLon = G.DecimaltoDMS(G.Input_DecLongitude, False)
        ' Map coordinates are filled only for the Field viewer. Otherwise MapX, MapY and MapData
        ' keep whatever the caller passed.
        If intViewer = TypeUsage.Field Then
            Dim grid As String = "", mapName As String = "", angle As String = ""
            MapData = G.GetMapCoordinates(MapY, MapX, grid, mapName, angle, False)
        End If
    End Sub

    ''' <summary>Text of the geodetic or geomagnetic section for a slot, one line each.</summary>
    Private Function BuildGeoData(ByVal SlotID As Integer, ByVal What As String) As String
        Dim unit As String = IIf(LENUNIT, " ft", " m")
        ' When no slot row is found, the slot lines are left out and the section still prints.
        Dim r() As DataRow = Slotdata.Select("Slot_ID = " & SlotID)
        Dim sb As New System.Text.StringBuilder
        If What = "GEODETICS" Then
            sb.AppendLine("GEODETIC DATA")
            sb.AppendLine(ReportSystem & PROJECTIONSYSTEM)
            sb.AppendLine(ReportGroup & PROJECTIONGROUP)
            sb.AppendLine(ReportDatum & PROJECTIONDATUM)
            If r.Length > 0 Then
                sb.AppendLine("Reference Slot: " & r(0)("Slot_Name").ToString)
                ' The stored grid values are divided by Geo.InternalConversion before printing.
                sb.AppendLine("Northing: " & Format(CDbl(r(0)("Northing")) / Geo.InternalConversion, "0.00") & "   Easting: " & Format(CDbl(r(0)("Easting")) / Geo.InternalConversion, "0.00"))
                sb.AppendLine("Latitude: " & r(0)("Latitude").ToString & "   Longitude: " & r(0)("Longitude").ToString)
                sb.AppendLine("Elevation: " & Format(CDbl(If(IsDBNull(r(0)("ELEVATION")), 0, r(0)("ELEVATION"))), "0.00") & unit)
            End If
            ' The final line uses Append rather than AppendLine, so splitting the text yields no
            ' empty trailing line to draw.
            sb.Append(ReportGridConv & CONVERGENCE)
        Else
            sb.AppendLine("GEOMAGNETIC DATA")
            sb.AppendLine(ReportMagModel & strMagFile & IIf(Curve.MagManual, " - Manual Input", ""))
            sb.AppendLine("Magnetic Date: " & MAGDATE)
            sb.AppendLine(ReportMagField & BFIELD)
            sb.AppendLine(ReportDipAngle & DIPANGLE)
            sb.Append(ReportMagDecl & DECLINATION)
        End If
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Draws a text section, its first line bold, in a frame. When it does not fit above the footer
    ''' the page is closed and False returned, so the section opens the next page.
    ''' </summary>
    Private Function DrawTextFlow(ByVal Text As String, ByRef YY As PointF, ByRef OffsetLast As Integer, ByRef Lastdrawn As Integer, ByRef e As PrintPageEventArgs, ByVal What As String) As Boolean
        ' Each line is budgeted 14 units plus one line of spare room. Seven lines need 112, so
        ' with Lastdrawn 900 and a page bottom of 1000 the limit is 984 and 1012 forces a break.
        Dim lines() As String = Text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
        Dim br As New SolidBrush(Color.Black)
        If Lastdrawn + 14 * (lines.Length + 1) > intPrintAreaHeight + marginTop - 16 Then
            WritePageNumber(br)
            ' The section restarts at Y 110 on the new page, matching the logo band height.
            Lastdrawn = 110 : YY.Y = 110
            PageNo += 1
            NumericUpDown1.Maximum = PageNo + 1
            Label5.Text = " of " & (PageNo + 1).ToString
            ' Setting StartSurv to the station count leaves no stations to draw. strDrawingObject
            ' records which section the next page starts with.
            StartSurv = Curve.XSurvey.Count
            strDrawingObject = What
            e.HasMorePages = True
            br.Dispose()
            Return False
        End If
        Dim top As Integer = Lastdrawn
        For i As Integer = 0 To lines.GetUpperBound(0)
            ' Each line starts 2 below the previous one's bottom, and only the first line is bold.
            YY = DRAWTHETEXT(lines(i), IIf(i = 0, "BOLD", "NORMAL"), "ARIAL", 8, br, "LEFT", marginLeft + 8, Lastdrawn + 2)
            Lastdrawn = CInt(YY.Y)
        Next
        ' The frame is drawn last because its height is known only after the text.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(marginLeft + 2, top, intPrintAreaWidth - 4, Lastdrawn - top + 4))
        OffsetLast = Lastdrawn
        YY.Y = Lastdrawn
        e.HasMorePages = False
        strDrawingObject = ""
        br.Dispose()
        Return True
    End Function

    ''' <summary>Print widths of the chosen columns, as PrintSvyReport lays them out.</summary>
    Private Function ColumnWidths(Cols() As Integer) As Single()
        ' With chkComments checked, the Comment column gets width 0 and is left out of the total.
        ' For HD1 widths 10, 20, 10 and a usable width of 800, the columns get 200, 400 and 200. A
        ' total of 0 gives all zeros.
        Dim W(Cols.GetUpperBound(0)) As Single, total As Integer = 0
        Dim skip = Function(i As Integer) HD1(Cols(i)).Itemstr.Trim = "Comment" AndAlso chkComments.Checked
        For i As Integer = 0 To Cols.GetUpperBound(0)
            If Not skip(i) Then total += HD1(Cols(i)).Width
        Next
        For i As Integer = 0 To Cols.GetUpperBound(0)
            If Not skip(i) AndAlso total > 0 Then W(i) = CInt(HD1(Cols(i)).Width / total * (intPrintAreaWidth - 5))
        Next
        Return W
    End Function

    ''' <summary>
    ''' Column header of the station or distance table at Y: the group row (HD0) for distance
    ''' reports, the captions (HD1) and the units (HD2), in a shaded frame 50 high.
    ''' </summary>
    Private Sub DrawTheHeader(ByVal Y As Integer, ByVal TBrush As Brush, ByRef YY As PointF, ByVal IsSurveyReport As Boolean)
        Dim n As Integer = ListBox2.Items.Count - 1
        ' Without chosen columns the header band is not drawn at all.
        If n < 0 Then Exit Sub
        Dim Cols(n) As Integer
        GetArrayofColumns(Cols)
        Dim W() As Single = ColumnWidths(Cols)
        ' The band colour is read from the saved settings, with LightBlue as the default.
        Dim back As New SolidBrush(Color.FromArgb(CInt(GetSetting(strAppName, "Colors", "HeadColBackColor", Color.LightBlue.ToArgb.ToString))))
        GR.FillRectangle(back, marginLeft + 2, Y - 2, intPrintAreaWidth - 4, 50)
        GR.DrawRectangle(Pens.Black, marginLeft + 2, Y - 2, intPrintAreaWidth - 4, 50)
        back.Dispose()
        Dim rowY As Integer = Y + 8
        ' Distance reports add a group row, with widths taken in proportion to HD0. An empty group
        ' caption is skipped without advancing x, so its share is not reserved.
        If radDistanceReport.Checked OrElse radLeastDist.Checked Then
            Dim tot As Integer = 0, x As Single = marginLeft
            For Each h In HD0
                tot += h.Width
            Next
            For Each h In HD0
                If tot = 0 OrElse String.IsNullOrEmpty(h.Itemstr) Then Continue For
                Dim gw As Single = h.Width / tot * (intPrintAreaWidth - 5)
                DRAWTHETEXT(h.Itemstr, "BOLD", "ARIAL", 7, TBrush, "CENTERED", x + gw / 2, Y)
                x += gw
                GR.DrawLine(Pens.Black, x, Y - 2, x, Y + 12)
            Next
            GR.DrawLine(Pens.Black, marginLeft + 2, Y + 12, marginLeft + intPrintAreaWidth - 2, Y + 12)
            rowY = Y + 16
        End If
        Dim left As Single = marginLeft
        For i As Integer = 0 To n
            ' Columns of zero width are skipped so that captions line up with the widths
            ' ColumnWidths gives the data.
            If W(i) <= 0 Then Continue For
            DRAWTHETEXT(HD1(Cols(i)).Itemstr.Trim, "BOLD", "ARIAL", 7, TBrush, "CENTERED", left + W(i) / 2, rowY)
            DRAWTHETEXT(If(HD2(Cols(i)).Itemstr, ""), "NORMAL", "ARIAL", 7, TBrush, "CENTERED", left + W(i) / 2, rowY + 14)
            left += W(i)
        Next
    End Sub

    ''' <summary>
    ''' Title and column header of a grid table (HD11 captions, HD22 units) at LineY; Yrow returns
    ''' the bottom of the header.
    ''' </summary>
    Private Sub DrawTheHeaderForGrid(ByVal LineY As Integer, ByVal TBrush As Brush, ByRef Yrow As Integer, ByVal What As String, ByVal Continued As Boolean)
        ' The title gains " (continued)" when the table carries on from an earlier page.
        Dim pt As PointF = DRAWTHETEXT(What & IIf(Continued, " (continued)", ""), "BOLD", "ARIAL", 8, TBrush, "LEFT", marginLeft + 8, LineY + 2)
        Dim top As Integer = CInt(pt.Y) + 2, total As Integer = 0
        For Each h In HD11
            total += h.Width
        Next
        Dim back As New SolidBrush(Color.FromArgb(CInt(GetSetting(strAppName, "Colors", "HeadColBackColor", Color.LightBlue.ToArgb.ToString))))
        GR.FillRectangle(back, marginLeft + 2, top, intPrintAreaWidth - 4, 30)
        GR.DrawRectangle(Pens.Black, marginLeft + 2, top, intPrintAreaWidth - 4, 30)
        back.Dispose()
        Dim left As Single = marginLeft
        For i As Integer = 0 To HD11.GetUpperBound(0)
            ' Widths are proportional to HD11 like ColumnWidths, but no column is hidden. HD22 may
            ' be shorter, so units print only where an entry exists.
            Dim w As Single = If(total > 0, CInt(HD11(i).Width / total * (intPrintAreaWidth - 5)), 0)
            DRAWTHETEXT(If(HD11(i).Itemstr, "").TrimEnd("|"c), "BOLD", "ARIAL", 7, TBrush, "CENTERED", left + w / 2, top + 2)
            If i <= HD22.GetUpperBound(0) Then DRAWTHETEXT(If(HD22(i).Itemstr, ""), "NORMAL", "ARIAL", 7, TBrush, "CENTERED", left + w / 2, top + 15)
            left += w
        Next
        Yrow = top + 30
    End Sub

    ''' <summary>Draws an UD/NS or LR/EW offset right-aligned at RightX; highside letters above MagnetictoHighSide.</summary>
    Private Sub PrintNSUDorEWLR(ByVal Caption As String, ByVal Value As Double, ByVal Inc As Double, ByRef YY As PointF, ByVal TBrush As Brush, ByVal RightX As Integer, ByVal Lastdrawn As Integer)
        Dim s As String = "-"
        ' The sentinel prints as "-". Otherwise the sign is applied through intUDLR, and zero
        ' counts as positive (R, U, E or N).
        If Value <> -999999.999999 Then
            Value *= intUDLR
            Dim hs As Boolean = Inc > MagnetictoHighSide
            If Caption = strLREW Then
                ' Value -3.456 on an LR caption prints "3.46 L" above the inclination threshold
                ' and "3.46 W" below it.
                s = Format(Abs(Value), "0.00") & IIf(hs, IIf(Value >= 0, " R", " L"), IIf(Value >= 0, " E", " W"))
            Else
                s = Format(Abs(Value), "0.00") & IIf(hs, IIf(Value >= 0, " U", " D"), IIf(Value >= 0, " N", " S"))
            End If
        End If
        YY = DRAWTHETEXT(s, "NORMAL", "ARIAL", 8, TBrush, "RIGHT", RightX, Lastdrawn)
    End Sub

    ''' <summary>Draws the distance made of an EW/LR and NS/UD offset, right-aligned at RightX.</summary>
    Private Sub PrintNSUDorEWLRDistance(ByVal Caption As String, ByVal EW As Double, ByVal NS As Double, ByVal Inc As Double, ByRef YY As PointF, ByVal TBrush As Brush,
                                        ByVal RightX As Integer, ByVal LeftX As Integer, ByVal Lastdrawn As Integer)
        Dim s As String = "-"
        ' Either sentinel gives "-". EW 3 and NS 4 print the caption followed by 5.00.
        If EW <> -999999.999999 AndAlso NS <> -999999.999999 Then s = Caption & Format(Sqrt(EW * EW + NS * NS), "0.00")
        YY = DRAWTHETEXT(s, "NORMAL", "ARIAL", 8, TBrush, "RIGHT", RightX, Lastdrawn)
    End Sub

    ''' <summary>The survey program of the reference curve: one entry per run of one tool type.</summary>
    Private Sub ScanforSurveytools()
        ' Consecutive stations of the same type extend one entry. Types A, A, B, A give three
        ' entries, because separate runs of A stay apart.
        Array.Clear(CurrentSurveyProgram, 0, CurrentSurveyProgram.Length)
        If Not CurXSurveys.IsContain(CStr(RefCurveID)) Then Exit Sub
        Dim C As XSurv = CurXSurveys(CStr(RefCurveID)), k As Integer = -1
        For Each s As Survey In C.XSurvey
            If k >= 0 AndAlso CurrentSurveyProgram(k).Toolname = s.Type Then
                CurrentSurveyProgram(k).ToDepth = s.MD
            ElseIf k < CurrentSurveyProgram.GetUpperBound(0) Then
                k += 1
                CurrentSurveyProgram(k) = New SurveysProgram With {.FromDepth = s.MD, .ToDepth = s.MD, .Toolname = s.Type, .Description = C.Curvename}
            End If
        Next
    End Sub

    ''' <summary>Marks for each compared curve its row of least centre distance, ellipse separation and separation factor.</summary>
    Private Sub ScanforMinimums(ByVal Rows() As DataRow)
        If Rows Is Nothing Then Exit Sub
        ' ES is the centre distance less both sigmas, so Dist 50 with sigmas 5 and 7 gives 38.
        ' OrderBy is stable, so on ties the first row in input order is marked.
        For Each grp In Rows.GroupBy(Function(r) r("CurveID"))
            Dim ES = Function(r As DataRow) CDbl(r("Dist")) - (CDbl(r("Sigma1")) + CDbl(r("Sigma2")))
            Dim cc As DataRow = grp.OrderBy(Function(r) CDbl(r("Dist"))).First
            Dim es1 As DataRow = grp.OrderBy(ES).First
            ' Rows whose sigmas both round to 0.00 are left out. When no row remains, sf is
            ' Nothing and no row of that curve gets MinSF.
            Dim sf As DataRow = grp.Where(Function(r) Round(CDbl(r("Sigma1")), 2) <> 0 OrElse Round(CDbl(r("Sigma2")), 2) <> 0).OrderBy(Function(r) CDbl(r("SepFactor"))).FirstOrDefault
            For Each r As DataRow In grp
                r("MinCC") = r Is cc : r("MinES") = r Is es1 : r("MinSF") = r Is sf
            Next
        Next
    End Sub

    ''' <summary>Prints the survey program found by ScanforSurveytools.</summary>
    Private Sub PrintToolTypes(ByRef YY As PointF, ByVal TBrush As Brush)
        Dim unit As String = IIf(LENUNIT, " ft", " m")
        YY = DRAWTHETEXT("SURVEY PROGRAM", "BOLD", "ARIAL", 8, TBrush, "LEFT", marginLeft + 8, YY.Y)
        For Each p As SurveysProgram In CurrentSurveyProgram
            ' Entries whose Toolname and Description are both Nothing are not printed.
            If p.Toolname Is Nothing AndAlso p.Description Is Nothing Then Continue For
            ' An empty tool name is printed as "N/A".
            YY = DRAWTHETEXT(Format(p.FromDepth, "0.00") & " - " & Format(p.ToDepth, "0.00") & unit & ":  " & If(p.Toolname = "", "N/A", p.Toolname) & "  (" & p.Description & ")",
                             "NORMAL", "ARIAL", 7, TBrush, "LEFT", marginLeft + 16, YY.Y)
        Next
    End Sub

    ''' <summary>The current report written to a workbook the user names.</summary>
    Private Sub GemSpread()
        Dim ex As New ExcelFile
        ' Starts from the defaults with WorkCurve False, then copies the form's choices over them,
        ' so the workbook follows the screen.
        Dim Opt As ExcelOptions = TestFile.SetDefaultExcelOptions(False)
        With Opt
            .radSurveyReport = radSurveyReport.Checked : .radProjectiononly = radProjectionOnly.Checked : .radInterpolateSurvey = radInterpolateSurvey.Checked
            .radCriticalPoints = radCriticalPoints.Checked : .radLeastDistance = radLeastDist.Checked : .RadDistanceReport = radDistanceReport.Checked
            .chkCOmments = chkComments.Checked : .chkShowForwardOnly = chkShowForwardOnly.Checked : .chkMiningMode = chkMiningMode.Checked
            .CheckBox1 = CheckBox1.Checked : .CheckBox2 = CheckBox2.Checked : .CheckBox3 = CheckBox3.Checked : .CheckBox4 = CheckBox4.Checked
            .ChkLithology = chkLithology.Checked : .ChkLeaseLines = chkLeaseLines.Checked : .ChkHardLines = chkHardLines.Checked
        End With
        ' A single meta sheet holds the header lines, and the stations go on a sheet of their own.
        Dim meta As ExcelWorksheet = ex.Worksheets.Add("Meta Data"), row As Integer = 0
        WriteSheets(ex, meta, row, Curve, Opt, "Full Survey Report")
        SaveWorkbook(ex, Curve.Curvename & " Survey Report")
    End Sub

    ''' <summary>The NAV workbook: meta data, the drilled survey list and, with Options.Proposal, the proposal.</summary>
    Private Sub NAVSpread(ByVal Crv As XSurv, ByVal Title As String, ByVal Options As ExcelOptions)
        Dim ex As New ExcelFile
        Dim meta As ExcelWorksheet = ex.Worksheets.Add("Meta Data"), row As Integer = 0
        WriteSheets(ex, meta, row, Crv, Options, "Survey List")
        ' WorkCurve is cleared before the proposal sheet. Row is shared, so the proposal's header
        ' lines follow those of the drilled curve on the same meta sheet.
        If Options.Proposal AndAlso CurXSurveys.IsContain(CStr(indexProposalCurve)) Then
            Options.WorkCurve = False
            WriteSheets(ex, meta, row, CurXSurveys(CStr(indexProposalCurve)), Options, "Proposal")
        End If
        SaveWorkbook(ex, Title)
    End Sub

    ''' <summary>Header lines of Crv on the meta sheet from row Row on, and its stations on a sheet of their own.</summary>
    Private Sub WriteSheets(ByVal ex As ExcelFile, ByVal meta As ExcelWorksheet, ByRef Row As Integer, ByVal Crv As XSurv, ByVal Opt As ExcelOptions, ByVal SheetName As String)
        ' WriteCenteredData fills up to eleven header lines, and empty ones are skipped. Two blank
        ' rows separate consecutive curves on the meta sheet.
        Dim t(10) As String
        WriteCenteredData(Crv, t, Opt)
        meta.Cells(Row, 0).Value = SheetName & ": " & Crv.Curvename
        For i As Integer = 0 To t.GetUpperBound(0)
            If Not String.IsNullOrEmpty(t(i)) Then Row += 1 : meta.Cells(Row, 0).Value = t(i)
        Next
        Row += 2
        Dim ws As ExcelWorksheet = ex.Worksheets.Add(SheetName)
        Dim hs As New CellStyle, cs As New CellStyle, ct As New CellStyle
        hs.Font.Weight = ExcelFont.BoldWeight
        Dim n As Integer = ListBox2.Items.Count - 1
        ' With no chosen columns n is -1, Cols still has one element, and the header loop writes
        ' nothing.
        Dim Cols(Math.Max(n, 0)) As Integer
        GetArrayofColumns(Cols)
        For j As Integer = 0 To n
            ws.Cells(1, j + 1).Value = HD1(Cols(j)).Itemstr.Trim
            ws.Cells(2, j + 1).Value = HD2(Cols(j)).Itemstr
            ws.Cells(1, j + 1).Style = hs
        Next
        ' Captions go in row 1 and units in row 2, with data from row 3 and column 0 left empty.
        ' CInt rounds half to even, so n = 5 passes 2.
        ExcelSurveys(Crv, ws, 3, cs, ct, SheetName = "Survey List", hs, 1, 1, n + 1, CInt(n / 2), Opt)
    End Sub

    Private Sub btnFromMD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFromMD.Click
        ' Runs the MD combo handler first so the chosen MD is applied before the report is
        ' rebuilt.
        cmbMD_SelectedIndexChanged(cmbMD, e)
        RefreshReport()
    End Sub

    ''' <summary>Renders the report and prints its last page only.</summary>
    Private Sub PrintLastPageToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PrintLastPageToolStripMenuItem.Click
        PrintDialog1.Document = pd
        If PrintDialog1.ShowDialog <> DialogResult.OK Then Exit Sub
        ' Printing through a preview controller draws every page to memory. Only the last page
        ' image is then sent to the printer, scaled to the page bounds.
        Dim pc As New PreviewPrintController
        RefreshReport()
        pd.PrintController = pc
        pd.Print()
        ' The standard controller is put back so later prints from pd go to the printer.
        pd.PrintController = New StandardPrintController
        Dim pages() As PreviewPageInfo = pc.GetPreviewPageInfo
        If pages.Length = 0 Then Exit Sub
        Using doc As New PrintDocument With {.PrinterSettings = pd.PrinterSettings, .DefaultPageSettings = pd.DefaultPageSettings}
            AddHandler doc.PrintPage, Sub(s, ev) ev.Graphics.DrawImage(pages(pages.Length - 1).Image, ev.PageBounds)
            doc.Print()
        End Using
        RefreshReport()
    End Sub

    Private Sub SaveWorkbook(ByVal ex As ExcelFile, ByVal Title As String)
        ' The default file name is the title plus .xlsx, and cancelling writes nothing.
        Using dlg As New SaveFileDialog With {.Title = Title, .Filter = "Excel workbook|*.xlsx", .FileName = Title & ".xlsx"}
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ex.Save(dlg.FileName)
        End Using
    End Sub
End Class

''' <summary>Default workbook options of the NAV survey export.</summary>
Public Module TestFile
    ''' <summary>
    ''' Proposal follows WorkCurve, so a NAV export built from these defaults with True also writes
    ''' the proposal sheet when a proposal curve exists.
    ''' </summary>
    Public Function SetDefaultExcelOptions(ByVal WorkCurve As Boolean) As frmSurveyReport.ExcelOptions
        Return New frmSurveyReport.ExcelOptions With {.radSurveyReport = True, .chkCOmments = True, .WorkCurve = WorkCurve, .Proposal = WorkCurve}
    End Function
End Module
