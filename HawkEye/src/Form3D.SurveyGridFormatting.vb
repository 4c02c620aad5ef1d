Imports System.Globalization

Imports Surveys
Imports Geo_Hawk
Imports Xceed.Grid
Imports CoolSoft.NumericUpDownEx
Imports Ab3d

Imports Xceed.Grid.Editors
Imports Xceed.Editors
Imports Xceed.Utils
Imports HawkEye.DragdropModule
Imports Gnostice.Documents
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports Xceed.Grid.Data
Imports System.Deployment.Application
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Public WithEvents InsertionRow1 As Xceed.Grid.InsertionRow

#Region "GridSheets"
    Public Sub FormatGrid(Optional NeedAddHandler As Boolean = False, Optional Filename As String = "")
        Dim gridInitStarted As Boolean = False

        Try
            GridHeader(Filename)

            With GridWellData
                .UIVirtualizationMode = UIVirtualizationMode.DisplayedCellsAndEditor
                .ErrorBehaviors = ErrorBehaviors.Standard Xor ErrorBehaviors.ConversionInit
            End With

            If GridWellData.Columns.Count > 0 Then
                GridWellData.BeginInit()
                gridInitStarted = True

                If NeedAddHandler Then
                    If intViewer <> TypeUsage.Field AndAlso Not User.ModifySurvey Then
                        GridWellData.ReadOnly = True
                    Else
                        GridWellData.ReadOnly = False
                        For Each dataCell As DataCell In GridWellData.DataRowTemplate.Cells

                            AddHandler dataCell.Click, AddressOf Cell_Click
                            AddHandler dataCell.MouseDown, AddressOf Cell_MouseDown
                            AddHandler dataCell.KeyDown, AddressOf Cell_KeyDown
                            AddHandler dataCell.KeyUp, AddressOf Cell_KeyUp
                            AddHandler dataCell.EditLeft, AddressOf Cell_EditLeft
                            AddHandler dataCell.LeavingEdit, AddressOf Cell_LeavingEdit
                            AddHandler dataCell.ValidationError, AddressOf Cell_ValidationError
                            AddHandler dataCell.ValueChanged, AddressOf Cell_ValueChanged
                        Next
                        For Each insertionCell As InsertionCell In InsertionRow1.Cells
                            AddHandler insertionCell.Click, AddressOf InsertCell_Click
                            AddHandler insertionCell.KeyDown, AddressOf InsertCell_KeyDown
                            AddHandler insertionCell.EditLeft, AddressOf InsertCell_EditLeft
                            AddHandler insertionCell.LeavingEdit, AddressOf InsertCell_LeavingEdit

                        Next
                        AddHandler GridWellData.DataRowTemplate.RowSelector.MouseDown, AddressOf RowSelector_MouseDown
                    End If
                End If

                '' setup grid style
                Me.GridWellData.DataRowTemplateStyles.Clear()
                Me.GridWellData.DataRowTemplateStyles.Add(New VisualGridElementStyle)
                Me.GridWellData.DataRowTemplateStyles.Add(New VisualGridElementStyle)

                Dim uistyle() As String
                If GridSetting(7) IsNot Nothing AndAlso GridSetting(7) <> "" Then
                    uistyle = GridSetting(7).Split("|")
                    If uistyle.GetUpperBound(0) < 1 Then
                        Me.GridWellData.UIStyle = Xceed.UI.UIStyle.WindowsClassic
                    Else
                        Select Case uistyle(1)
                            Case "System"
                                Me.GridWellData.UIStyle = Xceed.UI.UIStyle.System
                            Case "WindowsClassic"
                                Me.GridWellData.UIStyle = Xceed.UI.UIStyle.WindowsClassic
                            Case Else
                                Me.GridWellData.UIStyle = Xceed.UI.UIStyle.ResourceDefined
                        End Select

                    End If
                Else
                    Me.GridWellData.UIStyle = Xceed.UI.UIStyle.WindowsClassic
                End If

                '' setup Text Row
                If GridSetting(0) IsNot Nothing AndAlso GridSetting(0) <> "" Then
                    TextRow1.Font = ModCommonUserStuff.GetFontData(GridSetting(0))
                Else
                    TextRow1.Font = New Drawing.Font("Tahoma", 12, FontStyle.Bold)
                End If
                TextRow1.Height = TextRow1.Font.GetHeight + 4
                '' setup Header Row
                If GridSetting(1) IsNot Nothing AndAlso GridSetting(1) <> "" Then
                    ColumnManagerRow2.Font = ModCommonUserStuff.GetFontData(GridSetting(1))
                End If
                If GridSetting(2) IsNot Nothing AndAlso GridSetting(2) <> "" Then
                    ColumnManagerRow2.ForeColor = ModCommonUserStuff.GetColorData(GridSetting(2))

                End If
                ColumnManagerRow2.Height = ColumnManagerRow2.Font.GetHeight * 2 + 8
                ColumnManagerRow2.WordWrap = True
                '' setup Data Row
                If GridSetting(3) IsNot Nothing AndAlso GridSetting(3) <> "" Then
                    Me.GridWellData.DataRowTemplateStyles(0).Font = ModCommonUserStuff.GetFontData(GridSetting(3))
                    Me.GridWellData.DataRowTemplateStyles(1).Font = ModCommonUserStuff.GetFontData(GridSetting(3))
                End If

                If GridSetting(4) IsNot Nothing AndAlso GridSetting(4) <> "" Then
                    Me.GridWellData.DataRowTemplateStyles(0).BackColor = ModCommonUserStuff.GetColorData(GridSetting(4))
                Else
                    Me.GridWellData.DataRowTemplateStyles(0).BackColor = Color.White
                End If
                If GridSetting(5) IsNot Nothing AndAlso GridSetting(5) <> "" Then
                    Me.GridWellData.DataRowTemplateStyles(1).BackColor = ModCommonUserStuff.GetColorData(GridSetting(5))
                Else
                    Me.GridWellData.DataRowTemplateStyles(1).BackColor = Color.LightYellow
                End If

                ' setup Title Row
                If GridSetting(6) IsNot Nothing AndAlso GridSetting(6) <> "" Then
                    ColumnManagerRow2.BackColor = ModCommonUserStuff.GetColorData(GridSetting(6))
                Else
                    ColumnManagerRow2.BackColor = Color.White
                End If
                ' setup columns
                '' Add Survey Tools to grid

                Dim d As ComboBoxEditor
                d = New ComboBoxEditor
                If SurveyToolsList = "" Then
                    UpdateSurveyToolsList(ISCWSADataSet.TOOLDESCRIPTION)
                End If


                Dim arrListSurveyTool As String() = SurveyToolsList.Split("|")
                Dim item As String()
                For i As Integer = 0 To arrListSurveyTool.GetUpperBound(0)
                    item = arrListSurveyTool(i).Split("`")
                    If item.GetUpperBound(0) = 0 Then
                        d.Items.Add(New Object() {item(0)})
                    ElseIf item.GetUpperBound(0) = 1 Then
                        d.Items.Add(New Object() {item(0) + ", " + item(1)})
                    End If

                Next
                DirectCast(d.TemplateControl, WinTextBox).DropDownSize = New Size(200, 250)

                GridWellData.Columns("Type").CellEditorManager = d

                '---- Assign Bha Number for BHA No. Column
                Dim cmbBHA As ComboBoxEditor
                cmbBHA = New ComboBoxEditor()
                cmbBHA.Items.Clear()

                If indexCurrentCurve > 0 Then
                    Dim b1 As String
                    b1 = IIf(CurXSurveys(indexCurrentCurve).ListBHANo Is Nothing, "", CurXSurveys(indexCurrentCurve).ListBHANo)
                    If b1.Length > 0 Then

                        Dim arrBHA As String() = b1.Split(",")
                        For i As Integer = 0 To arrBHA.GetUpperBound(0)
                            cmbBHA.Items.Add(New Object() {arrBHA(i)})
                        Next
                    Else
                        cmbBHA.Items.Add(New Object() {0})
                    End If
                End If

                DirectCast(cmbBHA.TemplateControl, WinTextBox).DropDownSize = New Size(50, 100)
                GridWellData.Columns("BHAno").CellEditorManager = cmbBHA
                GridWellData.Columns("BHAno").CellEditorDisplayConditions = CellEditorDisplayConditions.CurrentCell
                '---
                GridWellData.Columns("Count").Fixed = True
                GridWellData.Columns("BHAno").Fixed = True
                GridWellData.Columns("MD").Fixed = True
                GridWellData.Columns("Inc").Fixed = True
                GridWellData.Columns("Azm").Fixed = True
                GridWellData.Columns("AZMDisplay").Fixed = True
                GridWellData.Columns("TVD").Fixed = True

                Try
                Catch ex As Exception
                    LogException(ex)
                    If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "Deal with NoUse property")
                End Try


                ' General Format Rule depend on UIGrid Setting
                Dim strDistanceUnit, strAreaUnit As String
                Dim strAngularUnit As String
                strDistanceUnit = ""
                strAreaUnit = ""
                strAngularUnit = "Deg"

                If LENUNIT Then 'TRUE'''' ENGLISH SYSTEM
                    strDistanceUnit = "(Ft)"
                    strAreaUnit = "(Ft^2)"

                Else ''''METRIC SYSTEM
                    strDistanceUnit = "(m)"
                    strAreaUnit = "(m^2)"
                End If

                Dim iHead As String()
                For i As Integer = 0 To HeadCol.GetUpperBound(0)

                    If HeadCol(i) IsNot Nothing AndAlso HeadCol(i) <> "" Then
                        iHead = HeadCol(i).Split("|")

                        If i <= GridWellData.Columns.Count - 1 Then
                            With GridWellData.Columns(i)
                                'Set Readonly
                                'Set Header
                                If iHead(1) <> "" AndAlso iHead(1).Contains("%") Then
                                    Dim iName As String() = iHead(1).Split("%")
                                    With GridWellData.Columns(i)
                                        .ReadOnly = True
                                        Select Case iName(1).ToUpper
                                            Case "L"
                                                If iName(0) = "Easting" Or iName(0) = "Northing" Then
                                                    If CurProject IsNot Nothing AndAlso (LENUNIT And CurProject.InputUnitFromUser = "METERS") Then
                                                        .Title = iName(0) + vbLf + "(m)"
                                                    Else
                                                        .Title = iName(0) + vbLf + strDistanceUnit
                                                    End If
                                                Else ' then iName(0) <> Easting or Northing
                                                    .Title = iName(0) + vbLf + strDistanceUnit
                                                End If

                                            Case "D"
                                                .Title = iName(0) + vbLf + strAngularUnit
                                            Case "W"
                                                .Title = iName(0) + vbLf + strDegPerLen
                                            Case "S"
                                                Dim temp() As String = iName(0).Split(" "c)
                                                .Title = temp(0) + vbLf + temp(1)
                                            Case "C"
                                                .Title = iName(0) + vbLf + strAreaUnit
                                            Case Else
                                                .Title = iName(0)
                                        End Select

                                    End With ' END iName
                                End If

                                'Set Align
                                DirectCast(dataRowTemplate2.Cells(.FieldName), GridElement).HorizontalAlignment = CInt(iHead(2))


                                'Set ColOrder
                                .VisibleIndex = CInt(iHead(3))

                                'Set Visible
                                .Visible = CBool(iHead(4))
                                'set decim
                                If iHead(5) > -1 Then
                                    Dim decimalFormat As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat
                                    decimalFormat.NumberDecimalDigits = iHead(5)
                                    .FormatProvider = decimalFormat
                                    .FormatSpecifier = "F"
                                End If
                                'set width
                                .Width = CInt(iHead(6))
                                'set Fixed
                                .Fixed = CBool(iHead(7))
                            End With
                        End If
                    End If
                Next

                Try
                    GridWellData.Columns("DateTimeCreated").Visible = False
                    GridWellData.Columns("DateTimeModified").Visible = False
                    GridWellData.Columns("UserCreated").Visible = False
                    GridWellData.Columns("UserModified").Visible = False
                    GridWellData.Columns("SourceOfSurvey").Visible = False
                Catch ex As Exception
                    LogException(ex)
                    If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, "Set Visible property in FormatGrid")
                End Try

                gridInitStarted = False
                GridWellData.EndInit()


            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, "Error in FormatGrid")
            If gridInitStarted Then GridWellData.EndInit()
        End Try
    End Sub

