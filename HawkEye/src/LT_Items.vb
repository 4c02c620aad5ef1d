''' <summary>A slide interval found in the drilling data: where it starts, how long, its tool face and the mean drilling parameters.</summary>
<Serializable()>
Public Class RTSlideStation
    Public Property MD As Double
    Public Property Length As Double
    Public Property TF As Double
    ''' <summary>Tool-face type of the slide (clsQuickSurvey.TFType); zero is magnetic.</summary>
    Public Property IsGTF As Integer
    Public Property HasBadTF As Boolean
    Public Property SlideTime As Date
    Public Property RPM As Double
    Public Property WOB As Double
    Public Property DiffPress As Double
    Public Property FlowRate As Double
    Public Property ROP As Double
    Public Property SPP As Double
    Public Property Torque As Double
    Public Property Hookload As Double
End Class

''' <summary>A casing string of the job (tbljobcasing row).</summary>
Public Class LT_Casing
    Public Property RunAfter As Integer
    Public Property NominalSize As Double
    Public Property ID As Double
    Public Property OD As Double
    Public Property Weight As Double
    Public Property TopDepth As Double
    Public Property SetDepth As Double
End Class

''' <summary>One component of a BHA, inches and feet.</summary>
Public Class LT_BHAITEM
    Public Property ID As Double
    Public Property OD As Double
    Public Property Length As Double
End Class

Public Class LT_BHAINFO
    Public Property BHAItems As New List(Of LT_BHAITEM)
End Class

''' <summary>The daily summary of the real-time job, and one line of it; LT_Viewer keeps one of each.</summary>
Public Class LT_SumDaily
End Class

Public Class LT_SumDaily_Item
End Class

Namespace Global.CommonHawkeyeClasses
    ''' <summary>A mud pump of the job, as the hydraulics module reads it from the job file.</summary>
    Public Class LT_PumpInfo
    End Class
End Namespace
