Option Strict Off

Partial Module GeneralModule
    Private ReadOnly GeoFieldNames() As String = {"", "Projection group", "System", "Zone", "Input unit", "Grid X (easting)", "Grid Y (northing)",
        "Latitude deg", "Latitude min", "Latitude sec", "Longitude deg", "Longitude min", "Longitude sec", "Convergence",
        "Input is latitude/longitude (1)", "State", "County", "", "Projection", "Flattening (1/f)", "Semi-major axis",
        "Standard parallel 1", "Standard parallel 2", "Origin latitude", "Origin longitude", "", "Output conversion",
        "UTM latitude of origin", "Central meridian", "False easting", "False northing", "Scale factor", "User input", "Map X", "Map Y"}

    ''' <summary>
    ''' The geodetics editor: shows the fields of GeoDetics ("|"-separated, as InitGeodetics reads them) and,
    ''' on OK, works the location out (grid from latitude/longitude or the reverse), writes grid X/Y and the
    ''' convergence back into the string and, with UseOrigin, returns the grid location in Easting/Northing.
    ''' IsProject and Caption title the dialog; IsReadOnly shows the fields without saving them.
    ''' </summary>
    Public Sub CallGeoHawk(ByRef GeoDetics As String, ByVal IsProject As Boolean, ByVal UseOrigin As Boolean, ByRef Easting As Double, ByRef Northing As Double,
                           ByVal IsReadOnly As Boolean, ByVal ShowLatLong As Boolean, ByVal Caption As String)
        Dim p() As String = If(GeoDetics, "").Split("|"c)
        If p.Length < GeoFieldNames.Length Then ReDim Preserve p(GeoFieldNames.Length - 1)
        If UseOrigin Then p(5) = CStr(Easting) : p(6) = CStr(Northing)
        Using F As New Form With {.Text = If(IsProject, "Project geodetics", "Geodetics") & If(Caption = "", "", " - " & Caption),
                                  .Size = New Size(460, 640), .StartPosition = FormStartPosition.CenterParent}
            Dim Grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False, .ReadOnly = IsReadOnly}
            Grid.Columns.Add("Field", "Field")
            Grid.Columns.Add("Value", "Value")
            Grid.Columns(0).ReadOnly = True
            Grid.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            For i As Integer = 0 To p.Length - 1
                Dim Show As Boolean = i < GeoFieldNames.Length AndAlso GeoFieldNames(i) <> "" AndAlso (ShowLatLong OrElse i < 7 OrElse i > 12)
                If Show Then Grid.Rows(Grid.Rows.Add(GeoFieldNames(i), p(i))).Tag = i
            Next
            ' The system is picked from the coordinate systems of UTM_HawkEye.
            Dim Systems As List(Of String) = CoordinateSystems()
            Dim SystemList As New ComboBox With {.Name = "SystemList", .Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList, .Enabled = Not IsReadOnly}
            SystemList.Items.AddRange(Systems.ToArray)
            If Systems.Contains(p(2)) Then SystemList.SelectedItem = p(2)
            AddHandler SystemList.SelectedIndexChanged, Sub() Grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Tag) = 2).Cells(1).Value = SystemList.SelectedItem
            Dim OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom, .Enabled = Not IsReadOnly}
            F.Controls.Add(Grid)
            F.Controls.Add(SystemList)
            F.Controls.Add(OK)
            F.AcceptButton = OK
            If F.ShowDialog() <> DialogResult.OK Then Exit Sub
            Grid.EndEdit()
            Dim OldSystem As String = p(2)
            For Each r As DataGridViewRow In Grid.Rows
                p(CInt(r.Tag)) = If(r.Cells(1).Value, "").ToString
            Next
            ' A system picked from the list brings its projection's constants and ellipsoid.
            If p(2) <> OldSystem AndAlso Systems.Contains(p(2)) AndAlso LT_Viewer.frm3D IsNot Nothing Then
                Dim g As String = String.Join("|", p)
                If LT_Viewer.frm3D.GetGeoFromDB(g, p(2), False, 0, 0, False, 0, 0, False, "") Then p = g.Split("|"c)
            End If
        End Using
        Try
            Dim G As New Geo_Hawk.clsGEOProjection, trs As Boolean
            ' The grid in the project's unit, as the magnetics take it.
            If LENUNIT Then G.Output_LinearConversion = 3.2808333333333333 : G.Output_LinearUnit = "USFEET"
            G.InitGeodetics(String.Join("|", p), strMagFile, trs)
            G.DoGeodeticCalculations(p(14) = "1")
            p(5) = CStr(G.Grid_Easting_X) : p(6) = CStr(G.Grid_Northing_Y)
            p(13) = Format(G.Convergence, "0.000000")
            If UseOrigin Then Easting = G.Grid_Easting_X : Northing = G.Grid_Northing_Y
        Catch ex As Exception
            LogException(ex, "CallGeoHawk", "")
        End Try
        GeoDetics = String.Join("|", p)
    End Sub

    ''' <summary>The IDs of the coordinate systems in UTM_HawkEye (TBKSYSTEM), in order; none when it can not be read.</summary>
    Private Function CoordinateSystems() As List(Of String)
        Dim l As New List(Of String)
        Using con As New SqlClient.SqlConnection(strSQLLocalDB & My.Settings.UTM_HAWKEYEFilePath), cmd As New SqlClient.SqlCommand("SELECT GEO_SYSTEMID FROM TBKSYSTEM ORDER BY GEO_SYSTEMID", con)
            Try
                If OpenSQL_Connection(con) Then
                    Using r As SqlClient.SqlDataReader = cmd.ExecuteReader
                        While r.Read
                            l.Add(CStr(r(0)))
                        End While
                    End Using
                End If
            Catch ex As Exception
                LogException(ex, "CoordinateSystems", "")
            End Try
        End Using
        Return l
    End Function
End Module
