''' <summary>
''' One interval of the slide sheet: a rotate or slide block (or the surveys taken in it), with
''' its depth and time span, the drilling parameters averaged over it and, for a slide, the
''' toolface readings by depth and the toolface quality figures.
''' </summary>
Public Class clsSlideData
    Public Enum Survgenmode
        Rotate
        Slide
        Survey
    End Enum

    Public Enum TFType
        MagneticTF
        GravityTF
    End Enum

    Public Property SurveyMode As Survgenmode
    Public Property TypeTF As TFType
    Public Property MDStart As Double
    Public Property MDEnd As Double
    Public Property TimeStampStart As DateTime
    Public Property TimeStampEnd As DateTime
    ''' <summary>Inclusion and azimuth at the start (INC, AZM) and at the end (Inc2, Azm2).</summary>
    Public Property INC As Double
    Public Property AZM As Double
    Public Property Inc2 As Double
    Public Property Azm2 As Double
    ''' <summary>The number of connections the interval ran across.</summary>
    Public Property Count As Integer
    Public Property Torque As Single
    Public Property RPM As Single
    Public Property FlowRate As Single
    Public Property WOB As Single
    Public Property Pressure As Single
    Public Property DiffPress As Single
    Public Property ROP As Single
    Public Property DeltaDepth As Double
    Public Property DeltaTime As Double
    Public Property MyYieldCalc As Double
    ''' <summary>Depth-weighted average toolface, the target toolface and the efficiencies in %.</summary>
    Public Property AVGTFO As Double
    Public Property TargTF As Double
    Public Property TFBE As Double
    Public Property TFE As Double
    Public Property TFSweepEff As Double
    ''' <summary>Toolface by depth, and the full reading at the same depth (kept index-aligned).</summary>
    Public Property TFS As New Dictionary(Of Single, Single)
    Public Property VCSurvey As New Dictionary(Of Single, clsBasicSurvey)
    ''' <summary>Surveys taken inside the interval.</summary>
    Public Property Surveys As New List(Of clsBasicSurvey)
End Class

''' <summary>
''' One reading of the hole: position (MD, INC, AZM, TVD, NS, DLS), toolface and drilling
''' parameters.
''' </summary>
Public Class clsBasicSurvey
    Public Property MD As Double
    Public Property INC As Double
    Public Property AZM As Double
    Public Property TVD As Double
    Public Property NS As Double
    Public Property DLS As Double
    Public Property TF As Double
    Public Property Motor_Yield As Double
    Public Property ROP As Double
    Public Property RPM As Double
    Public Property WOB As Double
    Public Property Gamma As Double
    Public Property Torque As Double
    Public Property Pdiff As Double
    ''' <summary>Inclination and azimuth of the virtual curve at this reading.</summary>
    Public Property VCInc As Double
    Public Property VCAzm As Double
End Class

''' <summary>A vector in three dimensions.</summary>
Public Class Vector
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double
End Class
