' Holds the directional-drilling policy settings shown in a property grid and turns them into text
' advice on whether to keep rotating or to slide. CheckonStatus drives a status of 0, 1 or 2. Once
' currentMD reaches StartMD, it reads the correction policy and asks GetConstraints whether any
' reading in Values passes a constraint limit. If one does, it asks SetSlideLimit to compare the
' computed slide distance with MinimumSlideDist and MaximumSlideDist. GetCurrentDecision hands
' every phase from 0 to 3 to CheckonStatus, and Lenunit sets both the length defaults and the unit
' suffix in every message.
Option Explicit On
Imports System.ComponentModel
Imports VisualHint.SmartPropertyGrid


Public Class clsDDPolicy
    Public Sub New()

    End Sub

    ''' <summary>
    ''' True keeps the lengths below as given and ends messages with " MD"; False scales the
    ''' defaults by 0.3048 and uses " m". The defaults are computed once, when the object is built
    ''' and after this initializer runs, so changing Lenunit later does not rescale them.
    ''' </summary>
    Public Property Lenunit As Boolean = True
    <Description("Shows the section of well for which this policy applies")>
    Public Property CurrentPhase As String

    ''' <summary>
    ''' Status holds the StatusofPolicy numbers 0 to 2 as text. The grid shows them as Pending,
    ''' Executing and Finished, while CheckonStatus compares and assigns the numbers.
    ''' </summary>
    <Category("Policy Status"),
  Description("Current Slide or Rotate Status"),
  PropertyValueDisplayedAs(New String() {"Pending", "Executing", "Finished"})>
    Public Property Status As String

    ''' <summary>
    ''' CheckonStatus reads the backing field _StartMD; the policy is acted on only once currentMD
    ''' has reached this depth.
    ''' </summary>
    <Category("Policy Status"),
   Description("The Start Depth at which the next slide will begin")>
    Public Property StartMD As Single

    ''' <summary>
    ''' While Status is 1, reaching this depth moves Status to 2.
    ''' </summary>
    <Category("Policy Status"),
   Description("The End Depth at which the next slide should end")>
    Public Property EndMD As Single

    Public Property CurrentSurveyPolicy As SurveyPolicy
    Public Property Survey_Start_Every_Other As Integer
    ''' <summary>
    ''' Slide starts in the advice are placed back from this depth by the slide length.
    ''' </summary>
    Public Property CurrentMDNextConnection As Single
    ''' <summary>
    ''' Starts empty, and an empty list makes GetConstraints report no exceeded limit.
    ''' </summary>
    Public Property CurrentConstraints As New List(Of clsDD_Constraint)
    Public Property SurveyOffset1 As Single
    Public Property SurveyOffset2 As Single


    Public Property LengthofRotate As Single

    Public Property LengthofSLide As Single
    ''' <summary>
    ''' With Lenunit True this is 93; with False it would be 93 × 0.3048, about 28.35.
    ''' </summary>
    Public Property LengthofStand As Single = CSng(93 * (If(Lenunit, 1.0, 0.3048)))


    Public Property CurrentDDrillActivity As DrillActivity
    Public Property CurrentSurveySurveySensorType As SurveySensorType
    Public Property CurrentCorrectionPolicy As CorrectionPolicy

    ''' <summary>
    ''' Source of the readings the constraints test and of CurrentSlideDistance, which every slide
    ''' decision and message uses.
    ''' </summary>
    Public Property Values As New clsDD_Current
    ''' <summary>
    ''' SetSlideLimit returns "OKmin" below this value, which makes CheckonStatus advise rotating
    ''' and set Status back to 0; the default is 6 in the Lenunit unit.
    ''' </summary>
    <Category("Slide Limits"),
   Description("Minimum distance to slide -- if a calculated slide is less than this value it will not be advised"),
   PropertyValidator(GetType(PropertyValidatorMinMax), 0.0F, 10.0F)>
    Public Property MinimumSlideDist As Single = CSng(6 * (If(Lenunit, 1.0, 0.3048)))

    ''' <summary>
    ''' Slides above this return "OKMax", and the advice then caps the slide at this length, 22 by
    ''' default.
    ''' </summary>
    <Category("Slide Limits"),
   Description("Maximum distance to slide -- if a calculated slide is more than this value it will not be advised"),
   PropertyValidator(GetType(PropertyValidatorMinMax), 0.0F, 100.0F)>
    Public Property MaximumSlideDist As Single = CSng(22 * (If(Lenunit, 1.0, 0.3048)))

    <Category("Hole Infomation"),
   Description("Diameter of Hole -- Normally to value of the bit size.")>
    Public Property HoleDiam As Single = 6.5

    <Category("Hole/BHA Information"),
   Description("Maximum diameter of components in BHA -- used to help determine maximum slide distance"),
   PropertyValidator(GetType(PropertyValidatorMinMax), 0.0F, 100.0F)>
    Public Property MaxBHADiameter As Single = 4.5

    ''' <summary>
    ''' CheckonStatus branches on this value. Constrained_Until_Immediate produces the same messages
    ''' as Constrained_to_Connection, while Immediate advises sliding now instead of ending the
    ''' slide at the connection.
    ''' </summary>
    Public Enum CorrectionPolicy
        None
        Immediate
        Constrained_to_Connection
        Constrained_Until_Immediate
    End Enum
    Public Enum Phase
        Vertical
        Tangent
        Curve
        Lateral
    End Enum

    ''' <summary>
    ''' Same order as the numbers stored in Status, so Pending is 0, Executing 1 and Finished 2.
    ''' </summary>
    Public Enum StatusofPolicy
        Pending
        Executing
        Finished
    End Enum
    Public Enum SurveyPolicy
        AtConnection_Only
        Beginning_End_Slide
        End_of_Slide
        Periodically_at_Start_of_Slide
    End Enum
    Public Enum DrillActivity
        Rotate
        Slide
        RSS
        Survey
        Connection
    End Enum
    Public Enum SurveySensorType
        INC_AND_AZM
        INC_ONLY
    End Enum
    ''' <summary>
    ''' The member order gives the slot numbers 0 to 6 used in LowConstrFlags and HighConstrFlags.
    ''' </summary>
    Public Enum ndxConstraint
        Azimuth
        Inclination
        Distance
        Gamma
        Resistivity
        Separation_factor
        TotalAngle
    End Enum

    Private Class DDPath
        Public Property TargetTF As Single
        Public Property SetTF As Single
        Public Property Rotateto As Single
        Public Property Slideto As Single
        Public Property SlideAfter As Single

    End Class

    ''' <summary>
    ''' Each phase value from 0 to 3 gives the same CheckonStatus result. CurrentPhase is a String
    ''' converted for the comparison, and any other value reaches no Return, so the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetCurrentDecision(MD As Single) As String
        Select Case CurrentPhase
            Case 2
                Return CheckonStatus()
            Case 3
                Return CheckonStatus()
            Case 1
                Return CheckonStatus()
            Case 0
                Return CheckonStatus()
        End Select
    End Function

    Public Sub UpdateCurrentValues()

    End Sub
    Private ConstraintFlags As New Dictionary(Of String, Boolean) From {
       {"Azimuth", False}
   }    'List with constraint
    ''' <summary>
    ''' One slot per ndxConstraint member; GetConstraints rebuilds these arrays, together with the
    ''' two counters below, from scratch on every call.
    ''' </summary>
    Private LowConstrFlags(0 To 6) As Boolean
    Private HighConstrFlags(0 To 6) As Boolean
    Private Locount As Integer = 0
    Private HiCount As Integer = 0
    ''' <summary>
    ''' Resets the flags and counters, then tests each constraint in CurrentConstraints against the
    ''' matching reading in Values. The DDConstraint code picks the slot: code 1 fills slot 0
    ''' (Azimuth) and code 0 fills slot 1 (Inclination), and codes not listed are ignored. Both
    ''' flags use "greater than". If two constraints share a code, the later one's flags win, but
    ''' the labels from both stay in the text.
    ''' </summary>
    Private Function GetConstraints() As String
        Dim [Cstr] As New Text.StringBuilder
        Locount = 0
        HiCount = 0
        For n = 0 To 6
            LowConstrFlags(n) = False
            HighConstrFlags(n) = False
        Next
        For Each con As clsDD_Constraint In CurrentConstraints
            Select Case con.DDConstraint
                Case 1
                    ' Example: an azimuth of 95 with limits 90 and 100 sets only the low flag,
                    ' giving "Low Limit|Azimuth,"; an azimuth of 105 sets both flags and adds both
                    ' labels.
                    LowConstrFlags(0) = (Values.CurrentAzimuth > con.LowValue)
                    If LowConstrFlags(0) Then [Cstr].Append("Low Limit|Azimuth,")
                    HighConstrFlags(0) = (Values.CurrentAzimuth > con.HighValue)
                    If HighConstrFlags(0) Then [Cstr].Append("High Limit|Azimuth,")
                Case 3
                    LowConstrFlags(2) = (Values.CurrentDistance > con.LowValue)
                    If LowConstrFlags(2) Then [Cstr].Append("Low Limit|Distance,")
                    ' Only azimuth adds a high-limit label. For this and the following types a
                    ' high flag raises HiCount without adding text, so the returned string can
                    ' then be empty.
                    HighConstrFlags(2) = (Values.CurrentDistance > con.HighValue)

                Case 5
                    LowConstrFlags(3) = (Values.CurrentGamma > con.LowValue)
                    If LowConstrFlags(3) Then [Cstr].Append("Low Limit|Gamma,")
                    HighConstrFlags(3) = (Values.CurrentGamma > con.HighValue)

                Case 0
                    LowConstrFlags(1) = (Values.CUrrentInclination > con.LowValue)
                    If LowConstrFlags(1) Then [Cstr].Append("Low Limit|Inclination,")
                    HighConstrFlags(1) = (Values.CUrrentInclination > con.HighValue)

                Case 6
                    LowConstrFlags(4) = (Values.CurrentResistivity > con.LowValue)
                    If LowConstrFlags(4) Then [Cstr].Append("Low Limit|Resistivity,")
                    HighConstrFlags(4) = (Values.CurrentResistivity > con.HighValue)

                Case 7
                    LowConstrFlags(5) = (Values.CurrentSeparation_Factor > con.LowValue)
                    If LowConstrFlags(5) Then [Cstr].Append("Low Limit|Separation_Factor,")
                    HighConstrFlags(5) = (Values.CurrentSeparation_Factor > con.HighValue)

                Case 2
                    LowConstrFlags(6) = (Values.CurrentTotalANgle > con.LowValue)
                    If LowConstrFlags(6) Then [Cstr].Append("Low Limit|TotalAngle,")
                    HighConstrFlags(6) = (Values.CurrentTotalANgle > con.HighValue)


            End Select
        Next
        ' The counters are fields, so they still hold the last call's totals after the function
        ' returns.
        For n = 0 To 6
            If LowConstrFlags(n) = True Then Locount += 1
            If HighConstrFlags(n) = True Then HiCount += 1
        Next
        ' An empty string means no flag was set, and callers test for exactly "" to keep rotating.
        ' Otherwise the labels of the exceeded limits come back comma-terminated, as in "Low
        ' Limit|Azimuth,High Limit|Azimuth,".
        If Locount > 0 Or HiCount > 0 Then Return [Cstr].ToString Else Return ""

    End Function
    ''' <summary>
    ''' Moves Status through 0, 1 and 2 as depth advances, and returns the advice text. When Status
    ''' is 0 and StartMD is not yet reached, when Status is 1 and EndMD is not yet reached, or when
    ''' Status is 2, no Return is hit and the result is Nothing.
    ''' </summary>
    Public Function CheckonStatus() As String
        UpdateCurrentValues()
        Select Case Status
            Case 0
                ' _StartMD is the backing field of StartMD, so this compares against the same
                ' value.
                If currentMD >= _StartMD Then
                    ' The status moves to Executing before the policy is read. The None, rotate
                    ' and "OKmin" branches put it back to Pending, so the next call checks the
                    ' start depth again.
                    Status = 1

                    ' CurrentPhase is a String. The values 0 to 3 follow Phase order: Vertical,
                    ' Tangent, Curve, Lateral. Each phase reads the correction policy.
                    Select Case CurrentPhase
                        ' Phases 0 to 3 share one block. Any other CurrentPhase value assigns no
                        ' message, so the Return below gives "Suggesting Slide" and Status stays
                        ' 1.
                        Case 2, 3, 1, 0
                            Select Case CurrentCorrectionPolicy
                                Case CorrectionPolicy.None
                                    CheckonStatus = "Per Policy - Drilling to KOP without DD correction..."
                                    Status = 0
                                Case CorrectionPolicy.Constrained_to_Connection
                                    ' GetConstraints is called again when the message is built;
                                    ' because it resets first, the second call yields the same
                                    ' labels, and TrimEnd drops the trailing comma.
                                    If GetConstraints() = "" Then
                                        CheckonStatus = "Per Policy - Rotate to next connection Pt"
                                        Status = 0
                                    Else
                                        Select Case SetSlideLimit()
                                            Case "OK"
                                                ' Example: with the next connection at 1000 and a
                                                ' slide of 15, the slide starts at 985.
                                                CheckonStatus = "Per Policy - Lower Constraint for " & GetConstraints().TrimEnd(","c) & " for correction exceeded.  Slide is planned to end at next connection. Slide will start at " & CStr(CurrentMDNextConnection - Values.CurrentSlideDistance) & If(Lenunit, " MD", " m")
                                            Case "OKMax"
                                                ' Example: with the connection at 1000, a maximum of
                                                ' 22 and a start of 990, 978 < 990, so sliding
                                                ' starts now and runs on past the connection for
                                                ' |1000 − 22 − 990| = 12. With a start of 970, the
                                                ' else branch starts the slide at 978.
                                                If CurrentMDNextConnection - MaximumSlideDist < _StartMD Then    'put slide start past connection
                                                    CheckonStatus = "Per Policy - Calculated Slide, " & Format(Values.CurrentSlideDistance, "0.0") & ",is greater than distance to next connection, therefor sliding should commence immediately and continue after connection for " & Math.Abs(CurrentMDNextConnection - MaximumSlideDist - _StartMD) & If(Lenunit, " MD", " m")
                                                Else
                                                    CheckonStatus = "Per Policy - Calculated Slide, " & Format(Values.CurrentSlideDistance, "0.0") & ",is greater than " & CStr(MaximumSlideDist) & " specified for action, so it sliding will be limited to " & CStr(MaximumSlideDist) & If(Lenunit, " MD", " m") & ". Slide will start at " & CStr(CurrentMDNextConnection - MaximumSlideDist) & If(Lenunit, " MD", " m")
                                                End If
                                            Case "OKmin"
                                                CheckonStatus = "Per Policy - Calculated Slide, " & Format(Values.CurrentSlideDistance, "0.0") & ",is less than " & CStr(MinimumSlideDist) & " specified for action, so it rotating will continue to next connection."
                                                Status = 0 'go back to rotate -- not enough slide to go on.
                                        End Select
                                    End If
                                Case CorrectionPolicy.Constrained_Until_Immediate
                                    If GetConstraints() = "" Then
                                        CheckonStatus = "Per Policy - Rotate to next connection Pt"
                                        Status = 0
                                    Else
                                        Select Case SetSlideLimit()
                                            Case "OK"
                                                CheckonStatus = "Per Policy - Lower Constraint for " & GetConstraints().TrimEnd(","c) & " for correction exceeded.  Slide is planned to end at next connection. Slide will start at " & CStr(CurrentMDNextConnection - Values.CurrentSlideDistance) & If(Lenunit, " MD", " m")
                                            Case "OKMax"
                                                If CurrentMDNextConnection - MaximumSlideDist < _StartMD Then    'put slide start past connection
                                                    CheckonStatus = "Per Policy - Calculated Slide, " & Format(Values.CurrentSlideDistance, "0.0") & ",is greater than distance to next connection, therefor sliding should commence immediately and continue after connection for " & Math.Abs(CurrentMDNextConnection - MaximumSlideDist - _StartMD) & If(Lenunit, " MD", " m")
                                                Else
                                                    CheckonStatus = "Per Policy - Calculated Slide, " & Format(Values.CurrentSlideDistance, "0.0") & ",is greater than " & CStr(MaximumSlideDist) & " specified for action, so it sliding will be limited to " & CStr(MaximumSlideDist) & If(Lenunit, " MD", " m") & ". Slide will start at " & CStr(CurrentMDNextConnection - MaximumSlideDist) & If(Lenunit, " MD", " m")
                                                End If
                                            Case "OKmin"
                                                CheckonStatus = "Per Policy - Calculated Slide, " & Format(Values.CurrentSlideDistance, "0.0") & ",is less than " & CStr(MinimumSlideDist) & " specified for action, so it rotating will continue to next connection."
                                                Status = 0 'go back to rotate -- not enough slide to go on.
                                        End Select
                                    End If
                                Case CorrectionPolicy.Immediate
                                    If GetConstraints() = "" Then
                                        CheckonStatus = "Per Policy - Rotate to next connection Pt"
                                        Status = 0
                                    Else
                                        Select Case SetSlideLimit()
                                            Case "OK"
                                                ' Here the slide begins at once for the full
                                                ' computed distance, rather than being placed to end
                                                ' at the connection.
                                                CheckonStatus = "Per Policy - Lower Constraint for " & GetConstraints().TrimEnd(","c) & " for correction exceeded.  Begin slide now for " & CStr(Values.CurrentSlideDistance) & If(Lenunit, " MD", " m")
                                            Case "OKMax"
                                                If CurrentMDNextConnection - MaximumSlideDist < _StartMD Then    'put slide start past connection
                                                    CheckonStatus = "Per Policy - Calculated Slide, " & Format(Values.CurrentSlideDistance, "0.0") & ",is greater than distance to next connection, therefor sliding should commence immediately and continue after connection for " & Math.Abs(CurrentMDNextConnection - MaximumSlideDist - _StartMD) & If(Lenunit, " MD", " m")
                                                Else
                                                    ' Unlike the connection-bound policies, the capped
                                                    ' slide is done now and rotating follows up to the
                                                    ' connection.
                                                    CheckonStatus = "Per Policy - Calculated Slide, " & Format(Values.CurrentSlideDistance, "0.0") & ",is greater than " & CStr(MaximumSlideDist) & " specified for action, so it sliding will be limited to " & CStr(MaximumSlideDist) & If(Lenunit, " MD", " m") & ". Slide now for " & CStr(MaximumSlideDist) & If(Lenunit, " MD", " m") & " then rotate to connection."
                                                End If
                                            Case "OKmin"
                                                CheckonStatus = "Per Policy - Calculated Slide, " & Format(Values.CurrentSlideDistance, "0.0") & ",is less than " & CStr(MinimumSlideDist) & " specified for action, so it rotating will continue to next connection."
                                                Status = 0 'go back to rotate -- not enough slide to go on.
                                        End Select
                                    End If
                            End Select

                    End Select

                    ' This two-argument If returns its first argument when it is not Nothing, so a
                    ' message set by any branch above wins over "Suggesting Slide".
                    Return If(CheckonStatus, "Suggesting Slide")
                End If
            Case 1
                ' After "OK" or "OKMax" advice Status stays 1, so later calls land here until
                ' currentMD reaches EndMD.
                If currentMD >= EndMD Then
                    Status = 2
                    Return "Slide has been executed"
                End If
            Case 2

        End Select
    End Function
    ''' <summary>
    ''' Both bounds are inclusive: with a minimum of 6 and a maximum of 22, 5 gives "OKmin", 6 and
    ''' 22 give "OK", and 23 gives "OKMax". CheckonStatus matches these exact strings.
    ''' </summary>
    Public Function SetSlideLimit() As String
        If Values.CurrentSlideDistance < MinimumSlideDist Then Return "OKmin"
        If Values.CurrentSlideDistance > MaximumSlideDist Then Return "OKMax"
        Return "OK"
    End Function
End Class
