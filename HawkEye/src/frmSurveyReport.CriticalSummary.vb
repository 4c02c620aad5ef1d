' Prints the critical-summary section of a survey report: a boxed title naming the reference
' curve, a banded three-row column heading, then one line for each comparison row flagged as a
' minimum SF, ES or CC. Column positions come from the relative Width weights in the form-level
' heading arrays, scaled to the print area, and those same widths place both the heading text and
' the body cells. Vertical position travels through CursorPT, which DRAWTHETEXT returns after each
' string, and through LineY, which the caller gets back by reference. Platform/pad names and slot
' names are looked up in the 3D viewer's target dataset.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports HawkEye.Classes
Imports HawkEye.GeneralModule
Imports HawkEye.Classes.Utils
Imports HawkEye.Dataset_Target

Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks Comprows from StartSurv through its upper bound and prints only flagged rows. Any
    ''' exception ends the section early, and whatever was already drawn stays on the page. RightX
    ''' is recomputed for each column before it is used.
    ''' </summary>
    Private Sub PrintCriticalSummary(ByRef Comprows() As DataRow, ByRef e As Printing.PrintPageEventArgs, _
                                     ByRef CursorPT As PointF, ByVal FPsize As Single, _
                                    ByVal TBRUSH As SolidBrush, ByRef LineY As Integer, _
                                    ByVal RightX As Integer, ByVal IsReport As Boolean)


        Try

            '-----header
            Dim RetS As String = GetSetting(strAppName, "Colors", "HeadColBackColor", Color.White.ToArgb)
            Dim RC As Color = Color.FromArgb(CInt(RetS))
            Dim HeadColBackBrush As New SolidBrush(RC)

            ' This holds the upper bound, not the count, so the row loop includes this index.
            Dim CommentCount As Integer = Comprows.GetUpperBound(0)
            Dim k As Integer
            Dim j As Integer
            Dim ColOffset As Integer
            Dim CurveID As Integer
            Dim ix As Integer
            Dim ProximitySeps As ProximityStuff
            Dim HCRWidth As Integer, HCRWidths() As Integer
            Dim HeadingHeight As Integer, HeadingWidths() As Single, CellWidths() As Single
            Dim ColCount As Integer
            Dim ColX As Integer, MidColX As Integer, ColW As Double
            Dim PrevSurvey As String
            Dim CurSurvey As String
            Dim strName As String
            Dim StrStructID As String
            Dim StrSlotID As String
            Dim SlotRow As Dataset_Target.SlotsRow
            Dim StructRow As Dataset_Target.StructRow
            Dim strWellHeader As String
            Dim InfoStation1 As InfoStation, InfoStation2 As InfoStation
            Dim RowStartIndex As Integer
            Dim boxRectangle As Rectangle
            Dim LevelBrush As SolidBrush

            HCRWidth = 0
            RowStartIndex = 0
            ' ReDim replaces the form-level heading arrays with fresh ones. HCR0 holds the 4 group
            ' captions and HCR1 holds the 8 column captions.
            ReDim HCR0(3), HCR1(7), HCR2(7), CRHeadings(7)
            ' Widths are relative weights. HCR0 sums to 50+20+20+35 = 125, the same as HCR1. This
            ' makes each group span its columns: 50 is the slot column, 20 is From+To MD, 20 is
            ' Centers+Ellipses, and 35 is N-Plane+SF+Criticality.
            HCR0(0).Itemstr = "OFFSET WELL" : HCR0(0).ItemIndex = 0 : HCR0(0).Width = 50
            HCR0(1).Itemstr = "DEPTHS" : HCR0(1).ItemIndex = 1 : HCR0(1).Width = 20
            HCR0(2).Itemstr = "DISTANCES BETWEEN" : HCR0(2).ItemIndex = 2 : HCR0(2).Width = 20
            HCR0(3).Itemstr = "ANALYSIS" : HCR0(3).ItemIndex = 3 : HCR0(3).Width = 35
            ' These captions, trailing spaces included, are matched exactly by the Select Case in
            ' the row loop. If a caption changes here, its column prints nothing.
            HCR1(0).Itemstr = "Slot - Wellname " : HCR1(0).ItemIndex = 0 : HCR1(0).Width = 50
            HCR1(1).Itemstr = "From MD " : HCR1(1).ItemIndex = 1 : HCR1(1).Width = 10
            HCR1(2).Itemstr = "To MD " : HCR1(2).ItemIndex = 2 : HCR1(2).Width = 10
            HCR1(3).Itemstr = "Centers " : HCR1(3).ItemIndex = 3 : HCR1(3).Width = 10
            HCR1(4).Itemstr = "Ellipses " : HCR1(4).ItemIndex = 4 : HCR1(4).Width = 10
            HCR1(5).Itemstr = "-/+ N-Plane " : HCR1(5).ItemIndex = 5 : HCR1(5).Width = 8
            HCR1(6).Itemstr = "SF " : HCR1(6).ItemIndex = 6 : HCR1(6).Width = 7
            HCR1(7).Itemstr = "Criticality / Warning " : HCR1(7).ItemIndex = 7 : HCR1(7).Width = 20

            For CurveID = 0 To CInt(HCR1.GetUpperBound(0))
                CRHeadings(CurveID) = Trim(HCR1(CurveID).Itemstr)
            Next

            Dim LenWord As String
            ' LENUNIT selects feet, otherwise metres. The unit label forms the second heading row
            ' under each length column.
            LenWord = IIf(LENUNIT, "(Ft)", "(m)")
            Dim DepWord As String = strDegPerLen
            HCR2(0).Itemstr = ""
            HCR2(1).Itemstr = LenWord
            HCR2(2).Itemstr = LenWord
            HCR2(3).Itemstr = LenWord
            HCR2(4).Itemstr = LenWord
            HCR2(5).Itemstr = LenWord
            HCR2(6).Itemstr = ""
            HCR2(7).Itemstr = ""

            ' ColCount is the highest column index, so there are eight columns (0 to 7).
            ColCount = 7

            ReDim HCRWidths(ColCount), CellWidths(3), HeadingWidths(ColCount)

            'reset the header widths
            If ColCount > 0 Then
                ' Sums the column weights. With the values above, HCRWidth is 125.
                For CurveID = 0 To ColCount
                    HCRWidth = HCRWidth + HCR1(CurveID).Width
                Next

                For k = 0 To ColCount
                    strWellHeader = HCR1(k).Itemstr.Trim

                    ' Each column gets its share of the print width. For example, with
                    ' intPrintAreaWidth = 705 the slot column is 50/125*700 = 280 and SF is
                    ' CInt(7/125*700) = CInt(39.2) = 39. Because of rounding, the columns may not
                    ' add up exactly to the full width.
                    HeadingWidths(k) = CInt((HCR1(k).Width / HCRWidth) * (intPrintAreaWidth - 5))

                Next
            End If


            HeadingHeight = (CursorPT.Y)
            ColW = (intPrintAreaWidth - 10) / (ColCount + 1)

            ' The title box is 25 units high and starts 3 above the current cursor.
            Dim X0 As Integer = marginLeft + 1
            Dim Y0 As Integer = HeadingHeight - 3
            Dim X1 As Integer = X0 + (intPrintAreaWidth - 2)
            LevelBrush = New SolidBrush(Color.LightCoral)
            boxRectangle = New Rectangle(X0, Y0, intPrintAreaWidth - 2, 25)
            GR.DrawRectangle(Pens.Black, boxRectangle)

            GR.DrawLine(Pens.Black, X1, Y0, X1, Y0 + 25)

            ' RefCurveID is converted to a string because CurXSurveys is keyed by string.
            CursorPT = DRAWTHETEXT("SUMMARY OF MINIMUMS for ES (Ellipse Separation), SF (Separation Factor) and CC (Center to Center) from: " + CurXSurveys(CStr(RefCurveID)).Curvename, "BOLD", "ARIAL", 7, TBRUSH, "LEFT", X0, HeadingHeight + 3)

            HeadingHeight = CursorPT.Y + 3

            ' The band is filled before its border is drawn, so the fill does not cover the
            ' border. The height of 38 covers the three heading rows.
            GR.FillRectangle(HeadColBackBrush, New Rectangle(marginLeft + 1, HeadingHeight - 3, intPrintAreaWidth - 2, 38))
            HeadColBackBrush.Dispose()
            LevelBrush.Dispose()


            GR.DrawRectangle(Pens.Black, New Rectangle(marginLeft + 1, HeadingHeight - 3, intPrintAreaWidth - 2, 38))
            ' ColOffset is passed as the font size, so the headings print at 6 points.
            ColOffset = 6
            ColX = 0
            For CurveID = 0 To HCR0.GetUpperBound(0)
                ' Group widths use the same weight formula but are not rounded, so each group
                ' caption is centred over the total span of its columns.
                CellWidths(CurveID) = (HCR0(CurveID).Width / HCRWidth) * (intPrintAreaWidth - 5)
                MidColX = ColX + CellWidths(CurveID) / 2 + marginLeft

                CursorPT = DRAWTHETEXT(HCR0(CurveID).Itemstr, "BOLD", "ARIAL", ColOffset, TBRUSH, "CENTERED", MidColX, HeadingHeight)
                ColX = ColX + CellWidths(CurveID)
            Next
            ' The column captions start below the group captions.
            HeadingHeight = CursorPT.Y
            ColX = 0
            For CurveID = 0 To ColCount
                If HeadingWidths(CurveID) > 0 Then

                    MidColX = ColX + HeadingWidths(CurveID) / 2 + marginLeft
                    ColX = ColX + HeadingWidths(CurveID)
                    CursorPT = DRAWTHETEXT(HCR1(CurveID).Itemstr, "BOLD", "ARIAL", ColOffset, TBRUSH, "CENTERED", MidColX, HeadingHeight)
                    CursorPT = DRAWTHETEXT(HCR2(CurveID).Itemstr, "BOLD", "ARIAL", ColOffset, TBRUSH, "CENTERED", MidColX, CursorPT.Y)
                    CursorPT = DRAWTHETEXT(HCR3(CurveID).Itemstr, "BOLD", "ARIAL", ColOffset, TBRUSH, "CENTERED", MidColX, CursorPT.Y)

                End If

                ' Each column resets Y so that its heading rows line up with the other columns.
                ' The last column keeps its bottom Y, and LineY takes it from there.
                If CurveID <> ColCount Then CursorPT.Y = HeadingHeight

            Next
            LineY = CursorPT.Y
            CurSurvey = ""
            PrevSurvey = ""


            For j = StartSurv To CommentCount
                ' Rows with equal MD and ToMD, zero centre distance, and an SF of 0 or 1000000 are
                ' skipped (values compared after rounding to 4 places). Continue For also skips
                ' the RowStartIndex increment.
                With Comprows(j)
                    '- test for rounding differences to mitigate rounding errors in formatting for text output
                    If Math.Round(.Item("MD"), 4) = Math.Round(.Item("ToMD"), 4) And _
                        Math.Round(.Item("Dist"), 4) = 0 And _
                        (Math.Round(.Item("SepFactor"), 4) = 0 Or .Item("SepFactor") = 1000000) Then Continue For

                    ' Only rows marked as the minimum SF, ES or CC print a line.
                    If .Item("MinSF") = True Or _
                        .Item("minES") = True Or _
                        .Item("MinCC") = True Then

                        ColX = 0
                        ' The same weight-derived widths as the heading give each cell its centre,
                        ' right edge (RightX) and left inset (X0).
                        For ix = 0 To ColCount
                            MidColX = ColX + HeadingWidths(ix) / 2 + marginLeft
                            RightX = ColX + HeadingWidths(ix) + marginLeft
                            X0 = ColX + marginLeft + 10
                            InfoStation1 = New InfoStation
                            InfoStation2 = New InfoStation
                            ' The two stations' position and direction feed GetProximityInfo. Its
                            ' AH result fills the N-Plane column.
                            InfoStation1.Inc = .Item("Inc1")
                            InfoStation1.Azm = .Item("Azm1")
                            InfoStation1.EW = .Item("Ew1")
                            InfoStation1.NS = .Item("NS1")
                            InfoStation1.TVD = .Item("TVD1")
                            InfoStation2.Inc = .Item("Inc2")
                            InfoStation2.Azm = .Item("Azm2")
                            InfoStation2.EW = .Item("EW2")
                            InfoStation2.NS = .Item("NS2")
                            InfoStation2.TVD = .Item("TVD2")
                            ' CurveID is reused here as the ID of the offset well.
                            CurveID = .Item("CurveID")
                            ProximitySeps = GetProximityInfo(InfoStation1, InfoStation2)
                            strWellHeader = HCR1(ix).Itemstr
                            Select Case strWellHeader
                                Case "Slot - Wellname "

                                    Dim strProjectID As String = ""

                                    strName = GeneralModule.CurXSurveys(CStr(CurveID)).Curvename

                                    StrSlotID = CurXSurveys(CStr(CurveID)).SlotID
                                    StrStructID = CurXSurveys(CStr(CurveID)).STRUCTID
                                    ' Both lookups are guarded against missing or empty tables. If
                                    ' no slot matches, the slot part of the label stays blank.
                                    If LT_Viewer.frm3D.DataSet_Target.Slots IsNot Nothing AndAlso LT_Viewer.frm3D.DataSet_Target.Slots.Rows.Count > 0 Then

                                        SlotRow = LT_Viewer.frm3D.DataSet_Target.Slots.FindBySLOT_ID(StrSlotID)
                                        If SlotRow IsNot Nothing Then strProjectID = SlotRow.Slot_Name

                                    End If

                                    If LT_Viewer.frm3D.DataSet_Target.Struct IsNot Nothing AndAlso LT_Viewer.frm3D.DataSet_Target.Struct.Rows.Count > 0 Then

                                        StructRow = LT_Viewer.frm3D.DataSet_Target.Struct.FindByStruct_ID(StrStructID)
                                        ' If no structure matches, CurSurvey keeps its previous
                                        ' value, so no new pad heading is printed.
                                        If StructRow IsNot Nothing Then CurSurvey = StructRow.Structure_Name

                                    End If

                                    ' A pad heading is printed whenever the structure name differs
                                    ' from the one last printed. Rows that are not grouped by
                                    ' structure will therefore repeat the heading.
                                    If CurSurvey <> PrevSurvey Then

                                        ' The pad heading and the well label use fixed x positions
                                        ' (55 and 70), not the column geometry.
                                        CursorPT = DRAWTHETEXT("+ Platform / Pad: " + CurSurvey, "BOLD", "ARIAL", FPsize, TBRUSH, "LEFT", 55, LineY)
                                        LineY = CursorPT.Y
                                        HeadingHeight = CursorPT.Y
                                        PrevSurvey = CurSurvey

                                    End If
                                    ' Drawn at LineY, which the pad heading may have just moved
                                    ' down, so the well sits under its pad.
                                    CursorPT = DRAWTHETEXT(strProjectID + " - " + strName, "NORMAL", "ARIAL", FPsize, TBRUSH, "LEFT", 70, LineY)

                                Case "From MD "
                                    CursorPT = DRAWTHETEXT(Format(.Item("MD"), "0.00"), "NORMAL", "ARIAL", FPsize, TBRUSH, "RIGHT", RightX, LineY)

                                Case "To MD "
                                    CursorPT = DRAWTHETEXT(Format(.Item("ToMD"), "0.00"), "NORMAL", "ARIAL", FPsize, TBRUSH, "RIGHT", RightX, LineY)

                                Case "Criticality / Warning "

                                    Dim CriticalBrush As SolidBrush = Nothing

                                    ' Criticality values 2 to 5 get a coloured swatch behind the
                                    ' warning text. Values of 1 or less get no swatch.
                                    If .Item("Criticality") > 1 Then

                                        Select Case .Item("Criticality")
                                            Case 2 : CriticalBrush = New SolidBrush(Color.LightGreen) ' CC
                                            Case 3 : CriticalBrush = New SolidBrush(Color.LightGray)  ' C
                                            Case 4 : CriticalBrush = New SolidBrush(Color.LightPink)  ' WC
                                            Case 5 : CriticalBrush = New SolidBrush(Color.Magenta)    ' W
                                        End Select

                                        Dim textSize As SizeF
                                        Using LevelFont As New Font("Arial", FPsize)
                                            ' The swatch width comes from the sample text
                                            ' "Level-5", so every swatch is the same size. It is
                                            ' right-aligned to RightX.
                                            textSize = e.Graphics.MeasureString("Level-5", LevelFont)
                                        End Using
                                        e.Graphics.FillRectangle(CriticalBrush, RightX - 1 - textSize.Width, LineY - 2, textSize.Width, textSize.Height)
                                        CriticalBrush.Dispose()

                                    End If

                                    CursorPT = DRAWTHETEXT(.Item("Warning"), "NORMAL", "ARIAL", FPsize, TBRUSH, "RIGHT", RightX, LineY)

                                Case "Centers "
                                    CursorPT = DRAWTHETEXT(Format(.Item("Dist"), "0.00"), "NORMAL", "ARIAL", FPsize, TBRUSH, "RIGHT", RightX, LineY)

                                Case "Ellipses "

                                    ' Ellipse separation is the centre distance minus both
                                    ' uncertainty radii. For example, 12.5 - (3.0 + 4.5) prints as
                                    ' 5.00.
                                    CursorPT = DRAWTHETEXT(Format(.Item("Dist") - (.Item("Sigma1") + .Item("Sigma2")), "0.00"), "NORMAL", "ARIAL", FPsize, TBRUSH, "RIGHT", RightX, LineY)

                                Case "SF "

                                    ' When both sigmas round to zero, dashes are printed instead
                                    ' of a separation factor.
                                    If Math.Round(.Item("Sigma1"), 2) = 0 And Math.Round(.Item("Sigma2"), 2) = 0 Then
                                        CursorPT = DRAWTHETEXT("-------", "NORMAL", "ARIAL", FPsize, TBRUSH, "RIGHT", RightX, LineY)
                                    Else
                                        CursorPT = DRAWTHETEXT(Format(.Item("SepFactor"), "0.00"), "NORMAL", "ARIAL", FPsize, TBRUSH, "RIGHT", RightX, LineY)
                                    End If

                                Case "To Curve "
                                    CursorPT = DRAWTHETEXT(.Item("Curvename").ToString, "NORMAL", "ARIAL", FPsize, TBRUSH, "LEFT", X0, LineY)

                                Case "-/+ N-Plane "
                                    CursorPT = DRAWTHETEXT(Format(ProximitySeps.AH, "0.00"), "NORMAL", "ARIAL", FPsize, TBRUSH, "RIGHT", RightX, LineY)

                                Case Else
                                    'No Text In Column Heading so nothing to do

                            End Select
                            ColX = ColX + HeadingWidths(ix)
                        Next ix

                        ' The next row starts at the Y returned by the last column drawn, which is
                        ' the Criticality/Warning text.
                        LineY = CursorPT.Y
                        HeadingHeight = CursorPT.Y
                        ' The flag is set after every printed row, so this section never asks the
                        ' print system for another page.
                        e.HasMorePages = False

                    End If
                    RowStartIndex = RowStartIndex + 1
                End With

            Next j

        Catch ex As Exception
            ' Errors are shown only in debug mode. Otherwise they are swallowed and the printout
            ' simply ends early.
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace)
        Finally
        End Try


    End Sub
End Class
