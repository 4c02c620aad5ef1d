' Builds the column heading tables for the survey report form and keeps the user's chosen column
' list in step with them. The first FillHeader overload picks a layout from the checked report
' radio button. It fills a label row (HD1), a unit row (HD2), the shared HEADINGS or CRHeadings
' arrays and, for distance reports, a group row (HD0). Each entry holds a label, an ItemIndex
' naming the data field it shows, and a column width. The survey branch then calls OpenFile on
' workingTemplate, which restores page options, cover text and the selected columns into ListBox2.
' Adding columns from ListBox1 or right-click removing them from ListBox2 recomputes HavingLatLong
' and calls RefreshReport. Loading or saving a template copies it over workingTemplate so later
' OpenFile calls read it.
Imports System.ComponentModel
Imports System.IO
Imports Geo_Hawk
Imports System.Math
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports divGraph
Imports Newtonsoft.Json
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports NetspeedLibrary3
Imports WsWorkWithWs2
Imports System.Windows.Forms.DataVisualization.Charting


Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Forces S.Units to match LENUNIT first, flagging S as modified only when it changes, so the
    ''' feet/metre choice below follows the global unit. The ByRef arrays are rebuilt from scratch
    ''' on every call because ReDim without Preserve drops their previous contents.
    ''' </summary>
    Private Sub FillHeader(ByRef S As XSurv, ByRef HD1() As MylistItems, ByRef HD2() As MylistItems)
        'Enter the string from the Database related to requested report type
        If S.Units <> LENUNIT Then
            S.Units = LENUNIT
            S.IsModified = True
        End If
        ' Survey, projection, interpolation and critical-point reports all share one 77-slot
        ' layout (indices 0 to 76). Slots 50 to 64 and 67 to 75 are not assigned here and keep
        ' their defaults.
        If radSurveyReport.Checked Or radProjectionOnly.Checked Or radInterpolateSurvey.Checked Or radCriticalPoints.Checked Then
            ReDim HD1(76)
            ReDim HD2(76)
            ' HEADINGS is sized to the same upper bound as HD1, so the trim loop below can copy
            ' index for index without overrunning.
            ReDim HEADINGS(76)
            '**************************************
            ' Enter the list of survey components
            ' for the SurveyReport
            '**************************************
            HD1(0).Itemstr = "Measured Depth "
            ' For almost every slot ItemIndex equals the slot position, so a heading's position in
            ' HD1 doubles as the field number it prints. Slots 45 to 47 are the exceptions.
            HD1(0).ItemIndex = 0
            HD1(0).Width = 10

            HD1(1).Itemstr = "INC "
            HD1(1).ItemIndex = 1
            HD1(1).Width = 7

            HD1(2).Itemstr = "AZM "
            HD1(2).ItemIndex = 2
            HD1(2).Width = 7

            HD1(3).Itemstr = "TVD "
            HD1(3).ItemIndex = 3
            HD1(3).Width = 10

            HD1(4).Itemstr = "EW "
            HD1(4).ItemIndex = 4
            HD1(4).Width = 10

            HD1(5).Itemstr = "NS "
            HD1(5).ItemIndex = 5
            HD1(5).Width = 10

            HD1(6).Itemstr = "VS "
            HD1(6).ItemIndex = 6
            HD1(6).Width = 10

            HD1(7).Itemstr = "Closure "
            HD1(7).ItemIndex = 7
            HD1(7).Width = 10

            HD1(8).Itemstr = "Closure Dir "
            HD1(8).ItemIndex = 8
            HD1(8).Width = 7

            HD1(9).Itemstr = "Tool Face "
            HD1(9).ItemIndex = 9
            HD1(9).Width = 7

            HD1(10).Itemstr = "Walk Rate " 'Walk Rate
            HD1(10).ItemIndex = 10
            HD1(10).Width = 8

            HD1(11).Itemstr = "Build Rate "
            HD1(11).ItemIndex = 11
            HD1(11).Width = 8

            HD1(12).Itemstr = "DLS "
            HD1(12).ItemIndex = 12
            HD1(12).Width = 6

            HD1(13).Itemstr = "Comment "
            HD1(13).ItemIndex = 13
            HD1(13).Width = 20

            HD1(14).Itemstr = "Tool Type "
            HD1(14).ItemIndex = 14
            HD1(14).Width = 15

            ' Blank-label slots such as 15 and 22 are placeholders that keep every later slot at
            ' its fixed index. They still carry a width.
            HD1(15).Itemstr = ""
            HD1(15).ItemIndex = 15
            HD1(15).Width = 8

            HD1(16).Itemstr = "Covar11 "
            HD1(16).ItemIndex = 16
            HD1(16).Width = 10

            HD1(17).Itemstr = "Covar22 "
            HD1(17).ItemIndex = 17
            HD1(17).Width = 10

            HD1(18).Itemstr = "Covar33 "
            HD1(18).ItemIndex = 18
            HD1(18).Width = 10

            HD1(19).Itemstr = "Covar12 "
            HD1(19).ItemIndex = 19
            HD1(19).Width = 10

            HD1(20).Itemstr = "Covar13 "
            HD1(20).ItemIndex = 20
            HD1(20).Width = 10

            HD1(21).Itemstr = "Covar23 "
            HD1(21).ItemIndex = 21
            HD1(21).Width = 10

            HD1(22).Itemstr = ""
            HD1(22).ItemIndex = 22
            HD1(22).Width = 10

            HD1(23).Itemstr = "Easting "
            HD1(23).ItemIndex = 23
            HD1(23).Width = 13
            HD1(24).Itemstr = "Northing "
            HD1(24).ItemIndex = 24
            HD1(24).Width = 13

            ' These two labels come from strLREW and strUDNS rather than literals. OpenFile
            ' rewrites stored "LR To-Plan" and "UD To-Plan" lines to the same strings plus a
            ' trailing space, so template entries compare equal to these headings.
            HD1(25).Itemstr = strLREW & " "
            HD1(25).ItemIndex = 25
            HD1(25).Width = 10
            HD1(26).Itemstr = strUDNS & " "
            HD1(26).ItemIndex = 26
            HD1(26).Width = 10

            ' Slots 27 to 30, 32, 33 and 36 to 38 get a blank label and no width assignment, so
            ' their Width stays whatever the fresh ReDim left.
            HD1(27).Itemstr = ""
            HD1(27).ItemIndex = 27
            HD1(28).Itemstr = ""
            HD1(28).ItemIndex = 28
            HD1(29).Itemstr = ""
            HD1(29).ItemIndex = 29
            HD1(30).Itemstr = ""
            HD1(30).ItemIndex = 30
            HD1(31).Itemstr = "Subsea TVD "
            HD1(31).ItemIndex = 31
            HD1(31).Width = 10

            HD1(32).Itemstr = ""
            HD1(32).ItemIndex = 32
            HD1(33).Itemstr = ""
            HD1(33).ItemIndex = 33
            HD1(34).Itemstr = "Major Sigma "
            HD1(34).ItemIndex = 34
            HD1(34).Width = 10

            HD1(35).Itemstr = "Minor Sigma "
            HD1(35).ItemIndex = 35
            HD1(35).Width = 10

            HD1(36).Itemstr = ""
            HD1(36).ItemIndex = 36
            HD1(37).Itemstr = ""
            HD1(37).ItemIndex = 37
            HD1(38).Itemstr = ""
            HD1(38).ItemIndex = 38

            HD1(39).Itemstr = "# "
            HD1(39).ItemIndex = 39
            HD1(39).Width = 5
            HD1(40).Itemstr = "Latitude Dec. "
            HD1(40).ItemIndex = 40
            HD1(40).Width = 13
            HD1(41).Itemstr = "Longitude Dec. "
            HD1(41).ItemIndex = 41
            HD1(41).Width = 13

            HD1(42).Itemstr = "BHA No "
            HD1(42).ItemIndex = 42
            HD1(42).Width = 5
            HD1(43).Itemstr = "Latitude DMS "
            HD1(43).ItemIndex = 43
            HD1(43).Width = 19
            HD1(44).Itemstr = "Longitude DMS "
            HD1(44).ItemIndex = 44
            HD1(44).Width = 19
            HD1(45).Itemstr = "Azm (TN) "
            ' The true-north columns reuse the field indices of AZM (2), EW (4) and NS (5) instead
            ' of their own slot numbers. They read the same fields as those columns and differ in
            ' label and unit text ("Deg TN").
            HD1(45).ItemIndex = 2
            HD1(45).Width = 10
            HD1(46).Itemstr = "EW (TN) "
            HD1(46).ItemIndex = 4
            HD1(46).Width = 10
            HD1(47).Itemstr = "NS (TN) "
            HD1(47).ItemIndex = 5
            HD1(47).Width = 10
            HD1(48).Itemstr = "Distance "
            HD1(48).ItemIndex = 48
            HD1(48).Width = 19
            HD1(49).Itemstr = ""
            HD1(49).ItemIndex = 49

            HD1(65).Itemstr = "Major Axis "
            HD1(65).ItemIndex = 65
            HD1(65).Width = 10
            HD1(66).Itemstr = "Minor Axis "
            HD1(66).ItemIndex = 66
            HD1(66).Width = 10

            HD1(76).Itemstr = "CL "
            HD1(76).ItemIndex = 76
            HD1(76).Width = 8

            '*********************************************
            For i = 0 To HD1.GetUpperBound(0)
                HEADINGS(i) = Trim(HD1(i).Itemstr)
            Next i
            ' IIf evaluates both arms, which is harmless here because both are constants. S.Units
            ' = True selects "(Ft)" and anything else "(m)".
            Dim lenHeader As String = IIf(S.Units = True, "(Ft)", "(m)")
            Dim DegperLen As String = strDegPerLen

            ' HD2 is the second heading line and lines up with HD1 by index. Slot 0 (Measured
            ' Depth) shows the length unit, and slots 1 and 2 show "Deg".
            HD2(0).Itemstr = lenHeader
            HD2(1).Itemstr = "Deg"
            HD2(2).Itemstr = "Deg"
            HD2(3).Itemstr = lenHeader
            HD2(4).Itemstr = lenHeader
            HD2(5).Itemstr = lenHeader
            HD2(6).Itemstr = lenHeader
            HD2(7).Itemstr = lenHeader
            HD2(8).Itemstr = "Deg"
            HD2(9).Itemstr = "Deg"
            ' Walk rate, build rate and DLS all take their unit text from strDegPerLen, the
            ' degrees-per-length label.
            HD2(10).Itemstr = DegperLen
            HD2(11).Itemstr = DegperLen
            HD2(12).Itemstr = DegperLen
            HD2(13).Itemstr = ""
            HD2(14).Itemstr = ""
            HD2(15).Itemstr = ""
            HD2(16).Itemstr = ""   'Covar 11
            HD2(17).Itemstr = ""
            HD2(18).Itemstr = ""
            HD2(19).Itemstr = ""
            HD2(20).Itemstr = ""
            HD2(21).Itemstr = ""
            HD2(22).Itemstr = ""
            HD2(23).Itemstr = lenHeader
            HD2(24).Itemstr = lenHeader
            HD2(25).Itemstr = lenHeader
            HD2(26).Itemstr = lenHeader

            HD2(27).Itemstr = ""
            HD2(28).Itemstr = ""
            HD2(29).Itemstr = ""
            HD2(30).Itemstr = ""
            HD2(31).Itemstr = lenHeader
            HD2(32).Itemstr = ""
            HD2(33).Itemstr = ""
            HD2(34).Itemstr = lenHeader ' "Major Sigma "
            HD2(35).Itemstr = lenHeader ' "Minor Sigma "
            HD2(36).Itemstr = ""
            HD2(37).Itemstr = ""
            HD2(38).Itemstr = ""

            HD2(39).Itemstr = ""
            HD2(40).Itemstr = "Deg"
            HD2(41).Itemstr = "Deg"
            HD2(42).Itemstr = "#"
            HD2(43).Itemstr = ""
            HD2(44).Itemstr = ""
            HD2(45).Itemstr = "Deg TN"
            HD2(46).Itemstr = lenHeader
            HD2(47).Itemstr = lenHeader
            HD2(48).Itemstr = lenHeader
            HD2(49).Itemstr = ""

            HD2(65).Itemstr = lenHeader
            HD2(66).Itemstr = lenHeader
            HD2(76).Itemstr = lenHeader


            ' Only this branch reads the template. OpenFile clears ListBox2 and refills it with
            ' the saved column choices. The two distance branches below fill ListBox2 straight
            ' from HD1 instead.
            OpenFile(workingTemplate)

        ElseIf radDistanceReport.Checked Then
            ' The distance report uses its own 8-column layout plus four group headings. Each
            ' group width is the sum of the widths of the columns beneath it. OFFSET WELL 40
            ' equals the wellname column's 40. DEPTHS 20 is two 10s. DISTANCES 30 is three 10s
            ' (centers, ellipses, N-plane). ANALYSIS 25 is 10 for the separation factor plus 15
            ' for criticality.
            ReDim HD0(3), HD1(7), HD2(7)
            ' The trimmed labels for this report go into CRHeadings, not HEADINGS, so a previous
            ' survey layout held in HEADINGS is not overwritten here.
            ReDim CRHeadings(7)
            HD0(0).Itemstr = "OFFSET WELL"
            HD0(0).ItemIndex = 0
            HD0(0).Width = 40
            HD0(1).Itemstr = "DEPTHS"
            HD0(1).ItemIndex = 1
            HD0(1).Width = 20
            HD0(2).Itemstr = "DISTANCES"
            HD0(2).ItemIndex = 2
            HD0(2).Width = 30
            HD0(3).Itemstr = "ANALYSIS"
            HD0(3).ItemIndex = 3
            HD0(3).Width = 25

            HD1(0).Itemstr = "Structure-Slot-Wellname "
            HD1(0).ItemIndex = 0
            HD1(0).Width = 40

            HD1(1).Itemstr = "Measured Depth "
            HD1(1).ItemIndex = 1
            HD1(1).Width = 10
            HD1(2).Itemstr = "Offset MD "
            HD1(2).ItemIndex = 2
            HD1(2).Width = 10
            HD1(3).Itemstr = "Between Centers "
            HD1(3).ItemIndex = 3
            HD1(3).Width = 10
            HD1(4).Itemstr = "Between Ellipses "
            HD1(4).ItemIndex = 4
            HD1(4).Width = 10
            HD1(5).Itemstr = "-/+ N-Plane "
            HD1(5).ItemIndex = 5
            HD1(5).Width = 10
            HD1(6).Itemstr = "Separation Factor "
            HD1(6).ItemIndex = 6
            HD1(6).Width = 10
            HD1(7).Itemstr = "Criticality/ Warning "
            HD1(7).ItemIndex = 7
            HD1(7).Width = 15

            For i = 0 To HD1.GetUpperBound(0)
                CRHeadings(i) = Trim(HD1(i).Itemstr)
            Next i
            Dim lenHeader As String = IIf(S.Units = True, "(Ft)", "(m)")
            Dim DegperLen As String = strDegPerLen

            HD2(0).Itemstr = ""
            HD2(1).Itemstr = lenHeader
            HD2(2).Itemstr = lenHeader
            HD2(3).Itemstr = lenHeader
            HD2(4).Itemstr = lenHeader
            HD2(5).Itemstr = lenHeader
            HD2(6).Itemstr = ""
            HD2(7).Itemstr = ""
            ' No template is read for this report. ListBox2 is reset to all eight untrimmed
            ' labels, so every column is selected.
            ListBox2.Items.Clear()
            For i = 0 To HD1.GetUpperBound(0)
                Me.ListBox2.Items.Add(HD1(i).Itemstr)
            Next
        ElseIf radLeastDist.Checked Then
            ' The least-distance layout has 17 columns under five group headings, whose widths
            ' again sum the columns below them. REFERENCE WELL 42 is 11+10+10+11. OFFSET WELL 22
            ' is 11+0+0+11. DISTANCES 30 is three 10s. SEMI-MAJOR AXES 20 is two 10s. PROXIMITY 50
            ' is 10+10+10+20.
            ReDim HD0(4), HD1(16), HD2(16)
            ReDim HEADINGS(16)
            HD0(0).Itemstr = "REFERENCE WELL "
            HD0(0).ItemIndex = 0
            HD0(0).Width = 42
            HD0(1).Itemstr = "OFFSET WELL"
            HD0(1).ItemIndex = 1
            HD0(1).Width = 22
            HD0(2).Itemstr = "DISTANCES"
            HD0(2).ItemIndex = 2
            HD0(2).Width = 30
            HD0(3).Itemstr = "SEMI-MAJOR AXES"
            HD0(3).ItemIndex = 3
            HD0(3).Width = 20
            HD0(4).Itemstr = "PROXIMITY"
            HD0(4).ItemIndex = 4
            HD0(4).Width = 50

            HD1(0).Itemstr = "From MD "
            HD1(0).ItemIndex = 0
            HD1(0).Width = 11
            HD1(1).Itemstr = "From NS "
            HD1(1).ItemIndex = 1
            HD1(1).Width = 10
            HD1(2).Itemstr = "From EW "
            HD1(2).ItemIndex = 2
            HD1(2).Width = 10
            HD1(3).Itemstr = "From TVD "
            HD1(3).ItemIndex = 3
            HD1(3).Width = 11
            HD1(4).Itemstr = "To MD "
            HD1(4).ItemIndex = 4
            HD1(4).Width = 11
            ' Slots 5 and 6 are blank with width 0. They take no space in the OFFSET WELL group
            ' but keep To TVD at index 7, matching its ItemIndex.
            HD1(5).Itemstr = ""
            HD1(5).ItemIndex = 5
            HD1(5).Width = 0
            HD1(6).Itemstr = ""
            HD1(6).ItemIndex = 6
            HD1(6).Width = 0
            HD1(7).Itemstr = "To TVD "
            HD1(7).ItemIndex = 7
            HD1(7).Width = 11
            HD1(8).Itemstr = "Between Centers "
            HD1(8).ItemIndex = 8
            HD1(8).Width = 10
            HD1(9).Itemstr = "Between Ellipses "
            HD1(9).ItemIndex = 9
            HD1(9).Width = 10
            HD1(10).Itemstr = "Minimum Separation "
            HD1(10).ItemIndex = 10
            HD1(10).Width = 10
            HD1(11).Itemstr = "Reference "
            HD1(11).ItemIndex = 11
            HD1(11).Width = 10
            HD1(12).Itemstr = "Offset "
            HD1(12).ItemIndex = 12
            HD1(12).Width = 10
            HD1(13).Itemstr = "Highside Toolface "
            HD1(13).ItemIndex = 13
            HD1(13).Width = 10
            HD1(14).Itemstr = "-/+ N-Plane "
            HD1(14).ItemIndex = 14
            HD1(14).Width = 10
            HD1(15).Itemstr = "SF "
            HD1(15).ItemIndex = 15
            HD1(15).Width = 10
            HD1(16).Itemstr = "Criticality/ Warning "
            HD1(16).ItemIndex = 16
            HD1(16).Width = 20

            For i = 0 To HD1.GetUpperBound(0)
                HEADINGS(i) = Trim(HD1(i).Itemstr)
            Next i
            Dim lenHeader As String = IIf(S.Units = True, "(Ft)", "(m)")
            Dim DegperLen As String = strDegPerLen

            HD2(0).Itemstr = lenHeader  'MD
            HD2(1).Itemstr = lenHeader  'NS
            HD2(2).Itemstr = lenHeader 'EW
            HD2(3).Itemstr = lenHeader 'TVD
            HD2(4).Itemstr = lenHeader  'MD
            HD2(5).Itemstr = ""  'NS
            HD2(6).Itemstr = ""  'EW
            HD2(7).Itemstr = lenHeader 'TVD
            HD2(8).Itemstr = lenHeader
            HD2(9).Itemstr = lenHeader
            HD2(10).Itemstr = lenHeader
            HD2(11).Itemstr = lenHeader
            HD2(12).Itemstr = lenHeader
            HD2(13).Itemstr = "Deg"
            HD2(14).Itemstr = lenHeader
            HD2(15).Itemstr = ""
            HD2(16).Itemstr = ""

            ListBox2.Items.Clear()
            For i = 0 To HD1.GetUpperBound(0)
                ' Unlike the distance report, blank labels are skipped here, so ListBox2 gets 15
                ' of the 17 headings.
                If HD1(i).Itemstr <> "" Then ListBox2.Items.Add(HD1(i).Itemstr)
            Next
        End If

    End Sub
    ''' <summary>
    ''' This overload builds headings for a tabular object type named by inputObject. Here ItemIndex
    ''' is a field number in that object's data and does not follow the slot position, e.g. Name
    ''' maps to 4. Labels end in "|". The unit text uses LENUNIT directly, not a survey's Units. An
    ''' unmatched inputObject leaves HD11 and HD22 untouched.
    ''' </summary>
    Public Sub FillHeader(inputObject As String, ByRef HD11() As MylistItems, ByRef HD22() As MylistItems) 'Enter the string from the Database related to requested report type
        Dim lenHeader As String = IIf(LENUNIT = True, "(Ft)", "(m)")
        Dim DegperLen As String = strDegPerLen
        Dim InchHeader As String = "(in)"
        Select Case inputObject
            Case "TARGETS"
                ReDim HD11(10), HD22(10)
                HD11(0).Itemstr = "Name|"
                HD11(0).ItemIndex = 4
                HD11(0).Width = 20
                HD11(1).Itemstr = "Shape|"
                HD11(1).ItemIndex = 3
                HD11(1).Width = 9
                ' With radGrid checked, columns 2 and 3 show Easting and Northing (fields 5 and 6)
                ' with a length unit. Otherwise they show Latitude and Longitude (fields 75 and
                ' 76) with no unit text and wider columns.
                If radGrid.Checked Then
                    HD11(2).Itemstr = "Easting|"
                    HD11(2).ItemIndex = 5
                    HD11(2).Width = 11
                    HD11(3).Itemstr = "Northing|"
                    HD11(3).ItemIndex = 6
                    HD11(3).Width = 11
                Else
                    HD11(2).Itemstr = "Latitude|"
                    HD11(2).ItemIndex = 75
                    HD11(2).Width = 14
                    HD11(3).Itemstr = "Longitude|"
                    HD11(3).ItemIndex = 76
                    HD11(3).Width = 14
                End If
                HD11(4).Itemstr = "Subsea|"
                HD11(4).ItemIndex = 7
                HD11(4).Width = 7
                HD11(5).Itemstr = "TVD|"
                HD11(5).ItemIndex = 19
                HD11(5).Width = 7
                HD11(6).Itemstr = "NS|"
                HD11(6).ItemIndex = 15
                HD11(6).Width = 7
                HD11(7).Itemstr = "EW|"
                HD11(7).ItemIndex = 14
                HD11(7).Width = 7
                HD11(8).Itemstr = "Side A|"
                HD11(8).ItemIndex = 9
                HD11(8).Width = 6
                HD11(9).Itemstr = "Side B|"
                HD11(9).ItemIndex = 10
                HD11(9).Width = 6
                HD11(10).Itemstr = "Diameter|"
                HD11(10).ItemIndex = 8
                HD11(10).Width = 6

                HD22(0).Itemstr = ""
                HD22(1).Itemstr = ""
                If radGrid.Checked Then
                    HD22(2).Itemstr = lenHeader
                    HD22(3).Itemstr = lenHeader
                Else
                    HD22(2).Itemstr = ""
                    HD22(3).Itemstr = ""
                End If

                HD22(4).Itemstr = lenHeader
                HD22(5).Itemstr = lenHeader
                HD22(6).Itemstr = lenHeader
                HD22(7).Itemstr = lenHeader
                HD22(8).Itemstr = lenHeader
                HD22(9).Itemstr = lenHeader
                HD22(10).Itemstr = lenHeader
            ' Hardlines and leaselines share one 13-column layout. The direction is split into
            ' quadrant, degrees, minutes and seconds columns (fields 11 to 14), and only the
            ' combined Direction column carries the "(Deg)" unit.
            Case "HARDLINE", "LEASELINE"
                ReDim HD11(12), HD22(12)
                HD11(0).Itemstr = "#|"
                HD11(0).ItemIndex = 2
                HD11(0).Width = 3
                HD11(1).Itemstr = "X Point|"
                HD11(1).ItemIndex = 3
                HD11(1).Width = 8
                HD11(2).Itemstr = "Y Point|"
                HD11(2).ItemIndex = 4
                HD11(2).Width = 8

                HD11(3).Itemstr = "Direction|"
                HD11(3).ItemIndex = 6
                HD11(3).Width = 11
                HD11(4).Itemstr = "Quad|"
                HD11(4).ItemIndex = 11
                HD11(4).Width = 4
                HD11(5).Itemstr = "Deg|"
                HD11(5).ItemIndex = 12
                HD11(5).Width = 3
                HD11(6).Itemstr = "Min|"
                HD11(6).ItemIndex = 13
                HD11(6).Width = 3
                HD11(7).Itemstr = "Sec|"
                HD11(7).ItemIndex = 14
                HD11(7).Width = 6
                HD11(8).Itemstr = "Distance|"
                HD11(8).ItemIndex = 7
                HD11(8).Width = 8
                HD11(9).Itemstr = "Easting|"
                HD11(9).ItemIndex = 9
                HD11(9).Width = 8
                HD11(10).Itemstr = "Northing|"
                HD11(10).ItemIndex = 10
                HD11(10).Width = 9
                HD11(11).Itemstr = "Latitude|"
                HD11(11).ItemIndex = 16
                HD11(11).Width = 10
                HD11(12).Itemstr = "Longitude|"
                HD11(12).ItemIndex = 15
                HD11(12).Width = 11

                HD22(0).Itemstr = ""
                HD22(1).Itemstr = lenHeader
                HD22(2).Itemstr = lenHeader
                HD22(3).Itemstr = "(Deg)"
                HD22(4).Itemstr = ""
                HD22(5).Itemstr = ""
                HD22(6).Itemstr = ""
                HD22(7).Itemstr = ""
                HD22(8).Itemstr = lenHeader
                HD22(9).Itemstr = lenHeader
                HD22(10).Itemstr = lenHeader
                HD22(11).Itemstr = "(Deg)"
                HD22(12).Itemstr = "(Deg)"
            Case "CASINGS"
                ReDim HD11(5), HD22(5)

                HD11(0).Itemstr = "Size|"
                HD11(0).ItemIndex = 2
                HD11(0).Width = 10
                HD11(1).Itemstr = "Weight|"
                HD11(1).ItemIndex = 3
                HD11(1).Width = 10
                HD11(2).Itemstr = "ID|"
                HD11(2).ItemIndex = 4
                HD11(2).Width = 10
                HD11(3).Itemstr = "OD|"
                HD11(3).ItemIndex = 5
                HD11(3).Width = 10

                ' The first row's Depth_Flag decides only the label wording. A value of 1 gives
                ' TVD labels, and anything else, including an empty table, gives MD labels. Both
                ' cases read fields 9 and 10. AndAlso keeps Rows(0) from being read when the table
                ' has no rows.
                If curGridTable.Rows.Count > 0 AndAlso curGridTable.Rows(0)("Depth_Flag") = 1 Then
                    HD11(4).Itemstr = "Top TVD|"
                    HD11(4).ItemIndex = 9
                    HD11(4).Width = 12
                    HD11(5).Itemstr = "Set TVD|"
                    HD11(5).ItemIndex = 10
                    HD11(5).Width = 12
                Else
                    HD11(4).Itemstr = "Top MD|"
                    HD11(4).ItemIndex = 9
                    HD11(4).Width = 12
                    HD11(5).Itemstr = "Set MD|"
                    HD11(5).ItemIndex = 10
                    HD11(5).Width = 12
                End If
                HD22(0).Itemstr = InchHeader
                HD22(1).Itemstr = "(Lbs/Ft)"
                HD22(2).Itemstr = InchHeader
                HD22(3).Itemstr = InchHeader
                HD22(4).Itemstr = lenHeader
                HD22(5).Itemstr = lenHeader
                Return
            Case "LITHOLOGY"
                ReDim HD11(6), HD22(6)
                HD11(0).Itemstr = "Name|"
                HD11(0).ItemIndex = 2
                HD11(0).Width = 15
                HD11(1).Itemstr = "Description|"
                HD11(1).ItemIndex = 6
                HD11(1).Width = 25
                HD11(2).Itemstr = "Pattern|"
                HD11(2).ItemIndex = 5
                HD11(2).Width = 10

                ' blnSubseaLith switches only the labels between subsea and TVD. Both cases use
                ' fields 3 and 4 and the same length unit.
                If blnSubseaLith Then
                    HD11(3).Itemstr = "Subsea Top|"
                    HD11(3).ItemIndex = 3
                    HD11(3).Width = 11
                    HD11(4).Itemstr = "Subsea Bottom|"
                    HD11(4).ItemIndex = 4
                    HD11(4).Width = 11
                Else
                    HD11(3).Itemstr = "TVD Top|"
                    HD11(3).ItemIndex = 3
                    HD11(3).Width = 11
                    HD11(4).Itemstr = "TVD Bottom|"
                    HD11(4).ItemIndex = 4
                    HD11(4).Width = 11
                End If
                HD11(5).Itemstr = "Dip Angle|"
                HD11(5).ItemIndex = 7
                HD11(5).Width = 9
                HD11(6).Itemstr = "Dip Direction|"
                HD11(6).ItemIndex = 8
                HD11(6).Width = 9

                HD22(0).Itemstr = ""
                HD22(1).Itemstr = ""
                HD22(2).Itemstr = ""
                HD22(3).Itemstr = lenHeader
                HD22(4).Itemstr = lenHeader
                HD22(5).Itemstr = "(deg)"
                HD22(6).Itemstr = "(deg)"
        End Select
    End Sub

    ''' <summary>
    ''' Picking an item in ListBox1 adds it to the chosen columns unless AlreadyThere finds it in
    ''' ListBox2. If a ListBox2 entry is selected, the new item is inserted before it, which sets
    ''' the column order; otherwise it is appended.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        With ListBox2
            If AlreadyThere(ListBox1.SelectedItem, ListBox2) = False Then
                If ListBox2.SelectedIndex > -1 Then
                    .Items.Insert(ListBox2.SelectedIndex, ListBox1.SelectedItem)
                Else
                    .Items.Add(ListBox1.SelectedItem)
                End If
                ' The lat/long flag is recomputed before the refresh because the added column may
                ' change it.
                HavingLatLong = CheckLatLong()
                RefreshReport()
            End If
        End With
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        RefreshReport()
    End Sub
    ''' <summary>
    ''' Resets the drawing state: first-pass flag, drawing object, start survey, page number and
    ''' grid index (-1 meaning none). It then invalidates the print preview so it is regenerated,
    ''' and re-renders the 3D view.
    ''' </summary>
    Public Sub RefreshReport()
        blnFirstPass = True
        strDrawingObject = ""
        StartSurv = 0
        PageNo = 0
        curIndexInGrid = -1
        PrintPreviewControl1.InvalidatePreview()
        LT_Viewer.frm3D.RenderTV(0, True)
    End Sub

    Private Sub ListBox2_MouseDown(sender As Object, e As MouseEventArgs) Handles ListBox2.MouseDown
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Right
                ' Removes ListBox2's current SelectedItem, which need not be the entry under the
                ' pointer. It then recomputes the lat/long flag and refreshes, mirroring the add
                ' path in ListBox1_SelectedIndexChanged.
                ListBox2.Items.Remove(ListBox2.SelectedItem)
                HavingLatLong = CheckLatLong()
                RefreshReport()
            Case Windows.Forms.MouseButtons.Left

        End Select
    End Sub
    Private Sub btnSaveTemplate_Click(sender As Object, e As EventArgs) Handles btnSaveTemplate.Click, mnuSaveTemplate.Click
        WriteTheTemplate()
    End Sub
    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click, mnuPrint.Click
        Print()
    End Sub
    Private Sub btnGetTemplate_Click(sender As Object, e As EventArgs) Handles btnGetTemplate.Click, mnuGetTemplate.Click
        Dim ReportTemplate As String
        ' An empty result means no template was chosen. Otherwise the chosen file overwrites
        ' workingTemplate, the file that OpenFile reads when the survey layout is built.
        ReportTemplate = GeneralModule.OpenDialog(True, True, ApplicationPath & "\Report Templates", GetSetting(strAppName, "Templates", "Report Template", ""), "Survey Report Template (*.fmt)|*.fmt", 0, "Get Survey Report Template", True, "Templates", "Report Template")
        If ReportTemplate <> "" Then
            System.IO.File.Copy(ReportTemplate, workingTemplate, True)
            EnableControls()
        End If
    End Sub

    ''' <summary>
    ''' Reads a template in a fixed order. First comes a tilde-terminated title text, which fills
    ''' lblCentered. Then come five lines holding the landscape, cover page, snapshot, comments and
    ''' north arrow flags. Then a tilde-terminated cover text, then one column label per line until
    ''' end of file. An empty path or a missing file returns without changing anything.
    ''' </summary>
    Private Sub OpenFile(ByVal Myfile As String)

        Dim strDummy As String
        Dim srs As StreamReader = Nothing
        Try
            If Myfile = "" Then Exit Sub
            With My.Computer.FileSystem
                If .FileExists(Myfile) = True Then
                    srs = .OpenTextFileReader(Myfile)
                Else
                    Exit Sub
                End If
            End With
            strDummy = ReadToTild(srs)
            ' A "-999" result from ReadToTild stops the load after only closing the reader, so the
            ' form's current settings stay as they are.
            If strDummy = "-999" Then
                srs.Close()
                Exit Sub
            End If
            With srs
                lblCentered.Text = strDummy
                ' A file holding only the title sets that label and stops, leaving checkboxes and
                ' column list unchanged.
                If srs.EndOfStream = True Then
                    srs.Close()
                    Exit Sub
                End If
                ' Each line is converted to Boolean implicitly, so lines like "True" or "False"
                ' work. A line that cannot be converted throws, and the Catch shows the message,
                ' leaving the checkboxes read so far already applied.
                chkLandScape.Checked = .ReadLine
                chkCoverPage.Checked = .ReadLine
                chkSnapShot.Checked = .ReadLine
                chkComments.Checked = .ReadLine
                chkNorthArrow.Checked = .ReadLine

                'Added Text box for Survey Report Cover Letter
                chkSnapShot.Enabled = chkCoverPage.Checked

                Dim TextLine As String
                TextLine = ReadToTild(srs)
                txtCoverPage.Text = TextLine

                ' The chosen-column list is cleared only after the header has been read, then
                ' rebuilt in file order, which becomes the report's column order.
                ListBox2.Items.Clear()
                Do While .EndOfStream = False
                    Dim STRDUMMY1 As String
                    strDummy = .ReadLine
                    ' Stored to-plan labels are replaced by the current strLREW and strUDNS text
                    ' plus a trailing space, matching HD1 slots 25 and 26 exactly.
                    If strDummy.Contains("LR To-Plan") Then
                        strDummy = strLREW & " "
                    ElseIf strDummy.Contains("UD To-Plan") Then
                        strDummy = strUDNS & " "
                    End If
                    ' Any line containing "Separation Factor" is left out of the rebuilt column
                    ' list.
                    If strDummy.Contains("Separation Factor") Then
                        STRDUMMY1 = ""
                    Else
                        ListBox2.Items.Add(strDummy)
                    End If
                Loop
            End With
            ' Setting srs to Nothing after the normal Close stops the Finally block from closing
            ' it a second time.
            srs.Close()
            srs = Nothing

        Catch ex As Exception
            MsgBox(ex.Message)

        Finally
            ' Closes the reader when an exception or early path left it open.
            If srs Is Nothing = False Then
                srs.Close()
                srs = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Asks for a save location. When one is given, the current settings are written there and then
    ''' copied over workingTemplate, so the next OpenFile sees the saved layout. An empty result
    ''' writes nothing.
    ''' </summary>
    Public Sub WriteTheTemplate()

        Dim ReportTemplate As String
        ReportTemplate = GeneralModule.SaveDialog("FMT", "Templates", "Report Template", "", True, True, "", "Survey Report Template")
        If ReportTemplate <> "" Then
            SaveTemplateToFile(ReportTemplate)
            System.IO.File.Copy(ReportTemplate, workingTemplate, True)
        End If
    End Sub

End Class
