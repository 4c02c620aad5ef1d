' Draws the plot form's header and footer bands with GDI+, either on screen through the shared
' paint handler or at print scale through a ratio that scales the pixel measures. DrawHeader
' adjusts a font size so eight rows fit the header height, or six in a three-column layout. It
' then lays the fields out in columns by calling HeaderField, which moves a ByRef cursor point
' down each column. DRAWTHETEXT draws each piece and returns where the next one goes. DrawFooter
' centres a version line between two logos, and the last routines pair a stored text box entry
' with an on-form rich text control.
Option Strict Off
Option Explicit On
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports HawkEyeGlobal.GlobalMemoryStream

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the point after the drawn text: X is the start X plus the measured width and Y is
    ''' the start Y plus one line height, so callers can chain pieces on a line or step to the next
    ''' line. For CurrentX 100 and a 40 wide string, LEFT draws at 100 and returns X 140, CENTERED
    ''' draws at 80 and returns 120, and RIGHT draws at 60 and returns 100. If drawing throws, the
    ''' error is logged and whatever Nextpt held is returned, which is (0,0) if nothing was set yet.
    ''' </summary>
    Public Function DRAWTHETEXT(ByVal TSTRING As String, ByVal MyFontStyle As String, ByVal FONTNAME As String, ByVal FONTSIZE As Single, ByVal DRAWBRUSH As System.Drawing.Brush, ByVal ALIGNMENT As String, ByVal CurrentX As Single, ByVal CurrentY As Single, ByVal GR As System.Drawing.Graphics) As PointF

        ' Try to determine whether the text fits in the layoutRect.
        Dim txtFormat As New StringFormat(StringFormatFlags.LineLimit)
        ' The font is built on each call from the style name through GETFontSTYLE and released in
        ' the Finally block, so callers pass only names and sizes.
        Dim MyFont As New Font(FONTNAME, FONTSIZE, GETFontSTYLE(MyFontStyle))
        Dim stringBounds, layoutRect As SizeF
        Dim Nextpt As PointF
        Dim sX, sY As Single
        Try
            ' Line height comes from measuring a single bar character rather than the text itself,
            ' so every call in the same font gives the same vertical step whatever glyphs the text
            ' holds.
            Dim MySize As SizeF = GR.MeasureString("|", MyFont)
            ' The last two arguments are the output counts of characters fitted and lines filled;
            ' because expressions are passed, those counts are discarded and only the returned
            ' size is used.
            stringBounds = GR.MeasureString(TSTRING, MyFont, layoutRect, txtFormat, Len(TSTRING), 1)
            Select Case ALIGNMENT.ToUpper
                Case "CENTERED"
                    sX = CurrentX - (stringBounds.Width) / 2
                    sY = CurrentY
                Case "LEFT"
                    sX = CurrentX
                    sY = CurrentY
                Case "RIGHT"
                    sX = CurrentX - stringBounds.Width
                    sY = CurrentY
                Case Else
            End Select
            ' This DrawString overload takes a plain point, so the string is not clipped to a
            ' layout box; the measured width is used only to offset the start and advance the
            ' returned point.
            GR.DrawString(TSTRING, MyFont, DRAWBRUSH, sX, sY)
            Nextpt.X = sX + stringBounds.Width
            Nextpt.Y = sY + MySize.Height
        Catch ex As Exception
            Call LogException(ex, "", "")
        Finally
            MyFont.Dispose()
        End Try
        Return Nextpt
    End Function
    ''' <summary>
    ''' Draws one caption and value row starting at TEXTX on the cursor's line: the caption in bold,
    ''' then the value in normal weight right after it on the same Y. On return CURSORPT holds the
    ''' point past the value and one line lower, so consecutive calls stack rows down a column. A
    ''' Nothing value leaves only the caption drawn, with the cursor already moved down.
    ''' </summary>
    Public Sub HeaderField(ByVal Caption As String, ByVal Data As String, ByVal BODYFONTSIZE As Single, ByVal TBRUSH As Brush, ByVal TEXTX As Single, ByRef CURSORPT As PointF, ByVal GR As Graphics, ByVal Scale As Double)
        ' Saved before the caption call moves CURSORPT.Y down a line, so the value is drawn on the
        ' caption's row rather than the one below.
        Dim Ycoord As Single = CURSORPT.Y
        Dim MainFontname As String = MyGraphs.Fontname
        ' Only a caption beginning with this text can have its value wrapped onto a second line.
        If Caption.StartsWith("Projection System") Then
            CURSORPT = DRAWTHETEXT(Caption, "BOLD", MainFontname, BODYFONTSIZE, TBRUSH, "LEFT", TEXTX, CURSORPT.Y, GR)
            If Data Is Nothing Then Exit Sub
            'Like This : PROJECTIONSYSTEM = "KS LCC: Kansas (N) - 1927 - Intl. 1924 (EESXT20) - Mer: 97-40-00.000 W Lat: 37-15-00.000 N 1st SP: 38-45-00.000 N 2nd SP: 39-45-00.000 N"
            'Break up projection name , so that data can be written on two lines instead of one because it is too large and compressed.
            Dim strproj As String() = Data.Split(" ")
            ' Values of four words or fewer are drawn whole; the first four words always stay
            ' together, so any break falls after the fourth word.
            If strproj.GetUpperBound(0) > 3 Then
                Dim strchk As String = strproj(0) + " " + strproj(1) + " " + strproj(2) + " " + strproj(3) + " "
                Dim strval As String = strchk
                Dim blnIsoverlap As Boolean = False, MaxInd As Integer = 0
                Dim BoldFont As Font = New Font(MainFontname, BODYFONTSIZE, GETFontSTYLE("BOLD"))
                ' Adds one word at a time and measures the bold width with TextRenderer. The first
                ' word that pushes the end past the scaled header width plus 10 marks the break,
                ' and MaxInd is the last word that still fit. With ten words where adding word 6
                ' overflows, MaxInd is 5: words 0 to 5 go on the first line and words 6 to 9 on
                ' the second.
                For k As Integer = 4 To strproj.GetUpperBound(0)
                    strval = strval & strproj(k) & " "
                    Dim MySize As Size = TextRenderer.MeasureText(strval.TrimEnd, BoldFont)
                    If (CURSORPT.X + MySize.Width) > (HeaderPic.Width + 10) * Scale Then
                        blnIsoverlap = True
                        MaxInd = k - 1
                        Exit For
                    End If
                Next
                BoldFont.Dispose()
                If blnIsoverlap Then
                    Dim strpart1 As String = "", intXpt As Integer
                    For k As Integer = 0 To MaxInd
                        strpart1 = strpart1 & strproj(k) & " "
                    Next
                    strpart1 = strpart1.Trim

                    ' The starting X is kept, rounded to an Integer, so the second half lines up
                    ' under the first half instead of following the cursor's new X.
                    intXpt = CURSORPT.X
                    CURSORPT = DRAWTHETEXT(strpart1, "NORMAL", MainFontname, BODYFONTSIZE, TBRUSH, "LEFT", CURSORPT.X, Ycoord, GR)
                    Dim strpart2 As String = ""
                    For k As Integer = MaxInd + 1 To strproj.GetUpperBound(0)
                        strpart2 = strpart2 & strproj(k) & " "
                    Next
                    strpart2 = strpart2.Trim
                    ' Drawn at the saved X on the line below the first half, taken from the cursor
                    ' returned by the previous call; the cursor ends one line under this second
                    ' half.
                    CURSORPT = DRAWTHETEXT(strpart2, "NORMAL", MainFontname, BODYFONTSIZE, TBRUSH, "LEFT", intXpt, CURSORPT.Y, GR)
                Else
                    CURSORPT = DRAWTHETEXT(Data, "NORMAL", MainFontname, BODYFONTSIZE, TBRUSH, "LEFT", CURSORPT.X, Ycoord, GR)
                End If
            Else
                CURSORPT = DRAWTHETEXT(Data, "NORMAL", MainFontname, BODYFONTSIZE, TBRUSH, "LEFT", CURSORPT.X, Ycoord, GR)
            End If
        Else
            CURSORPT = DRAWTHETEXT(Caption, "BOLD", MainFontname, BODYFONTSIZE, TBRUSH, "LEFT", TEXTX, CURSORPT.Y, GR)
            If Data IsNot Nothing Then
                CURSORPT = DRAWTHETEXT(Data, "NORMAL", MainFontname, BODYFONTSIZE, TBRUSH, "LEFT", CURSORPT.X, Ycoord, GR)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Draws the logo at the left bound and then the header fields to its right, using PRatio 1 on
    ''' screen and PrintRat otherwise. Text starts BODYY past the logo origin, the same size passed
    ''' to DrawTheLogo. When the eight-row sizing gives a font under 5, the fields switch to three
    ''' columns of at most six rows.
    ''' </summary>
    Public Sub DrawHeader(ByVal GR As Graphics, ByVal Output As Outputto, ByVal Rect As Rectangle, ByVal LeftBound As Integer, ByVal TopBound As Integer)
        ' A height of at least 10 also keeps the starting font size below, which subtracts 8 from
        ' the height, above zero.
        If Me.HeaderPic.Height < 10 Then HeaderPic.Height = 10 ' In the High Resolution Screen,It was observed picturebox height was set to 4
        'Drawing Company Logo 
        Dim PRatio As Double
        PRatio = CType(IIf(Output = Outputto.Screen, 1, Me.PrintRat), Double)

        Dim BODYY, YY, XX As Single
        XX = CSng(LeftBound)
        YY = TopBound
        BODYY = HeaderPic.Height * PRatio
        Dim AllignAddress As Boolean = False
        'Drawing the logo to the Header
        DrawTheLogo(GR, CInt(XX), CInt(YY), HeaderPic.Height * PRatio, PRatio, True, False)
        'DRAW HEADER INFORMATION
        Dim TempV As String
        ' LENUNIT true selects feet, otherwise meters, as the suffix for the elevation and RKB
        ' values.
        TempV = CType(IIf(LENUNIT, "ft", "m"), String)
        Dim MagneticDecli = False
        ' When the geomagnetic record holds this marker, the shared DECLINATION and CONVERGENCE
        ' fields are overwritten with N/A, and they keep that value after this call.
        If CurProject.GeoMagnetics.Contains("|None|None|") = True Then
            MagneticDecli = True
        End If
        If MagneticDecli = True Then
            DECLINATION = "N/A"
            CONVERGENCE = "N/A"
        End If
        ' Starting size from the scaled height: a 100 pixel header on screen gives (100 - 8) / 15,
        ' about 6.13.
        Dim FONTSIZE As Single = ((HeaderPic.Height - 8) * PRatio) / 15
        Dim iCount As Integer, TextHeight As Single, BoldFont As Font
        iCount = 0
        BoldFont = New Font(MyGraphs.Fontname, FONTSIZE, GETFontSTYLE("BOLD"))
        Dim MySize As SizeF = GR.MeasureString("|", BoldFont)
        TextHeight = MySize.Height
        Dim AvailableHeight As Single
        Dim FlCutOff As Single = 8.0
        Dim Flbetwn As Boolean
        ' Steps the size by 0.2 until eight lines plus 8 pixels of padding leave between 0 and
        ' FlCutOff pixels spare: no room shrinks the font, and 8 or more spare grows it. With a
        ' 100 pixel header, a 12 pixel line gives 100 - 96 - 8 = -4 and shrinks, while a 10 pixel
        ' line gives 12 spare and grows. The loop stops after 21 passes even if no size lands in
        ' that band.
        Do 'This do loop is for those areas when view is smaller and no space left after writing content.
            iCount = iCount + 1
            AvailableHeight = HeaderPic.Height * PRatio - (TextHeight * 8) - 8.0
            ' The 0.2 floor keeps the next size above zero, since a Font cannot be built with a
            ' zero or negative size.
            If AvailableHeight <= 0 AndAlso FONTSIZE > 0.2 Then
                FONTSIZE = FONTSIZE - 0.2
            ElseIf AvailableHeight >= FlCutOff Then
                FONTSIZE = FONTSIZE + 0.2
            End If
            ' Each pass disposes the previous font before building the next one, so only the final
            ' size stays allocated.
            BoldFont.Dispose()
            BoldFont = New Font(MyGraphs.Fontname, FONTSIZE, GETFontSTYLE("BOLD"))
            MySize = GR.MeasureString("|", BoldFont)
            TextHeight = MySize.Height
            If iCount > 20 Then Exit Do
            AvailableHeight = HeaderPic.Height * PRatio - (TextHeight * 8) - 8.0
            Flbetwn = (AvailableHeight < FlCutOff AndAlso AvailableHeight > 0)
        Loop Until Flbetwn = True

        ' Measures how far the projection line would run past the right edge if drawn in the
        ' second column, so that column can be moved left by the width of the overflowing words.
        Dim strsrcproj As String = "Projection System: " + PROJECTIONSYSTEM
        Dim data1 = strsrcproj.Split(" ")
        Dim blnIsoverlap As Boolean = False, MaxInd As Integer = 0, strInds As String = ""
        ' At least seven tokens are needed; the caption alone supplies two, so the value must have
        ' five or more words.
        If data1.GetUpperBound(0) > 5 Then
            Dim strchk As String = data1(0) + " " + data1(1) + " " + data1(2) + " " + data1(3) + " " + data1(4) + " " + data1(5) + " "
            Dim strval As String = strchk
            ' Words are appended from the last one down to index 6, after the first six, so strval
            ' only grows; once one word overflows, each later, lower-index word is recorded too.
            ' With twelve tokens where adding word 9 first overflows, strInds becomes 9,8,7,6.
            For k As Integer = data1.GetUpperBound(0) To 6 Step -1
                strval = strval & data1(k) & " "
                MySize = GR.MeasureString(strval, BoldFont)
                If (BODYY + XX * PRatio + (HeaderPic.Width * PRatio - BODYY) / 2.0 + MySize.Width) > (HeaderPic.Width * PRatio) Then
                    blnIsoverlap = True
                    strInds = strInds & k & ","
                End If
            Next
        End If
        Dim SecStrVal As String = ""
        Dim StrIndSize As SizeF = New SizeF(0, 5)
        ' The recorded words are joined and measured, and that width plus 10 becomes the amount
        ' the later columns are shifted left; with nothing recorded, the shift stays 0.
        If strInds <> "" Then
            strInds = strInds.TrimEnd(",")
            Dim strInd() As String = strInds.Split(",")
            For k As Integer = 0 To strInd.GetUpperBound(0)
                SecStrVal = SecStrVal & data1(CInt(strInd(k))) & " "
            Next
            StrIndSize = GR.MeasureString(SecStrVal, BoldFont)
            StrIndSize.Width = StrIndSize.Width + 10
        End If

        ' Below 5 points, the fields switch to the three-column layout, which sizes for six rows
        ' with a smaller spare band of 4 pixels. The left shift measured above with the earlier
        ' font is kept.
        If FONTSIZE < 5 Then
            AllignAddress = True
            FlCutOff = 4
            iCount = 0
            BoldFont.Dispose()
            BoldFont = New Font(MyGraphs.Fontname, FONTSIZE, GETFontSTYLE("BOLD"))
            MySize = GR.MeasureString("|", BoldFont)
            TextHeight = MySize.Height
            Do 'This do loop is for those areas when view is smaller and no space left after writing content.
                iCount = iCount + 1
                AvailableHeight = HeaderPic.Height * PRatio - (TextHeight * 6) - 8.0
                If AvailableHeight <= 0 AndAlso FONTSIZE > 0.2 Then
                    FONTSIZE = FONTSIZE - 0.2
                ElseIf AvailableHeight >= FlCutOff Then
                    FONTSIZE = FONTSIZE + 0.2
                End If
                BoldFont.Dispose()
                BoldFont = New Font(MyGraphs.Fontname, FONTSIZE, GETFontSTYLE("BOLD"))
                MySize = GR.MeasureString("|", BoldFont)
                TextHeight = MySize.Height
                If iCount > 20 Then Exit Do
                AvailableHeight = HeaderPic.Height * PRatio - (TextHeight * 6) - 8.0
                Flbetwn = (AvailableHeight < FlCutOff AndAlso AvailableHeight > 0)
            Loop Until Flbetwn = True
        End If

        Dim BODYTEXTBRUSH As Brush = New SolidBrush(Color.Black)
        Dim CURSORPT As PointF
        ' The first column starts BODYY to the right of the scaled left bound, clear of the logo.
        ' CURSORPT's X starts at 0 because each caption is drawn at TEXTX, not at the cursor.
        Dim TOPY As Single = BODYY + XX * PRatio
        Dim STARTY As Single = (YY + (5.0 * PRatio))
        Dim TEXTX As Single = TOPY
        CURSORPT = New PointF(0, STARTY)
        Dim LineCtr As Integer = 0

        ' Two columns of eight rows match the eight-row sizing. The second column starts halfway
        ' across the width right of the logo, less the projection shift.
        If AllignAddress = False Then
            HeaderField("Job Number: ", JOBID, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Company: ", OILCOMPANY, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Lease/Well: ", LEASE_WELL, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Location: ", strLocation, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Rig Name: ", RIGNAME, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("State/County: ", STATE + "/ " + COUNTY, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Country: ", Me.COUNTRY, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("API Number: ", APINAME, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            LineCtr = CInt(CURSORPT.Y) 'Last Line added here on first column
            TEXTX = TOPY + ((HeaderPic.Width * PRatio - BODYY) / 2.0) - StrIndSize.Width
            ' Each new column resets Y to the top row, while HeaderField draws the captions at the
            ' new TEXTX.
            CURSORPT.Y = STARTY
            HeaderField("Elevation (To MSL): ", Format(CType(STRUCTELEVATION, Double), "0.00") & " " & TempV, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("RKB: ", Format(CType(RKB, Double), "0.00") & " " & TempV, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Projection System: ", PROJECTIONSYSTEM, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Projection Group: ", PROJECTIONGROUP, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Projection Datum: ", PROJECTIONDATUM, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Magnetic Declination: ", DECLINATION, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Grid Convergence: ", CONVERGENCE, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Date: ", Today.ToLongDateString, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
        Else
            ' Three columns of five, six and five rows fit the six-row sizing. The second and
            ' third columns start at one third and two thirds of the width right of the logo, each
            ' less the projection shift.
            HeaderField("Job Number: ", JOBID, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Company: ", OILCOMPANY, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Lease/Well: ", LEASE_WELL, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Location: ", strLocation, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Rig Name: ", RIGNAME, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)

            TEXTX = TOPY + ((HeaderPic.Width * PRatio - BODYY) / 3.0) - StrIndSize.Width
            CURSORPT.Y = STARTY
            HeaderField("State/County: ", STATE + "/ " + COUNTY, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Country: ", Me.COUNTRY, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("API Number: ", APINAME, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Elevation (To MSL): ", Format(CType(STRUCTELEVATION, Double), "0.00") & " " & TempV, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("RKB: ", Format(CType(RKB, Double), "0.00") & " " & TempV, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Date: ", Today.ToLongDateString, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)

            TEXTX = TOPY + ((2.0 * (HeaderPic.Width * PRatio - BODYY)) / 3.0) - StrIndSize.Width
            CURSORPT.Y = STARTY
            HeaderField("Projection System: ", PROJECTIONSYSTEM, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Projection Group: ", PROJECTIONGROUP, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Projection Datum: ", PROJECTIONDATUM, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Magnetic Declination: ", DECLINATION, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            HeaderField("Grid Convergence: ", CONVERGENCE, FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)

        End If
        BoldFont.Dispose()
        BODYTEXTBRUSH.Dispose()

    End Sub

    Public Sub DrawFooter(ByVal GR As Graphics, ByVal Output As Outputto, ByVal Rect As Rectangle, ByVal LeftBound As Integer, ByVal TopBound As Integer)

        Try
            If FooterPic.Height < 10 Then FooterPic.Height = 10
            GR.TranslateTransform(LeftBound, TopBound)
            Dim PRatio As Double = CType(IIf(Output = Outputto.Screen, 1, Me.PrintRat), Double)
            Dim FontHeight, XX, YY As Single
            XX = 0 : YY = 0
            Dim picFooterY As Single = (FooterPic.Height) * PRatio
            Dim AllignAddress As Boolean = False
            DrawTheLogo(GR, CInt(XX), CInt(YY), FooterPic.Height * PRatio, PRatio, False, False)

            ' The right logo is placed one scaled footer height in from the right edge, so a logo
            ' that wide ends at Rect.Width.
            DrawTheLogo(GR, Rect.Width - (FooterPic.Height) * PRatio, YY, (FooterPic.Height * PRatio), PRatio, False, True)
            XX = 0

            ' Footer text uses a fixed 9 point size scaled by PRatio, not the fitted header size.
            Dim FONTSIZE As Single = 9 * PRatio
            Dim BoldFont As Font
            BoldFont = New Font(MyGraphs.Fontname, FONTSIZE, GETFontSTYLE("BOLD"))
            ' The product name shown depends on whether intViewer is the Field usage type.
            Dim strTextToPrint As String = My.Application.Info.Copyright + " " + My.Application.Info.CompanyName + " - " +
                                    CStr(IIf(Not intViewer = TypeUsage.Field, "HawkeyeRT™", "Hawkeye™")) + " " + String.Format("Version {0}", My.Application.Info.Version)
            Dim MySize As SizeF = GR.MeasureString("|", BoldFont)
            Dim strSise As SizeF = GR.MeasureString(strTextToPrint, BoldFont)
            FontHeight = MySize.Height
            Dim BODYTEXTBRUSH As Brush = New SolidBrush(Color.Black)
            Dim CURSORPT As PointF, TEXTX As Single
            ' Centres the text: an 800 pixel rectangle and a 300 pixel string give X = 250.
            ' BoldFont serves only this measurement, because HeaderField builds its own font.
            Dim TOPY As Single = XX + (Rect.Width - strSise.Width) / 2.0
            Dim STARTY As Single = (YY + (10.0 * PRatio))
            TEXTX = TOPY
            CURSORPT = New PointF(0, STARTY)
            Dim LineCtr As Integer = 0
            ' Passing an empty string rather than Nothing makes HeaderField draw the line as a
            ' bold caption followed by an empty value.
            HeaderField(strTextToPrint, "", FONTSIZE, BODYTEXTBRUSH, TEXTX, CURSORPT, GR, PRatio)
            BoldFont.Dispose()
            BODYTEXTBRUSH.Dispose()
        Catch ex As Exception
            Call LogException(ex, "", "")
        Finally
            GR.ResetTransform()
        End Try
    End Sub

    ''' <summary>
    ''' Shared paint handler for the header, footer and two border boxes, chosen by the sender's
    ''' name at run time, which Option Strict Off allows. Each case fills its background and draws
    ''' at origin 0,0 with Outputto.Screen, so PRatio is 1. GR is set to the event's Graphics first,
    ''' and the called routines receive it.
    ''' </summary>
    Private Sub HeaderPic_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim EMF_CURSORPOS As System.Drawing.Point
        GR = e.Graphics
        EMF_CURSORPOS.X = 0 : EMF_CURSORPOS.Y = 0

        Select Case sender.NAME.ToString.ToUpper

            Case "HEADERPIC"
                GR.FillRectangle(MyGraphs.colors.Color_header, HeaderPic.DisplayRectangle)
                GR.FillRectangle(Brushes.LightGray, New Rectangle(0, HeaderPic.Height - 6, HeaderPic.Width, 6))
                Dim HdrRct As Rectangle = HeaderPic.DisplayRectangle
                DrawHeader(GR, Outputto.Screen, HdrRct, 0, 0)

            Case "FOOTERPIC"
                GR.FillRectangle(MyGraphs.colors.Color_Footer, FooterPic.DisplayRectangle)
                Dim HdrRct As Rectangle = FooterPic.DisplayRectangle
                DrawFooter(GR, Outputto.Screen, HdrRct, 0, 0)

            Case "XYBORDER"
                GR.FillRectangle(MyGraphs.colors.Color_HorzBorder, XYBorder.DisplayRectangle)
                Dim Tstring1 As String, Rct1 As Rectangle
                Tstring1 = "West - East (" + QP_QuickPlotComponents.MyGraphs.HScale.ToString + " " + FeetorMeters() + "/Div)"
                FillBorder(XYBorder, e.Graphics, "South - North", Tstring1, 1, Outputto.Screen, EMF_CURSORPOS)
                ' DrawRectangle puts the bottom edge at Y plus Height, one pixel outside the
                ' client area, so the height is cut by 1 to keep that edge visible.
                Rct1 = XYBorder.DisplayRectangle : Rct1.Height = Rct1.Height - 1
                GR.DrawRectangle(Pens.Black, Rct1)

            Case "VERTBORDER"
                GR.FillRectangle(MyGraphs.colors.Color_VertBorder, VertBorder.DisplayRectangle)
                Dim Tstring1 As String
                ' The label adds the vertical scale, the length units and the project's VSP angle
                ' to two decimals.
                Tstring1 = "Vertical Section (" + QP_QuickPlotComponents.MyGraphs.VScale.ToString + " " + FeetorMeters() + "/Div) VSP: " + Format(CType(CurProject.VSPAngle, Double), "0.00") + "°"
                FillBorder(VertBorder, e.Graphics, "True Vertical Depth", Tstring1, 1, Outputto.Screen, EMF_CURSORPOS)
                GR.DrawRectangle(Pens.Black, VertBorder.DisplayRectangle)

        End Select
    End Sub

    ''' <summary>
    ''' Draws the outline of a 40 by 50 rectangle whose top-left corner is at 40,40.
    ''' </summary>
    Private Sub FillInfiniteRegion(ByVal e As PaintEventArgs)

        ' Create the base rectangle. 
        Dim baseRectangle As New Rectangle(40, 40, 40, 50)
        Dim baseRegion As New Region(baseRectangle)

        ' Turn this region into an infinite region to include all points outside of the rectangle. 
        baseRegion.MakeInfinite()
        e.Graphics.DrawRectangle(Pens.Black, baseRectangle)

    End Sub 'FillInfiniteRegion    
    ''' <summary>
    ''' Outlines a base rectangle in black and a second one in red, then fills the base minus their
    ''' overlap in blue. The base covers X 20 to 120 and Y 20 to 70, and the second starts at 90,30.
    ''' The blue fill therefore leaves out a 30 by 40 block from X 90 and Y 30 onward.
    ''' </summary>
    Public Sub Exclude_RectF_Example(ByRef Sender As Object, ByRef e As System.Windows.Forms.PaintEventArgs)
        ' Create the base Rectangle. 
        Dim baseRectangle = New Rectangle(20, 20, 100, 50)
        e.Graphics.DrawRectangle(Pens.Black, baseRectangle)

        ' Create the custom shape and region. 
        Dim customRectangle = New RectangleF(90, 30, 100, 50)
        ' Rectangle.Round converts the float rectangle for DrawRectangle; these values are already
        ' whole numbers, so nothing shifts.
        e.Graphics.DrawRectangle(Pens.Red, Rectangle.Round(customRectangle))

        Dim customRegion = New Region(baseRectangle)

        ' Exclude the RectangleF. 
        customRegion.Exclude(customRectangle)

        ' Fill the region to make it easy to see 
        Dim blueBrush = New SolidBrush(Color.Blue)
        e.Graphics.FillRegion(blueBrush, customRegion)
    End Sub

    ''' <summary>
    ''' Looks for the first empty box slot from index 11 upward. If every slot is taken,
    ''' intBoxNumber stays 11 and that slot's box is refilled. Slots below 11 are never chosen here.
    ''' </summary>
    Private Sub btnAddText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim intBoxNumber As Integer = 11
        For k As Integer = 11 To QP_QuickPlotComponents.BoxInformation.GetUpperBound(0)
            If QP_QuickPlotComponents.BoxInformation(k) Is Nothing Then
                intBoxNumber = k
                Exit For
            End If
        Next

        Dim strText As String = GetRTFContent("CUSTOMTEXT")
        SetRTBInformation(strText, intBoxNumber, True, New Size(300, 50))
    End Sub
    ''' <summary>
    ''' Shows RTF text in box slot i. If a control already exists for the slot, only the control's
    ''' content, size and visibility and the box's visibility change. Otherwise the box entry is
    ''' created with defaults when absent and given the size, text and visibility. A new control is
    ''' then built from that entry.
    ''' </summary>
    Private Sub SetRTBInformation(ByVal strText As String, ByVal i As Integer, ByVal blnVisible As Boolean, ByVal SizeFrame As Size)
        If RTBList IsNot Nothing AndAlso RTBList(i) IsNot Nothing Then
            RTBList(i).Visible = blnVisible

            If Not BoxInformation(i) Is Nothing Then
                BoxInformation(i).Visible = blnVisible
                With BoxInformation(i)
                    RTBList(i).Clear()
                    RTBList(i).Rtf = strText
                    RTBList(i).Width = SizeFrame.Width 'All these changes in Size are done by mouse move over event of Richtextbox!
                    RTBList(i).Height = SizeFrame.Height
                    RTBList(i).BringToFront()
                    RTBList(i).Refresh()

                End With
            End If
        Else
            ' A new box starts with Arial 9, black on white, at 100,500.
            If BoxInformation(i) Is Nothing Then
                BoxInformation(i) = New ClsLabels
                With BoxInformation(i)
                    .Font = New Font("Arial", 9, FontStyle.Regular)
                    .Location = New PointF(100, 500)
                    .forecolor = Color.Black
                    .Backcolor = Color.White
                End With
            End If
            With BoxInformation(i)
                .width = SizeFrame.Width
                .Height = SizeFrame.Height
                .rtf = ""
                .rtf = strText
                .Visible = blnVisible
                ' The clamp follows the assignments, so a request of 300 by 10 leaves a 300 by 20
                ' box, which the control then copies.
                If .width < 20 Then .width = 20
                If .Height < 20 Then .Height = 20
            End With

            If RTBList(i) Is Nothing Then
                ' Adding the control to the form's Controls lets it show and paint with the form.
                RTBList(i) = New RichTextBoxPrintCtrl(i)
                Me.Controls.Add(RTBList(i))
            End If
            If Not RTBList(i) Is Nothing Then
                With BoxInformation(i)
                    RTBList(i).Clear()
                    RTBList(i).Rtf = .rtf
                    ' The box location is a PointF; its coordinates are converted to Integer, with
                    ' rounding, for the control's Point.
                    RTBList(i).Location = New Point(.Location.X, .Location.Y)
                    RTBList(i).BackColor = .Backcolor
                    RTBList(i).Width = .width
                    RTBList(i).Height = .Height
                    RTBList(i).Visible = .Visible
                    RTBList(i).BringToFront()
                    RTBList(i).Refresh()

                End With
            End If
        End If
    End Sub
End Class
