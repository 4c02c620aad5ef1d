' Sizes, turns and places the error-ellipse and ellipsoid meshes for one survey station, draws
' magenta lines joining the precomputed ellipse rings of consecutive stations, gives the signed
' difference between two azimuths, and translates colour codes to and from the WinSERVE file form.
' PositionEllipsoid loads the curve's survey, takes a covariance at the requested depth (or the
' sum of two supplied ones), and turns its eigenvalues into scaled, rotated horizontal (NE),
' hole-oriented (HL) and full 3D meshes held in DataModule. The 3D path also writes the chosen
' axes and angles into the shared GeneralModule.Ell* fields and places three direction arrows.
' Mesh rotations take degrees while RotateToOrientation takes radians, so DTR converts between
' them.
Imports System.Math
Imports TrueVision3D
Imports TrueVision3D_Stuffs
Imports DxVBLibA
Imports Ab3d.DirectX
Imports Ab3d.DirectX.Models
Imports Ab3d.DirectX.Materials
Imports Ab3d.DirectX.Controls
Imports System.Windows.Media
Imports CrossPlatformDX
Imports Surveys
Imports System.Drawing

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Degrees-to-radians factor (pi / 180); dividing by it turns the radian result of Atan back
    ''' into degrees.
    ''' </summary>
    Public Const DTR As Double = 0.017453292519943295
    Friend WithEvents TVD As System.Windows.Forms.Button

#Region "Ellipsoids"

    Public Sub PositionEllipsoid(IndexCurrentCurve As Integer, IndexCurrentStation As Integer, CalculatedMD As Double,
                                 currentIndexCurveType As Integer, Calculate3DLines As Boolean, indEllipsoid As Integer,
                                 ProcessHL As Boolean, ProcessNE As Boolean, Process3D As Boolean,
                                 Xvalue As Double, YValue As Double, ZValue As Double, NEVRefBoth As Covariance3x3, NEVCompBoth As Covariance3x3)

        ' Negative indices mean no curve or station is selected, so nothing is drawn.
        If IndexCurrentCurve < 0 Then Exit Sub
        If IndexCurrentStation < 0 Then Exit Sub

        With CurXSurveys
            If Not .IsContain(IndexCurrentCurve) Then Exit Sub
        End With

        Dim myStation As New InfoStation

        Try

            Dim XSurvey As New Surveys.SurveyCollection
            ' Real-time and editor curves read their stations from CurXSurveys; every other curve
            ' type uses CurCurveAndProj.
            Select Case currentIndexCurveType

                Case TypeUsage.RealTime, TypeUsage.Editors

                    If intViewer <> TypeUsage.Field Then
                        If UseLocalServer_RT Then
                            ' A near-zero Covar11 on the last station is taken to mean the error
                            ' model has not been computed yet, so it is computed before copying.
                            If CurXSurveys(CStr(IndexCurrentCurve)).XSurvey(CurXSurveys(CStr(IndexCurrentCurve)).XSurvey.Count - 1).Covar11 < 0.0001 Then
                                CalculateErrorModel(CurXSurveys(CStr(IndexCurrentCurve)))
                            End If
                        End If
                    End If

                    CurXSurveys(CStr(IndexCurrentCurve)).XSurvey.Copy(XSurvey)

                Case Else

                    CurCurveAndProj.XSurvey.Copy(XSurvey)

            End Select

            ' Fills myStation with the interpolated position and orientation at CalculatedMD; its
            ' Inc and Azm drive the second 3D branch.
            CalculateCurrentNED(True, CalculatedMD, IndexCurrentStation, myStation, XSurvey, Nothing, True)

            Dim indEnd As Integer = XSurvey.Count - 1
            Dim myCovariance3x3 As Covariance3x3
            Dim lambda1 As Double
            Dim lambda2 As Double
            Dim TurnsNS As Double
            Dim TurnsEW As Double
            Dim TurnsVD As Double
            Dim TurnsRot As Double

            ' With no supplied covariances the one at CalculatedMD is interpolated from the
            ' survey; otherwise the reference and comparison covariances are summed, as for the
            ' combined error of two wells.
            If NEVRefBoth Is Nothing Then
                myCovariance3x3 = DataModule.GetInterpolatedCovariance(XSurvey, IndexCurrentStation, CalculatedMD)
            Else
                myCovariance3x3 = NEVRefBoth.AddCovariance(NEVCompBoth)
            End If

            ' No covariance leaves the previous mesh state untouched.
            If myCovariance3x3 Is Nothing Then Exit Sub

            With myCovariance3x3
                ' Eigenvalues of the horizontal 2x2 block (north, east, cross term); Sigma2D times
                ' their square roots gives the ellipse semi-axes, and Abs keeps a slightly
                ' negative rounding result from producing NaN.
                CalcLamdaFromCov(.Covar11, .Covar22, .Covar12, lambda1, lambda2)

                TurnsNS = Sigma2D * Sqrt(Abs(lambda2))
                TurnsEW = Sigma2D * Sqrt(Abs(lambda1))
                TurnsVD = Sigma2D * Sqrt(Abs(.Covar33))

                ' The eigenvector angle is Atan((lambda - c11) / c12); when the cross term is near
                ' zero the axes are already aligned with north and east and a fixed 180 is used
                ' instead.
                If Abs(.Covar12) > 0.0001 Then

                    ' Atan returns -90..90 degrees, so adding 180 puts the heading in 90..270.
                    Dim temp As Double = Atan((lambda2 - .Covar11) / .Covar12) / DTR + 180

                    If temp > 360 Then
                        temp -= 360
                    End If

                    TurnsRot = temp

                Else

                    TurnsRot = 180

                End If

            End With

            ' The NE ellipse is a flat disc: Y is scaled to 0.01 and the mesh turns only about the
            ' vertical axis.
            If ProcessNE Then
                With DataModule.EllipsoidNE(indEllipsoid)

                    DataModule.EllipsoidNE(indEllipsoid).Enable(True)
                    .SetColor(RGBA(0, 1, 1, 0.95), True)
                    .SetPosition(Xvalue, YValue, ZValue)
                    .SetRotation(0, 0, 0)
                    .RotateY(TurnsRot, False)

                    ' A zero or NaN semi-axis would collapse the mesh, so it is floored at 0.01.
                    If TurnsNS = 0 Or Double.IsNaN(TurnsNS) Then TurnsNS = 0.01
                    If TurnsEW = 0 Or Double.IsNaN(TurnsEW) Then TurnsEW = 0.01

                    ' Scale factors are diameter / 20; a semi-axis of 5 gives 2 * 5 / 20 = 0.5.
                    .ScaleMesh(2 * TurnsNS / 20, 0.01, 2 * TurnsEW / 20)

                End With

            End If

            Dim elementHL As Covariance3x3
            Dim lambda3 As Double
            Dim lambda4 As Double
            Dim TurnsNSHL As Double
            Dim TurnsEWHL As Double
            Dim TurnsVDHL As Double
            Dim TurnsRotHL As Double

            If ProcessHL Then

                'Rotate ellipsoids for HL
                elementHL = New Covariance3x3(myCovariance3x3)
                ' Projects the covariance into the plane at right angles to the hole at curPoint,
                ' converting its degree angles to radians.
                elementHL.RotateToOrientation(curPoint.Azm * DTR, curPoint.Inc * DTR)

                With elementHL
                    CalcLamdaFromCov(.Covar11, .Covar22, .Covar12, lambda3, lambda4)
                    TurnsNSHL = Sigma2D * Sqrt(Abs(lambda4))
                    TurnsEWHL = Sigma2D * Sqrt(Abs(lambda3))
                    TurnsVDHL = Sigma2D * Sqrt(Abs(.Covar33))

                    If Abs(.Covar12) > 0.0001 Then

                        Dim temp As Double = Atan((lambda4 - .Covar11) / .Covar12) / DTR + 180

                        If temp > 360 Then
                            temp -= 360
                        End If

                        TurnsRotHL = temp

                    Else

                        TurnsRotHL = 180

                    End If

                End With

                ' Rotation is reset, set to the hole's azimuth and inclination, and then turned by
                ' the in-plane ellipse angle, so that order must be kept.
                With DataModule.EllipsoidHL(indEllipsoid)

                    DataModule.EllipsoidHL(indEllipsoid).Enable(True)
                    .SetColor(RGBA(1, 1, 0, 0.7), True)
                    .SetPosition(Xvalue, YValue, ZValue)
                    .SetRotation(0, 0, 0)
                    .SetRotation(0, curPoint.Azm, curPoint.Inc)
                    .RotateY(TurnsRotHL, True)

                    If TurnsNSHL = 0 Or Double.IsNaN(TurnsNSHL) Then TurnsNSHL = 0.01
                    If TurnsEWHL = 0 Or Double.IsNaN(TurnsEWHL) Then TurnsEWHL = 0.01

                    .ScaleMesh(2 * TurnsNSHL / 20, 0.01, 2 * TurnsEWHL / 20)

                End With

            End If

            If Not Process3D Then
                Exit Sub
            End If

            ' The 3D mesh is reset to zero rotation first because every branch below applies its
            ' turns relative to that.
            With DataModule.Ellipsoid3D(indEllipsoid)
                .Enable(True)
                .SetPosition(Xvalue, YValue, ZValue)
                .SetRotation(0, 0, 0)

                Dim pos As D3DVECTOR
                Dim errMajor As D3DVECTOR
                Dim errMid As D3DVECTOR
                Dim errMinor As D3DVECTOR
                Dim stationPos As D3DVECTOR
                Dim lamda1 As Double
                Dim lamda2 As Double
                Dim lamda3 As Double
                Dim lamdaEcc12 As Double
                Dim lamdaEcc13 As Double
                Dim lamdaEcc23 As Double
                Dim rotation3D As Double
                Dim tilt3D As Double

                Dim TurnsNS3D As Double
                Dim TurnsEW3D As Double
                Dim TurnsVD3D As Double

                With myCovariance3x3
                    ' Returns the three eigenvalues and three direction vectors (pos, errMajor,
                    ' errMinor) of the full 3x3 covariance; the vectors are reused for the arrows
                    ' at the end.
                    Proximity.GetEigenValuesAndVectors(.Covar11, .Covar22, .Covar33, .Covar12, .Covar13, .Covar23,
                                            lamda1, lamda2, lamda3, pos, errMajor, errMinor,
                                            lamdaEcc12, lamdaEcc13, lamdaEcc23, Calculate3DLines)

                End With

                ' Unlike the horizontal case there is no Abs here, so a negative eigenvalue gives
                ' NaN, which the first branch replaces with 0.01.
                TurnsNS3D = Sigma2D * Sqrt(lamda1)
                TurnsEW3D = Sigma2D * Sqrt(lamda2)
                TurnsVD3D = Sigma2D * Sqrt(lamda3)
                Dim rotationPos As D3DVECTOR

                ' Y and Z are negated before the direction is turned into a rotation and tilt for
                ' the mesh.
                rotationPos.x = pos.x
                rotationPos.y = -pos.y
                rotationPos.z = -pos.z

                Proximity.GetEllipsoidIncAzm(rotationPos, rotation3D, tilt3D)

                Dim dotProduct12 As Double
                Dim dotProduct13 As Double
                Dim dotProduct23 As Double

                dotProduct12 = VDot(errMajor, errMinor)
                dotProduct13 = VDot(pos, errMajor)
                dotProduct23 = VDot(pos, errMinor)

                ' First branch: all three pairwise VDot results fall within 0.001 of 90 and pos is
                ' non-zero, so the eigen direction defines the ellipsoid's orientation.
                If (dotProduct12 >= 89.999 AndAlso dotProduct12 <= 90.001) AndAlso
                (dotProduct13 >= 89.999 AndAlso dotProduct13 <= 90.001) AndAlso
                 (dotProduct23 >= 89.999 AndAlso dotProduct23 <= 90.001) AndAlso
                TV8math.VModulus(pos) <> 0 Then

                    Dim elem As New Covariance3x3(myCovariance3x3)
                    ' Rotating into the eigen orientation lets the remaining in-plane ellipse
                    ' angle come from its 2x2 block.
                    elem.RotateToOrientation(rotation3D * DTR, tilt3D * DTR)

                    Dim covar11_1 As Double
                    Dim covar22_2 As Double
                    Dim covar33_3 As Double
                    Dim covar12_1 As Double
                    Dim covar13_1 As Double
                    Dim covar23_1 As Double
                    Dim lamdaEcc12_1 As Double
                    Dim lambda1InSurface As Double
                    Dim lambda2InSurface As Double
                    Dim TurnsNSInSurface As Double
                    Dim TurnsVDInSurface As Double
                    Dim TurnsEWInSurface As Double


                    With elem
                        covar11_1 = .Covar11
                        covar22_2 = .Covar22
                        covar33_3 = .Covar33
                        covar12_1 = .Covar12
                        covar13_1 = .Covar13
                        covar23_1 = .Covar23
                    End With

                    CalcLamdaFromCov(covar11_1, covar22_2, covar12_1, lambda1InSurface, lambda2InSurface)

                    TurnsVDInSurface = Sigma2D * Sqrt(Abs(lambda2InSurface))
                    TurnsNSInSurface = Sigma2D * Sqrt(Abs(lambda1InSurface))
                    TurnsEWInSurface = Sigma2D * Sqrt(Abs(covar33_3))

                    lamdaEcc12_1 = 0
                    If Math.Abs(covar12_1) > 0.0001 Then
                        lamdaEcc12_1 = Atan((lambda2InSurface - covar11_1) / covar12_1) / DTR
                    Else
                        lamdaEcc12_1 = 0
                    End If

                    ' Turns are applied as heading, then tilt, then the in-plane angle; changing
                    ' the order changes the final pose.
                    .RotateY(rotation3D, False)
                    .RotateZ(tilt3D, True)
                    .RotateY(lamdaEcc12_1, True)

                    If TurnsNS3D = 0 OrElse Double.IsNaN(TurnsNS3D) Then TurnsNS3D = 0.01
                    If TurnsEW3D = 0 OrElse Double.IsNaN(TurnsEW3D) Then TurnsEW3D = 0.01
                    If TurnsVD3D = 0 OrElse Double.IsNaN(TurnsVD3D) Then TurnsVD3D = 0.01

                    .ScaleMesh(2 * TurnsVD3D / 20, 2 * TurnsNS3D / 20, 2 * TurnsEW3D / 20)
                    ' The GeneralModule.Ell* values are shared state written by whichever branch
                    ' runs; in this branch EllTilt3D holds 180 minus the tilt.
                    GeneralModule.EllMajor3D = TurnsNS3D
                    GeneralModule.EllMinor3D = TurnsVDInSurface
                    GeneralModule.EllDepth3D = TurnsNSInSurface
                    GeneralModule.EllRot3D = rotation3D
                    GeneralModule.EllTilt3D = 180 - tilt3D

                ElseIf ((myStation.Inc > 0.0001) AndAlso
                        (dotProduct12 >= 89.999 AndAlso dotProduct12 <= 90.001) AndAlso (dotProduct13 <= 89.999 OrElse dotProduct13 >= 90.001) AndAlso (dotProduct23 <= 89.999 OrElse dotProduct23 >= 90.001)) Or
                               ((myStation.Inc > 0.0001) AndAlso
                        (dotProduct12 >= 89.999 AndAlso dotProduct12 <= 90.001) AndAlso (dotProduct13 >= 89.999 AndAlso dotProduct13 <= 90.001) AndAlso (dotProduct23 >= 89.999 AndAlso dotProduct23 <= 90.001) AndAlso TV8math.VModulus(pos) = 0) Then

                    Dim elem As New Covariance3x3(myCovariance3x3)
                    elem.RotateToOrientation(myStation.Azm * DTR, myStation.Inc * DTR)

                    Dim covar11_1 As Double
                    Dim covar22_2 As Double
                    Dim covar33_3 As Double
                    Dim covar12_1 As Double
                    Dim covar13_1 As Double
                    Dim covar23_1 As Double
                    Dim lambda1InSurface As Double
                    Dim lambda2InSurface As Double
                    Dim TurnsNSInSurface As Double
                    Dim TurnsVDInSurface As Double
                    Dim TurnsEWInSurface As Double
                    Dim lamdaEcc12_1 As Double

                    With elem
                        covar11_1 = .Covar11
                        covar22_2 = .Covar22
                        covar33_3 = .Covar33
                        covar12_1 = .Covar12
                        covar13_1 = .Covar13
                        covar23_1 = .Covar23
                    End With

                    ' In this branch the plane is built from the 1-1, 3-3 and 1-3 terms, so the
                    ' 2-2 term becomes the third axis.
                    CalcLamdaFromCov(covar11_1, covar33_3, covar13_1, lambda1InSurface, lambda2InSurface)

                    TurnsVDInSurface = Sigma2D * Sqrt(Abs(lambda2InSurface))
                    TurnsNSInSurface = Sigma2D * Sqrt(Abs(lambda1InSurface))
                    TurnsEWInSurface = Sigma2D * Sqrt(Abs(covar22_2))

                    lamdaEcc12_1 = 0
                    If Math.Abs(covar13_1) > 0.0001 Then
                        lamdaEcc12_1 = Atan((lambda2InSurface - covar11_1) / covar13_1) / DTR
                    Else
                        lamdaEcc12_1 = 0
                    End If

                    .RotateY(myStation.Azm, False)
                    ' Above 170 degrees azimuth the tilt about Z is applied with the opposite
                    ' sign.
                    If myStation.Azm > 170 Then
                        .RotateZ(90 - myStation.Inc, False)
                    Else
                        .RotateZ(-(90 - myStation.Inc), False)
                    End If
                    .RotateZ(-lamdaEcc12_1, True)

                    If TurnsEWInSurface = 0 OrElse Double.IsNaN(TurnsEWInSurface) Then TurnsEWInSurface = 0.01
                    If TurnsVDInSurface = 0 OrElse Double.IsNaN(TurnsVDInSurface) Then TurnsVDInSurface = 0.01
                    If TurnsNSInSurface = 0 OrElse Double.IsNaN(TurnsNSInSurface) Then TurnsNSInSurface = 0.01

                    .ScaleMesh(2 * TurnsNSInSurface / 20, 2 * TurnsVDInSurface / 20, 2 * TurnsEWInSurface / 20)
                    GeneralModule.EllMajor3D = TurnsEWInSurface
                    GeneralModule.EllMinor3D = TurnsVDInSurface
                    GeneralModule.EllDepth3D = TurnsNSInSurface
                    GeneralModule.EllRot3D = myStation.Azm
                    GeneralModule.EllTilt3D = lamdaEcc12_1

                Else

                    If TurnsNS = 0 OrElse Double.IsNaN(TurnsNS) Then TurnsNS = 0.01
                    If TurnsEW = 0 OrElse Double.IsNaN(TurnsEW) Then TurnsEW = 0.01
                    If TurnsVD = 0 OrElse Double.IsNaN(TurnsVD) Then TurnsVD = 0.01

                    .ScaleMesh(2 * TurnsNS / 20, 2 * TurnsVD / 20, 2 * TurnsEW / 20)
                    GeneralModule.EllMajor3D = TurnsNS
                    GeneralModule.EllMinor3D = TurnsEW
                    GeneralModule.EllDepth3D = TurnsVD
                    GeneralModule.EllRot3D = 0
                    GeneralModule.EllTilt3D = 0

                End If

                stationPos.x = curPoint.NS
                stationPos.y = curPoint.TVD
                stationPos.z = curPoint.EW

                ' All three components of errMid are overwritten, so the arrows start at the
                ' ellipsoid centre (Xvalue, YValue, ZValue).
                errMid = Vscale(stationPos, 0.05)
                errMid.x = Xvalue
                errMid.y = YValue
                errMid.z = ZValue

                'new arrow code
                SF_ArrowHeads.PlaceArrow(errMid, pos, 30.1 * TurnsNS3D, System.Drawing.Color.Red, 0, Calculate3DLines)
                SF_ArrowHeads.PlaceArrow(errMid, errMajor, 30.1 * TurnsNS3D, System.Drawing.Color.Green, 1, Calculate3DLines)
                SF_ArrowHeads.PlaceArrow(errMid, errMinor, 30.1 * TurnsNS3D, System.Drawing.Color.Blue, 2, Calculate3DLines)

            End With

        Catch ex As Exception
            ' Errors are logged and swallowed so one bad station does not stop drawing; details
            ' show in a message box only in DebugMode.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        End Try

    End Sub


    ''' <summary>
    ''' Returns Azm2 minus Azm1 wrapped into -180..180. For example 90 and 200 shift to 270 and 20,
    ''' the gap of 250 exceeds 180, and Sign(270 - 20) * (360 - 250) gives 110. For 10 and 200 the
    ''' shifted values are 190 and 20, and 20 - 190 gives -170.
    ''' </summary>
    Public Function SubtractDirections(ByVal Azm1 As Double, ByVal Azm2 As Double, ByVal i As Integer) As Double

        Dim Azm2_ParralelAzm1 As Double 'same or mirror same directions
        Dim Azm1_ParralelAzm2 As Double 'same or mirror same directions

        ' Each azimuth is moved by 180 and kept in 0..360; because both move together, their
        ' difference is the same as for the raw azimuths except where the wrap applies.
        Azm1_ParralelAzm2 = IIf(Azm1 + 180 > 360#, Azm1 - 180, Azm1 + 180)
        Azm2_ParralelAzm1 = IIf(Azm2 + 180 > 360#, Azm2 - 180, Azm2 + 180)

        Dim AbsTurns As Double

        AbsTurns = Math.Abs(Azm2_ParralelAzm1 - Azm1_ParralelAzm2)

        ' A gap of exactly 180 is returned with its sign, so the result can be +180 or -180.
        If (AbsTurns > 180) Then
            Return Math.Sign(Azm1_ParralelAzm2 - Azm2_ParralelAzm1) * (360 - Math.Abs(Azm2_ParralelAzm1 - Azm1_ParralelAzm2))
        Else
            Return Azm2_ParralelAzm1 - Azm1_ParralelAzm2
        End If


    End Function

    Private Sub MakeEllipsoidCylinder(ByRef S As XSurv)

        ' Skipped while the ISCWSA calculation is running or before the ring array exists.
        If blnCalculatingISCWSA Then Exit Sub
        If ELVLR_HLA Is Nothing Then Exit Sub

        Dim angleStep As Single
        angleStep = (360 / 32)

        If blnShowEllipseLines Then

            ' ELVLR_HLA holds 32 ring points per station (first index) for each station (second
            ' index); a station count that does not match its upper bound triggers a rebuild.
            If Not ELVLR_HLA.GetUpperBound(1) = S.XSurvey.Count Then
                InitEllipsoidCylinder(S, 0, 0)
            End If


            Dim j As Integer
            Dim i As Integer
            Dim shortest As Integer

            For i = 0 To S.XSurvey.Count - 2

                ' GetShortest supplies a ring-point offset for each pair of stations, and each
                ' point j joins point j + offset on the next ring.
                shortest = GetShortest(i, i + 1)

                For j = 0 To 31

                    Dim x0, y0, z0, x1, y1, z1 As Double
                    Dim jNextRing As Integer

                    x0 = ELVLR_HLA(j, i).x
                    y0 = ELVLR_HLA(j, i).y
                    z0 = ELVLR_HLA(j, i).z

                    jNextRing = j + shortest

                    ' A single correction of 32 keeps the index in 0..31 for offsets within
                    ' -32..32; for example j = 30 with offset 5 gives 35, which becomes 3, and j =
                    ' 2 with offset -5 gives -3, which becomes 29.
                    If jNextRing < 0 Then
                        jNextRing += 32
                    End If

                    If jNextRing >= 32 Then
                        jNextRing -= 32
                    End If


                    x1 = ELVLR_HLA(jNextRing, i + 1).x
                    y1 = ELVLR_HLA(jNextRing, i + 1).y
                    z1 = ELVLR_HLA(jNextRing, i + 1).z

                    Scr.DRAW_Line3D(x0, y0, z0, x1, y1, z1, RGBA(1, 0, 1, 1), -2)

                Next

            Next

        End If

    End Sub

    ''' <summary>
    ''' With blnFromWinSERVEfile set, the nine listed file codes map to internal codes; otherwise
    ''' the same nine pairs are mapped back. For example, 255 becomes 65536 and 65536 becomes 255.
    ''' </summary>
    Private Function ConvertColorFromWinSERVEfile(inputColor As Integer, blnFromWinSERVEfile As Boolean) As Integer

        If blnFromWinSERVEfile Then

            Select Case inputColor

                Case 255 '&HFF

                    Return 65536

                Case 65535 '&HFFFF

                    Return 256

                Case 65280 '&HFF00

                    Return 16711936

                Case 16776960 '&HFFFF00

                    Return 16711681

                Case 16711680 '&HFF0000

                    Return 16776961

                Case 16711935 '&HFF00FF

                    Return 65281

                Case 0

                    Return 8355712

                Case 1644825 '&H191919

                    Return 16777216

                Case 16777215 '&HFFFFFF

                    Return 1

                Case Else

                    ' An unlisted file code gets a colour with each channel in 1..255; such
                    ' colours have no reverse mapping and pass through unchanged on the way back.
                    Randomize(3)
                    Dim MyR As Integer = CInt(254 * Rnd(1) + 1)
                    Dim MyG As Integer = CInt(254 * Rnd(2) + 1)
                    Dim MyB As Integer = CInt(254 * Rnd(3) + 1)

                    Dim myClr As System.Drawing.Color = System.Drawing.Color.FromArgb(MyR, MyG, MyB)
                    ' ToArgb of an opaque colour is negative because alpha sets the sign bit, so
                    ' negating it gives a positive code.
                    Dim MyARGB As Integer = -myClr.ToArgb
                    Return MyARGB

            End Select

        Else

            Select Case inputColor

                Case 65536

                    Return 255

                Case 256

                    Return 65535

                Case 16711936

                    Return 65280

                Case 16711681

                    Return 16776960

                Case 16776961

                    Return 16711680

                Case 65281

                    Return 16711935

                Case 8355712

                    Return 0

                Case 16777216

                    Return 1644825

                Case 1

                    Return 16777215

            End Select


        End If

        ' Any code with no mapping in the chosen direction is returned as it came in.
        Return inputColor

    End Function

#End Region

End Class
