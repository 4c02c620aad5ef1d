' Builds the printed quick-plot report: checks numeric entries, saves a screenshot of the 3D view,
' shows a print preview, and for each page draws the header, footer, plot sections, picture boxes
' and rich text boxes, scaled from screen pixels and centred on the paper. CreateReport sets
' PrintRat and Image3DPath before the preview, and document_PrintPage reads both and stores the
' page's Graphics in GR, which Draw3DPictureBox then draws on, so that method needs the page
' handler to have run first. DrawingPrintPlot is true only while a page is being drawn, and
' DrawRTBs checks it before calling FormatRangeDone. After the preview closes, the on-screen plots
' are redrawn for the current display type.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.IO
Imports ClassGyro
Imports CommonHawkeyeClasses.HawkeyeCommandLine
Imports HawkEye.PSLib

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

#Region "Variables"


#End Region

    ''' <summary>
    ''' Checks four text boxes as they lose focus; rejected text is cleared, a message is shown and
    ''' e.Cancel keeps the focus in the box.
    ''' </summary>
    Private Sub MaxTVD_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MaxTVD.Validating, txtToMD.Validating, txtfromMD.Validating, txtMagtoHS.Validating

        ' While StartForm is set, as Button6_Click does around CreateReport, no entry is checked
        ' at all.
        If StartForm Then Return

        ' Empty text is not numeric, so a cleared box is rejected here just like letters.
        If IsNumeric(sender.text) Then
            ' The match on the control name is exact, so "MaxTVD" passes any number unchanged.
            Select Case sender.name
                Case "MaxTVD"

                Case "TXTVSP"
                    ' Both ends are excluded: -359.9 and 359.9 pass, while -360 and 360 are
                    ' cleared.
                    If CSng(sender.text) <= -360 Or CSng(sender.text) >= 360 Then
                        sender.text = ""
                        e.Cancel = True
                        MsgBox("VSP is between 0° and less than 360°")
                    End If

                Case "txtMagtoHS"
                    ' The limit is inclusive: 85 is accepted and 85.1 is cleared.
                    If Val(sender.text) > 85 Then
                        sender.text = ""
                        e.Cancel = True
                        MsgBox("Realistically, one should steer with magnetic north below ten degrees inclination.")
                    End If
            End Select
        Else
            sender.TEXT = ""
            e.Cancel = True
            MsgBox("None-Numeric values have been entered")
        End If

    End Sub


    ''' <summary>
    ''' Empties Counts and holds StartForm true for the whole report, so the validation handler
    ''' above returns at once meanwhile; CreateReport catches its own exceptions, so StartForm is
    ''' always reset afterwards.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As Object, ByVal e As EventArgs)

        Counts.Width = 0
        Counts.Height = 0
        StartForm = True

        CreateReport()
        StartForm = False

    End Sub

    ''' <summary>
    ''' Sets the screen-to-page scale, captures the 3D view to a file, shows the preview when
    ''' ShowPrintPreview is true (the page handler draws each page from these values), then redraws
    ''' the on-screen plots.
    ''' </summary>
    Private Sub CreateReport(Optional ShowPrintPreview As Boolean = True)

        Try

            'Correction ratio between printer DPI and screen DPI: the page is drawn in hundredths of an inch, the screen in pixels
            Using g As Graphics = CreateGraphics()
                ' At 96 dpi PrintRat is 100 / 96 ≈ 1.0417, so a control 480 pixels wide prints 500
                ' hundredths, or five inches.
                PrintRat = 100 / g.DpiX
            End Using
            Screen_Printer_Ratio = PrintRat
            ' Draw3DPictureBox reads this file back while drawing the page.
            Image3DPath = ApplicationPath & "\tempShot.bmp"

            LT_Viewer.frm3D.RenderTV(0, True) ' 08/18/2018
            LT_Viewer.frm3D.RenderTV(0, True) ' 08/18/2018
            LT_Viewer.frm3D.RenderTV(0, True) ' 08/18/2018

            ' When no file gets written here, Draw3DPictureBox finds no file and skips the 3D box.
            TV8.ScreenShot(Image3DPath)

            ' With ShowPrintPreview false no page is drawn; only the screenshot and the redraw
            ' below take place.
            If ShowPrintPreview Then

                ' A new dialog is built each time, because the one from the previous report is
                ' disposed and set to Nothing below.
                InitializePrintPreviewDialog()

                With PD
                    .DocumentName = "Quick_Plot" ' used in print queue monitor
                End With
                With PrintPreviewDialog1
                    .Document = PD
                    ' ShowDialog blocks until the preview closes, and the page handler runs while
                    ' the preview renders.
                    .ShowDialog()
                End With

                PrintPreviewDialog1.Dispose()
                PrintPreviewDialog1 = Nothing

            End If

            ' The on-screen plots are redrawn for the chosen display type after the preview,
            ' whether or not it was shown.
            If MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then
                UpdateTCPlot()
            Else
                UpdateVertPlot()
                UpdateXYPlot()
            End If


        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Print From QuickPlot")
        Finally
            cEventHelper.RemoveAllEventHandlers(PrintPreviewDialog1)
            cEventHelper.RemoveAllEventHandlers(PD)
        End Try
    End Sub

    ''' <summary>
    ''' Draws one report page. It stores e.Graphics in GR for the helpers and keeps DrawingPrintPlot
    ''' set until the Finally block clears it, even on failure.
    ''' </summary>
    Private Sub document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)

        DrawingPrintPlot = True
        Try

            ' Rat pairs the landscape multiply below with the divide near the end, so PrintRat is
            ' unchanged once the page is done; with Rat at 1 both steps change nothing.
            Dim Rat As Single = 1

            GR = e.Graphics

            Dim StartX As Integer
            Dim StartY As Integer

            'Middle with in page adjustments
            Dim PageSettings1 As PageSettings = PD.DefaultPageSettings

            'Set print resolution as printer resolution
            PageSettings1.PrinterResolution.Kind = PrinterResolutionKind.High

            'Set landscape as what user set it
            PageSettings1.Landscape = MyGraphs.Landscape

            Dim PageType As String = ""
            Dim Xinches As String = ""
            Dim Yinches As String = ""

            ' Paper name and size in inches come from fields 3 to 5, with Letter, 8.5 and 11 as
            ' defaults; text that is not a number makes CDbl throw, and the outer handler logs it
            ' and the page stays blank.
            GetParameterToField3(3, PageType, "Letter")
            GetParameterToField3(4, Xinches, "8.5")
            GetParameterToField3(5, Yinches, "11")

            ' PaperSize counts in hundredths of an inch, so the defaults give 850 by 1100.
            PageSettings1.PaperSize = New PaperSize(PageType, CDbl(Xinches) * 100, CDbl(Yinches) * 100)

            'Printable area for page
            Dim Bnds As RectangleF = PD.DefaultPageSettings.PrintableArea
            ' Mono gives the printer no printable area: the paper stands for it.
            If Bnds.IsEmpty Then Bnds = New RectangleF(0, 0, PD.DefaultPageSettings.PaperSize.Width, PD.DefaultPageSettings.PaperSize.Height)

            ' The centring below is worked out in page units; for example, in portrait with a
            ' printable width of 800, HardMarginX 25 and a header of 700 pixels (729 units),
            ' StartX is (800 + 25 - 729) / 2 = 48. With a footer bottom of 960 pixels (1000 units)
            ' on 1100-high paper, StartY is 50. In landscape, the printable height and the paper
            ' width take the place of width and height.
            If PageSettings1.Landscape Then

                PrintRat *= Rat

            End If

            'The total height for survey data
            Dim TotalHeightMM As Single = FooterPic.Bottom * PrintRat

            'Get starting points (top left corner of page)
            If PageSettings1.Landscape Then

                'Center of X
                StartX = CInt((Bnds.Height + PageSettings1.HardMarginY - (HeaderPic.Width * PrintRat)) / 2)
                'Center on paper
                StartY = CInt((PD.DefaultPageSettings.PaperSize.Width - TotalHeightMM) / 2)
            Else
                'Center of X
                StartX = CInt((Bnds.Width + PageSettings1.HardMarginX + (-HeaderPic.Width * PrintRat)) / 2)
                'Center on paper
                StartY = CInt((PD.DefaultPageSettings.PaperSize.Height - TotalHeightMM) / 2)
            End If

            ' Only the local reference is dropped here.
            PageSettings1 = Nothing

            ' Each rectangle is the control's form position and size in pixels times PrintRat,
            ' plus the page offset; the plot pictures add their border's Left and Top because they
            ' sit inside it. For example, VertBorder.Left 10 with VertsecPic.Left 5 gives 15 ×
            ' 1.0417 + 48 ≈ 63.6, which rounds to 64.
            Dim RectH As Rectangle = New Rectangle(StartX, StartY, CInt(HeaderPic.Width * PrintRat), CInt(HeaderPic.Height * PrintRat))
            Dim RectF As Rectangle = New Rectangle(StartX, CInt(FooterPic.Top * PrintRat + StartY), CInt(FooterPic.Width * PrintRat), CInt(FooterPic.Height * PrintRat))
            Dim RectVs As Rectangle = New Rectangle(CInt(VertBorder.Left * PrintRat + StartX), CInt(VertBorder.Top * PrintRat + StartY), CInt(VertBorder.Width * PrintRat), CInt(VertBorder.Height * PrintRat))
            Dim RectB As Rectangle = New Rectangle(CInt((VertBorder.Left + VertsecPic.Left) * PrintRat + StartX), CInt((VertBorder.Top + VertsecPic.Top) * PrintRat + StartY), CInt(VertsecPic.Width * PrintRat), CInt(VertsecPic.Height * PrintRat))
            Dim RectXB As Rectangle = New Rectangle(CInt(XYBorder.Left * PrintRat + StartX), CInt(XYBorder.Top * PrintRat + StartY), CInt(XYBorder.Width * PrintRat), CInt(XYBorder.Height * PrintRat))
            Dim RectB3 As Rectangle = New Rectangle(CInt((XYBorder.Left + XYPLOTPic.Left) * PrintRat + StartX), CInt((XYBorder.Top + XYPLOTPic.Top) * PrintRat + StartY), CInt(XYPLOTPic.Width * PrintRat), CInt(XYPLOTPic.Height * PrintRat))
            ' The traveling-cylinder box sits right under the header and uses the vertical
            ' border's size.
            Dim RectO As Rectangle = New Rectangle(StartX, CInt(HeaderPic.Height * PrintRat + StartY), CInt(VertBorder.Width * PrintRat), CInt(VertBorder.Height * PrintRat))

            Dim UL As Point

            'header
            UL.X = HeaderPic.Left
            UL.Y = HeaderPic.Top
            ' When the Bool flag is set the box is plain white; otherwise it takes the configured
            ' header fill.
            GR.FillRectangle(IIf(MyGraphs.colors.Bool_header, Brushes.White, MyGraphs.colors.Color_header), RectH)
            GR.DrawRectangle(Pens.Black, RectH)
            DrawHeader(GR, Outputto.Printer, RectH, UL.X + StartX, UL.Y + StartY)

            'Footer
            GR.DrawRectangle(Pens.Black, StartX, CInt((FooterPic.Top * PrintRat) + StartY), (FooterPic.Width * PrintRat), (FooterPic.Height * PrintRat))
            DrawFooter(GR, Outputto.Printer, RectF, UL.X + StartX, UL.Y + CInt(FooterPic.Top * PrintRat + StartY))

            ' Every display type except the traveling cylinder draws the section plot, and the
            ' plan view unless the type is vertical-only, then the picture boxes and text boxes;
            ' the traveling cylinder draws a single box.
            If MyGraphs.PlotDisplayType <> PlotDisplay.Traveling_Cylinder Then

                'Vert Section headers box
                GR.FillRectangle(IIf(MyGraphs.colors.Bool_VertBorder, Brushes.White, MyGraphs.colors.Color_VertBorder), RectVs)

                UL.X = RectVs.Left
                UL.Y = RectVs.Top
                GR.DrawRectangle(Pens.Black, RectVs)

                ' Horizontal types label this border with plan axes; the other types label it with
                ' depth and section, showing the scale and the VSP angle to two decimals, for
                ' example VScale 100 and an angle of 45 give "(100 <unit>/Div) VSP: 45.00°".
                Select Case MyGraphs.PlotDisplayType

                    Case PlotDisplay.Horizontal_LandScape, PlotDisplay.Horizontal_Portrait

                        'Fill the vert section header box
                        FillBorder(VertBorder, GR, "South - North", "West - East", 1.0!, Outputto.Printer, UL)

                    Case Else

                        'Fill the vert section header box
                        FillBorder(VertBorder, GR, "True Vertical Depth", "Vertical Section (" & MyGraphs.VScale.ToString() & " " & FeetorMeters() & "/Div) VSP: " & Format(CDbl(CurProject.VSPAngle), "0.00") & "°", 1.0!, Outputto.Printer, UL)

                End Select

                'Vert Section plot area
                GR.FillRectangle(IIf(MyGraphs.colors.Bool_Vertbackground, Brushes.White, MyGraphs.colors.Color_VertBackground), RectB)
                GR.DrawRectangle(Pens.Black, RectB)

                'Paint Vert screen
                Dim ClipReg As Region = New Region(RectB)
                ' Replace discards any earlier clip. Header and footer are drawn before any clip
                ' is set; the section's clip goes after its paint, since the plan's border lies outside it,
                ' and the plan view keeps its clip until DrawPBs sets its own.
                GR.SetClip(RectB, Drawing2D.CombineMode.Replace)
                PaintVertScreen(GR, Outputto.Printer, RectB)
                GR.ResetClip()
                ClipReg.Dispose()

                ' Vertical-only types stop after the section; every other type also draws the plan
                ' view.
                Select Case MyGraphs.PlotDisplayType

                    Case PlotDisplay.Vertical_LandScape, PlotDisplay.Vertical_Portrait
                        'nothing to be done here

                    Case Else

                        'XY Plane border
                        GR.FillRectangle(IIf(MyGraphs.colors.Bool_HorzBorder, Brushes.White, MyGraphs.colors.Color_HorzBorder), RectXB)
                        GR.DrawRectangle(Pens.Black, RectXB)
                        UL.X = RectXB.Left
                        UL.Y = RectXB.Top

                        'fill the Horz Plane header box
                        FillBorder(XYBorder, GR, "South - North", "West - East", 1.0!, Outputto.Printer, UL)

                        'XY Plane background
                        GR.FillRectangle(IIf(MyGraphs.colors.Bool_HorzBackground, Brushes.White, MyGraphs.colors.Color_HorzBackground), RectB3)
                        ' The inner frame of the plan uses the configured colour instead of black.
                        GR.DrawRectangle(New Pen(MyGraphs.colors.Color_Innerframe), RectB3)

                        'Paint XY Screen
                        ClipReg = New Region(RectB3)
                        GR.SetClip(RectB3, Drawing2D.CombineMode.Replace)
                        PaintXYScreen(GR, Outputto.Printer, RectB3)
                        ClipReg.Dispose()

                End Select

                'Paint the pictureboxes
                DrawPBs(e, GR, StartX, StartY)

                'Paint the richtextboxes
                DrawRTBs(e, GR, StartX, StartY)

            Else

                'Traveling cylinder
                GR.FillRectangle(Brushes.White, RectO)
                GR.DrawRectangle(Pens.Black, RectO)
                PaintTravelingCylinder(GR, Outputto.Printer, RectO)

            End If

            ' The 3D image is drawn last, so it lies on top of anything already in PBList(3)'s
            ' slot; for the cylinder it needs a nonzero TC3dPos, and for other types it needs
            ' Show3DBox.
            If PBList(3) IsNot Nothing Then
                If MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then
                    If MyGraphs.TC3dPos <> 0 Then
                        'Draw the 3d image
                        Draw3DPictureBox(StartX, StartY)
                    End If
                Else
                    If MyGraphs.Show3DBox Then
                        Draw3DPictureBox(StartX, StartY)
                    End If
                End If
            End If

            ' This test uses MyGraphs.Landscape, the same value that was copied into the page
            ' settings, so it always undoes the earlier multiply.
            If MyGraphs.Landscape Then
                PrintRat /= Rat
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "PrintPage")
        Finally
            DrawingPrintPlot = False
        End Try

    End Sub

    ''' <summary>
    ''' Stretches the saved 3D screenshot into PBList(3)'s scaled rectangle, clips to that rectangle
    ''' and frames it with a 2-unit black line. Mx and Myy are the page offsets, and GR must already
    ''' hold the page's Graphics.
    ''' </summary>
    Public Sub Draw3DPictureBox(ByVal Mx As Integer, ByVal Myy As Integer)

        ' When no screenshot exists, nothing is drawn, not even the frame.
        If Not File.Exists(Image3DPath) Then Return
        Dim img As Image = Image.FromFile(Image3DPath, True)

        Dim PB As PBPrintCtrl = PBList(3)
        Dim StartSection As RectangleF = New RectangleF(0, 0, img.Width, img.Height)
        ' For example, Left 100 and Top 200 at PrintRat 1.0417 with offsets 48 and 50 place the
        ' box at about (152.2, 258.3).
        Dim EndSection As RectangleF = New RectangleF((PB.Left * PrintRat) + Mx, (PB.Top * PrintRat) + Myy, (PB.Width * PrintRat), (PB.Height * PrintRat))

        'Set the clip for the picturebox
        GR.SetClip(EndSection, Drawing2D.CombineMode.Replace)

        'Change image file to picturebox size
        Dim bm As Image = New Bitmap(Image3DPath)

        'correct display point to major ticks
        Dim iTX As Integer = 0
        Dim iTY As Integer = 0

        'Draw the strech and transposed image onto grid
        GR.DrawImage(bm, EndSection)

        'Draw a box around the image
        GR.DrawRectangle(New Pen(Color.Black, 2), (PB.Left * PrintRat) + Mx, (PB.Top * PrintRat) + Myy, (PB.Width * PrintRat), (PB.Height * PrintRat))
        ' Both images keep the file open until they are disposed, and releasing them lets the next
        ' report overwrite the screenshot.
        bm.Dispose()
        img.Dispose()

    End Sub

    ''' <summary>
    ''' Builds a fresh preview dialog with a small starting size and a minimum size, and wires the
    ''' Print button of its toolbar.
    ''' </summary>
    Private Sub InitializePrintPreviewDialog()

        Me.PrintPreviewDialog1 = New PrintPreviewDialog()

        PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        PrintPreviewDialog1.Location = New System.Drawing.Point(29, 29)
        PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        PrintPreviewDialog1.MinimumSize = New Size(375, 250)
        PrintPreviewDialog1.UseAntiAlias = True
        ' Mono's preview leaves its Print button (tag 0) without work: it prints the plot to the chosen printer here,
        ' through a standard controller (the preview's own would draw the page into the preview again).
        For Each bar As ToolBar In PrintPreviewDialog1.Controls.OfType(Of ToolBar)()
            AddHandler bar.ButtonClick, Sub(s, a)
                                            ' Only the button whose tag is 0 prints; every other
                                            ' toolbar button keeps its normal behaviour.
                                            If Not Equals(a.Button.Tag, 0) Then Return
                                            ' A StandardPrintController sends the pages to the
                                            ' printer without the preview's own rendering.
                                            PD.PrintController = New StandardPrintController
                                            PD.Print()
                                            PrintPreviewDialog1.Document = PD
                                        End Sub
        Next

    End Sub

    ''' <summary>
    ''' Draws each visible picture box at its scaled page position, clipped to its bounds grown by 2
    ''' on each side, so that lines on the edge still show; for example, a 100 by 50 box gets a 104
    ''' by 54 clip. When one box fails, the error is logged and the loop goes on to the next box.
    ''' </summary>
    Public Sub DrawPBs(ByVal e As PrintPageEventArgs, ByVal GR As Graphics, ByVal mx As Integer, ByVal Myy As Integer)

        For i = 0 To PBList.GetUpperBound(0)

            If PBList(i) Is Nothing OrElse PBList(i).Visible = False Then Continue For

            Try

                With PBList(i)

                    Dim Bnds As Rectangle = New Rectangle(CInt((.Left * PrintRat) + mx), CInt((.Top * PrintRat) + Myy), CInt((.Width * PrintRat)), CInt((.Height * PrintRat)))

                    Dim Bnds2 As Drawing.RectangleF = Drawing.RectangleF.Inflate(Bnds, 2, 2)

                    GR.SetClip(Bnds2, Drawing2D.CombineMode.Replace)
                    PaintPB(PBList(i), GR, .strObject, Outputto.Printer, Bnds, CInt(.Left * PrintRat + mx), (CInt(.Top * PrintRat + Myy)), False, Nothing, PBList(i).ImagePath)

                End With

            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            Finally

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Prints each visible rich text box at its scaled position, first scaling the RTF font sizes
    ''' by PrintRat and putting the original RTF back afterwards.
    ''' </summary>
    Public Sub DrawRTBs(ByVal e As PrintPageEventArgs, ByVal GR As Graphics, ByVal mx As Integer, ByVal Myy As Integer)

        Dim fStart As DateTime = Now
        Dim checkPrint As Integer
        Dim Section As String
        Dim SectionGiant As String


        'display each RTB in RTB control array
        For i = 0 To RTBList.GetUpperBound(0)

            If RTBList(i) Is Nothing OrElse RTBList(i).Visible = False Then Continue For
            checkPrint = 0
            Section = RTBList(i).Rtf
            SectionGiant = RTBList(i).Rtf

            ' The first pass marks each \fs size from 10 to 100 so that the second pass rescales
            ' each one only once; a size that was already scaled, such as 12 turning into 13,
            ' can't be matched again when ii later reaches 13. Sizes below 10 are left as they
            ' are.
            For ii As Integer = 10 To 100 'not more than 100 size, and have to be atleast 15 to get rid of 10
                SectionGiant = Replace(SectionGiant, "\fs" & ii, "\fs!@" & ii & "*")
            Next
            ' Decimal.ToInt32 truncates: at PrintRat 1.0417, \fs24 becomes \fs25 (25.0) and \fs20
            ' becomes \fs20 (20.83).
            For ii As Integer = 10 To 100 'not more than 100 size, and have to be atleast 15 to get rid of 10
                SectionGiant = Replace(SectionGiant, "\fs!@" & ii & "*", "\fs" & Decimal.ToInt32(ii * PrintRat))
            Next

            Try
                ' The scaled RTF is on the control only while it prints; the Finally block
                ' restores the original even when printing throws.
                RTBList(i).Rtf = SectionGiant
                With RTBList(i)

                    Dim Bnds As Rectangle = New Rectangle(CInt((.Left * PrintRat) + mx), CInt((.Top * PrintRat) + Myy), CInt((.Width * PrintRat)), CInt((.Height * PrintRat)))
                    Dim Bnds2 As Drawing.RectangleF = Drawing.RectangleF.Inflate(Bnds, 2, 2)

                    GR.SetClip(Bnds2, Drawing2D.CombineMode.Replace)

                    GR.FillRectangle(New SolidBrush(.BackColor), Bnds)

                    checkPrint = .Print(checkPrint, .TextLength, e, CInt((.Left * PrintRat) + mx), CInt((.Top * PrintRat) + Myy), CInt((.Width * PrintRat)), CInt((.Height * PrintRat)))

                    GR.DrawRectangle(New Drawing.Pen(Color.Black, 1), Bnds)

                End With

            Catch ex As Exception
                LogException(ex, "", "")
            Finally
                RTBList(i).Rtf = Section
                ' FormatRangeDone is called only when the call comes from the page handler.
                If DrawingPrintPlot Then RTBList(i).FormatRangeDone()
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Draws a logo centred in an intHeader-sized square at X, Y, scaled to 80% of that square. The
    ''' header slot shows the company logo when CompanyOnHeader is set and the client logo
    ''' otherwise, and the other slot gets the other one.
    ''' </summary>
    Private Sub DrawTheLogo(ByRef GR As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal intHeader As Integer, ByVal Scale As Double, ByVal IsHeader As Boolean, ByVal IsBRATAFENLogo As Boolean)

        Dim LogoPath As String = ""

        If IsHeader Then ' print Header logo
            If CompanyOnHeader Then
                LogoPath = CompanyLogoFilename
            Else
                LogoPath = ClientLogoFilename
            End If
        Else
            If CompanyOnHeader Then
                LogoPath = ClientLogoFilename
            Else
                LogoPath = CompanyLogoFilename
            End If
        End If

        ' This fixed file replaces either choice whenever IsBRATAFENLogo is set.
        If IsBRATAFENLogo Then LogoPath = ApplicationPath & "\LOGOS\Pdti72.gif" ' always print BRATAFEN LOGO - "Scale" forces correct size for DPI

        ' An empty path or a missing file draws nothing.
        If LogoPath = "" Then Exit Sub
        If File.Exists(LogoPath) = False Then Exit Sub

        Dim img As Image = New Bitmap(LogoPath)
        Dim pxeFilewidth As Integer = CInt(img.PhysicalDimension.Width)
        Dim pxeFileHeight As Integer = CInt(img.PhysicalDimension.Height)
        Dim OutputWidth As Integer = 0
        Dim OutputHeight As Integer = 0
        ' to get the width and height "ByRef" parameters:
        GetScaleImage(CInt(intHeader * 0.8), pxeFilewidth, pxeFileHeight, OutputWidth, OutputHeight)
        '    decided to size the graphic box * 0.8 so graphic does not overlap boarders
        Dim OutputX As Integer = CInt(X + Math.Abs((CInt(intHeader - OutputWidth) / 2)))
        '                            make the white space devided by 2 for the left and right side of picture
        Dim OutputY As Integer = CInt(Y + Math.Abs((CInt(intHeader - OutputHeight) / 2)))
        '                               make the white space devided by 2 for the top and bottom side of picture
        GR.DrawImage(img, OutputX, OutputY, OutputWidth, OutputHeight)
        img.Dispose()

    End Sub

    ''' <summary>
    ''' Fits the longer side to MaxSize and scales the other side to keep the aspect ratio; a square
    ''' image takes the height branch. For example, 300 by 150 with MaxSize 80 gives 80 by 40.
    ''' </summary>
    Private Sub GetScaleImage(ByVal MaxSize As Integer, _
                              ByVal OriginalWidth As Integer, _
                              ByVal OriginalHeight As Integer, _
                              ByRef OutputWidth As Integer, _
                              ByRef OutputHeight As Integer)

        Dim OriginalSize As Integer = Math.Max(OriginalHeight, OriginalWidth)

        If OriginalSize = OriginalHeight Then

            OutputHeight = MaxSize
            OutputWidth = CInt(OriginalWidth / OriginalHeight * OutputHeight)

        Else

            OutputWidth = MaxSize
            OutputHeight = CInt(OriginalHeight / OriginalWidth * OutputWidth)

        End If

    End Sub

    ''' <summary>
    ''' Opens the plot colour chooser modally and disposes it once it closes.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As Object, ByVal e As EventArgs)

        QP_ColorChooser1.ShowDialog()
        QP_ColorChooser1.Dispose()

    End Sub

End Class
