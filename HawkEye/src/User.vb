Option Strict Off

''' <summary>
''' The signed-in user's role (a UserRightsEnum) and the rights it gives, which the forms read to
''' show or hide their commands. SetUserProperties derives the rights from Role.
''' </summary>
Public Class UserRights
    Public Role As Integer = UserRightsEnum.Admin

    ' Planning rights: the admin (engineer) and the well planner (geo). Adding curves, pasting in the tree and
    ' editing surveys: these and the directional drillers too (the forms' "engineer, geo, mud").
    Public AddCurve, ModifyCurve, DeleteCurve, SetProposal, AddTarget, ModifyTarget, CreateTargetPlan, TargetLines,
           AddHardLeaseLine, ModifyHardLeaseLine, AddSideTrackFromPlan, PlanAutoComments, PlanClearComments,
           EditStructure, DeleteStructure, EditSlot, DeleteSlot, SetReferenceSlot, TreeviewPaste, CutFromHere,
           EditCasing, DeleteCasing, ImportFiles, ExportFiles As Boolean
    ' Drilling rights: the admin and the directional driller.
    Public AddSurvey, ModifySurvey, ModifySurveyGrid, DeleteSurvey, AddSideTrackFromWork, WorkClearComments,
           ConfigureJob, GetBHA, SaveToServer As Boolean
    ' Annotations: everyone but the viewer and the driller.
    Public AddAnno, EditAnnotation, DeleteAnnotation As Boolean

    Public Sub New()
        SetUserProperties()
    End Sub

    Public Sub SetUserProperties()
        Dim plan As Boolean = (Role = UserRightsEnum.Admin OrElse Role = UserRightsEnum.WellPlanner)
        Dim drill As Boolean = (Role = UserRightsEnum.Admin OrElse Role = UserRightsEnum.DD OrElse Role = UserRightsEnum.DD_Driller)
        AddCurve = plan OrElse drill : ModifyCurve = plan : DeleteCurve = plan : SetProposal = plan : AddTarget = plan : ModifyTarget = plan
        CreateTargetPlan = plan : TargetLines = plan : AddHardLeaseLine = plan : ModifyHardLeaseLine = plan
        AddSideTrackFromPlan = plan : PlanAutoComments = plan : PlanClearComments = plan : EditStructure = plan
        DeleteStructure = plan : EditSlot = plan : DeleteSlot = plan : SetReferenceSlot = plan : TreeviewPaste = AddCurve
        CutFromHere = plan : EditCasing = plan : DeleteCasing = plan : ImportFiles = plan : ExportFiles = plan
        AddSurvey = drill : ModifySurvey = AddCurve : ModifySurveyGrid = drill : DeleteSurvey = drill
        AddSideTrackFromWork = drill : WorkClearComments = drill : ConfigureJob = drill : GetBHA = drill : SaveToServer = drill
        AddAnno = plan OrElse drill : EditAnnotation = AddAnno : DeleteAnnotation = AddAnno
    End Sub
End Class
