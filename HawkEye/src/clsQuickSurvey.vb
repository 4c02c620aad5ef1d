Option Explicit On

''' <summary>
''' One point of the drilling record that the navigation works on: the position (MD, INC, AZM and
''' the computed TVD, NS, EW, DLS), the toolface and the drilling data logged with it, and the
''' survey it was tied to.
''' </summary>
<Serializable()>
Public Class clsQuickSurvey
    Public Enum Survgenmode
        Notset
        Rotate
        Slide
        Survey
        TieOn
        RealTime
    End Enum

    Public Enum TFType
        GTF
        MTF
    End Enum

    Public Enum SurveyStyle
        Trajectory
    End Enum

    Public Property MD As Double
    Public Property INC As Double
    Public Property AZM As Double
    Public Property TVD As Double
    Public Property NS As Double
    Public Property EW As Double
    Public Property DLS As Double
    Public Property TFO As Double
    Public Property TFDir As TFType
    Public Property GTF As Double
    Public Property MTF As Double
    Public Property MotorYield As Double
    Public Property SurveyMode As Survgenmode
    Public Property TimeStamp As Date
    Public Property WOB As Double
    Public Property RPM As Double
    Public Property Torque As Double
    Public Property FlowRate As Double
    Public Property DiffPress As Double
    Public Property Pressure As Double
    Public Property Hookload As Double
    Public Property ROP As Double
    Public Property Gamma As Double
    Public Property RunNumber As String = ""
    Public Property MetaData1 As String = ""
    Public Property MetaData2 As String = ""
    Public Property UseThis As Boolean = True
    Public Property SurveyMD As Double
    Public Property SurveyInc As Double
    Public Property SurveyAzm As Double
    Public Property SurveyTVD As Double
    Public Property SurveyDLS As Double
    Public Property SurveyTF As Double
End Class
