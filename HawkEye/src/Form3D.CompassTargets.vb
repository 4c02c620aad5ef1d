' Form3D: the targets of a COMPASS transfer file.
Imports Geo_Hawk
Partial Public Class Form3D
    ''' <summary>
    ''' Target rowResult of structure indStruct as TARGETS row NewRow (added when blnNewRow) of the well's slot, keyed in Field2 by
    ''' group|target|site; East/North are its grid position (-9.999999: the file's map position). CompassTargets(, cnt) keeps
    ''' its ID, target id, project id and shape.
    ''' </summary>
    Private Sub AddCompassTargetRowXML(ByVal rowResult As DataRow, ByVal indStruct As Integer, ByVal cnt As Integer, ByVal NewRow As DataRow, ByVal blnNewRow As Boolean,
                                       ByVal East As Double, ByVal North As Double, ByVal WellID As String)
        Dim indSlot As Integer = 0
        For j As Integer = 0 To CompassSlots.GetUpperBound(1)
            If CStr(CompassSlots(2, j)) = WellID Then indSlot = j : Exit For
        Next
        Dim g As New clsGEOProjection With {.Output_LinearConversion = 3.2808333333333333, .Output_LinearUnit = "USFEET"}
        g.InitGeodetics(CompassStruct(3, indStruct), strMagFile, CalculateTRS)
        Dim HaveLatLong As Boolean = East <> -9.999999 OrElse North <> -9.999999
        AddCompassTargetRowXML_NEW(rowResult, indSlot, cnt, HaveLatLong, g)
        Dim added As DataRow = CompassDataset.TARGETS.Rows(CompassDataset.TARGETS.Rows.Count - 1)
        added("Struct_ID") = CompassStruct(0, indStruct)
        added("Field2") = CompassStruct(2, indStruct) & "|" & rowResult("project_target_id") & "|" & CompassStruct(1, indStruct)
        If Not blnNewRow Then
            For Each c As DataColumn In CompassDataset.TARGETS.Columns
                If Not c.AutoIncrement Then NewRow(c) = added(c)
            Next
            CompassDataset.TARGETS.Rows.Remove(added)
            added = NewRow
        End If
        TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
        TARGETSTableAdapter1.Update(CompassDataset.TARGETS)
        CompassTargets(0, cnt) = added("TARG_ID") : CompassTargets(1, cnt) = rowResult("project_target_id")
        CompassTargets(2, cnt) = rowResult("project_id") : CompassTargets(3, cnt) = added("Shape")
    End Sub
End Class
