''' <summary>
''' The NAV roles that User.Role may hold, beside UserRightsEnum. Their values follow the roles' uses: the roles that
''' lose Active Plan and Take Control at the NAV start are those that btnTakeControl_Click and btnactiveplan_Click turn
''' away (2, 4, 5); the driller's set-point page goes to the role that keeps the DD's page only with UpdateDDInterface,
''' and the DD's page to the roles that keep the driller's page only with UpdateDrillerInterface.
''' </summary>
Public Enum NAVROLE
    NAVDirectionalDriller = UserRightsEnum.Driller
    NAVDrillerUser = UserRightsEnum.DD
    NAVSuperviserUser = UserRightsEnum.Viewer
    NAVSuperintendant = UserRightsEnum.DD_Driller
    NAVSalePerson = UserRightsEnum.WellPlanner
End Enum

''' <summary>The state of the NAV job; Status follows the job status read at login (LT_Viewer.JobStatus).</summary>
Public Class NAVJob
    Public Enum JobStatus
        Active
        Finished
    End Enum

    Public ReadOnly Property Status As JobStatus
        Get
            Return If(LT_Viewer.JobStatus = "Completed", JobStatus.Finished, JobStatus.Active)
        End Get
    End Property
End Class

''' <summary>The SurCon settings of a wellbore, kept as JSON in TblTrajectory.wellboreSurcon.</summary>
Public Class NAV_SurconWellbore
    Public Property Url As String = ""
    Public Property UN As String = ""
    Public Property PD As String = ""
    Public Property wellboreId As String = ""
End Class

''' <summary>The survey feed of the SurCon QC server for the NAV work curve.</summary>
Public Module NAV_SurconServer
    Public objSurcon As New SurConReader.Survey_QC_Connector
    Public NAVSurconWellbore As New NAV_SurconWellbore
    Public curSurconSurveyList As New List(Of Surveys.Survey)
    ''' <summary>Set when SurCon stations changed the work curve, so the timer saves its curve info.</summary>
    Public NeedToSaveCurveInfo As Boolean

    ''' <summary>The wellbore's stations in server order; TimeStamp returns the latest station time.</summary>
    Public Function GetSureysData_SurconServer(ByVal Wellbore As SurConReader.SurConWellbore, ByRef TimeStamp As String) As List(Of Surveys.Survey)
        Dim lst As New List(Of Surveys.Survey)
        If Wellbore Is Nothing OrElse Wellbore.surveys Is Nothing Then Return lst
        Dim last As Date = Date.MinValue
        For Each s As SurConReader.SurConMIASurvey In Wellbore.surveys
            lst.Add(New Surveys.Survey(s.md, s.inc, s.azi))
            If s.timeStamp > last Then last = s.timeStamp
        Next
        If last > Date.MinValue Then TimeStamp = last.ToString("yyyy-MM-ddTHH:mm:ss")
        Return lst
    End Function

    ''' <summary>
    ''' Appends to the curve the SurCon stations up to LastIndex that lie deeper than its last
    ''' station (a station at the same MD replaces the last one), and flags the curve info for saving.
    ''' </summary>
    Public Sub GetRTSurveysFromSurconServer(ByVal CurveID As Integer, ByVal LastIndex As Integer)
        If Not CurXSurveys.IsContain(CurveID) Then Exit Sub
        Dim C As Surveys.SurveyCollection = CurXSurveys(CStr(CurveID)).XSurvey
        For i As Integer = 0 To Math.Min(LastIndex, curSurconSurveyList.Count - 1)
            Dim s As Surveys.Survey = curSurconSurveyList(i)
            Dim lastMD As Double = If(C.Count > 0, C(C.Count - 1).MD, -1)
            If Math.Abs(s.MD - lastMD) < 0.01 Then
                C(C.Count - 1).Inc = s.Inc
                C(C.Count - 1).Azm = s.Azm
            ElseIf s.MD > lastMD Then
                C.Add(New Surveys.Survey(s.MD, s.Inc, s.Azm) With {.Count = C.Count + 1})
            Else
                Continue For
            End If
            NeedToSaveCurveInfo = True
        Next
        If NeedToSaveCurveInfo Then CurXSurveys(CStr(CurveID)).IsModified = True
    End Sub
End Module

''' <summary>A drilling set point, as the DD approves it and the driller acknowledges it.</summary>
Public Structure SP
    Public StartDepth, HoleDepthWhenAccept, EndDepth, TargetTF, OffBottomTF, MotorYield, WOB, DiffPress, StringRPM As Double
    Public Stroke1, Stroke2, Stroke3, TFBias, TFEfficiency, WR, BR As Double
    Public Activity, Comment, DrillerAcct As String
    Public TimeStamp, TimeAcknowledge As Date
    Public Acknowledge As Integer
End Structure

''' <summary>The DD's drilling parameters for rotating and sliding, and the motor's revolutions per gallon.</summary>
Public Class DrillingSP
    Public Rotate_WOB, Rotate_DiffPress, Rotate_StringRPM, Rotate_Stroke1, Rotate_Stroke2, Rotate_Stroke3 As Double
    Public Slide_WOB, Slide_DiffPress, Slide_StringRPM, Slide_Stroke1, Slide_Stroke2, Slide_Stroke3 As Double
    Public RevPerGal As Double
    Public TimeStamp As Date
End Class

Partial Public Class Form3D
    Public curDrillingSP As New DrillingSP
    ''' <summary>The set points approved by the DD (current and next) and those the driller holds.</summary>
    Public CurApprovedSP, NextApprovedSP, CurDrillerSP, Driller_CurSP, Driller_NextSP As SP
End Class
