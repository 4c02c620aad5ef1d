Imports System.Drawing.Printing
Imports System.IO
Imports SVGGDI

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

    'print area variables
    'all the symbols, lines and boxes are drawn

    ''' <summary>
    ''' GR here is the ByRef parameter, which hides the shared GR field. The transforms below act on
    ''' the parameter, while DRAWTHETEXT and the table routines draw on the shared field, which they
    ''' reassign from e.Graphics only on paint events.
    ''' </summary>
    Public Sub PaintPB(sender As Object, ByRef GR As Graphics, strObject As String, Output As Outputto, rect As Rectangle, LeftBound As Integer, TopBound As Integer, FromPaintEvent As Boolean, e As PaintEventArgs, ImagePath As String)
        Try
            ' Because GR is ByRef, this also replaces the caller's variable.
            If FromPaintEvent Then GR = e.Graphics

            'Standard Panel Print Control is used when user wants to insert Table Logs, Comments, etc.
            'Northarrow, TransparentPanel, and Custom Image are handled differently

            Dim ctrl As PBPrintCtrl = CType(sender, PBPrintCtrl)

            Select Case strObject
                Case "NORTHARROW"
                    GR.TranslateTransform(LeftBound, TopBound)
                    Dim ObjectRect As Rectangle
                    'Northarrow uses its own set of object functions to print.
                    'First, user defined Width and Height property of the northarrow are kept at 30 pixels
                    'Second, only centerline is printed, so create rectangle of 30 width and 0 height
                    ' to draw on the graphic before invoking the function to print the Northarrow
                    ObjectRect = New Rectangle(0, 0, rect.Width, rect.Height)
                    Using whiteBrush As New SolidBrush(Color.White), blackPen As New Pen(Color.Black, 1)
                        GR.FillRectangle(whiteBrush, ObjectRect)
                        GR.DrawRectangle(blackPen, ObjectRect)
                    End Using

                    MakeNorthArrows(CurProject.NorthRef, 30, 0, 0, rect, Output, FromPaintEvent, e)

                    Exit Sub
                Case "CUSTOMPIC"
                    ' While radTCPanel is checked, the custom picture is not drawn.
                    If radTCPanel.Checked = True Then
                        Exit Sub
                    End If

                    GR.TranslateTransform(LeftBound, TopBound)

                    'print custom image onto PB area; use constrained proportion
                    '10 and 10 assignments are placeholder only
                    If Not ImagePath = "" Then
                        If File.Exists(ImagePath) Then
                            Using ObjectImg As Image = Image.FromFile(ImagePath)
                            'if the image to be drawn exceeds the argument constraints, constrain the image to the argument constraints
                            'using proportion
                            Dim ImgProportion As Double = ObjectImg.Width / ObjectImg.Height 'get image proportion
                            Dim PrintProportion As Double = rect.Width / rect.Height 'get constraint proportion
                            Dim ImgConstrainedWidth As Double = 10
                            Dim ImgConstrainedHeight As Double = 10

                            ' The image is fitted inside rect keeping its proportion. A 400x200
                            ' image (2.0) in a 100x100 panel (1.0) becomes 100x50, and a 200x400
                            ' image (0.5) becomes 50x100.
                            If ImgProportion >= PrintProportion Then
                                'constrain the image to have width that of the constraint
                                ImgConstrainedWidth = rect.Width
                                ImgConstrainedHeight = ImgConstrainedWidth / ImgProportion
                            Else
                                ImgConstrainedHeight = rect.Height
                                ImgConstrainedWidth = ImgProportion * ImgConstrainedHeight
                            End If

                            'create a rectangle for the custom image that is centered in the 0,0 coordinate
                            'intended to join with the above translate transform left,top to set the location of the custom image
                            'in the print area
                            Dim printCustRect As New Rectangle(0, 0, CInt(ImgConstrainedWidth), CInt(ImgConstrainedHeight))
                            ' The source rectangle is in pixels and covers the whole image, so all
                            ' of it is scaled into printCustRect. That rectangle is anchored at
                            ' the panel's top-left, with any spare space to the right or below.
                            GR.DrawImage(ObjectImg, printCustRect, New Rectangle(0, 0, ObjectImg.Width, ObjectImg.Height), GraphicsUnit.Pixel)
                            End Using
                        End If
                    End If

                    Exit Sub
                Case Else
                    Dim tbl As DataTable = ctrl.tblData 'get table log data from the argument 'sender'
                    ' A missing or empty table draws nothing, not even the panel border.
                    If tbl Is Nothing Then Exit Sub

                    If tbl.Rows.Count > 0 Then
                        'print the table log provided by the argument 'sender'
                        'limit printing to object strObject, also use argument PrintRat to determine the Scale
                        Dim image_scale As Double = CDbl(IIf(Output = Outputto.Screen, 1, PrintRat))

                        GR.TranslateTransform(LeftBound, TopBound)

                        'Cast sender to PBPrintCtrl. Sender will always be a PBPrintCtrl
                        'Because sender can be anything, VS is unable to determine the type it is referring to, hence we need to make this cast

                        Dim _ctrl As PBPrintCtrl = CType(sender, PBPrintCtrl)

                        ' Both start at 0, so the header sits at the translated top-left.
                        ' DrawTableForPB hands them back holding the bottom of the last row.
                        Dim y As Single = 0
                        Dim g As Single = 0

                        DrawTableForPB(_ctrl, y, g,
                                              strObject,
                                              CInt(sender.Width * image_scale),
                                              CInt(sender.Height * image_scale),
                                              tbl, FromPaintEvent, e, CSng(image_scale))
                    End If

            End Select
        Catch ex As Exception
            ' Errors are logged and not rethrown, so a failing panel stays partly drawn.
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' This runs on every exit, including each Exit Sub in the Select, so one panel's
            ' TranslateTransform never carries into the next drawing on the same surface.
            GR.ResetTransform()
        End Try
    End Sub

    Public Function DRAWTHETEXT(ByVal TSTRING As String, ByVal MyFontStyle As String, ByVal FONTNAME As String,
                                ByVal FONTSIZE As Single, ByVal DRAWBRUSH As Brush, ByVal ALIGNMENT As String,
                                ByVal CurrentX As Single, ByVal CurrentY As Single) As PointF
        'This function draws a string on the graphics surface GR, and returns point after the text is drawn
        'in FORMCOORDS, so you know exactly where on the Form the resulting text lies.
        'This is very useful because this is a real pain to figure out otherwise.

        Dim drawFormat As New StringFormat(StringFormatFlags.LineLimit)
        Dim drawFont As System.Drawing.Font = New System.Drawing.Font(FONTNAME, FONTSIZE, GETFontSTYLE(MyFontStyle))
        Dim TEMPX As Single, TEMPY As Single

        Dim strSize As System.Drawing.SizeF

        Try
            Dim headerSize As System.Drawing.SizeF = GR.MeasureString("|", drawFont)

            'measure string size; strSize will contain the width and height of the resulting string to be drawn
            strSize = GR.MeasureString(TSTRING, drawFont, New SizeF, drawFormat, Len(TSTRING), 1)

            ' There is no Case Else, so an unrecognised alignment leaves TEMPX and TEMPY at 0 and
            ' the text lands at the origin. If anything in the Try throws, the function returns
            ' (0, 0).
            Select Case ALIGNMENT.ToUpper
                Case "CENTERED"
                    TEMPX = CurrentX - (strSize.Width / 2)
                    TEMPY = CurrentY
                Case "LEFT"
                    TEMPX = CurrentX
                    TEMPY = CurrentY
                Case "RIGHT"
                    TEMPX = CurrentX - strSize.Width
                    TEMPY = CurrentY
            End Select

            'Returns point after text is drawn in FORMCOORDS, so you know exactly where on the Form the resulting text lies.
            GR.DrawString(TSTRING, drawFont, DRAWBRUSH, TEMPX, TEMPY) 'draw the string onto the graphic surface GR

            ' X is the right edge of the text, but Y is the top plus the height of a single "|",
            ' so Y is always one line down whatever wrapping the string would need. Callers stack
            ' lines by feeding Y back in.
            DRAWTHETEXT.X = TEMPX + strSize.Width
            DRAWTHETEXT.Y = TEMPY + headerSize.Height
        Catch ex As Exception
            LogException(ex)

        Finally
            drawFont.Dispose()
        End Try

    End Function

    Public Sub DrawHeaderForPB(sender As PBPrintCtrl, StartY As Integer, ByRef TBRUSH As Brush, ByRef BottomY As Integer, strObject As String, blnContinue As Boolean, intPrintAreaWidth As Integer, intPrintAreaHeight As Integer, FromPaintEvent As Boolean, e As PaintEventArgs)
        Try
            If FromPaintEvent Then GR = e.Graphics

            'calls DRAWTHETEXT to avoid deprecated DTextOut
            Dim columnList As PBPrintCtrl.MylistItems() = sender.HD11
            Dim columnListDefault As PBPrintCtrl.MylistItems() = sender.HD22
            Dim HeaderFontSize As Single = 8 * ScaleText

            'get total width
            Dim totalwidth As Integer = 0

            'get the upper bound
            Dim UpperBound As Integer = columnList.GetUpperBound(0)

            'instantiate column width array
            Dim arrColumnWidth(UpperBound) As Single

            Dim nextPosition As Integer

            For col As Integer = 0 To UpperBound
                'get sum of column widths
                totalwidth = totalwidth + columnList(col).Width
            Next

            For col As Integer = 0 To UpperBound
                'get the actual width for each column
                arrColumnWidth(col) = CInt(columnList(col).Width / totalwidth * (intPrintAreaWidth - 5))
            Next

            Dim arrStr1(UpperBound) As String
            Dim arrStr2(UpperBound) As String
            Dim arrDef(UpperBound) As String

            'splt header string
            For col As Integer = 0 To UpperBound
                ' A name such as "Size|" splits into two pieces, giving a blank first line and
                ' "Size" second. A name such as "Top|Depth|" splits into three, giving two lines.
                ' Any other piece count leaves both lines Nothing.
                Dim arr As String() = columnList(col).Itemstr.Split("|"c)

                If arr.GetUpperBound(0) = 1 Then
                    arrStr1(col) = " "
                    arrStr2(col) = arr(0)
                ElseIf arr.GetUpperBound(0) = 2 Then


                    arrStr1(col) = arr(0)
                    arrStr2(col) = arr(1)

                End If

                'get default values
                arrDef(col) = columnListDefault(col).Itemstr

            Next

            Dim widthIncrement As Double = CDbl((intPrintAreaWidth - 10) / (UpperBound + 1))

            Dim HeaderBackColor As String = GetSetting(strAppName, "Colors", "HeadColBackColor", "LightGray")
            ' Color.FromName gives a fully transparent colour for a name it does not know, so an
            ' unknown stored setting leaves the band unshaded.
            Dim HeaderBackBrush As SolidBrush = New SolidBrush(Color.FromName(HeaderBackColor))

            'draw rectangle
            'start of column header

            Dim headerheight As Single = 45 * ScaleText

            GR.FillRectangle(HeaderBackBrush, New Rectangle(0, StartY, intPrintAreaWidth, headerheight))

            ' This rule separates the title row from the column titles below it.
            GR.DrawLine(Pens.Black, 0, StartY + (14 * ScaleText), intPrintAreaWidth, StartY + (14 * ScaleText))
            'end of column header

            GR.DrawLine(Pens.Black, 0, StartY + headerheight, intPrintAreaWidth, StartY + headerheight)
            BottomY = StartY + headerheight

            Dim z As PointF

            'draw another rectangle
            nextPosition = 0
            For col As Integer = 0 To UpperBound

                'temp x to center text
                Dim calcWidth As Integer = CInt(nextPosition + (arrColumnWidth(col) / 2))

                nextPosition = CInt(nextPosition + arrColumnWidth(col))

                ' Each column title has three stacked lines: the two pieces of its name and its
                ' default text, each one line below the last.
                z = DRAWTHETEXT(arrStr1(col), "BOLD", "ARIAL", HeaderFontSize, TBRUSH,
                            "CENTERED", calcWidth, StartY + 2)

                z = DRAWTHETEXT(arrStr2(col), "BOLD", "ARIAL", HeaderFontSize, TBRUSH,
                            "CENTERED", calcWidth, z.Y)

                z = DRAWTHETEXT(arrDef(col), "BOLD", "ARIAL", HeaderFontSize, TBRUSH,
                            "CENTERED", calcWidth, z.Y)

            Next

            Dim headerString As String = ""
            Dim strContinue As String = CStr(IIf(blnContinue = True, " (cont.)", ""))

            ' An unlisted strObject leaves the title empty.
            Select Case strObject
                Case "TARGETS"
                    headerString = "TARGET DATA" & strContinue
                Case "CRITICALPOINTS"
                    headerString = "CRITICAL POINTS" & strContinue
                Case "LITHOLOGY"
                    headerString = "LITHOLOGY DATA" & strContinue
                Case "CASINGS"
                    headerString = "CASING DATA" & strContinue
                Case "HARDLINE"
                    headerString = "HARD LINE DATA" & strContinue
                Case "LEASELINE"
                    headerString = "LEASE LINE DATA" & strContinue
            End Select

            z = DRAWTHETEXT(headerString, "BOLD", "ARIAL", HeaderFontSize, TBRUSH, "CENTERED", intPrintAreaWidth / 2, StartY)
            HeaderBackBrush.Dispose()
            HeaderBackBrush = Nothing

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Public Sub DrawTableForPB(sender As PBPrintCtrl, ByRef initY As Single, ByRef LineY As Single, inputObject As String,
                              intPrintAreaWidth As Integer, intPrintAreaHeight As Integer, curGridTable As DataTable,
                               FromPaintEvent As Boolean, e As PaintEventArgs, Scale As Single)
        Try
            ' Header text uses ScaleText, which is 1 on screen and Scale when printing. Cell text
            ' always uses Scale.
            If FromPaintEvent Then
                GR = e.Graphics
                ScaleText = 1
            Else
                ScaleText = Scale
            End If

            Dim z As PointF = New PointF(0, 0)

            'overwrite existing rectangle; it looks like there is a rectangle above this rectangle; erase corners
            Dim rect As Rectangle
            rect = New Rectangle(0, 0,
                       intPrintAreaWidth, intPrintAreaHeight)
            ' Filling the whole area white first erases whatever was drawn there before.
            Using whiteBrush As New SolidBrush(Color.White), blackPen As New Pen(Color.Black, 1)
                GR.FillRectangle(whiteBrush, rect)
                GR.DrawRectangle(blackPen, rect)
            End Using

            '"CALL DrawHeader"
            Dim columnList As PBPrintCtrl.MylistItems() = sender.HD11
            Dim columnListDefault As PBPrintCtrl.MylistItems() = sender.HD22
            Dim TextFontSize As Single = 8 * Scale

            Dim TBRUSH As SolidBrush = New SolidBrush(Color.Black)
            Dim UpperBound As Integer = columnList.GetUpperBound(0)
            Dim arrnewIndex(UpperBound) As Integer
            Dim arrColumnWidth(UpperBound) As Single

            'Reads the user defined column index
            'The data is then stored in the array arrnewIndex (size is UpperBound+1; 0-based)
            For col As Integer = 0 To UpperBound
                ' ItemIndex maps display position p to a DataTable column, so the shown order can
                ' differ from the table's order.
                arrnewIndex(col) = CInt(columnList(col).ItemIndex)
            Next

            'get total width
            Dim totalwidth As Integer = 0
            For col As Integer = 0 To UpperBound
                totalwidth = totalwidth + columnList(col).Width
            Next

            'arrColumnWidth CONTAINS THE USER DEFINED WIDTHS OF THE VARIOUS COLUMNS
            '(SUMMING UP ALL THE ELEMENTS OF THIS ARRAY GIVES THE NET PRINT AREA WIDTH OF THE RECORDED PRINT AREA
            'THAT IS AVAILABLE TO THE END USER; THEREFORE IT MUST BE ACCOUNTED FOR IN THE CALC OF TRANSFER
            'POINTS)
            For col As Integer = 0 To UpperBound
                arrColumnWidth(col) = CInt(columnList(col).Width / totalwidth * (intPrintAreaWidth - 5))
            Next

            Dim count As Integer = -1
            Dim currentpage As Integer = count + 1
            Dim newInitY As Integer 'stores the initY after the header is drawn so that initY is kept beneath the header
            ' count stays -1, so only row 0 meets IDinc = count + 1. The header is drawn once per
            ' panel, and its "(cont.)" suffix is never asked for here.
            For IDinc = currentpage To curGridTable.Rows.Count - 1
                Dim nextPosition As Integer = 0
                If IDinc = count + 1 Then
                    DrawHeaderForPB(sender, LineY, TBRUSH, newInitY, inputObject, CBool(IIf(IDinc = 0, False, True)), intPrintAreaWidth, intPrintAreaHeight, FromPaintEvent, e)

                    ' This leaves 4 scaled units below the header before the first row; critical
                    ' points get 3 more.
                    z.Y = newInitY + (4 * ScaleText)
                    LineY = z.Y
                    If inputObject = "CRITICALPOINTS" Then LineY += (3 * ScaleText)

                    ' The caption name comes from the row's TARG ID. FindByTARG_ID returns Nothing
                    ' for an unknown ID, and reading NAME then throws, which leaves the table
                    ' unfinished.
                    If inputObject = "HARDLINE" Or inputObject = "LEASELINE" Then
                        'print Status and Name; use rectangle to home in printing
                        z = DRAWTHETEXT("Name: " & Form3D.DataSet_Target.TARGETS.FindByTARG_ID(CInt(curGridTable.Rows(IDinc)("TARG ID"))).NAME, "BOLD", "ARIAL", TextFontSize, TBRUSH,
                                               "LEFT", GeneralModule.MarginLeft + 8, LineY + 2)

                        ' This takes back the +2 caption offset. The frame then spans the 15 units
                        ' ending at this Y, a height that does not follow ScaleText.
                        z.Y += -2
                        LineY = z.Y

                        'draw the boundary of the line first
                        GR.DrawRectangle(Pens.Black,
                                      New Rectangle(GeneralModule.MarginLeft + 2,
                                                    LineY - 15,
                                                    intPrintAreaWidth - 4, 15))
                    End If

                Else
                    ' For hard and lease lines, a row with ORDER 0 starts a new line, so rows must
                    ' come grouped by line with ORDER 0 first. Each group gets a 14-unit gap, a
                    ' name caption and a frame. The first row always gets the caption, whatever
                    ' its ORDER.
                    If (inputObject = "HARDLINE" OrElse inputObject = "LEASELINE") AndAlso
                        curGridTable.Rows(IDinc)("ORDER") = 0 Then
                        LineY += 14
                        'print Status and Name; use rectangle to home in printing
                        z = DRAWTHETEXT("Name: " & Form3D.DataSet_Target.TARGETS.FindByTARG_ID(CInt(curGridTable.Rows(IDinc)("TARG ID"))).NAME, "BOLD", "ARIAL", TextFontSize, TBRUSH,
                                        "LEFT", GeneralModule.MarginLeft + 8, LineY + 2)

                        z.Y += -2
                        LineY = z.Y

                        'draw the boundary of the line first
                        GR.DrawRectangle(Pens.Black,
                                      New Rectangle(GeneralModule.MarginLeft + 2,
                                                    LineY - 15,
                                                    intPrintAreaWidth - 4, 15))
                    End If
                End If

                If inputObject = "CRITICALPOINTS" Then 'print a comment before the table
                    ' Each critical point row is preceded by its Comment and a rule across the
                    ' panel. A DBNull Comment makes CStr throw and ends the table.
                    z = DRAWTHETEXT(CStr(curGridTable.Rows(IDinc)("Comment")), "BOLD", "ARIAL", TextFontSize, TBRUSH, "LEFT", GeneralModule.MarginLeft + (7 * ScaleText), LineY)
                    LineY = z.Y + (2 * ScaleText)
                    GR.DrawLine(Pens.Black, 0, LineY, intPrintAreaWidth, LineY)
                    LineY += 2 * ScaleText
                End If

                For p = 0 To UpperBound
                    Dim xpos, rightpos, ypos As Integer
                    'now print the text

                    'NOTE: p starts from 0
                    xpos = CInt(nextPosition + arrColumnWidth(p) / 2)

                    rightpos = CInt(nextPosition + arrColumnWidth(p))

                    ' ypos is a horizontal position: the left edge of column p plus 5, used for
                    ' left-aligned text. Numbers are right-aligned to rightpos, the column's right
                    ' edge.
                    ypos = nextPosition + 5
                    Dim convarr As Object = curGridTable.Rows(IDinc)(arrnewIndex(p))

                    ' DBNull is tested first. After that, IsNumeric also accepts text that parses
                    ' as a number, so such strings get the numeric formats below.
                    If IsDBNull(convarr) Then
                        'If the particular cell is a DBNull, simply print an empty string at the default monitor screen
                        'cursor position for transfer of points. No need to ascertain what data type it is as
                        'there is no data to print
                        z = DRAWTHETEXT("", "NORMAL", "ARIAL", TextFontSize, TBRUSH, "LEFT", ypos, LineY)
                    ElseIf IsNumeric(convarr) Then
                        'checks if data type is numeric in the summary table;

                        Select Case columnList(p).Itemstr
                            ' Keys must match Itemstr exactly, including the trailing "|". Format
                            ' rounds: 1234.56 prints as "1235" with "0" and as "1234.6" with
                            ' "0.0".
                            Case "Size|"
                                z = DRAWTHETEXT(CStr(convarr), "NORMAL", "ARIAL", TextFontSize, TBRUSH, "LEFT", ypos, LineY)
                            Case "TVD Top|", "TVD Bottom|"
                                ' TVD values are shown shifted by the project's RefTVDToMSL.
                                z = DRAWTHETEXT(Format(CDbl(convarr) + CurProject.RefTVDToMSL, "0"), "NORMAL", "ARIAL", TextFontSize, TBRUSH, "RIGHT", rightpos, LineY)
                            Case "#|", "Quad|", "Deg|", "Min|"
                                z = DRAWTHETEXT(Format(CDbl(convarr), "0"), "NORMAL", "ARIAL", TextFontSize, TBRUSH, "RIGHT", rightpos, LineY)
                            Case "Sec|"
                                z = DRAWTHETEXT(Format(CDbl(convarr), "0.0000"), "NORMAL", "ARIAL", TextFontSize, TBRUSH, "RIGHT", rightpos, LineY)
                            Case "Direction|"
                                z = DRAWTHETEXT(Format(CDbl(convarr), "0.00000000"), "NORMAL", "ARIAL", TextFontSize, TBRUSH, "RIGHT", rightpos, LineY)
                            Case "Latitude|", "Longitude|"
                                z = DRAWTHETEXT(Format(CDbl(convarr), "0.00000000"), "NORMAL", "ARIAL", TextFontSize, TBRUSH, "RIGHT", rightpos, LineY)
                            Case "Subsea TVD|", "Subsea Top|", "Subsea Bottom|"
                                z = DRAWTHETEXT(Format(CDbl(convarr) * intSubsea, "0.0"), "NORMAL", "ARIAL", TextFontSize, TBRUSH, "RIGHT", rightpos, LineY)
                            Case Else
                                z = DRAWTHETEXT(Format(CDbl(convarr), "0.0"), "NORMAL", "ARIAL", TextFontSize, TBRUSH, "RIGHT", rightpos, LineY)
                        End Select

                    Else
                        'if column contains String, apply left text alignment
                        z = DRAWTHETEXT(CStr(convarr), "NORMAL", "ARIAL", TextFontSize, TBRUSH, "LEFT", ypos, LineY)
                    End If

                    nextPosition = CInt(nextPosition + arrColumnWidth(p))
                Next
                ' Every cell returns its top plus one line height, so the next row starts one line
                ' below this one.
                initY = z.Y
                LineY = initY
                If IDinc = curGridTable.Rows.Count - 1 Then count = -1 'reinitialize count
            Next
            TBRUSH.Dispose()
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub TRACKHEADERPIC_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs)
        ' Only the right button opens the dialog, and the dialog is disposed once it closes.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            QP_TrackDialog.ShowDialog()
            QP_TrackDialog.Dispose()
        Else
            Exit Sub
        End If
    End Sub


End Class
