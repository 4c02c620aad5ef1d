' Lays out survey report content on printed pages: DrawGridTable walks the rows of curGridTable
' from curIndexInGrid + 1, splitting the print width among the HD11 columns in proportion to their
' grid widths. When a page fills, it writes the footer, raises PageNo, sets e.HasMorePages and
' returns False, leaving curIndexInGrid and strDrawingObject set so the next PrintPage call
' resumes at the following row. Every piece of text goes through DRAWTHETEXT, which draws on GR
' and returns the point just right of and one line below the text; callers use that point as their
' cursor. WritePageNumber builds the footer from the page counters and the report mode chosen by
' the radio buttons. The file also holds the preview zoom menu handler and the loader for the
' project's survey names.
Imports Surveys
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns True once the last row is drawn and False whenever it stops for a page break; the
    ''' caller's cursorPt, initY and LineY are updated in place so the caller knows where the table
    ''' ended.
    ''' </summary>
    Public Function DrawGridTable(ByRef cursorPt As PointF, ByRef initY As Single, ByRef LineY As Single, ByRef e As PrintPageEventArgs, ByVal inputObject As String) As Boolean
        Dim yrow As Integer '------------Y POSITION RETURNED BY THE HEADER OF THE TABLE
        Dim myBrush As SolidBrush = New SolidBrush(Color.Black)  '-----DRAWING THE TEXT WITH BLACK BRUSH---
        Dim Rndex As Integer
        Dim UpBound As Integer ' -------UPPER BOUND OF COLUMN NUMBER---------
        ' Dim pindex(UpBound) gives UpBound + 1 slots, one per HD11 column, so every per-column
        ' array below lines up with HD11 by index.
        UpBound = HD11.GetUpperBound(0)
        Dim pindex(UpBound) As Integer              '-------- POINTER INDEX IN THE DATAGRID TABLE----

        Dim myPrintWidth(UpBound) As Single         '---PRINT WIDTH VECTOR OF THE COLUMN, TOTAL IS EQUAL TO PRINT PAGE WIDTH-------
        Dim TWidthI As Integer = 0
        Dim tOffset As Integer                        '----- STARTING MARGIN POINT----
        Dim tOffset1 As Integer
        Dim tOffset2 As Integer
        Dim tMiddle As Integer
        Dim N As Integer

        For N = 0 To UpBound
            ' pindex maps each printed column to its column position in the rows of curGridTable,
            ' so printed order follows HD11 rather than the table's own column order.
            pindex(N) = HD11(N).ItemIndex   '--- DEFINE THE COLUMN INDEX OF TABLE
        Next

        '##########DEFINE THE PRINTING COLUMN WIDTH VECTOR VARIABLE##############################
        For N = 0 To UpBound                     '-----TOTAL WIDTH OF PRINT PAGE
            TWidthI = TWidthI + HD11(N).Width     '----- PAGE WIDTH IN PIXELS: Width of each column
        Next
        For N = 0 To UpBound                    '------PRINT WIDTH OF EACH COLUMN AFTER NORMALIZATION TO THE PRINT AREA WIDTH
            ' Scales grid widths to the print area. For example, widths 100 and 300 (total 400)
            ' with intPrintAreaWidth 805 give 0.25 × 800 = 200 and 0.75 × 800 = 600.
            myPrintWidth(N) = CInt((HD11(N).Width / TWidthI) * (intPrintAreaWidth - 5))
        Next
        '#################################################################################################
        '-----NOW PRINT THE TABLE --------
        For Rndex = curIndexInGrid + 1 To curGridTable.Rows.Count - 1 '-----LOOP FOR EACH ROW IN THE GRIDTABLE
            '###################GENERATE THE FIRST COLUMN ON THE MOST LEFT###########################
            tOffset = 0
            ' Only the first row drawn in this call gets the page-top treatment: a room check, the
            ' column header and, for target tables, the group name band.
            If Rndex = curIndexInGrid + 1 Then
                ' Header plus one row needs about 60 units. If they don't fit, the page is ended
                ' before anything is drawn and curIndexInGrid is left unchanged, so the next call
                ' starts at the same row. The limit stops 16 units above the print bottom, leaving
                ' room for the footer that WritePageNumber draws below the print area.
                If LineY + 60 > intPrintAreaHeight + marginTop - 16 Then
                    WritePageNumber(myBrush)
                    LineY = 110   '--------move the Y coordinate to the last row +deltaY you want for the next row------
                    cursorPt.Y = 110
                    PageNo += 1
                    ' The page selector maximum and the " of N" label grow as pages are generated,
                    ' because the final count is not known until printing ends.
                    NumericUpDown1.Maximum = PageNo + 1
                    Label5.Text = " of " & (PageNo + 1).ToString
                    StartSurv = Curve.XSurvey.Count
                    strDrawingObject = inputObject
                    e.HasMorePages = True   '-------re-generate it again------------
                    ' The brush is disposed on every exit path, because each call creates its own.
                    myBrush.Dispose()
                    Return False
                End If
                ' The last argument is False only when the table starts at row 0, so continuation
                ' pages can mark their header differently.
                DrawTheHeaderForGrid(LineY, myBrush, yrow, inputObject, IIf(Rndex = 0, False, True))
                cursorPt.Y = yrow + 4
                LineY = cursorPt.Y
                ' Target tables carry a boxed "Name:" band at the top of each page, so a target
                ' group that continues onto a new page keeps its label. The name is looked up from
                ' the row's TARG ID.
                If inputObject = "HARDLINE" Or inputObject = "LEASELINE" Then
                    cursorPt = DRAWTHETEXT("Name: " & frm3D.DataSet_Target.TARGETS.FindByTARG_ID(curGridTable.Rows(Rndex).Item("TARG ID")).NAME, "BOLD", "ARIAL", 8, myBrush, "LEFT", marginLeft + 8, LineY + 2)
                    ' The returned Y is one line below the text, and pulling it up 2 units makes
                    ' the 15-unit rectangle drawn from LineY - 15 enclose the text written at the
                    ' old LineY + 2.
                    cursorPt.Y += -2
                    LineY = cursorPt.Y
                    e.Graphics.DrawRectangle(Pens.Black, New Rectangle(marginLeft + 2, CInt(LineY - 15), intPrintAreaWidth - 4, 15))
                End If
            Else
                ' Within a page, a row with ORDER = 0 starts a new target, so a 14-unit gap and a
                ' new name band are added before it.
                If (inputObject = "HARDLINE" OrElse inputObject = "LEASELINE") AndAlso curGridTable.Rows(Rndex).Item("ORDER") = 0 Then
                    LineY = LineY + 14
                    cursorPt = DRAWTHETEXT("Name: " & frm3D.DataSet_Target.TARGETS.FindByTARG_ID(curGridTable.Rows(Rndex).Item("TARG ID")).NAME, "BOLD", "ARIAL", 8, myBrush, "LEFT", marginLeft + 8, LineY + 2)
                    cursorPt.Y += -2
                    LineY = cursorPt.Y
                    e.Graphics.DrawRectangle(Pens.Black, New Rectangle(marginLeft + 2, CInt(LineY - 15), intPrintAreaWidth - 4, 15))
                End If
            End If
            For II As Integer = 0 To UpBound    '------PRINT EACH COLUMN INSIDE GRIDTABLE THROUGH INDEXING BY COLUMN NUMBER------
                ' For each column, tMiddle is its right edge, used as the anchor for right-aligned
                ' numbers, and tOffset1 is its left edge plus a 5-unit pad for left-aligned text.
                ' With marginLeft 50, tOffset 200 and width 600 these are 850 and 255.
                tOffset2 = CInt(marginLeft + tOffset + (myPrintWidth(II) / 2))      '-----MIDDLE OF THE COLUMN
                tMiddle = CInt(marginLeft + tOffset + myPrintWidth(II))             '----BORDER OF THE COLUMN MIDDLE
                tOffset1 = CInt(marginLeft + tOffset + 5)              '----OFFSET OF X DIRECTION EVERY LOOP TO GO THROUGH TO THE END OF EACH ROW
                Dim val = curGridTable.Rows(Rndex).Item(pindex(II))
                ' A null cell still goes through DRAWTHETEXT with an empty string, so cursorPt
                ' moves down one line just as it does for a filled cell.
                If IsDBNull(val) Then
                    cursorPt = DRAWTHETEXT("", "NORMAL", "ARIAL", 8, myBrush, "LEFT", tOffset1, LineY)
                ElseIf IsNumeric(val) Then
                    ' Column keys end in "|", and each key picks a number format. Numbers are
                    ' right-aligned except Size.
                    Select Case HD11(II).Itemstr
                        Case "Size|"
                            cursorPt = DRAWTHETEXT(val, "NORMAL", "ARIAL", 8, myBrush, "LEFT", tOffset1, LineY)
                        Case "TVD Top|", "TVD Bottom|"
                            ' TVD top and bottom are shifted by the project's RefTVDToMSL and
                            ' rounded to whole units: 1234.6 + 20 prints as "1255".
                            cursorPt = DRAWTHETEXT(Format$(CType(val, Double) + CurProject.RefTVDToMSL, "0"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                        Case "#|", "Quad|", "Deg|", "Min|"
                            cursorPt = DRAWTHETEXT(Format$(CType(val, Double), "0"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                        Case "Sec|"
                            cursorPt = DRAWTHETEXT(Format$(CType(val, Double), "0.0000"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                        Case "Direction|"
                            cursorPt = DRAWTHETEXT(Format$(CType(val, Double), "0.00000000"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                        Case "Latitude|", "Longitude|"
                            cursorPt = DRAWTHETEXT(Format$(CType(val, Double), "0.00000000"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                        Case "Subsea|", "Subsea Top|", "Subsea Bottom|"
                            ' Subsea and TVD values are multiplied by intSubsea before being
                            ' formatted to one decimal.
                            cursorPt = DRAWTHETEXT(Format$(CType(val, Double) * intSubsea, "0.0"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                        Case "TVD|"
                            cursorPt = DRAWTHETEXT(Format$(CType(val, Double) * intSubsea, "0.0"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                        Case "Side A|", "Side B|"
                            ' Side A and Side B are printed only for the listed box and ellipse
                            ' shapes; any other shape gets "-".
                            Dim ShapeType = curGridTable.Rows(Rndex).Item("Shape")
                            If ShapeType = "CUBE" OrElse ShapeType = "SQUARE" OrElse ShapeType = "RECTANGLE" OrElse ShapeType = "ELLIPSE" OrElse ShapeType = "ELLIPSOID" Then
                                cursorPt = DRAWTHETEXT(Format$(CType(val, Double), "0.0"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                            Else
                                cursorPt = DRAWTHETEXT("-", "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                            End If
                        Case "Diameter|"
                            ' A circle's diameter is read from its Side_A column, a cylinder uses
                            ' the cell itself, and other shapes print "-".
                            Select Case curGridTable.Rows(Rndex).Item("Shape")
                                Case "CIRCLE"
                                    cursorPt = DRAWTHETEXT(Format$(CType(curGridTable.Rows(Rndex).Item("Side_A"), Double), "0.0"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                                Case "CYLINDER"
                                    cursorPt = DRAWTHETEXT(Format$(CType(val, Double), "0.0"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                                Case Else
                                    cursorPt = DRAWTHETEXT("-", "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                            End Select
                        Case Else
                            cursorPt = DRAWTHETEXT(Format$(CType(val, Double), "0.0"), "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                    End Select
                Else
                    ' Text latitudes and longitudes lose their " N", " S", " E" or " W" suffix and
                    ' are right-aligned like the numeric ones.
                    Select Case HD11(II).Itemstr
                        Case "Latitude|", "Longitude|"
                            Dim str As String = val.ToString
                            str = str.Replace(" W", "")
                            str = str.Replace(" E", "")
                            str = str.Replace(" N", "")
                            str = str.Replace(" S", "")
                            cursorPt = DRAWTHETEXT(str, "NORMAL", "ARIAL", 8, myBrush, "RIGHT", tMiddle, LineY)
                        Case Else
                            cursorPt = DRAWTHETEXT(CType(val, String), "NORMAL", "ARIAL", 8, myBrush, "LEFT", tOffset1, LineY)
                    End Select
                End If
                ' Accumulating the scaled widths makes each column begin at the previous column's
                ' right edge.
                tOffset += myPrintWidth(II)
            Next
            ' initY holds the Y below the last column drawn in this row.
            initY = cursorPt.Y
            ' GetnextY's result is used only to test whether another row fits. If the row stays on
            ' this page, LineY is reset to initY below.
            LineY = GetnextY(cursorPt, Rndex)
            ' A break happens only when rows remain. Storing Rndex in curIndexInGrid makes the
            ' next call resume at Rndex + 1.
            If LineY > intPrintAreaHeight + marginTop - 16 And Rndex < curGridTable.Rows.Count - 1 Then
                WritePageNumber(myBrush)
                LineY = 110   '--------move the Y coordinate to the last row +deltaY you want for the next row------
                cursorPt.Y = 110
                PageNo += 1
                NumericUpDown1.Maximum = PageNo + 1
                Label5.Text = " of " & (PageNo + 1).ToString
                curIndexInGrid = Rndex
                StartSurv = Curve.XSurvey.Count
                strDrawingObject = inputObject
                e.HasMorePages = True   '-------re-generate it again------------
                myBrush.Dispose()
                Return False
            End If
            cursorPt.Y = initY
            LineY = initY

            ' The flag is reset after each row, so it ends as False when the loop runs to the last
            ' row.
            e.HasMorePages = False
            ' After the last row the resume state is cleared, so the next table starts from row 0
            ' with no pending object.
            If Rndex = curGridTable.Rows.Count - 1 Then
                strDrawingObject = ""
                curIndexInGrid = -1
            End If
        Next
        myBrush.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Writes "Page # n of total &lt;context&gt;" centred below the print area. The context names
    ''' the wells or wellpath for the selected report mode, with curves looked up in CurXSurveys
    ''' either by ID string or by index.
    ''' </summary>
    Public Sub WritePageNumber(ByRef Tbrush As Brush)
        Dim pt As PointF
        Dim DText = ""
        Dim strModuleInfo As String = ""
        If radDistanceReport.Checked AndAlso RefCurveID > 0 Then
            ' In distance mode with a reference curve selected (ID > 0), only the reference well
            ' is named; least-distance mode also needs an offset well ID above zero.
            strModuleInfo = " < Reference Well: " & CurXSurveys(CStr(RefCurveID)).Curvename & ">"
        ElseIf radLeastDist.Checked AndAlso RefCurveID > 0 AndAlso curComparedID > 0 Then
            strModuleInfo = " < Reference Well: " & CurXSurveys(CStr(RefCurveID)).Curvename & " , Offset Well: " & CurXSurveys(CStr(curComparedID)).Curvename & " >"
        Else '--projection option
            If radProjectionOnly.Checked Then
                Dim strProj As String = "<Wellpath: " & curXProjections(curTurnOnProjection).Curvename
                Dim strEndTag As String = ">"
                Dim strFromCurve = ""
                Select Case curTurnOnProjection
                    ' Projection types 7, 11, 12 and 13 are measured from the work curve; all
                    ' other types start from the current curve.
                    Case 7, 11, 12, 13
                        strFromCurve = " From Curve: """ & CurXSurveys(indexWorkCurve).Curvename & """"
                    Case Else
                        strFromCurve = " From Curve: """ & CurXSurveys(indexCurrentCurve).Curvename & """"
                End Select
                Dim strToCurve As String = " To Curve: """
                ' Only those four types name a target curve: 7 the proposal curve, and 11 to 13
                ' the curves whose IDs are in ID_SSES slots 0 to 2. Other types omit the "To
                ' Curve" part.
                Select Case curTurnOnProjection
                    Case 7
                        strToCurve = strToCurve & CurXSurveys(indexProposalCurve).Curvename & """"
                    Case 11
                        strToCurve = strToCurve & CurXSurveys(CStr(ID_SSES(0))).Curvename & """"
                    Case 12
                        strToCurve = strToCurve & CurXSurveys(CStr(ID_SSES(1))).Curvename & """"
                    Case 13
                        strToCurve = strToCurve & CurXSurveys(CStr(ID_SSES(2))).Curvename & """"
                    Case Else
                        strToCurve = ""
                End Select

                strModuleInfo = strProj & strFromCurve & strToCurve & strEndTag
            Else
                strModuleInfo = " <Wellpath: " & Curve.Curvename & ">"
            End If
        End If
        ' While blnFirstPass is set, the total is unknown, so the " of total" part is left out and
        ' only the context follows the page number.
        If blnFirstPass Then
            DText = strModuleInfo
        Else
            ' With the snapshot option checked, the displayed total is one less than TotalPages.
            DText = " of " & IIf(Me.chkSnapShot.Checked, (TotalPages - 1).ToString, TotalPages.ToString) & strModuleInfo
            blnFirstPass = False
        End If
        ' With a cover page, PageNo is printed as is rather than PageNo + 1, so numbering skips
        ' the cover: PageNo 2 prints "Page # 2" instead of "Page # 3".
        Dim ptext As String = IIf(Me.chkCoverPage.Checked, PageNo, PageNo + 1) & DText
        pt = DRAWTHETEXT("Page # " & ptext.ToString, "BOLD", "ARIAL", 8, Tbrush, "CENTERED", marginLeft + (intPrintAreaWidth / 2), marginTop + intPrintAreaHeight + 3)
    End Sub

    ''' <summary>
    ''' Maps an upper-case style name to a FontStyle; any other string leaves the default return
    ''' value 0, which is FontStyle.Regular.
    ''' </summary>
    Public Function GETFontSTYLE(ByVal StY As String) As FontStyle
        Select Case StY
            Case "BOLD"
                GETFontSTYLE = FontStyle.Bold
            Case "NORMAL"
                GETFontSTYLE = FontStyle.Regular
            Case "ITALIC"
                GETFontSTYLE = FontStyle.Italic
            Case "UNDERLINE"
                GETFontSTYLE = FontStyle.Underline
        End Select
    End Function

    ''' <summary>
    ''' Measures the text with the requested font, positions it against CurrentX, draws it on GR and
    ''' returns the point at the text's right end, one line below. For RIGHT with CurrentX 850 and
    ''' width 40, the text starts at 810 and the returned X is 850.
    ''' </summary>
    Public Function DRAWTHETEXT(ByVal TSTRING As String, ByVal MyFontStyle As String, ByVal FONTNAME As String, ByVal FONTSIZE As Single, ByVal DRAWBRUSH As Brush, ByVal ALIGNMENT As String, ByVal CurrentX As Single, ByVal CurrentY As Single) As PointF
        Dim pt As PointF
        Dim layoutSize As SizeF
        Dim X As Single, Y As Single
        Dim strFormat As New StringFormat(StringFormatFlags.LineLimit)
        Dim myFont As New Font(FONTNAME, FONTSIZE, GETFontSTYLE(MyFontStyle))
        Dim textSize As SizeF
        ' Using the height of "|" gives a fixed line height, so the returned Y advances by the
        ' same amount even for an empty string.
        Dim lineSize As SizeF = GR.MeasureString("|", myFont)      '-----HEIGHT OF ONE TEXT LINE
        textSize = GR.MeasureString(TSTRING, myFont, layoutSize, strFormat, Len(TSTRING), 1)
        ' An alignment other than the three handled leaves X and Y at zero.
        Select Case ALIGNMENT.ToUpper
            Case "CENTERED"
                X = CurrentX - textSize.Width / 2
                Y = CurrentY
            Case "LEFT"
                X = CurrentX
                Y = CurrentY
            Case "RIGHT"
                X = CurrentX - textSize.Width
                Y = CurrentY
        End Select
        GR.DrawString(TSTRING, myFont, DRAWBRUSH, X, Y)
        pt.X = X + textSize.Width
        pt.Y = Y + lineSize.Height
        myFont.Dispose()
        strFormat.Dispose()
        Return pt
    End Function

    ''' <summary>
    ''' Same as the other overload, except the colour is given as a Color and a brush is created and
    ''' disposed here. LEFT places the text 10 units right of LastrightX, so items can run on after
    ''' earlier text; CurrentX is then ignored.
    ''' </summary>
    Public Function DRAWTHETEXT(ByVal TSTRING As String, ByVal MyFontStyle As String, ByVal FONTNAME As String, ByVal FONTSIZE As Single, ByVal ALIGNMENT As String, ByVal CurrentX As Single, ByVal LastrightX As Single, ByVal CurrentY As Single, ByVal C As Color) As PointF
        Dim pt As PointF
        Dim layoutSize As SizeF
        Dim X As Single, Y As Single
        Dim strFormat As New StringFormat(StringFormatFlags.LineLimit)
        Using myFont As New Font(FONTNAME, FONTSIZE, GETFontSTYLE(MyFontStyle))
            Dim textSize As SizeF
            Dim lineSize As SizeF = GR.MeasureString("|", myFont)      '-----HEIGHT OF ONE TEXT LINE
            textSize = GR.MeasureString(TSTRING, myFont, layoutSize, strFormat, Len(TSTRING), 1)
            Select Case ALIGNMENT.ToUpper
                Case "CENTERED"
                    X = CurrentX - textSize.Width / 2
                    Y = CurrentY
                Case "LEFT"
                    X = LastrightX + 10
                    Y = CurrentY
                Case "RIGHT"
                    X = CurrentX - textSize.Width
                    Y = CurrentY
            End Select
            Using textBrush As New SolidBrush(C)
                GR.DrawString(TSTRING, myFont, textBrush, X, Y)
            End Using
            pt.X = X + textSize.Width
            pt.Y = Y + lineSize.Height
        End Using
        Return pt
    End Function

    ''' <summary>
    ''' One handler serves every zoom item: it clears all checkmarks in contextMenu1, then checks
    ''' the clicked item and applies its zoom.
    ''' </summary>
    Private Sub menuItem1_Click(sender As Object, e As System.EventArgs) Handles menuAuto.Click, menu10.Click, menu25.Click, menu50.Click, menu75.Click, _
                                                                                  menu100.Click, menu150.Click, menu200.Click, menu250.Click, menu500.Click

        ' A sender that is not a MenuItem yields Nothing, so the items end up unchecked and the
        ' zoom is not changed.
        Dim item As MenuItem = CType(IIf(TypeOf sender Is MenuItem, sender, Nothing), MenuItem)

        ' Remove the checkmark from each menu item.
        Dim mi As MenuItem
        For Each mi In Me.contextMenu1.MenuItems
            mi.Checked = False
        Next mi

        If item Is menuAuto Then
            menuAuto.Checked = True
            ' Auto sets no fixed zoom; it calls SetPages with the number of pages rendered so far.
            SetPages(m_numberOfPagesRendered)
        End If
        If item Is menu10 Then
            PrintPreviewControl1.Zoom = 0.1
            menu10.Checked = True
        ElseIf item Is menu25 Then
            PrintPreviewControl1.Zoom = 0.25
            menu25.Checked = True
        ElseIf item Is menu50 Then
            PrintPreviewControl1.Zoom = 0.5
            menu50.Checked = True
        ElseIf item Is menu75 Then
            PrintPreviewControl1.Zoom = 0.75
            menu75.Checked = True
        ElseIf item Is menu100 Then
            PrintPreviewControl1.Zoom = 1.0
            menu100.Checked = True
        ElseIf item Is menu150 Then
            PrintPreviewControl1.Zoom = 1.5
            menu150.Checked = True
        ElseIf item Is menu200 Then
            PrintPreviewControl1.Zoom = 2.0
            menu200.Checked = True
        ElseIf item Is menu250 Then
            PrintPreviewControl1.Zoom = 2.5
            menu250.Checked = True
        ElseIf item Is menu500 Then
            PrintPreviewControl1.Zoom = 5.0
            menu500.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Fills survinfo for the current project and adds one "Well_ID,Wellpath_name" entry per row to
    ''' ProjectSurveys. The list is not cleared first, so each call appends to the existing entries.
    ''' </summary>
    Private Sub LoadSurveyNames()
        frm3D.SurvinfoTableAdapter.FillByProjectID(frm3D.DataSet_Target.survinfo, CurProject.Project_ID)

        For io As Integer = 0 To frm3D.DataSet_Target.survinfo.Rows.Count - 1

            Me.ProjectSurveys.Items.Add(frm3D.DataSet_Target.survinfo.Rows(io).Item("Well_ID") & "," & frm3D.DataSet_Target.survinfo.Rows(io).Item("Wellpath_name"))
        Next

    End Sub
End Class
