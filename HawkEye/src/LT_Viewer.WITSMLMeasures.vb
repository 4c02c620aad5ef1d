Partial Module LT_Viewer

    ' The WITSML measures that the store calls fill. Each creates the measure when it is Nothing
    ' and writes the value in the job's unit: LENUNIT True is feet, otherwise metres.

    Public Sub AssignLengthMeasure(ByRef measure As WITSML_1_3_1_1.lengthMeasure, ByVal value As Double)
        If measure Is Nothing Then measure = New WITSML_1_3_1_1.lengthMeasure
        measure.uom = IIf(LENUNIT, WITSML_1_3_1_1.lengthUom.ft, WITSML_1_3_1_1.lengthUom.m)
        measure.Value = value
    End Sub

    Public Sub AssignMeasuredDepthCoord(ByRef measure As WITSML_1_3_1_1.measuredDepthCoord, ByVal value As Double)
        If measure Is Nothing Then measure = New WITSML_1_3_1_1.measuredDepthCoord
        measure.uom = IIf(LENUNIT, WITSML_1_3_1_1.MeasuredDepthUom.ft, WITSML_1_3_1_1.MeasuredDepthUom.m)
        measure.Value = value
    End Sub

    Public Sub AssignVerticalDepth(ByRef measure As WITSML_1_3_1_1.wellVerticalDepthCoord, ByVal value As Double)
        If measure Is Nothing Then measure = New WITSML_1_3_1_1.wellVerticalDepthCoord
        measure.uom = IIf(LENUNIT, WITSML_1_3_1_1.WellVerticalCoordinateUom.ft, WITSML_1_3_1_1.WellVerticalCoordinateUom.m)
        measure.Value = value
    End Sub

    ''' <summary>Angles are sent in degrees.</summary>
    Public Sub AssignAngleMeasure(ByRef measure As WITSML_1_3_1_1.planeAngleMeasure, ByVal value As Double)
        If measure Is Nothing Then measure = New WITSML_1_3_1_1.planeAngleMeasure
        measure.uom = WITSML_1_3_1_1.planeAngleUom.dega
        measure.Value = value
    End Sub

    ''' <summary>Casing weight per length: lbm/ft with feet, kg/m with metres.</summary>
    Public Sub AssignWtPerLen(ByRef measure As WITSML_1_3_1_1.massPerLengthMeasure, ByVal value As Double)
        If measure Is Nothing Then measure = New WITSML_1_3_1_1.massPerLengthMeasure
        measure.uom = IIf(LENUNIT, WITSML_1_3_1_1.massPerLengthUom.lbmft, WITSML_1_3_1_1.massPerLengthUom.kgm)
        measure.Value = value
    End Sub

    ''' <summary>The sections the program sends are casings.</summary>
    Public Sub AssigntypeHoleCasing(ByRef typeHoleCasing As String)
        typeHoleCasing = "casing"
    End Sub

    ''' <summary>True north unless the project refers to grid north.</summary>
    Public Sub AssignAziRef(ByRef aziRef As WITSML_1_3_1_1.AziRef, ByVal notGridNorth As Boolean)
        aziRef = IIf(notGridNorth, WITSML_1_3_1_1.AziRef.truenorth, WITSML_1_3_1_1.AziRef.gridnorth)
    End Sub

    ''' <summary>The program's targets are geological targets.</summary>
    Public Sub AssignTargetCategory(ByRef catTarg As String)
        catTarg = "geological"
    End Sub

End Module