#End Region ' Gridsheets

    ' ==========================================================================
    Public Sub FillGridForTestCurve(indexCurve As Integer, StationID As Integer)

        Try
            btnLoadNotUsedSurveys.Visible = False
            Dim NoNeedEditSurvey As Boolean
            NoNeedEditSurvey = False

            Dim DisplayCurve As XSurv
            DisplayCurve = Nothing
            Select Case indexCurve
                Case 0
                    DisplayCurve = TargetCurve
                Case 1
                    DisplayCurve = DrillCurve
                Case 2
                    DisplayCurve = PartCurve
                Case 3
                    DisplayCurve = VirtualCurve
                Case 4
                    DisplayCurve = CustomProjCurve
            End Select

            If DisplayCurve Is Nothing OrElse DisplayCurve.XSurvey Is Nothing OrElse DisplayCurve.XSurvey.Count = 0 Then

                Exit Sub
            End If
            ' so that when the current row changed, we can determine which curve's grid we are currently clicking on.
            GridWellData.Tag = indexCurve
            indexCurveTypeInDataGrid = 4
            IndexOfLookAtProjection = indexCurve
            GridWellData.DataRows.Clear()
            GridWellData.DataSource = DisplayCurve.XSurvey

            Select Case indexCurve
                Case 0
                    TextRow1.Text = "Target Curve"
                Case 1
                    TextRow1.Text = "Drill Curve"
                Case 2
                    TextRow1.Text = "Part Curve"
                Case 3
                    TextRow1.Text = "Virtual Curve"
                Case 4
                    TextRow1.Text = "Custom Projection Curve"
            End Select

            TextRow1.BackColor = Color.FromArgb(CInt(-DisplayCurve.LineColor)) 'TARGET_color
            TextRow1.ForeColor = Color.FromArgb(-Math.Abs(DisplayCurve.LineColor - 64 * 2 ^ 18 - 1))
            Me.GridWellData.ContextMenuStrip = Nothing

            InsertionRow1.Visible = False

            With GridWellData
                If .DataRows.Count - 1 >= StationID Then
                    If .DataRows.Item(StationID) IsNot Nothing Then
                        .CurrentRow = .DataRows.Item(StationID)
                        GridWellData.CurrentRow.BackColor = Color.Red
                        .CurrentRow = DirectCast(.DataRows.Item(DisplayCurve.XSurvey.Count - 1), Row)
                    Else
                        .CurrentRow = DirectCast(.DataRows.Item(DisplayCurve.XSurvey.Count - 1), Row)
                    End If
                Else
                    .CurrentRow = .DataRows.Item(DisplayCurve.XSurvey.Count - 1)
                End If
                .CurrentRow.BringIntoView()
            End With

            Dim BackUpXSurveyPoint As XSurv
            BackUpXSurveyPoint = Nothing

            Dim NeedDeleteCurve As Boolean

            NeedDeleteCurve = True

            If indexCurve = 1 Then ' Drill Curve
                If NeedDeleteCurve Then
                    If DrillCurve IsNot Nothing Then
                        Dim msg As String
                        msg = ""
                        Proximity.GetCriticalPoints(DrillCurve, BackUpXSurveyPoint)


                        If NoNeedEditSurvey Then ' if do not Edit survey test display back up survey in message
                            For i As Integer = 0 To BackUpXSurveyPoint.XSurvey.Count - 1
                                Dim psur As Survey
                                psur = BackUpXSurveyPoint.XSurvey(i)
                                msg = msg + Format(psur.MD, "0.00") + vbTab + Format(psur.Inc, "0.00") + vbTab + Format(psur.Azm, "0.00") + vbCrLf
                            Next i
                            MessageBox.Show(msg)
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "Error in FillGridForTestCurve")
        Finally
        End Try

    End Sub
    ' ==========================================================================

    Public Sub FillGridForProjection(indexCurve As Integer)
        Try
            If curXProjections.IsContain(CStr(indexCurve)) = False Then
                Exit Sub
            End If

            If curXProjections(indexCurve) Is Nothing OrElse curXProjections(indexCurve).XSurvey Is Nothing Then
                Exit Sub
            End If
            Dim intCount As Integer
            intCount = curXProjections(indexCurve).XSurvey.Count
            If intCount = 0 Then
                Exit Sub
            End If
            btnLoadNotUsedSurveys.Visible = False
            GridWellData.Tag = indexCurve
            indexCurveTypeInDataGrid = 3
            IndexOfLookAtProjection = indexCurve
            If intCount >= 1 Then
                If HaveLRUDonGrid Then  ''' new check
                    GridWellData.BeginInit()
                    GridWellData.Columns("UD_NS").Visible = False
                    GridWellData.Columns("LR_EW").Visible = False
                    GridWellData.EndInit()
                End If

                GridWellData.DataRows.Clear()

                GridWellData.DataSource = curXProjections(indexCurve).XSurvey
                Select Case indexCurve
                    Case 7
                        TextRow1.Text = curXProjections(indexCurve).Curvename + " to the curve : " + CurXSurveys(indexProposalCurve).Curvename
                    Case 11
                        TextRow1.Text = curXProjections(indexCurve).Curvename + " to the curve : " + CurXSurveys(CStr(ID_SSES(0))).Curvename
                    Case 12
                        TextRow1.Text = curXProjections(indexCurve).Curvename + " to the curve : " + CurXSurveys(CStr(ID_SSES(1))).Curvename
                    Case 13
                        TextRow1.Text = curXProjections(indexCurve).Curvename + " to the curve : " + CurXSurveys(CStr(ID_SSES(2))).Curvename
                    Case Else
                        TextRow1.Text = curXProjections(indexCurve).Curvename + " of the curve : " + CurXSurveys(indexCurrentCurve).Curvename
                End Select
                Me.TextRow1.BackColor = Color.FromArgb(CInt(-curXProjections(indexCurve).LineColor)) 'TARGET_color
                Me.TextRow1.ForeColor = Color.FromArgb(-Math.Abs(curXProjections(indexCurve).LineColor - 64 * 2 ^ 18 - 1))
            End If
            Me.GridWellData.ContextMenuStrip = Nothing
            InsertionRow1.Visible = False

            With GridWellData
                If intCount <> 0 Then
                    .CurrentRow = .DataRows.Item(intCount - 1)
                    .CurrentRow.BringIntoView()
                End If
            End With

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "Error in FillGridForProjection()")
        Finally
        End Try

    End Sub

End Class
