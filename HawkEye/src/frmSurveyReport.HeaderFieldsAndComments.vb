' Lays out survey report pages and builds comment strings for the Excel export. HeaderField draws
' a bold caption followed by its value on the same row. Captions that start with ReportSystem get
' one wrap point. Captions that start with ReportElevation get a separate RKB part. Every draw
' goes through DRAWTHETEXT, which returns the cursor that the next call continues from, so the
' cursor is passed ByRef and updated after each piece. Comment strings use "|" to separate parts,
' and a single leading character tags a part as Lith, Casing, Target or Annotation; the Excel and
' print paths decode these tags the same way.
Imports System.Drawing.Printing
Imports System.Math
Imports CoolSoft.NumericUpDownEx.VB
Imports Gnostice.Documents
Imports SMSInputConfig
Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form


    Public Sub HeaderField(ByVal Caption As String, ByVal Data As String, ByVal BODYFONTSIZE As Single,
     ByVal TBRUSH As Brush, ByVal TEXTX As Single, ByRef CURSORPT As PointF, ByVal Scol As Integer, Optional ByVal UsingScol As Boolean = True)
        ' The caption's starting Y is kept so that each value is drawn on the caption's own row,
        ' not wherever the caption draw left the cursor.
        Dim undoY As Single = CURSORPT.Y
        If Caption.StartsWith(ReportSystem) Then
            CURSORPT = DRAWTHETEXT(Caption, "BOLD", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", TEXTX, CURSORPT.Y)
            ' A Nothing value leaves only the caption drawn.
            If Data Is Nothing Then Exit Sub
            Dim parts() As String = Data.Split(" "c)
            ' Only values with five or more space-separated words are checked for wrapping. The
            ' first four words always stay on the first line.
            If parts.GetUpperBound(0) > 3 Then
                Dim temp As String = parts(0) & " " & parts(1) & " " & parts(2) & " " & parts(3) & " "
                Dim needNewLine As Boolean = False
                Dim lastOK As Integer = 0
                Dim txtRendFont As New Font("ARIAL", BODYFONTSIZE, GETFontSTYLE("BOLD"))
                For j As Integer = 4 To parts.GetUpperBound(0)
                    temp += parts(j) & " "
                    Dim txtSize As Size = TextRenderer.MeasureText(temp.TrimEnd(), txtRendFont)
                    ' Words are added one at a time until the measured text, starting at the
                    ' cursor X, passes the right edge of the print area plus 2. For example, with
                    ' six words that overflow once word index 5 is added, lastOK is 4: words 0–4
                    ' go on the first line and word 5 goes on the second.
                    If CURSORPT.X + txtSize.Width > marginLeft + intPrintAreaWidth + 2 Then
                        needNewLine = True
                        lastOK = j - 1
                        Exit For
                    End If
                Next
                txtRendFont.Dispose()
                ' A wrapped value starts at the cursor left after the caption, not at Scol. The
                ' rest of the words are drawn as one line at that same X, at the Y returned by the
                ' first draw.
                If needNewLine Then
                    Dim strLine As String = ""
                    For j As Integer = 0 To lastOK
                        strLine += parts(j) & " "
                    Next
                    strLine = strLine.Trim
                    Dim XKeepIt As Integer = CURSORPT.X
                    CURSORPT = DRAWTHETEXT(strLine, "NORMAL", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", CURSORPT.X, undoY)

                    strLine = ""
                    For j As Integer = lastOK + 1 To parts.GetUpperBound(0)
                        strLine += parts(j) & " "
                    Next
                    strLine = strLine.Trim

                    CURSORPT = DRAWTHETEXT(strLine, "NORMAL", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", XKeepIt, CURSORPT.Y)
                Else
                    CURSORPT = DRAWTHETEXT(Data, "NORMAL", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", IIf(UsingScol, Scol, CURSORPT.X), undoY)
                End If
            Else

                CURSORPT = DRAWTHETEXT(Data, "NORMAL", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", IIf(UsingScol, Scol, CURSORPT.X), undoY)
            End If
        ElseIf Caption.StartsWith(ReportElevation) Then
            CURSORPT = DRAWTHETEXT(Caption, "BOLD", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", TEXTX, CURSORPT.Y)
            ' An elevation value such as "x RKB: y" is split on the "RKB:" marker. The part before
            ' the marker, a bold "RKB:" label and the part after it are then drawn left to right
            ' on the caption row.
            Dim vals() As String = Split(Data, "RKB:")
            If vals.GetUpperBound(0) >= 1 Then

                CURSORPT = DRAWTHETEXT(vals(0), "NORMAL", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", IIf(UsingScol, Scol, CURSORPT.X), undoY)
                CURSORPT = DRAWTHETEXT("         RKB:", "BOLD", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", CURSORPT.X, undoY)
                CURSORPT = DRAWTHETEXT("   " & vals(1), "NORMAL", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", CURSORPT.X, undoY)

            Else
                ' Without the marker, the value is drawn plainly, as long as it is not Nothing.
                If Data Is Nothing Then Exit Sub
                CURSORPT = DRAWTHETEXT(Data, "NORMAL", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", IIf(UsingScol, Scol, CURSORPT.X), undoY)

            End If
        Else
            CURSORPT = DRAWTHETEXT(Caption, "BOLD", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", TEXTX, CURSORPT.Y)
            If Data Is Nothing Then Exit Sub
            CURSORPT = DRAWTHETEXT(Data, "NORMAL", "ARIAL", BODYFONTSIZE, TBRUSH, "LEFT", IIf(UsingScol, Scol, CURSORPT.X), undoY)
        End If

    End Sub

    Public Sub CenterMessage(ByRef e As PrintPageEventArgs, ByVal Message As String, ByVal Starty As Integer, ByVal CENTERFONTSIZE As Integer, ByRef TBRUSH As Brush, ByVal STARTX As Integer)
        Dim M As String = Message
        Dim CENTERRPT As PointF
        ' The message is made to end in a line break so that the split below always leaves a
        ' trailing fragment, which the loop skips.
        If Not Strings.Right(M, 1) = ControlChars.Lf Then
            M += vbCrLf
        End If
        Dim lines() As String = M.Split(ControlChars.Cr)
        CENTERRPT.Y = Starty
        ' For example, "A" & vbCrLf & "B" becomes {"A", LF+"B", LF+CR-free ""} after splitting on
        ' CR. The loop draws only "A" and "B", removing the leading LF that every line after the
        ' first carries. Each line is centred at the Y returned by the previous draw.
        For L As Integer = 0 To lines.GetUpperBound(0) - 1


            If L > 0 Then
                lines(L) = Mid(lines(L), 2, Len(lines(L)) - 1)
            End If
            CENTERRPT = DRAWTHETEXT(lines(L), "BOLD", "ARIAL", CENTERFONTSIZE, TBRUSH, "CENTERED", STARTX, CENTERRPT.Y)
        Next
    End Sub

    ''' <summary>
    ''' Gives the Y to use after survey J, with 30 points of extra room when comments are enabled
    ''' and survey J+1 has a non-blank comment. For the last survey, Y is returned unchanged.
    ''' </summary>
    Public Function GetnextY(ByRef Cursorpt As PointF, ByVal J As Integer) As Integer
        Dim CommentOffset As Integer
        If Not J + 1 > Curve.XSurvey.Count - 1 Then
            If chkComments.Checked And Curve.XSurvey(J + 1).Comment.Trim <> "" Then
                CommentOffset = Cursorpt.Y + 30
            Else
                CommentOffset = Cursorpt.Y
            End If
        Else
            CommentOffset = Cursorpt.Y
        End If

        Return CommentOffset

    End Function

    ''' <summary>
    ''' Turns a "|"-separated comment into one line of text. A comment with no "|" gives an empty
    ''' string. Untagged parts are appended as they are, and tagged parts get a label and a comma
    ''' separator. For example, "x|%Sand|#T1" gives "x,Lith:Sand,Target:T1".
    ''' </summary>
    Private Function ProcessCommentWithExcel(ByRef Cell As GemBox.Spreadsheet.ExcelCell, strComment As String) As String
        Dim VisorPrint As String = ""
        Dim parts() As String = Split(strComment, "|")
        If parts.GetUpperBound(0) = 0 Then
            Return ""
        End If
        Dim commentStyle As Integer = 0
        For N1 As Integer = 0 To parts.GetUpperBound(0)
            If parts(N1).StartsWith("%") Then
                commentStyle = 1
            ElseIf parts(N1).StartsWith("&") Then
                commentStyle = 2
            ElseIf parts(N1).StartsWith("#") Then
                commentStyle = 3
            ElseIf parts(N1).StartsWith("`") Then
                commentStyle = 4
            Else
                commentStyle = 0
            End If
            If commentStyle = 0 Then
                VisorPrint = VisorPrint & parts(N1)
            Else
                Dim strComments As String = parts(N1).Substring(1)
                ' Line breaks inside a part are flattened to ", " so that the result stays on a
                ' single line.
                If strComments.Contains(vbCrLf) Then
                    strComments = strComments.Replace(vbCrLf, ", ")
                End If

                If commentStyle = 1 Then
                    VisorPrint = VisorPrint & IIf(VisorPrint = "", "", ",") & "Lith:" & strComments
                ElseIf commentStyle = 2 Then
                    VisorPrint = VisorPrint & IIf(VisorPrint = "", "", ",") & "Casing:" & strComments
                ElseIf commentStyle = 3 Then
                    VisorPrint = VisorPrint & IIf(VisorPrint = "", "", ",") & "Target:" & strComments
                ElseIf commentStyle = 4 Then
                    VisorPrint = VisorPrint & IIf(VisorPrint = "", "", ",") & "Annotation:" & strComments
                End If

            End If
        Next
        Return VisorPrint
    End Function

    ''' <summary>
    ''' The print counterpart of ProcessCommentWithExcel. It draws each part in 8-point bold, 2
    ''' points below LineY, starting 8 points inside the left margin. A comment with no "|" draws
    ''' nothing and leaves the cursor untouched.
    ''' </summary>
    Private Sub ProcessCommentWithIcon(e As PrintPageEventArgs, strComment As String, ByRef CURSORPT As PointF, ByRef LineY As Integer, TBRUSH As SolidBrush)
        Dim parts() As String = Split(strComment, "|")
        If parts.GetUpperBound(0) = 0 Then
            Return
        End If
        CURSORPT.X = marginLeft + 8
        Dim commentStyle As Integer = 0
        For N1 As Integer = 0 To parts.GetUpperBound(0)
            If parts(N1).StartsWith("%") Then
                commentStyle = 1
            ElseIf parts(N1).StartsWith("&") Then
                commentStyle = 2
            ElseIf parts(N1).StartsWith("#") Then
                commentStyle = 3
            ElseIf parts(N1).StartsWith("`") Then
                commentStyle = 4
            Else
                commentStyle = 0
            End If
            If commentStyle = 0 Then
                CURSORPT = DRAWTHETEXT(parts(N1), "BOLD", "ARIAL", 8, TBRUSH, "LEFT", CURSORPT.X, LineY + 2)
            Else
                ' Any tagged part after the first item gets a 5-point gap. Its icon, chosen by the
                ' tag number 1–4, is drawn at the cursor, and its text starts 10 points to the
                ' right of the icon.
                If CURSORPT.X > marginLeft + 8 Then CURSORPT.X += 5

                Dim strComments As String = parts(N1).Substring(1)
                If strComments.Contains(vbCrLf) Then
                    strComments = strComments.Replace(vbCrLf, ", ")
                End If
                DrawTheIcon(e, CInt(CURSORPT.X), CInt(LineY + 1), CInt(commentStyle))
                CURSORPT = DRAWTHETEXT(strComments, "BOLD", "ARIAL", 8, TBRUSH, "LEFT", CURSORPT.X + 10, LineY + 2)
            End If
        Next
    End Sub

    Public Function ExcelSurveys(ws As GemBox.Spreadsheet.ExcelWorksheet, R2 As Integer, ByRef commentboxstyle As GemBox.Spreadsheet.CellStyle, ByRef commentBoxStyleTop As GemBox.Spreadsheet.CellStyle, ByVal SurveyList As Boolean, ByVal HeaderStyle As GemBox.Spreadsheet.CellStyle, ByVal R1 As Integer, ByVal C1 As Integer, ByVal C2 As Integer, ByVal Z As Integer) As Integer
        Return 0


    End Function

    ''' <summary>
    ''' Bearing from the proposal curve's origin to its last station, found with Atan2(EW, NS). The
    ''' result is measured from north toward east and converted from radians to degrees by dividing
    ''' by pi/180. For example, EW 100 and NS 100 give 45. When no proposal curve is selected (index
    ''' -1), the result is 0.
    ''' </summary>
    Public Function GetVSPtoPropsal() As Double

        If indexProposalCurve = -1 Then
            Return 0.0
        End If
        Dim PCurve As XSurv = CurXSurveys(indexProposalCurve)
        Dim DeltaX As Double = PCurve.XSurvey(PCurve.XSurvey.Count - 1).EW
        Dim DeltaY As Double = PCurve.XSurvey(PCurve.XSurvey.Count - 1).NS
        Return Atan2(DeltaX, DeltaY) / 0.017453292519943295

    End Function


End Class
