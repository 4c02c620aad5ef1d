Option Strict Off

''' <summary>The open project (CurProject): the tblProjects row's settings the program works with.</summary>
Public Class clsProject
    Public Project_ID, FieldID, NorthRef, LinearUnit, CasingUnit, RefTVDType, LastStructure, LastDrillingSite, CurSlotReference,
           LastWorkCurve, LastPropCurve, NumOfStructs As Integer
    Public OriginEasting, OriginNorthing, Convergence, RefTVDToMSL, DLSLengthInteval As Double
    ''' <summary>Vertical-section azimuth; the tree and the text box hand it on as text, so it may be blank.</summary>
    Public VSPAngle As Object
    Public CasingLinearConversion As Double = 1, CasingWeightConversion As Double = 1
    Public IsOffShore, ToggleAllStructs, blnUsingRefSlot As Boolean
    Public Project_Name, Project_Type, Operator_Company_Name, Service_Company, Comments, GeoMagnetics, InputUnitFromUser, EDM_Geo,
           RulesetName, GridSettings, CameraSetup, LastPlotName As String
    Public OpenedCurves As String = "~", OpenedStructures As String = "~", OpenedSlots As String = "~", TurnOnStructures As String = "~"
End Class

Partial Module GeneralModule
    Public CurProject As clsProject
End Module
