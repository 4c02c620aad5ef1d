' LT_Viewer: which machine collects the rig's data points, and the slot and structure elevations of a WITSML well.
Partial Module LT_Viewer

    ''' <summary>
    ''' The NAV viewer that reads the rig's OPC server collects the data points (OnTimerOPCServerThread)
    ''' while its user holds control of the job (NAVActiveDD, as ReadActiveDD last read it), or while
    ''' no one holds it.
    ''' </summary>
    Public Sub CheckCollectorStatus()
        IamCollecter = ReadOPCData AndAlso intViewer = TypeUsage.NAV AndAlso (String.IsNullOrEmpty(LastDDAcct) OrElse LastDDAcct = UserID)
    End Sub

    ''' <summary>
    ''' SlotElev: the elevation of the well's rig datum (KB, RB, RT or DF; else its first datum);
    ''' StructElev: its ground elevation. 0 where the well holds none.
    ''' </summary>
    Public Sub GetSlotRKBandStructElev(ByVal RefWell As WITSML_1_3_1_1.obj_well, ByRef SlotElev As Double, ByRef StructElev As Double)
        SlotElev = 0
        StructElev = 0
        If RefWell Is Nothing Then Exit Sub
        If RefWell.groundElevation IsNot Nothing Then StructElev = RefWell.groundElevation.Value
        If RefWell.wellDatum Is Nothing OrElse RefWell.wellDatum.Length = 0 Then Exit Sub
        Dim Datum As WITSML_1_3_1_1.cs_wellDatum = RefWell.wellDatum.FirstOrDefault(Function(d) {"KB", "RB", "RT", "DF"}.Contains(UCase(d.code)))
        If Datum Is Nothing Then Datum = RefWell.wellDatum(0)
        If Datum.elevation IsNot Nothing Then SlotElev = Datum.elevation.Value
    End Sub
End Module
