Option Strict Off

''' <summary>Shared 3D state of the hard lines and error ellipsoids, and the closure (polar) form of local offsets.</summary>
Partial Public Module DataModule
    Public HardLinesIDs As String = ""
    Public blnMovableTVDForHardLine As Boolean = True
    Public blnShow3DObjectForHardLine As Boolean
    Public blnShow3DLinesForHardLine As Boolean = True
    Public SPPlane As TrueVision3D.TVMesh
    Public EllipsoidNE(0), EllipsoidHL(0), Ellipsoid3D(1) As TrueVision3D.TVMesh

    ''' <summary>The closure distance and direction (azimuth, degrees) of a local EW/NS offset.</summary>
    Public Sub CalcVS(ByVal EW As Double, ByVal NS As Double, ByRef Closure As Double, ByRef ClDir As Double)
        Closure = Math.Sqrt(EW * EW + NS * NS)
        ClDir = Math.Atan2(EW, NS) * 180 / Math.PI
        If ClDir < 0 Then ClDir += 360
    End Sub

    ''' <summary>The local EW/NS of a point at Closure * Scale along azimuth ClDir from (BaseEW, BaseNS).</summary>
    Public Sub GetXYCoordinates(ByVal ClDir As Double, ByVal Closure As Double, ByVal Scale As Double, ByVal BaseEW As Double, ByVal BaseNS As Double,
                                ByRef EW As Double, ByRef NS As Double)
        EW = BaseEW + Closure * Scale * Math.Sin(ClDir * Math.PI / 180)
        NS = BaseNS + Closure * Scale * Math.Cos(ClDir * Math.PI / 180)
    End Sub
End Module
