' Loads the current project's settings into CurProject, parses and rebuilds pipe-delimited
' geodetic strings, writes geomagnetic strings back to field, project or slot rows, and manages
' the per-station BHA meshes and survey rows used by the 3D view. FillInforForCurProject reads one
' tblProjects row and fills any null column with a default. The LenUnit default comes from
' GetLenUnitFromCurve. Every default is written back in a single update. Order matters there,
' because the Field2, Field4 and Field5 defaults all depend on LinearUnit being set first.
' CleanBHAMeshes and OnOffBHA both walk the shared curXBHAs collection and the BHAsMesh grid,
' which is indexed by station and then by curve.
Imports HawkEye.CoordConvert
Imports Surveys
Imports System.ComponentModel
Imports System.Math
Imports System.Xml
Imports System.Windows.Media.Media3D
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used as array positions when FillGEOCLASS maps split fields onto clsGEOInput properties.
    ''' </summary>
    Public Const Projcurv2 As Integer = 22
    Public Const BWcurv As Integer = 26
    Public Const Straitcurv As Integer = 27
    Public Const DLScurv As Integer = 29

    Private Function FillGEOCLASS(ByRef GEOSTRING As String) As clsGEOInput
    Dim GEOInput As New clsGEOInput
    Dim arrTMP() As String

    ' Indices 0 to 29 are read directly, so a string with fewer fields throws
    ' IndexOutOfRangeException before any padding happens.
    arrTMP = GEOSTRING.Split("|")
    Dim UpperBound As Integer = arrTMP.GetUpperBound(0)
    With GEOInput
        .P00_Unused = arrTMP(0)
        .P01_Group = arrTMP(1)
        .P02_System = arrTMP(2)
        .P03_Zone = arrTMP(3)
        .P04_LinearUnit = arrTMP(4)
        .P05_InputGridX = arrTMP(5)
        .P06_InputGridY = arrTMP(6)
        .P07_InputLatDeg = arrTMP(7)
        .P08_InputLatMin = arrTMP(8)
        .P09_InputLatSec = arrTMP(9)
        .P10_InputLongDeg = arrTMP(10)
        .P11_InputLongMin = arrTMP(11)
        .P12_InputLongSec = arrTMP(12)
        .P13_Convergence = arrTMP(13)
        .P14_LatorGridFlag = arrTMP(14)
        ' An empty state is replaced in the array itself, so the default also appears in the
        ' string rebuilt below; an empty county gets the same treatment.
        If arrTMP(15) = "" Or arrTMP(15) Is Nothing Then arrTMP(15) = "Texas"
        .P15_USState = arrTMP(15)
        If arrTMP(16) = "" Or arrTMP(16) Is Nothing Then arrTMP(16) = "Anderson"
        .P16_County = arrTMP(16)
        .P17_OCSGBlock = arrTMP(17)
        .P18_Projection = arrTMP(18)
        .P19_Flattening = arrTMP(19)
        .P20_Radius = arrTMP(20)
        .P21_LamParLat1 = arrTMP(Projcurv1)
        .P22_LampRLat2 = arrTMP(Projcurv2)
        .P23_LamLatOrigin = arrTMP(Projcurv3)
        .P24_LamLongOrigin = arrTMP(MULTDLSCURVe)
        .P25_OMlatitude = arrTMP(25)
        .P26_OutputLinearConversion = arrTMP(BWcurv)
        .P27_UTMLatitude = arrTMP(Straitcurv)
        .P28_UTMMeridian = arrTMP(MDLSCurv)
        .P29_False_Easting = arrTMP(DLScurv)
        ' Pads the array to 32 elements so P30 and P31 can always be read. For example, with upper
        ' bound 30, element 30 is kept and element 31 becomes empty. The rebuild loop still uses
        ' the original UpperBound, so padded elements are not appended to GEOSTRING.
        If UpperBound < 31 Then
            ReDim Preserve arrTMP(31)
            If UpperBound < 30 Then arrTMP(30) = ""
            arrTMP(31) = ""
        End If

        .P30_False_Northing = arrTMP(30)
        .P31_Input_UTMScaleFactor = arrTMP(31)
        If UpperBound >= 32 Then ReDim Preserve arrTMP(UpperBound)
        GEOSTRING = ""
        ' Fields are written back joined by "|", with no separator after the last one.
        ' The caller's GEOSTRING is replaced because it is passed ByRef.
        For i = 0 To UpperBound

            If i > 0 Then GEOSTRING = GEOSTRING & "|"
            GEOSTRING = GEOSTRING & arrTMP(i)
        Next

    End With
    Return GEOInput
    End Function
    ''' <summary>
    ''' strType picks the table and key column: "fie" for fields, "pro" for projects, "slo" for
    ''' slots. Any other value leaves SQL empty, so the command fails and the error is only logged.
    ''' A Nothing value is stored as an empty string.
    ''' </summary>
    Public Sub UpdateGeoDetics(ByVal strType As String, ByVal intIndex As Integer, ByVal updateValue As String)

        Dim SQL As String = ""
        Dim cmd As SqlClient.SqlCommand
        Dim ConUpdate As New SqlClient.SqlConnection(ConnectString)


        Try
            ConUpdate.Open()

            Select Case strType
                Case "fie"
                    SQL = "UPDATE WinField SET GeoMagnetics = @GeoMagnetics WHERE Field_ID = " & intIndex
                Case "pro"
                    SQL = "UPDATE tblProjects SET GeoMagnetics = @GeoMagnetics WHERE ProjectID = " & intIndex
                Case "slo"
                    SQL = "UPDATE Slots SET GeoMagnetics = @GeoMagnetics WHERE Slot_ID = " & intIndex
            End Select

            cmd = New SqlClient.SqlCommand(SQL, ConUpdate)
            cmd.Parameters.AddWithValue("@GeoMagnetics", If(updateValue, ""))

            cmd.ExecuteNonQuery()
            cmd.Dispose()
            cmd = Nothing

        Catch ex As Exception
            ' Errors are always logged but shown only in DebugMode; the Finally block still closes
            ' the connection.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in UpdateGeoDetics")
        Finally
            ConUpdate.Close()  'finished with it so close it
        End Try
    End Sub
    ''' <summary>
    ''' Returns indexCurrentCurve unchanged, with -1 meaning no curve is selected; both branches
    ''' yield the same value.
    ''' </summary>
    Public Function GetCurrentCurve() As Integer
    Dim TmpCurve As Integer = -1

    If indexCurrentCurve <> -1 Then
        TmpCurve = indexCurrentCurve
    Else
        TmpCurve = -1
    End If

    Return TmpCurve
    End Function

    ''' <summary>
    ''' Joins survey info to slots, structures and project items for the given project, ordered by
    ''' Well_ID. The unit comes from the FEET/METERS column of the first row only. It returns -1
    ''' when there are no rows or when the query fails.
    ''' </summary>
    Private Function GetLenUnitFromCurve(ByVal ProjectID As Integer) As Integer

        Dim LenUnit As Integer = -1
        Dim SQL As String
        Dim Sec_cmd As SqlClient.SqlCommand 'Secondary command object to run queries for each loop
        Dim SurveyReader As SqlClient.SqlDataReader
        Dim ConGrab As SqlClient.SqlConnection = New SqlClient.SqlConnection(ConnectString)
        Try
            SQL = "SELECT SI.*, SL.Easting as SlotsEasting, SL.Northing as SlotsNorthing, ST.Elevation as StructElevation," & _
                " SL.Slot_ID as SlotID, SL.Struct_ID as StructID, ST.Field_ID as FieldID " & _
            " FROM SurvInfo SI, Slots SL, Struct ST, tblProjectItems PR WHERE SI.Slot_ID = SL.Slot_ID AND SL.Struct_ID = ST.Struct_ID AND ST.Struct_ID = PR.StructID " & _
           "AND PR.ProjectID = " & ProjectID & " ORDER BY Well_ID"
            ConGrab.Open()
            Sec_cmd = New SqlClient.SqlCommand(SQL, ConGrab)
            SurveyReader = Sec_cmd.ExecuteReader
            If SurveyReader.HasRows Then
                Dim b As Integer = 0
                Do While SurveyReader.Read

                    'There's a possibility user mix feet and meters
                    ' All wells from a plot is in feet and that's why we just
                    'get the first record and forget the rest

                    LenUnit = SurveyReader.Item("FEET/METERS")
                    ' Leaves after the first row, since only one unit is taken for the whole
                    ' project.
                    Exit Do

                Loop
            Else
                LenUnit = -1
            End If

            SurveyReader.Close()
            ConGrab.Close()
            Return LenUnit
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in GetLenUnitFromCurve")
        Finally
            ConGrab.Close()  'finished with it so close it
        End Try
        Return LenUnit
    End Function
    ''' <summary>
    ''' Loads row 0 of the project's tblProjects data. If no row comes back, the exception is logged
    ''' and CurProject is left as it was.
    ''' </summary>
    Private Sub FillInforForCurProject(ByVal ProjectID As String)
        Try
               DataSet_Target.EnforceConstraints = False
        TblProjectsTableAdapter.Connection.ConnectionString = ConnectString
        TblProjectsTableAdapter.ClearBeforeFill = True
        TblProjectsTableAdapter.FillByProjectID(DataSet_Target.tblProjects, ProjectID)
        Dim CurRow As DataRow = DataSet_Target.tblProjects.Rows(0)
        With CurRow
            CurProject = New clsProject
            CurProject.Project_ID = ProjectID
            CurProject.FieldID = .Item("FieldID")
            CurProject.Project_Type = IIf(Convert.IsDBNull(.Item("Project_Type")), " ", .Item("Project_Type"))
            CurProject.Operator_Company_Name = IIf(Convert.IsDBNull(.Item("Operator_Company_Name")), " ", .Item("Operator_Company_Name"))
            CurProject.Service_Company = IIf(Convert.IsDBNull(.Item("Service_Company")), " ", .Item("Service_Company"))
            CurProject.Comments = IIf(Convert.IsDBNull(.Item("Comments")), "", .Item("Comments"))
            CurProject.Project_Name = IIf(Convert.IsDBNull(.Item("Project_Name")), " ", .Item("Project_Name"))
            Dim blnChange As Boolean = False ' A flag if we need to writeback to the Database
            ' A null NorthRef falls back to FieldNorthRef, and the row is marked for write-back.
            If Convert.IsDBNull(.Item("NorthRef")) Then
                .Item("NorthRef") = FieldNorthRef
                blnChange = True
            End If
            CurProject.NorthRef = .Item("NorthRef")
            LoadCompassTexture()

            If Convert.IsDBNull(.Item("LenUnit")) Then
                ' GetLenUnitFromCurve may return -1 when the project has no surveys; that value is
                ' stored and counts as nonzero below.
                .Item("LenUnit") = GetLenUnitFromCurve(ProjectID)
                blnChange = True
            End If
            CurProject.LinearUnit = .Item("LenUnit")

            'Everything is in feet ==> IF LINEAR UNIT = -1 ====> IF THE PROJECT IS American
            If Convert.IsDBNull(.Item("Field2")) Then
                ' Any nonzero LinearUnit, including -1, defaults to "USFEET"; only 0 gives
                ' "METERS".
                .Item("Field2") = IIf(CurProject.LinearUnit <> 0, "USFEET", "METERS")
                blnChange = True
            End If


            CurProject.InputUnitFromUser = .Item("Field2")
            GetStringGeodeticUnit()

            If Convert.IsDBNull(.Item("Field4")) Then '(in which: 0=US 1=International) 
                ' Any nonzero unit, including -1 (no unit known), gives 1 (feet casing), and 0 gives 0. This must run
                ' after LinearUnit is set.
                .Item("Field4") = IIf(CurProject.LinearUnit <> 0, 1, 0)
                blnChange = True

            End If
            CurProject.CasingUnit = .Item("Field4")
            ' Only 1 and 0 set the conversions, with metric casing using 25.4 and 1.48816394; any
            ' other stored value leaves both conversion fields untouched.
            Select Case CurProject.CasingUnit
                Case 1 'Feet
                    CurProject.CasingLinearConversion = 1.0
                    CurProject.CasingWeightConversion = 1.0

                Case 0 ' Meters

                    CurProject.CasingLinearConversion = 25.4
                    CurProject.CasingWeightConversion = 1.48816394

            End Select
            If Convert.IsDBNull(.Item("Field5")) Then
                ' The default comes from the saved DLSLengthInteval setting, or 30 if that setting
                ' is absent.
                .Item("Field5") = GetSetting(strAppName, "3DSpace", "DLSLengthInteval", 30)
                blnChange = True
            End If
            ' A non-numeric value is replaced with 30 but does not set blnChange, so it is written
            ' back only if some other default also changed.
            If Not IsNumeric(.Item("Field5")) Then
                .Item("Field5") = 30
            End If


            CurProject.DLSLengthInteval = .Item("Field5")
            ' A nonzero unit counts as True, giving a label of degrees per 100 ft whatever the
            ' interval is. Metric intervals are capped at 30, so a stored 50 becomes 30 and the
            ' label reads "°/30 m".
            If CurProject.LinearUnit Then
                strDegPerLen = Chr(176) & "/100 Ft"
            Else
                If .Item("Field5") > 30 Then ' we dont need more than 30 m
                    .Item("Field5") = 30
                    CurProject.DLSLengthInteval = .Item("Field5")
                    blnChange = True
                End If
                strDegPerLen = Chr(176) & "/" & CurProject.DLSLengthInteval & " m"
            End If
            ' One update covers all the defaults filled in above; the columns read after this
            ' point are never written back.
            If blnChange Then
                'Lets write back to the database 

                TblProjectsTableAdapter.Update(CurRow)
            End If

            CurProject.LastStructure = IIf(Convert.IsDBNull(.Item("LastStructure")), 0, .Item("LastStructure"))
            CurProject.LastDrillingSite = IIf(Convert.IsDBNull(.Item("LastDrillingSite")), 0, .Item("LastDrillingSite"))

            ' The slot reference is taken from the same LastDrillingSite column as
            ' LastDrillingSite.
            CurProject.CurSlotReference = IIf(Convert.IsDBNull(.Item("LastDrillingSite")), 0, .Item("LastDrillingSite"))
            CurProject.LastPlotName = IIf(Convert.IsDBNull(.Item("LastPlotName")), " ", .Item("LastPlotName"))
            ' A null GEOMAGNETICS column gets this default string in CurProject only; it is not
            ' stored in the row.
            CurProject.GeoMagnetics = IIf(Convert.IsDBNull(.Item("GEOMAGNETICS")), "|None|None|CLARKE 1866|USFEET|0|0|0|0|00N|0|0|0W|0°|False|Texas|Anderson||LAMBERT|294.9786982|6378206.4|30.1166666667|31.8833333333|29.6666666667|-100.3333333333|0|0|0|0|2000000|0|0", .Item("GEOMAGNETICS"))

            GetParameterToField3(0, CompanyLogoFilename, DefaultCompanyLogo)
            GetParameterToField3(1, ClientLogoFilename, DefaultClientLogo)

            GetParameterToField3(2, CompanyOnHeader, True)
            ' An empty or null ruleset name falls back to the saved RulesetName setting, then to
            ' "Default".
            If Convert.IsDBNull(.Item("RulesetName")) OrElse .Item("RulesetName") = "" Then
                CurProject.RulesetName = GetSetting(strAppName, "Form3DSettings", "RulesetName", "Default")
            Else
                CurProject.RulesetName = .Item("RulesetName")
            End If
            If Convert.IsDBNull(.Item("Description")) Then
                CurProject.EDM_Geo = ""
            Else
                CurProject.EDM_Geo = .Item("Description")
            End If
            ' A separate Try means a Field6 value that cannot convert to Boolean is only logged,
            ' and the rest of the load continues.
            Try
                If Convert.IsDBNull(.Item("Field6")) Then
                    CurProject.IsOffShore = False
                Else
                    CurProject.IsOffShore = .Item("Field6")
                End If
            Catch ex As Exception
                LogException(ex, "", "")
            End Try

            ' GEOArray(2), the third pipe field, is passed to GetGeoFromDB, so GeoMagnetics needs
            ' at least three fields.
            Dim GEOArray() As String = CurProject.GeoMagnetics.Split("|")

            If GetGeoFromDB(CurProject.GeoMagnetics, GEOArray(2), False, 0, 0, False, 0, 0, False, "") = False Then
                'IF the get GEOCOLLECTION do not work   we load EDM_PROJECT field XML.
                If CurProject.EDM_Geo <> "" Then
                    AddNewDataToUTM_HawkEye(CurProject.EDM_Geo)
                End If


            End If
        End With
        Catch ex As Exception
            ' A failure part way through keeps every CurProject value assigned before it; nothing
            ' is rolled back.
            LogException(ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Destroys the meshes of one curve. For a survey with NumStats stations it clears mesh slots 0
    ''' to NumStats - 2, for example indices 0 to 3 for 5 stations.
    ''' </summary>
    Private Sub CleanBHAMeshes(ByVal indexCurve As Integer)
    Dim countSurvSt As Integer = indexCurve
        Dim countStation As Integer
        Try

            If curXBHAs(countSurvSt).XSurvey Is Nothing Then Exit Sub
            Dim NumStats As Integer = curXBHAs(countSurvSt).XSurvey.Count

            With curXBHAs(countSurvSt).XSurvey
                If NumStats >= 2 Then

                    For countStation = 0 To NumStats - 2
                        If BHAsMesh(countStation, countSurvSt) IsNot Nothing Then
                            BHAsMesh(countStation, countSurvSt).Destroy()
                            ' Clearing the slot after Destroy lets later passes skip it through
                            ' the Nothing check.
                            BHAsMesh(countStation, countSurvSt) = Nothing
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            LogException(ex, "", "")
            ' Unlike the other handlers here, this message is shown even when DebugMode is off.
            MessageBox.Show("countStation = " & countStation & " ; CountCurve = " & countSurvSt & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in CleanBHAMeshes")

        End Try


    End Sub
    Private Sub CreateBHAData(indexWorkcurve As Long, ByRef JobNumber As String, ByRef BHANo As Long, Optional ByVal blnExitSub As Boolean = False)
        If blnExitSub Then Exit Sub
    End Sub
    Private Sub OnOffBHA()
        Dim CountCurve As Integer
        Dim countStation As Integer


        ' The call passes True for blnExitSub, so CreateBHAData returns at once.
        If blnCreateBHA Then
            If curXBHAs.Count = 0 Then

                CreateBHAData(indexWorkCurve, "Example 1", 3, True)

            End If
        End If

        ' Curves are visited from 1 to Count. Curves with no survey or fewer than two stations
        ' have no meshes and are skipped.
        For CountCurve = 1 To curXBHAs.Count
            If curXBHAs(CountCurve).XSurvey Is Nothing Then Continue For
            Dim NumStats As Integer = curXBHAs(CountCurve).XSurvey.Count
            If NumStats < 2 Then Continue For
            For countStation = 0 To NumStats - 2
                ' Meshes are shown or hidden, never created or destroyed, according to
                ' blnCreateBHA.
                If BHAsMesh(countStation, CountCurve) IsNot Nothing Then BHAsMesh(countStation, CountCurve).Enable(blnCreateBHA)
            Next countStation
        Next

    End Sub
    ''' <summary>
    ''' Builds a Survey from the given values and appends it to curTable.
    ''' </summary>
    Private Sub AddRow(ByRef curTable As SurveyCollection, ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal OD As Single,
                          ByVal Comment As String, ByVal flagShow As Integer, ByVal TVD As Double, ByVal NS As Double,
                          ByVal EW As Double, ByVal intColor As Integer, ByVal indexRow As Integer, ByVal XVSP As Double, ByVal YVSP As Double, ByVal strSize As String)
        Dim r As Integer
        Try
            r = curTable.Count
            If r > 0 Then
                For i As Integer = 0 To r - 1
                    ' A depth equal to an existing row is nudged by 1e-7 times indexRow, so MD
                    ' 1000 with indexRow 5 becomes 1000.0000005. The check is a single pass, so a
                    ' nudged value is not compared again with rows already passed.
                    If MD = curTable(i).MD Then MD += (10 ^ -7) * indexRow
                Next
            End If

            Dim newSv As New Surveys.Survey(MD, Inc, Azm)
            With newSv
                ' The DLS property holds the colour index, not a computed dogleg.
                .TVD = TVD : .EW = EW : .NS = NS : .DLS = intColor
                .Comment = IIf(Convert.IsDBNull(Comment), "  ", Comment) ' Comment
                .Type = flagShow
                .Phi = OD
                Dim Uvector_N As Double, Uvector_E As Double, Uvector_D As Double ' unit vector
                ' The station's unit direction vector is computed from Inc and Azm and stored on
                ' the survey.
                GetUnitVector(Inc, Azm, Uvector_N, Uvector_E, Uvector_D)
                .vtuN = Uvector_N : .vtuE = Uvector_E : .vtuD = Uvector_D
                ' Count is the row's 1-based position after it is added.
                .Count = curTable.Count + 1
                .XVSPMarks = XVSP
                .YVSPMarks = YVSP
                ' LatitudeDMS holds strSize.
                .LatitudeDMS = strSize
            End With
            curTable.Add(newSv)

        Catch ex As Exception
            LogException(ex, "", "")
            ' The failing MD and the exception type are shown in every case, not only in
            ' DebugMode.
            MessageBox.Show("MD = " & MD & vbCrLf & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & ex.GetType.ToString)
        End Try
    End Sub

End Class
