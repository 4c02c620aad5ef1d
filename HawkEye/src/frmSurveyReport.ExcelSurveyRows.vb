' Writes a well's survey stations, or its anticollision comparison rows, into a GemBox worksheet,
' one sheet row per station, with the printed columns taken from the column list in ListBox2 and
' their header texts from HD1. ExcelSurveys first resolves the selected columns, sets column
' widths, writes the VSP cell and adds named ranges on the first data row. It then walks the
' stations and fills each cell according to its header text, or, for the anticollision option,
' walks CompRows and takes each cell's text and highlight code from LeastDistanceText.
' LeastDistanceRows applies distance and forward-only filters of the same form and the same
' LeastDistanceText output to build comma-separated lines. The increment field is shared state:
' ExcelSurveys resets it, uses it for the # column and returns it as its count of written rows.
Imports System.Reflection
Imports System.Security.Cryptography
Imports GemBox.Spreadsheet
Imports HawkEye.LeastDistance
Imports Language
Imports Microsoft.Reporting.WinForms

Partial Public Class frmSurveyReport
    Inherits Form

    ''' <summary>
    ''' Returns the running count held in increment: one per survey row and one per inserted comment
    ''' row in the survey branches, one per data row (headers excluded) in the anticollision branch.
    ''' The first row written is R2 − StartSurv. C1, Z and C2 bound the reference and offset header
    ''' blocks of the anticollision layout. SurveyList and Exoptions.Proposal together decide
    ''' whether comments get their own row and whether the helper columns right of the selection are
    ''' filled.
    ''' </summary>
    Function ExcelSurveys(ByRef Curve As XSurv, ws As ExcelWorksheet, R2 As Integer,
                          ByRef commentboxstyle As CellStyle, ByRef commentBoxStyleTop As CellStyle,
                          SurveyList As Boolean, HeaderStyle As CellStyle, R1 As Integer, C1 As Integer, C2 As Integer,
                          Z As Integer, Exoptions As ExcelOptions) As Integer
        ' Reset here because the same field is both the row count returned at the end and the
        ' number printed in the # column.
        increment = 0
        Dim j As Integer
        ' cs and ch hold the current survey's UD and LR values. A survey whose LR or UD value is
        ' the -999999.999999 marker gets 0 in the distance and angle columns.
        Dim cs As Double
        Dim ch As Double

        ' StartSurv is reset on every call; the loops below run while RowsIter + StartSurv stays
        ' within the last index, so a larger StartSurv gives fewer iterations and moves the first
        ' row up to R2 − StartSurv.
        StartSurv = INITSURV
        Dim DecimalStyle As New CellStyle
        With DecimalStyle
            .NumberFormat = "0.00"
            .HorizontalAlignment = HorizontalAlignmentStyle.Right
        End With
        ' AddColumns is the last index, not a count. At least one list entry is needed,
        ' otherwise nothing is written.
        Dim AddColumns As Integer = ListBox2.Items.Count - 1
        ' Both arrays hold AddColumns + 1 entries; ListofSelectedColumns maps each output position
        ' (sheet column m, array index m − 1) to an index used with HD1 and with
        ' Survey.GetProperty.
        Dim ListofSelectedColumns(AddColumns) As Integer
        Dim ListofSelectedWidth(AddColumns) As Single
        Dim Survey1 As Surveys.Survey
        If AddColumns >= 0 Then
            GetArrayofColumns(ListofSelectedColumns)
        Else
            MsgBox("No Surveys to print")
            ' False converts to 0 in this Integer function, so the caller sees zero rows written.
            Return False
        End If
        ' Exit Function here returns the function's default of 0, since nothing was assigned to it
        ' yet.
        If StartSurv > Curve.XSurvey.Count - 1 Then Exit Function
        ' Critical points share the width, VSP and named-range setup but take their own per-row
        ' branch inside the loop; the anticollision option takes the ElseIf at the end.
        If Exoptions.radSurveyReport = True Or Exoptions.radProjectiononly = True Or
            Exoptions.radInterpolateSurvey = True Or Exoptions.radCriticalPoints _
            Then
            Dim RowsIter As Integer = 0
            Dim RowStart As Integer = 0
            ' RowsIter is still 0, so this is R2 − StartSurv; RowStart is zero-based and advances
            ' once per written row.
            RowStart = R2 + RowsIter - StartSurv

            ' Column 0 holds comments and the data sits in columns 1 to AddColumns + 1; this loop
            ' narrows columns 0 through AddColumns.
            For col = 0 To AddColumns
                ws.Columns(col).SetWidth(0.6, GemBox.Spreadsheet.LengthUnit.Centimeter)
            Next
            ' Survey lists widen column 0 again to 3 cm because it carries the comment text.
            If SurveyList Then
                ws.Cells(0, 0).Value = "Comment"
                ws.Columns(0).SetWidth(3, GemBox.Spreadsheet.LengthUnit.Centimeter)
            End If
            Dim PPRO$ = ""
            ' The sheet name picks the prefix for the column names added below, so the same header
            ' gets distinct names per sheet, e.g. Prop_INC on Proposal and FSR_INC on Full Survey
            ' Report.
            If ws.Name = "Proposal" Then
                ws.Cells(0, AddColumns + 2).Value = "VSP:"
                ' A VSP whose magnitude is under 1 is replaced by GetVSPtoPropsal(); the label
                ' goes just right of the last data column and the value one column further.
                ws.Cells(0, AddColumns + 3).Value = If(Math.Abs(Curve.VSP) < 1, GetVSPtoPropsal(), Curve.VSP)
                PPRO = "Prop_"
            ElseIf ws.Name = "Survey List" Then
                ws.Cells(0, AddColumns + 2).Value = "VSP:"
                ws.Cells(0, AddColumns + 3).Value = If(Math.Abs(Curve.VSP) < 1, GetVSPtoPropsal(), Curve.VSP)
                PPRO = ""
                ' These names cover the helper cells that the per-row code fills at tot through
                ' tot + 5 (tot = AddColumns + 2): tool-face type, a second MD copy, LR, UD,
                ' distance and angle. Each name points at the first data row only.
                Dim colnam() = {"Type", "_MD2", "_LR", "_UD", "DIST", "_TF"}
                For i As Integer = 0 To colnam.Count - 1
                    ' _TF is skipped when a TF column is selected, because the header loop below
                    ' gives that column the name _TF and the same name would otherwise be added
                    ' twice.
                    If colnam(i) = "_TF" AndAlso ListofSelectedColumns.Any(Function(c) HD1(c).Itemstr.TrimEnd() = "TF") Then Continue For
                    ' ColumnIndexToName turns the zero-based column into letters and the row is
                    ' made one-based for A1 notation; e.g. AddColumns 3, i 1 and RowStart 4 give
                    ' column index 6, so G5 for _MD2.
                    Dim Textstr = ExcelColumnCollection.ColumnIndexToName(AddColumns + 2 + i) & (RowStart + 1)
                    Dim R = ws.Cells.GetSubrange(Textstr, Textstr)
                    ws.NamedRanges.Add(colnam(i), R)
                Next

            ElseIf ws.Name = "Full Survey Report" Then
                ws.Cells(0, AddColumns + 2).Value = "VSP:"
                ws.Cells(0, AddColumns + 3).Value = If(Math.Abs(Curve.VSP) < 1, GetVSPtoPropsal(), Curve.VSP)
                PPRO = "FSR_"
            End If
            ' Row 1 in A1 terms is sheet row 0, where the VSP value was written; the VS formulas
            ' later read this cell by its address.
            Dim Textstr2 = ExcelColumnCollection.ColumnIndexToName(AddColumns + 3) & "1"
            Dim R2a = ws.Cells.GetSubrange(Textstr2, Textstr2)
            ws.NamedRanges.Add("VSP", R2a)
            ws.Cells(0, AddColumns + 3).Style.NumberFormat = "0.00"

            Dim Charr(0) As Char
            Charr(0) = " "c
            ' m is the sheet column and m − 1 the selection index; the # column gets no name.
            For m = 1 To AddColumns + 1
                If HD1(ListofSelectedColumns(m - 1)).Itemstr.TrimEnd().Equals("#") = False Then
                    Dim Textstr = ExcelColumnCollection.ColumnIndexToName(m) & (RowStart + 1)
                    Dim R = ws.Cells.GetSubrange(Textstr, Textstr)
                    ' Only trailing spaces are trimmed before the mapping, so inner spaces and
                    ' slashes stay, e.g. LR/EW From-Plan maps to LR_EW_From_Plan.
                    Dim ColNam$ = HD1(ListofSelectedColumns(m - 1)).Itemstr.TrimEnd(Charr)
                    Dim ColName1$
                    Select Case ColNam
                        Case "#"
                            ColName1 = "Count"
                        Case "INC"
                            ColName1 = "_INC"
                        Case "AZM"
                            ColName1 = "_AZM"
                        Case "DLS"
                            ColName1 = "_DLS"
                        Case "TVD"
                            ColName1 = "_TVD"
                        Case "NS"
                            ColName1 = "_NS"
                        Case "EW"
                            ColName1 = "_EW"
                        Case "TF"
                            ColName1 = "_TF"
                        Case "VS"
                            ColName1 = "_VS"
                        Case "LR/EW From-Plan"
                            ColName1 = "LR_EW_From_Plan"
                        Case "UD/NS From-Plan"
                            ColName1 = "UD_NS_From_Plan"
                        Case "UD/NS"
                            ColName1 = "UD_NS"
                        Case "LR/EW"
                            ColName1 = "LR_EW"
                        Case "Measured Depth"
                            ColName1 = "_MD"
                        Case Else
                            ColName1 = HD1(ListofSelectedColumns(m - 1)).Itemstr.TrimEnd(Charr)
                    End Select
                    ' With prefix Prop_ and header INC the joined Prop__INC collapses to Prop_INC;
                    ' on Survey List the prefix is empty and _INC stays as it is.
                    ws.NamedRanges.Add((PPRO & ColName1).Replace("__", "_"), R)
                End If
            Next
            ' Runs Count − StartSurv times, reading Curve.XSurvey(RowsIter) from index 0 upward.
            Do While Not RowsIter + StartSurv > Curve.XSurvey.Count - 1
                Survey1 = Curve.XSurvey(RowsIter)
                Dim Comentarios = Survey1.Comment.Trim
                ' Comments are written only when the option is on and the trimmed text is
                ' non-empty; with the option off, a selected Comment column prints them instead.
                If Exoptions.chkCOmments And Comentarios <> "" Then
                    ' Text containing any of the four bar markers goes to ProcessCommentWithExcel
                    ' with the row's first cell, and its returned text replaces the comment.
                    If (Comentarios.Contains("|%") Or Comentarios.Contains("|&") Or Comentarios.Contains("|#")) _
                        Or Comentarios.Contains("|`") Then
                        Comentarios = ProcessCommentWithExcel(ws.Cells(RowStart, 0), Comentarios)
                    End If
                    ' Only a proposal on a survey list puts the comment into column 0 of the
                    ' survey's own row; every other case gives the comment a row of its own above
                    ' the survey.
                    If Not SurveyList Or Not Exoptions.Proposal Then
                        ' InsertEmpty pushes the existing rows down, so after RowStart is
                        ' incremented below the survey lands directly under its comment.
                        ws.Rows(RowStart).InsertEmpty(1)
                        ws.Cells(RowStart, 0).Value = Comentarios
                        ' The top style goes on the comment row and the plain comment style on the
                        ' survey row beneath, and one blue outline encloses both from column 0 to
                        ' the last data column.
                        ws.Cells.GetSubrangeAbsolute(RowStart, 0, RowStart, AddColumns + 1).Style = commentBoxStyleTop
                        ws.Cells.GetSubrangeAbsolute(RowStart + 1, 0, RowStart + 1, AddColumns + 1).Style = commentboxstyle
                        ws.Cells.GetSubrangeAbsolute(RowStart, 0, RowStart + 1, AddColumns + 1) _
                            .SetBorders(MultipleBorders.Outside, Color.Blue, LineStyle.Thin)
                        RowStart += 1
                        ' The comment row counts toward the returned total and the # numbering;
                        ' e.g. a first survey carrying a comment is numbered 2.
                        increment += 1
                    Else
                        ' Here the comment shares the survey's row and adds neither a row nor a
                        ' count.
                        ws.Cells(RowStart, 0).Value = Comentarios
                    End If
                End If
                If Exoptions.radSurveyReport = True Or Exoptions.radProjectiononly = True Or
                    Exoptions.radInterpolateSurvey = True _
                    Then

                    increment += 1
                    ' tot equals AddColumns + 2, the first helper column right of the data and the
                    ' column the Type name points at.
                    Dim tot = ListofSelectedColumns.Count + 1
                    ' dict and dict1 map each selected header, trailing space included, to its
                    ' column number and letters so the VS formula can locate NS, EW and VS; a
                    ' header selected twice makes Dictionary.Add throw.
                    Dim dict As New Dictionary(Of String, Integer)
                    Dim dict1 As New Dictionary(Of String, String)
                    For j = 1 To AddColumns + 1
                        Survey1 = Curve.XSurvey(RowsIter)
                        dict.Add(HD1(ListofSelectedColumns(j - 1)).Itemstr, j)
                        dict1.Add(HD1(ListofSelectedColumns(j - 1)).Itemstr, ExcelColumnCollection.ColumnIndexToName(j))
                        Select Case HD1(ListofSelectedColumns(j - 1)).Itemstr
                            ' Header texts carry a trailing space, so each Case must match it
                            ' exactly.
                            Case "Measured Depth "
                                If SurveyList = True Then
                                    ws.Cells(RowStart, j).Style.NumberFormat = "0.00"
                                    ws.Cells(RowStart, j).Value = Survey1.GetProperty(ListofSelectedColumns(j - 1))
                                    ' Outside proposals, the MD is copied to the named MD cell to
                                    ' the right of the selected ones.
                                    If Not Exoptions.Proposal Then
                                        ws.Cells(RowStart, tot + 1).Style.NumberFormat = "0.00"
                                        ws.Cells(RowStart, tot + 1).Value = ws.Cells(RowStart, j).Value
                                    End If
                                Else
                                    ws.Cells(RowStart, j).Style.NumberFormat = "0.00"
                                    ws.Cells(RowStart, j).Value = Survey1.GetProperty(ListofSelectedColumns(j - 1))
                                End If
                            Case "Latitude DMS "
                                ' The DMS, Easting and Northing cases read fixed property indices
                                ' rather than the selected column's index; Easting and Northing
                                ' are divided by Geo.InternalConversion and stored as formatted
                                ' text.
                                Dim dmsLat = Geo.DecimaltoDMS(Survey1.GetProperty(40), True)
                                ws.Cells(RowStart, j).Value = dmsLat
                            Case "Longitude DMS "
                                Dim dmsLong = Geo.DecimaltoDMS(Survey1.GetProperty(41), False)
                                ws.Cells(RowStart, j).Value = dmsLong
                            Case "Easting "
                                Dim formatted1 As String = Format(Survey1.GetProperty(23) / Geo.InternalConversion, "0.00")
                                ws.Cells(RowStart, j).Value = formatted1
                            Case "Northing "
                                Dim formatted1 As String = Format(Survey1.GetProperty(24) / Geo.InternalConversion, "0.00")
                                ws.Cells(RowStart, j).Value = formatted1
                            Case "AZM "
                                ' Stations of that tool type print azimuth 0 whatever their stored
                                ' value; ToUpper makes the comparison case-insensitive.
                                If Curve.XSurvey(RowsIter).Type.ToUpper = "COMPASS, INC" Then
                                    ws.Cells(RowStart, j).Value = 0.0
                                Else
                                    ws.Cells(RowStart, j).Value = Curve.XSurvey(RowsIter).Azm
                                End If

                            ' These headers write nothing, leaving the cell blank.
                            Case "AZM (TN) " 'depricated
                            Case "EW (TN) "
                            Case "NS (TN) "

                            Case "Distance " 'depricated
                            Case "Separation Factor "
                            Case "Tool Type "
                                ws.Cells(RowStart, j).Value = Curve.XSurvey(RowsIter).Type
                            ' strLREW and strUDNS are matched with an added trailing space like
                            ' the literal headers; the marker value prints as a dash.
                            Case strLREW & " "
                                Dim LRValue As Double = Survey1.GetProperty(ListofSelectedColumns(j - 1))
                                If LRValue = -999999.999999 Then
                                    ws.Cells(RowStart, j).Value = "-"
                                    ch = Double.NaN
                                Else
                                    ' intUDLR scales the value before it is shown and used for the
                                    ' distance; e.g. LR −3.456 on a station above the threshold
                                    ' prints -3.46 L, the sign kept next to the letter.
                                    LRValue *= intUDLR
                                    ch = LRValue
                                    ' Inclination above MagnetictoHighSide selects high-side
                                    ' wording (R/L, U/D) and type GTF; at or below it the value is
                                    ' labelled E/W, N/S and typed MTF.
                                    If Curve.XSurvey(RowsIter).Inc > MagnetictoHighSide Then
                                        If SurveyList And Not Exoptions.Proposal Then
                                            ws.Cells(RowStart, tot) _
                                                .Value = "GTF"
                                        End If
                                        If LRValue >= 0 Then
                                            ws.Cells(RowStart, j).Value = Format(LRValue, "0.00") & " R"
                                        Else
                                            ws.Cells(RowStart, j).Value = Format(LRValue, "0.00") & " L"
                                        End If
                                        If SurveyList And Not Exoptions.Proposal Then
                                            ws.Cells(RowStart, tot + 2).Style.NumberFormat = "0.00"
                                            ws.Cells(RowStart, tot + 2).Value = LRValue
                                        End If
                                    Else
                                        If SurveyList And Not Exoptions.Proposal Then
                                            ws.Cells(RowStart, tot) _
                                                .Value = "MTF"
                                        End If
                                        If LRValue >= 0 Then
                                            ws.Cells(RowStart, j).Value = Format(LRValue, "0.00") & " E"
                                        Else
                                            ws.Cells(RowStart, j).Value = Format(LRValue, "0.00") & " W"
                                        End If
                                        If SurveyList And Not Exoptions.Proposal Then
                                            ws.Cells(RowStart, tot + 2).Style.NumberFormat = "0.00"
                                            ws.Cells(RowStart, tot + 2).Value = LRValue
                                        End If
                                    End If
                                End If
                            ' Mirrors the LR case: the marker prints a dash and makes cs NaN, and
                            ' the scaled value goes to tot + 3, the _UD cell.
                            Case strUDNS & " "
                                Dim UDValue As Double = Survey1.GetProperty(ListofSelectedColumns(j - 1))
                                If UDValue = -999999.999999 Then
                                    ws.Cells(RowStart, j).Value = "-"
                                    cs = Double.NaN
                                Else
                                    UDValue *= intUDLR
                                    cs = UDValue
                                    If Curve.XSurvey(RowsIter).Inc > MagnetictoHighSide Then
                                        If UDValue >= 0 Then
                                            ws.Cells(RowStart, j).Value = Format(UDValue, "0.00") & " U"
                                        Else
                                            ws.Cells(RowStart, j).Value = Format(UDValue, "0.00") & " D"
                                        End If
                                        If SurveyList And Not Exoptions.Proposal Then
                                            ws.Cells(RowStart, tot + 3).Style.NumberFormat = "0.00"
                                            ws.Cells(RowStart, tot + 3).Value = UDValue
                                        End If
                                    Else
                                        If UDValue >= 0 Then
                                            ws.Cells(RowStart, j).Value = Format(UDValue, "0.00") & " N"
                                        Else
                                            ws.Cells(RowStart, j).Value = Format(UDValue, "0.00") & " S"
                                        End If
                                        If SurveyList And Not Exoptions.Proposal Then
                                            ws.Cells(RowStart, tot + 3).Style.NumberFormat = "0.00"
                                            ws.Cells(RowStart, tot + 3).Value = UDValue
                                        End If
                                    End If
                                End If
                            ' The #.0000000 pattern gives seven decimals and drops the leading
                            ' zero, so 0.5 prints as .5000000.
                            Case "Latitude Dec. ", "Longitude Dec. "
                                ws.Cells(RowStart, j).Value = Format(Survey1.GetProperty(ListofSelectedColumns(j - 1)),
                                                                     "#.0000000")
                            ' increment already counts this row and any comment rows before it, so
                            ' numbering includes comment rows.
                            Case "# "
                                ws.Cells(RowStart, j).Value = Format(increment, "#")
                            ' Formatting with # rounds to a whole number and prints an empty
                            ' string for 0.
                            Case "BHA No "
                                ws.Cells(RowStart, j).Value =
                                    Format(Survey1.GetProperty(ListofSelectedColumns(j - 1)), "#")
                            Case "Subsea TVD "
                                ws.Cells(RowStart, j).Value = Format(
                                    Survey1.GetProperty(ListofSelectedColumns(j - 1)) * intSubsea, "0.00")
                            ' With comments on they were already written to column 0, so this
                            ' column stays blank.
                            Case "Comment "
                                If Exoptions.chkCOmments Then
                                Else
                                    ws.Cells(RowStart, j).Value = Survey1.GetProperty(ListofSelectedColumns(j - 1))
                                End If
                            Case Else
                                ' DBNull properties become empty cells; any other value is stored
                                ' as returned.
                                If IsDBNull(Survey1.GetProperty(ListofSelectedColumns(j - 1))) Then
                                    ws.Cells(RowStart, j).Value = ""
                                Else
                                    ws.Cells(RowStart, j).Value = Survey1.GetProperty(ListofSelectedColumns(j - 1))
                                End If
                        End Select
                        ' This runs once per column, so the values that remain are those written
                        ' after the last column, when both LR and UD of this survey have been
                        ' read; if LR or UD is not selected, cs or ch keeps the previous survey's
                        ' value, or 0 before any.
                        If SurveyList And Not Exoptions.Proposal Then
                            If Double.IsNaN(cs) = True Or Double.IsNaN(ch) = True Then
                                ws.Cells(RowStart, tot + 4).Style.NumberFormat = "0.00"
                                ws.Cells(RowStart, tot + 4).Value = 0
                                ws.Cells(RowStart, tot + 5).Style.NumberFormat = "0.00"
                                ws.Cells(RowStart, tot + 5).Value = 0
                            Else
                                ws.Cells(RowStart, tot + 4).Style.NumberFormat = "0.00"
                                ' Distance is the hypotenuse of UD and LR and the angle is
                                ' atan2(LR, UD) in degrees; e.g. UD 3 and LR 4 give 5.00 and
                                ' 53.13.
                                ws.Cells(RowStart, tot + 4).Value = Math.Sqrt(cs ^ 2 + ch ^ 2)
                                ws.Cells(RowStart, tot + 5).Style.NumberFormat = "0.00"
                                ws.Cells(RowStart, tot + 5).Value = Math.Atan2(ch, cs) * 180 / Math.PI
                            End If
                        End If
                    Next
                    ' Column AddColumns + 3 at row 1 is the VSP cell, so every VS formula reads
                    ' the section direction from that one cell.
                    Dim TFColumn = ExcelColumnCollection.ColumnIndexToName(AddColumns + 3)
                    ' The live VS formula is written only when VS, NS, EW and AZM are all
                    ' selected; otherwise the VS cell keeps the value from the column loop.
                    If dict.ContainsKey("VS ") And dict.ContainsKey("NS ") And dict.ContainsKey("EW ") And _
                       dict.ContainsKey("AZM ") _
                        Then
                        Dim NScol = dict1("NS ") & CStr(RowStart + 1)
                        Dim Ewcol = dict1("EW ") & CStr(RowStart + 1)
                        ' Excel's ATAN2 returns #DIV/0! when both arguments are 0, so a zero NS or
                        ' EW is replaced by 1E-8 before the angle is taken.
                        Dim NSNotZero = "IF(" & NScol & " = 0,.00000001," & NScol & ")"
                        Dim EWNotZero = "IF(" & Ewcol & " = 0,.00000001," & Ewcol & ")"
                        Dim formula = "=SQRT(" & dict1("NS ") & (RowStart + 1) & "^2 + " & dict1("EW ") & _
                                      (RowStart + 1) & "^2)"
                        ' Excel's ATAN2 takes the x value first, so ATAN2(NS, EW) is the closure
                        ' azimuth measured from north; multiplying the VSP degrees by π/180
                        ' converts them to radians.
                        Dim Angle = " * cos((ATan2(" & NSNotZero &
                                    "," & EWNotZero & ") -" & TFColumn & "1 * " & (Math.PI / 180) & "))"
                        ' Replaces the VS value written in the column loop. Worked: NS 3, EW 4 and
                        ' VSP 0 give 5 × cos(0.9273) = 3, and VSP 90 gives 5 × cos(0.9273 −
                        ' 1.5708) = 4.
                        ws.Cells(RowStart, dict("VS ")).Formula = formula & Angle
                    End If
                    RowStart += 1
                ElseIf Exoptions.radCriticalPoints = True Then
                    If Not IsDBNull(Curve.XSurvey(RowsIter).Comment) _
                        AndAlso Trim(Curve.XSurvey(RowsIter).Comment) <> "" Then
                        For j = 1 To AddColumns + 1
                            Survey1 = Curve.XSurvey(RowsIter)
                            Select Case HD1(ListofSelectedColumns(j - 1)).Itemstr
                                Case "Latitude DMS "
                                    Dim dmsLat = Geo.DecimaltoDMS(Survey1.GetProperty(ListofSelectedColumns(j - 1)),
                                                                  True)
                                    ws.Cells(RowStart, j).Value = dmsLat
                                Case "Longitude DMS "
                                    Dim dmsLong = Geo.DecimaltoDMS(Survey1.GetProperty(ListofSelectedColumns(j - 1)),
                                                                   False)
                                    ws.Cells(RowStart, j).Value = dmsLong
                                ' Unlike the survey branch, Easting and Northing come from the
                                ' survey's own properties, and the DMS cases use the selected
                                ' column's index.
                                Case "Easting "
                                    Dim formatted1 As String = Format(Survey1.Easting / Geo.InternalConversion,
                                                                      "0.00")
                                    ws.Cells(RowStart, j).Value = formatted1
                                Case "Northing "
                                    Dim formatted1 As String = Format(Survey1.Northing / Geo.InternalConversion,
                                                                      "0.00")
                                    ws.Cells(RowStart, j).Value = formatted1
                                Case "AZM (TN) " 'depricated
                                Case "EW (TN) "
                                Case "NS (TN) "

                                Case "Distance " 'depricated
                                Case "Separation Factor "
                                ' Tool Type writes nothing in this branch.
                                Case "Tool Type "
                                Case "Latitude Dec. ", "Longitude Dec. "
                                    ws.Cells(RowStart, j).Value = Format(
                                        Survey1.GetProperty(ListofSelectedColumns(j - 1)), "#.0000000")
                                Case "# "
                                    ' Numbers here are the survey's position in the curve, not the
                                    ' row count, so skipped surveys leave gaps.
                                    ws.Cells(RowStart, j).Value = Format(RowsIter + 1, "#")
                                Case "BHA No "
                                    ws.Cells(RowStart, j).Value =
                                        Format(Survey1.GetProperty(ListofSelectedColumns(j - 1)), "#")
                                Case "Subsea TVD "
                                    ws.Cells(RowStart, j).Value = Format(
                                        Survey1.GetProperty(ListofSelectedColumns(j - 1)) * intSubsea, "0.00")
                                Case "Comment "
                                    If Exoptions.chkCOmments Then
                                    Else
                                        ws.Cells(RowStart, j).Value = Survey1.GetProperty(ListofSelectedColumns(j - 1))
                                    End If
                                Case Else
                                    ws.Cells(RowStart, j).Value = Survey1.GetProperty(ListofSelectedColumns(j - 1))

                            End Select
                        Next
                        increment += 1
                        RowStart += 1
                    End If
                End If

                If RowsIter = Curve.XSurvey.Count - 1 Then
                    If Exoptions.CheckBox1 = True Or Exoptions.CheckBox2 = True Or Exoptions.CheckBox3 = True Or _
                        Exoptions.CheckBox4 = True _
                        Or Exoptions.ChkLithology = True Then

                    End If
                End If
                RowsIter += 1
            Loop
        ElseIf Exoptions.radLeastDistance = True Then
            ' Jb is the last index of CompRows; the loop stops once RowsIter + StartSurv passes
            ' it.
            Dim Jb = CompRows.GetUpperBound(0)
            ' One style per highlight code from LeastDistanceText: this one for code 1, then the
            ' green, gray, pink and magenta fills for codes 2 to 5.
            Dim Read1Style As New CellStyle
            Read1Style.Font.Color = Color.Red
            Read1Style.Font.Weight = ExcelFont.BoldWeight
            Read1Style.Borders.SetBorders(MultipleBorders.Outside, Color.Red, LineStyle.Medium)

            Dim Ref1Style As New CellStyle
            With Ref1Style
                .VerticalAlignment = VerticalAlignmentStyle.Center
                .HorizontalAlignment = HorizontalAlignmentStyle.Left
                .Font.Color = Color.Black
                .Font.Weight = ExcelFont.BoldWeight
                .Borders.SetBorders(MultipleBorders.Outside, Color.Black, LineStyle.Medium)
                .FillPattern.SetSolid(Color.White)
            End With

            Dim GreenFill As New CellStyle
            GreenFill.FillPattern.SetSolid(Color.LightGreen)
            Dim GrayFill As New CellStyle
            GrayFill.FillPattern.SetSolid(Color.LightGray)
            Dim LightRedFill As New CellStyle
            LightRedFill.FillPattern.SetSolid(Color.LightPink)
            Dim MagentaFill As New CellStyle
            MagentaFill.FillPattern.SetSolid(Color.Magenta)
            Dim RowsIter As Integer = 0
            Dim RowStart As Integer = 0
            ' Starts at R2 − StartSurv, as in the survey branch.
            RowStart = R2 + RowsIter - StartSurv
            Dim Ruticz As String
            ' FirstTime turns true after the first header is written; HeaderCurveID holds the
            ' offset CurveID named by the latest header.
            Dim FirstTime As Boolean = False
            Dim HeaderCurveID As Object = Nothing
            Dim drCount As Integer
            Dim InfoS1 As New InfoStation
            Dim InfoS2 As New InfoStation
            ' Each CompRows entry pairs a reference station (fields ending in 1) with an offset
            ' station (fields ending in 2).
            Do While Not RowsIter + StartSurv > Jb
                Dim dr = CompRows(RowsIter)
                With dr
                    InfoS1.Inc = !Inc1
                    InfoS1.Azm = !Azm1
                    InfoS1.EW = !Ew1
                    InfoS1.NS = !NS1
                    InfoS1.TVD = !TVD1
                    InfoS2.Inc = !Inc2
                    InfoS2.Azm = !Azm2
                    InfoS2.EW = !EW2
                    InfoS2.NS = !NS2
                    InfoS2.TVD = !TVD2
                    ' GetProximityInfo supplies the Distance used for filtering and the Toolface
                    ' and AH values two columns print.
                    Dim CurrenProx As ProximityStuff = GetProximityInfo(InfoS1, InfoS2)
                    ' Val reads the leading number of the text box, so blank or non-numeric text
                    ' gives 0 and drops every row with a positive distance.
                    If CurrenProx.Distance > Val(txtMaxDist.Text) Then
                        RowsIter += 1
                        Continue Do
                    End If
                    ' Forward-only keeps a row only when AH is below 0.001 or the centre distance
                    ' is under twice Sigma1; e.g. AH 0.5, Dist 10 and Sigma1 4 is dropped, while
                    ' Sigma1 6 keeps it.
                    If Exoptions.chkShowForwardOnly =
                        True _
                        AndAlso (Not CurrenProx.AH < 0.001 AndAlso
                                 Not (CompRows(RowsIter)("Dist") < CompRows(RowsIter)("Sigma1") * 2)) Then
                        RowsIter += 1
                        Continue Do
                    End If


                    ' The first row that passes the filters, or one whose offset well differs from
                    ' the last header, writes the header block. It spans
                    ' two merged rows: reference well over C1 to Z and offset well over Z + 1 to
                    ' C2 + 1.
                    If FirstTime = False OrElse CompRows(RowsIter)("CurveID") <> HeaderCurveID Then
                        ' A later header leaves a blank row below the previous well's rows.
                        If FirstTime Then RowStart += 1
                        FirstTime = True
                        HeaderCurveID = CompRows(RowsIter)("CurveID")
                        ' Both blocks span RowStart and RowStart + 1; after RowStart += 2 the data
                        ' row goes directly beneath them.
                        ws.Cells.GetSubrangeAbsolute(RowStart, C1, RowStart + 1, Z).Merged = True
                        ws.Cells.GetSubrangeAbsolute(RowStart, C1, RowStart + 1, Z).Style = Ref1Style
                        ws.Cells.GetSubrangeAbsolute(RowStart, C1, RowStart + 1, Z).Value = _
                            "   Reference Well: " & GetWellNames(RefCurveID)
                        ws.Cells.GetSubrangeAbsolute(RowStart, Z + 1, RowStart + 1, C2 + 1).Merged = True
                        ws.Cells.GetSubrangeAbsolute(RowStart, Z + 1, RowStart + 1, C2 + 1).Style = Ref1Style
                        ws.Cells.GetSubrangeAbsolute(RowStart, Z + 1, RowStart + 1, C2 + 1).Value = _
                            "   Offset Well: " & GetWellNames(CompRows(RowsIter).Item("CurveID"))
                        RowStart += 2
                    End If
                    ' Only data rows count toward the returned total; header rows do not.
                    increment += 1
                    drCount = 0
                    ' drCount is cleared before each call because LeastDistanceText sets it only
                    ' when a highlight applies.
                    For m = 1 To AddColumns + 1
                        Ruticz = ""
                        drCount = 0
                        Ruticz = LeastDistanceText(dr, HD1(ListofSelectedColumns(m - 1)).Itemstr, CurrenProx, drCount)
                        ws.Cells(RowStart, m).Value = Ruticz
                        ' Code 0 keeps the cell's existing style.
                        Select Case drCount
                            Case 0
                            Case 1 'red
                                ws.Cells(RowStart, m).Style = Read1Style
                            Case 2 'green
                                ws.Cells(RowStart, m).Style = GreenFill
                            Case 3 'gray
                                ws.Cells(RowStart, m).Style = GrayFill
                            Case 4 'pink
                                ws.Cells(RowStart, m).Style = LightRedFill
                            Case 5 ' Magenta
                                ws.Cells(RowStart, m).Style = MagentaFill
                        End Select
                    Next
                    ' When the next entry belongs to another offset well its header is written now
                    ' and HeaderCurveID updated, so the header check at the loop's top skips it;
                    ' e.g. data on row 10 leaves row 11 blank, the header fills rows 12 and 13,
                    ' and the next data row lands on 14.
                    If RowsIter < Jb Then
                        If Not RowsIter < 0 AndAlso
                           CompRows(RowsIter)("CurveID") <> CompRows(RowsIter + 1)("CurveID") Then
                            RowStart += 2
                            ws.Cells.GetSubrangeAbsolute(RowStart, C1, RowStart + 1, Z).Merged = True
                            ws.Cells.GetSubrangeAbsolute(RowStart, C1, RowStart + 1, Z).Style = Ref1Style
                            ws.Cells.GetSubrangeAbsolute(RowStart, C1, RowStart + 1, Z).Value = _
                                "   Reference Well: " & GetWellNames(RefCurveID)
                            ws.Cells.GetSubrangeAbsolute(RowStart, Z + 1, RowStart + 1, C2 + 1).Merged = True
                            ws.Cells.GetSubrangeAbsolute(RowStart, Z + 1, RowStart + 1, C2 + 1).Style = Ref1Style
                            ws.Cells.GetSubrangeAbsolute(RowStart, Z + 1, RowStart + 1, C2 + 1).Value = _
                                "   Offset Well: " & GetWellNames(CompRows(RowsIter + 1).Item("CurveID"))
                            HeaderCurveID = CompRows(RowsIter + 1)("CurveID")
                            RowStart += 1
                        End If
                    End If

                    RowStart += 1
                End With
                RowsIter += 1
            Loop
        End If
        Return increment
    End Function

    ''' <summary>The text of an anticollision row's column as the report shows it; Mark gives its highlight (1 red, 2 to 5 the criticality fills).</summary>
    Private Function LeastDistanceText(ByVal ListRow As DataRow, ByVal Column As String, ByVal CurrenProx As ProximityStuff, ByRef drCount As Integer) As String
        ' Columns not matched below return an empty string.
        Dim Ruticz As String = ""
        Select Case Column
            ' The From and To coordinate columns and the sigma columns print 0.00 for a DBNull
            ' field; From MD, the distance columns and SF read their fields without that check.
            Case "From MD "
                Ruticz = (Format(ListRow("MD"), "0.00"))
            Case "From NS "
                Ruticz = (Format(IIf(IsDBNull(ListRow("NS1")), 0, ListRow("NS1")), "0.00"))
            Case "From EW "
                Ruticz = (Format(IIf(IsDBNull(ListRow("EW1")), 0, ListRow("EW1")), "0.00"))
            Case "From TVD "
                Ruticz = (Format(IIf(IsDBNull(ListRow("TVD1")), 0, ListRow("TVD1")), "0.00"))
            ' Criticality 2 to 5 sets the matching fill code; 1 or less, or above 5, leaves
            ' drCount as the caller set it.
            Case "Criticality/ Warning "
                Dim CritColor As SolidBrush = Nothing
                If ListRow("Criticality") > 1 Then
                    Select Case ListRow("Criticality")
                        Case 2
                            drCount = 2
                        Case 3
                            drCount = 3
                        Case 4
                            drCount = 4
                        Case 5
                            drCount = 5
                    End Select
                End If

                ' The Warning text is returned whatever the criticality.
                Ruticz = ListRow("Warning")
            Case "Between Centers "
                ' Both branches print the same centre distance; minCC, like minES and minSF below,
                ' only adds highlight code 1 to mark the flagged row.
                If ListRow("minCC") = False Then
                    Ruticz = (Format(ListRow("Dist"), "0.00"))
                Else
                    Ruticz = (Format(ListRow("Dist"), "0.00"))
                    drCount = 1
                End If
            ' Ellipse separation is the centre distance minus both sigmas; e.g. Dist 20, Sigma1 3
            ' and Sigma2 5 give 12.00.
            Case "Between Ellipses "
                If ListRow("minES") = True Then
                    Ruticz =
                        Format(ListRow("Dist") - (ListRow("Sigma1") + ListRow("Sigma2")), "0.00")
                    drCount = 1
                Else
                    Ruticz = Format(ListRow("Dist") - (ListRow("Sigma1") + ListRow("Sigma2")), "0.00")
                End If
            Case "SF "
                Dim SigmaRef As Double = ListRow("Sigma1")
                Dim SigmaCom As Double = ListRow("Sigma2")
                Dim MinSigmaSF As Double = ListRow("minSF")
                ' When both sigmas round to 0.00, dashes replace the separation factor; e.g.
                ' sigmas 0.004 and 0.003.
                If Math.Round(ListRow("Sigma1"), 2) = 0 And Math.Round(ListRow("Sigma2"), 2) = 0 _
                    Then
                    Ruticz = "------"
                ElseIf ListRow("minSF") Then
                    Ruticz = (Format(ListRow("SepFactor"), "0.00"))
                    drCount = 1
                Else
                    Ruticz = (Format(ListRow("SepFactor"), "0.00"))
                End If
            ' The sum of both sigmas, the same amount Between Ellipses subtracts.
            Case "Minimum Separation "
                Ruticz = Format(ListRow("Sigma1") + ListRow("Sigma2"), "0.00")
            Case "Reference "
                Ruticz = (Format((IIf(IsDBNull(ListRow("Sigma1")), 0, ListRow("Sigma1"))), "0.00"))
            Case "Offset "
                Ruticz = (Format((IIf(IsDBNull(ListRow("Sigma2")), 0, ListRow("Sigma2"))), "0.00"))
            Case "To MD "
                Ruticz = (Format((IIf(IsDBNull(ListRow("ToMD")), 0, ListRow("ToMD"))), "0.00"))
            Case "To NS "
                Ruticz = (Format((IIf(IsDBNull(ListRow("NS2")), 0, ListRow("NS2"))), "0.00"))
            Case "To EW "
                Ruticz = (Format((IIf(IsDBNull(ListRow("EW2")), 0, ListRow("EW2"))), "0.00"))
            Case "To TVD "
                Dim TempTVD As Double = 0.0
                If IsDBNull(ListRow("TVD2")) Then
                    TempTVD = 0.0
                Else
                    ' The offset TVD is shifted by the Subsea of the offset curve, found in
                    ' CurXSurveys by its CurveID as text; a DBNull TVD2 prints 0.00 without the
                    ' shift.
                    TempTVD = ListRow("TVD2") + CurXSurveys(CStr(ListRow("CurveID"))).Subsea
                End If
                Ruticz = (Format(TempTVD, "0.00"))
            ' These two read the proximity result passed in by the caller rather than the row.
            Case "Highside Toolface "
                Ruticz = (Format(CurrenProx.Toolface, "0.00"))
            Case "-/+ N-Plane "
                Ruticz = (Format(CurrenProx.AH, "0.00"))
        End Select
        Return Ruticz
    End Function

    ''' <summary>The anticollision rows the report shows (those within the maximum distance, and ahead only when so asked), as CSV lines of the columns Cols.</summary>
    Private Function LeastDistanceRows(ByVal Cols() As Integer) As List(Of String)
        Dim rows As New List(Of String)
        ' Walks every CompRows entry from the first, whereas the worksheet loop's bound depends on
        ' StartSurv.
        For Each dr As DataRow In CompRows
            ' Builds the two stations from the same fields as the worksheet branch, so
            ' GetProximityInfo gets matching input.
            Dim s1 As New InfoStation With {.Inc = dr("Inc1"), .Azm = dr("Azm1"), .EW = dr("EW1"), .NS = dr("NS1"), .TVD = dr("TVD1")}
            Dim s2 As New InfoStation With {.Inc = dr("Inc2"), .Azm = dr("Azm2"), .EW = dr("EW2"), .NS = dr("NS2"), .TVD = dr("TVD2")}
            Dim prox As ProximityStuff = GetProximityInfo(s1, s2)
            If prox.Distance > Val(txtMaxDist.Text) Then Continue For
            ' A row stays when AH is below 0.001 or Dist is under twice Sigma1, the same test as
            ' the worksheet branch written with OrElse; the checkbox is read directly rather than
            ' through ExcelOptions.
            If chkShowForwardOnly.Checked AndAlso Not (prox.AH < 0.001 OrElse dr("Dist") < dr("Sigma1") * 2) Then Continue For
            ' Passing 0 for the ByRef highlight code discards it, so lines carry text only, joined
            ' in the order of Cols.
            rows.Add(String.Join(",", Cols.Select(Function(c) LeastDistanceText(dr, HD1(c).Itemstr, prox, 0))))
        Next
        Return rows
    End Function
End Class
