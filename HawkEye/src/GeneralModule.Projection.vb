Option Strict Off
Imports Surveys

Partial Module GeneralModule
    ''' <summary>The current curve with its projection stations added, as drawn and as its error model is computed.</summary>
    Public CurCurveAndProj As New XSurv

    ''' <summary>
    ''' The grid easting/northing offset of a local EW/NS offset from the reference point: on a
    ''' true-north project (NorthRef -1) the offset is turned by minus the convergence, else it stays.
    ''' </summary>
    Public Sub ConvertLocalTieInToGridNorth(ByVal NorthRef As Integer, ByVal RefEW As Double, ByVal RefNS As Double, ByVal EW As Double, ByVal NS As Double,
                                            ByVal Convergence As Double, ByVal OffsetX As Double, ByVal OffsetY As Double, ByRef GridEW As Double, ByRef GridNS As Double)
        Dim dE As Double = EW - RefEW, dN As Double = NS - RefNS
        If NorthRef = -1 Then RotateEN(dE, dN, -Convergence, dE, dN)
        GridEW = dE + OffsetX
        GridNS = dN + OffsetY
    End Sub
    ''' <summary>
    ''' The point at MD on the stations of a section curve (searched from its first station), with
    ''' its closure distance and direction.
    ''' </summary>
    Public Sub GetInterpolatedSSES(ByVal MD As Double, ByRef Index As Integer, ByRef Station As InfoStation, ByVal XSurvey As SurveyCollection,
                                   ByVal Curve As XSurv, ByVal blnFindAzm As Boolean)
        CalculateCurrentNED(blnFindAzm, MD, Index, Station, XSurvey, Curve, True)
        Station.CLDist = Math.Sqrt(Station.NS * Station.NS + Station.EW * Station.EW)
        Station.CLDir = Math.Atan2(Station.EW, Station.NS) * 180 / Math.PI
    End Sub
End Module

''' <summary>The fields of a project's pipe-separated geodetic string, by position.</summary>
Public Class clsGEOInput
    Public P00_Unused, P01_Group, P02_System, P03_Zone, P04_LinearUnit, P05_InputGridX, P06_InputGridY, P07_InputLatDeg, P08_InputLatMin,
        P09_InputLatSec, P10_InputLongDeg, P11_InputLongMin, P12_InputLongSec, P13_Convergence, P14_LatorGridFlag, P15_USState, P16_County,
        P17_OCSGBlock, P18_Projection, P19_Flattening, P20_Radius, P21_LamParLat1, P22_LampRLat2, P23_LamLatOrigin, P24_LamLongOrigin,
        P25_OMlatitude, P26_OutputLinearConversion, P27_UTMLatitude, P28_UTMMeridian, P29_False_Easting, P30_False_Northing,
        P31_Input_UTMScaleFactor As String
End Class
