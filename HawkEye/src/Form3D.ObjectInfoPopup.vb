' Fills a context popup with details of whichever 3D scene object was picked, and decides which
' paste and curve menu items a context menu offers based on the clipboard text. GetEllipsoidData
' first resets the EllRow text rows to a known state. It then fills them for an error ellipsoid, a
' survey station, a slide marker or the rig slot, reading values from the shared survey collection
' or from a pipe-delimited Tag string. ProcessClipboardData runs DetectCopiedData and then, only
' if that finds nothing, DetectCriticalPointsData; each one inserts its menu items at the top of
' the given menu. HighLightSelectedStation and OriginalOrTargetLine link a picked curve or station
' to the survey grid and to the matching curve context menu.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports Microsoft.VisualBasic.PowerPacks
Imports Xceed.Grid

Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices

Imports Surveys
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop
Imports Ab3d.DXEngine
Imports XGrid = Xceed.Grid
Imports System.Windows.Interop

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read only as zero versus nonzero in GetEllipsoidData; a nonzero value is what lets a picked
    ''' survey station also be highlighted in the survey grid.
    ''' </summary>
    Dim tmpMouseB1 As Short

    ''' <summary>
    ''' Fonts created for the popup rows, kept so each one can be disposed once a later swap
    ''' replaces it.
    ''' </summary>
    Private PopupFonts As New System.Collections.Generic.List(Of System.Drawing.Font)

    Friend WithEvents ContextMenuForProposalCurve As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EllRow1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents EllRow2 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents EllRow3 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents EllRow4 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents EllRow5 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents mnuPasteSD1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EllRow6 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents mnuShowRigMesh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPasteCP1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCreateCP1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EllRow7 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents EllRow8 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents EllRow9 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents mnuPasteList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCreateCurveFromList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddNewCurveInNewSlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuForTL As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tabSurvey As System.Windows.Forms.TabPage

    ''' <summary>
    ''' Fonts the form did not create here are never in PopupFonts, so they are swapped out but not
    ''' disposed. The new font is recorded so that the next swap on any row can dispose it.
    ''' </summary>
    Private Sub SwapPopupFont(ByVal tb As System.Windows.Forms.TextBox, ByVal newFont As System.Drawing.Font)
        Dim oldFont As System.Drawing.Font = tb.Font
        tb.Font = newFont
        If PopupFonts.RemoveAll(Function(f) f Is oldFont) > 0 Then oldFont.Dispose()   ' by reference: Font.Equals would match the shared default font
        PopupFonts.Add(newFont)
    End Sub

    ''' <summary>
    ''' strObj selects the object kind. For "ANNSUR" and "TFPointer", Tag must be a '|'-separated
    ''' string whose fields are read by position. Every call first resets rows 1 and 5 to black
    ''' regular text, shows rows 2-6, hides rows 7-12 and clears all text, so nothing from the
    ''' previous pick leaks into this one.
    ''' </summary>
    Private Sub GetEllipsoidData(ByVal strObj As String, Optional ByVal Tag As Object = Nothing)
        Try
            mnuShowRigMesh.Visible = False
            ToolStripSeparator15.Visible = False
            EllRow2.Visible = True
            EllRow3.Visible = True
            EllRow4.Visible = True
            EllRow5.Visible = True
            EllRow6.Visible = True

            EllRow7.Visible = False
            EllRow8.Visible = False
            EllRow9.Visible = False
            EllRow10.Visible = False
            EllRow11.Visible = False
            EllRow12.Visible = False

            EllRow1.TextBox.Text = ""
            EllRow2.TextBox.Text = ""
            EllRow3.TextBox.Text = ""
            EllRow4.TextBox.Text = ""
            EllRow5.TextBox.Text = ""
            EllRow6.TextBox.Text = ""

            EllRow7.TextBox.Text = ""
            EllRow8.TextBox.Text = ""
            EllRow9.TextBox.Text = ""
            EllRow10.TextBox.Text = ""
            EllRow11.TextBox.Text = ""
            EllRow12.TextBox.Text = ""

            EllRow1.TextBox.ForeColor = System.Drawing.Color.Black
            ' A fresh font is built on each call and handed to SwapPopupFont, which disposes the
            ' one it replaces, so repeated popups do not pile up font handles.
            Dim NewFont As New System.Drawing.Font(EllRow1.Font, System.Drawing.FontStyle.Regular)
            SwapPopupFont(EllRow1.TextBox, NewFont)

            Dim NewFont1 As New System.Drawing.Font(EllRow5.Font, System.Drawing.FontStyle.Regular)
            SwapPopupFont(EllRow5.TextBox, NewFont1)
            EllRow5.TextBox.ForeColor = System.Drawing.Color.Black

            Select Case strObj
                Case "Ellipsoid"
                    EllRow1.TextBox.Text = "Sigma = " & Format(ISCWSASigma, "0.0")
                    EllRow2.TextBox.Text = "Major Axis = " & Format(EllMajor3D, "0.0")
                    EllRow3.TextBox.Text = "Minor Axis = " & Format(EllMinor3D, "0.0")
                    EllRow4.TextBox.Text = "Depth Axis = " & Format(EllDepth3D, "0.0")
                    EllRow5.TextBox.Text = "Rot. = " & Format(EllRot3D, "0.0") & " ; Tilt = " & Format(EllTilt3D, "0.0")

                ' A survey station. Tag is "stationIndex|curveKey"; the popup bails out unless the
                ' key exists in CurXSurveys and the index is no greater than the station count
                ' minus one, for example index 12 on a curve with 13 stations.
                Case "ANNSUR"

                    If Tag Is Nothing Then Exit Sub
                    If Tag.ToString = "" Then Exit Sub

                    Dim sTag As String() = Tag.split("|")
                    If sTag.GetUpperBound(0) < 1 Then Exit Sub

                    If CurXSurveys.IsContain(sTag(1)) = False Then Exit Sub

                    If CDbl(sTag(0)) > CurXSurveys.Item(sTag(1)).XSurvey.Count - 1 Then Exit Sub

                    ' The station index is stored on the menu item so its click handler knows
                    ' which station's BHA detail to show.
                    mnuShowRigMesh.Visible = True
                    ToolStripSeparator15.Visible = True
                    mnuShowRigMesh.Text = "Show BHA Detail"
                    mnuShowRigMesh.Tag = CStr(sTag(0))

                    EllRow7.Visible = True
                    EllRow8.Visible = True
                    EllRow9.Visible = True

                    EllRow1.TextBox.ForeColor = System.Drawing.Color.Red
                    NewFont = New System.Drawing.Font(EllRow1.Font, System.Drawing.FontStyle.Bold)
                    SwapPopupFont(EllRow1.TextBox, NewFont)

                    With CurXSurveys.Item(sTag(1)).XSurvey.Item(CInt(sTag(0)))

                        ' The header shows the station's own Count property, not the index taken
                        ' from the Tag.
                        EllRow1.TextBox.Text = "Survey # " & CStr(.Count) & " Data:"
                        EllRow2.TextBox.Text = "MD = " & Format(.MD, "0.00")
                        EllRow3.TextBox.Text = "Inc = " & Format(.Inc, "0.00")
                        EllRow4.TextBox.Text = "Azm = " & Format(.Azm, "0.00")
                        EllRow5.TextBox.Text = "EW = " & Format(.EW, "0.00")
                        EllRow6.TextBox.Text = "NS = " & Format(.NS, "0.00")

                        EllRow7.TextBox.Text = "TVD = " & Format(.TVD, "0.00")
                        EllRow8.TextBox.Text = "DLS = " & Format(.DLS, "0.00")
                        EllRow9.TextBox.Text = "TFA = " & Format(.TFA, "0.00")

                    End With
                    ' The grid highlight happens only when the survey tab is already showing, so a
                    ' pick does not move the user to another tab.
                    If Me.tmpMouseB1 <> 0 Then
                        If RightTab.SelectedTab Is tabSurvey Then
                            HighLightSelectedStation(CInt(sTag(1)), CInt(sTag(0)))
                        End If
                    End If
                ' A slide marker. Tag fields by position are 1 start MD, 2 slide length, 3
                ' toolface, 4 flow rate, 5 ROP, 6 WOB, 9 differential pressure, 10 torque, 11 date
                ' and 14 a Boolean flag; later fields are read only when the string is long enough
                ' to hold them.
                Case "TFPointer"

                    If Tag Is Nothing Then Exit Sub
                    If Tag.ToString = "" Then Exit Sub

                    Dim sTag As String() = Tag.split("|")
                    If sTag.GetUpperBound(0) < 1 Then Exit Sub

                    mnuShowRigMesh.Text = "Show Slide Report"
                    ' At first the menu Tag holds only the start MD; it gains the date below when
                    ' a real date is present.
                    mnuShowRigMesh.Tag = CStr(sTag(1))
                    mnuShowRigMesh.Visible = True
                    ToolStripSeparator15.Visible = True
                    Dim idxTF As Integer = CInt(sTag(1))

                    EllRow1.TextBox.ForeColor = System.Drawing.Color.Red
                    EllRow6.Visible = True
                    EllRow7.Visible = True
                    EllRow8.Visible = True
                    EllRow9.Visible = True
                    EllRow10.Visible = True

                    Dim sDateInfo As String = ""
                    Dim IsSwedishNorm As Boolean = False
                    '11. 08 JUL 2015 09:39
                    If sTag.GetUpperBound(0) >= 11 Then
                        If IsDate(sTag(11)) Then
                            ' A date equal to LT_Viewer.DefaultDate counts as no date: the header
                            ' shows no time and the menu Tag keeps just the start MD.
                            If Date.Compare(CDate(sTag(11)), LT_Viewer.DefaultDate) = 0 Then
                            Else
                                Dim sDateTime As String = sTag(11)
                                ' Shown in local time, while the menu Tag keeps the raw date
                                ' string exactly as received.
                                sDateInfo = CDate(sTag(11)).ToLocalTime
                                mnuShowRigMesh.Tag = sTag(1) & "|" & sDateTime
                            End If

                        End If
                    End If
                    If sTag.GetUpperBound(0) >= 14 AndAlso sTag(14).Trim <> "" Then
                        IsSwedishNorm = CBool(sTag(14))
                    End If

                    EllRow1.TextBox.Text = "Slide: " & sDateInfo
                    EllRow2.TextBox.Text = "Start MD = " & sTag(1)
                    ' The end MD is derived as start plus length; for example, a start of 1500.5
                    ' and a length of 30 gives 1530.50.
                    EllRow3.TextBox.Text = "End MD = " & Format(CDbl(sTag(1)) + CDbl(sTag(2)), "0.00")
                    EllRow4.TextBox.Text = "Length = " & sTag(2)

                    ' When field 14 parses as True, row 5 is redrawn in bold maroon with a "(QC
                    ' Failed)" label instead of the average toolface.
                    If Not IsSwedishNorm Then
                        EllRow5.TextBox.Text = "Avg. TFO = " & sTag(3)
                    Else
                        Dim NewFont1X As New System.Drawing.Font(EllRow5.Font, System.Drawing.FontStyle.Bold)
                        SwapPopupFont(EllRow5.TextBox, NewFont1X)
                        EllRow5.TextBox.ForeColor = System.Drawing.Color.Maroon
                        EllRow5.TextBox.Text = "TFO = " & sTag(3) & " (QC Failed)"
                    End If

                    ' Drilling parameters are shown only when the Tag has at least ten fields.
                    ' Otherwise the inner text boxes of rows 6-9 are hidden, even though their
                    ' menu rows were made visible above.
                    If sTag.GetUpperBound(0) >= 9 Then
                        EllRow6.TextBox.Visible = True
                        EllRow7.TextBox.Visible = True
                        EllRow8.TextBox.Visible = True
                        EllRow9.TextBox.Visible = True

                        ' Flow rate, ROP and torque print only when positive. WOB needs more than
                        ' -2000 and differential pressure more than -5000; anything at or below
                        ' those thresholds shows "n/a".
                        If CDbl(sTag(4)) > 0 Then
                            EllRow6.TextBox.Text = "Flow Rate = " & Format(CDbl(sTag(4)), "0.00")
                        Else
                            EllRow6.TextBox.Text = "Flow Rate = n/a "
                        End If

                        If CDbl(sTag(5)) > 0 Then
                            EllRow7.TextBox.Text = "ROP = " & Format(CDbl(sTag(5)), "0.00")
                        Else
                            EllRow7.TextBox.Text = "ROP = n/a "
                        End If

                        If CDbl(sTag(6)) > -2000 Then
                            EllRow8.TextBox.Text = "WOB = " & Format(CDbl(sTag(6)), "0.00")
                        Else
                            EllRow8.TextBox.Text = "WOB = n/a"
                        End If

                        If CDbl(sTag(9)) > -5000 Then
                            EllRow9.TextBox.Text = "Diff. Press. = " & Format(CDbl(sTag(9)), "0.00")
                        Else
                            EllRow9.TextBox.Text = "Diff. Press. = n/a"
                        End If

                        If sTag.GetUpperBound(0) >= 10 Then
                            If CDbl(sTag(10)) > 0 Then
                                EllRow10.TextBox.Text = "Torque = " & Format(CDbl(sTag(10)), "0.00")
                            Else
                                EllRow10.TextBox.Text = "Torque = n/a "
                            End If

                        End If
                    Else
                        EllRow6.TextBox.Visible = False
                        EllRow7.TextBox.Visible = False
                        EllRow8.TextBox.Visible = False
                        EllRow9.TextBox.Visible = False
                    End If

                ' The rig pointer and the rig mesh share one layout. Only the menu text differs,
                ' so the same item shows the rig from the pointer and hides it from the mesh.
                Case "RigPointer", "RigMesh"

                    mnuShowRigMesh.Visible = True
                    ToolStripSeparator15.Visible = True
                    If strObj = "RigPointer" Then
                        mnuShowRigMesh.Text = "Show Rig"
                    Else
                        mnuShowRigMesh.Text = "Hide Rig"
                    End If

                    Dim tName As String = "" : Dim tLat As String = ""
                    Dim tLong As String = "" : Dim tE As String = ""
                    Dim tN As String = "" : Dim tC As String = ""
                    ' GetSlotData fills the six strings by reference from the current curve's
                    ' slot; they start empty so a slot with no location leaves them blank.
                    GetSlotData(CurXSurveys(CStr(indexCurrentCurve)), tName, tLat, tLong, tE, tN, tC)

                    EllRow1.TextBox.ForeColor = System.Drawing.Color.Red
                    NewFont = New System.Drawing.Font(EllRow1.Font, System.Drawing.FontStyle.Bold)
                    SwapPopupFont(EllRow1.TextBox, NewFont)
                    EllRow1.TextBox.Text = "Slot Name: " & tName

                    ' The location rows appear only when both latitude and longitude are
                    ' non-empty; otherwise only the slot name row remains.
                    If CStr(tLat) <> "" And CStr(tLong) <> "" Then
                        EllRow2.Visible = True
                        EllRow3.Visible = True
                        EllRow4.Visible = True
                        EllRow5.Visible = True
                        EllRow6.Visible = True
                        EllRow2.TextBox.Text = "Lat. = " & CStr(tLat)
                        EllRow3.TextBox.Text = "Long. = " & CStr(tLong)

                        EllRow4.TextBox.Text = "Easting = " & CStr(tE)
                        EllRow5.TextBox.Text = "Northing = " & CStr(tN)
                        EllRow6.TextBox.Text = "Conv. = " & CStr(tC)

                    Else
                        EllRow2.Visible = False
                        EllRow3.Visible = False
                        EllRow4.Visible = False
                        EllRow5.Visible = False
                        EllRow6.Visible = False
                    End If

            End Select

        Catch ex As Exception
            ' Any failure is logged and the popup keeps whatever rows were already filled before
            ' the error.
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The two detectors exclude each other: if the first line looks like copied survey data, the
    ''' critical-points check is skipped. DetectCopiedData also hides every paste item first, so
    ''' only the items of the format that matched end up visible.
    ''' </summary>
    Public Sub ProcessClipboardData(ByVal contextMenu As ContextMenuStrip)
        If DetectCopiedData(contextMenu) Then Exit Sub
        If Not DetectCriticalPointsData(contextMenu) Then Exit Sub
        Return
    End Sub

    ''' <summary>
    ''' Accepts clipboard text as a survey list once two rows qualify. A qualifying row has at least
    ''' three tab-separated numbers, its first value above every earlier accepted first value, its
    ''' second in [0, 180) and its third in [0, 360]. On a match it names and tags the paste item
    ''' for the target curve and inserts five items at the top of the menu.
    ''' </summary>
    Private Function DetectCriticalPointsData(ByVal contextMenu As ContextMenuStrip) As Boolean
        Try

            Dim IsVisible As Boolean = False

            mnuPasteSD1.Visible = IsVisible


            Dim clip As String = CStr(System.Windows.Forms.Clipboard.GetDataObject()?.GetData(System.Windows.Forms.DataFormats.Text))

            If clip = "" OrElse clip.Trim = System.String.Empty Then
                Return False
            End If

            ' Splitting on CR and LF separately turns each CRLF into an empty entry, which the
            ' loop skips.
            Dim sLines As String() = clip.Split(Chr(13), Chr(10))

            If sLines.GetUpperBound(0) < 0 Then
                Return False
            End If
            Dim IsCorrectCP As Boolean = False
            Dim dMax As Double = -99999999
            ' Starts at -1 so that it reaches 1, the acceptance threshold, on the second
            ' qualifying row. For example, "100 5 10" then "200 6 12" count 0 and then 1, while a
            ' row whose first value is not larger is skipped rather than rejecting the list.
            Dim CntRows As Integer = -1
            For Each curLine As String In sLines
                If curLine <> System.String.Empty Then
                    Dim sObjsInfo As String() = curLine.Split(CChar(Chr(9)))

                    If sObjsInfo.GetUpperBound(0) >= 2 AndAlso
                        IsNumeric(sObjsInfo(0)) AndAlso
                        IsNumeric(sObjsInfo(1)) AndAlso
                        IsNumeric(sObjsInfo(2)) Then

                        If dMax < CDbl(sObjsInfo(0)) Then
                            If CDbl(sObjsInfo(1)) >= 0 AndAlso CDbl(sObjsInfo(1)) < 180 Then
                                If CDbl(sObjsInfo(2)) >= 0 AndAlso CDbl(sObjsInfo(2)) <= 360 Then
                                    CntRows += 1
                                    dMax = CDbl(sObjsInfo(0))
                                End If
                            End If
                        End If
                    End If
                End If

                If CntRows >= 1 Then
                    IsCorrectCP = True
                    Exit For
                End If

            Next

            If Not IsCorrectCP Then
                Return False
            End If

            ' The target curve depends on the menu that opened. Menus on the scene use the current
            ' curve, menus on a curve use the curve under the pointer, and the grid menu uses the
            ' well held in GridWellData.Tag when indexCurveTypeInDataGrid is 2 or less. The chosen
            ' index goes into mnuPasteList.Tag.
            Select Case contextMenu.Name.ToString.ToUpper
                Case "CONTEXTMENUFORSIGHT"
                    If indexCurrentCurve = -1 Then Return False
                    If indexCurrentCurve = indexWorkCurve Then
                        mnuPasteList.Text = "Paste Survey List Over Current Work Curve"
                    ElseIf indexCurrentCurve = indexProposalCurve Then
                        mnuPasteList.Text = "Paste Survey List Over Current Proposal Curve"
                    End If
                    mnuPasteList.Tag = indexCurrentCurve
                Case "CONTEXTMENU3DPROPERTIES"

                    If indexCurrentCurve = -1 Then Return False
                    If indexCurrentCurve = indexWorkCurve Then
                        mnuPasteList.Text = "Paste Survey List Over Current Work Curve"
                    ElseIf indexCurrentCurve = indexProposalCurve Then
                        mnuPasteList.Text = "Paste Survey List Over Current Proposal Curve"
                    End If
                    mnuPasteList.Tag = indexCurrentCurve

                Case "CONTEXTMENUFORPROPOSALCURVE", "CONTEXTMENUFORWORKCURVE"

                    If CurContextCurve = -1 Then Return False
                    If CurContextCurve = indexWorkCurve Then
                        mnuPasteList.Text = "Paste Survey List Over Current Work Curve"
                    ElseIf CurContextCurve = indexProposalCurve Then
                        mnuPasteList.Text = "Paste Survey List Over Current Proposal Curve"
                    Else
                        mnuPasteList.Text = "Paste Survey List Over This Curve"
                    End If
                    mnuPasteList.Tag = CurContextCurve
                Case "CONTEXTMENUGRIDFUNCTIONS"

                    If indexCurveTypeInDataGrid <= 2 Then
                        Dim xWell As Integer = CInt(GridWellData.Tag)
                        If xWell = indexWorkCurve Then
                            mnuPasteList.Text = "Paste Survey List Over Current Work Curve"
                        ElseIf xWell = indexProposalCurve Then
                            mnuPasteList.Text = "Paste Survey List Over Current Proposal Curve"
                        Else
                            mnuPasteList.Text = "Paste Survey List Over This Curve"
                        End If
                        mnuPasteList.Tag = xWell
                    Else
                        If indexCurrentCurve = indexWorkCurve Then
                            mnuPasteList.Text = "Paste Survey List Over Current Work Curve"
                        ElseIf indexCurrentCurve = indexProposalCurve Then
                            mnuPasteList.Text = "Paste Survey List Over Current Proposal Curve"
                        End If
                        mnuPasteList.Tag = indexCurrentCurve
                    End If

            End Select

            IsVisible = True

            mnuPasteList.Visible = IsVisible
            mnuCreateCurveFromList.Visible = IsVisible
            mnuAddNewCurveInNewSlot.Visible = IsVisible
            mnuPasteCP1.Visible = IsVisible
            mnuCreateCP1.Visible = IsVisible

            ' Each item is inserted at index 0, so the last one inserted ends up first. A fresh
            ' menu therefore reads Paste List, Create Curve, Add In New Slot, Create CP, Paste CP.
            ' Items already in the menu keep their old position.
            InsertMenuItem(contextMenu, mnuPasteCP1, 0)
            InsertMenuItem(contextMenu, mnuCreateCP1, 0)
            InsertMenuItem(contextMenu, mnuAddNewCurveInNewSlot, 0)
            InsertMenuItem(contextMenu, mnuCreateCurveFromList, 0)
            InsertMenuItem(contextMenu, mnuPasteList, 0)

            ' Runs only after the clipboard has been accepted and the items placed.
            SetContextMenuForCriticalPoints()

            Return True

        Catch xx As Exception
            LogException(xx)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checking Contains first keeps a menu that opens repeatedly from collecting duplicate
    ''' entries.
    ''' </summary>
    Public Sub InsertMenuItem(ByVal contextMenu As ContextMenuStrip, ByVal mnuItem As ToolStripMenuItem, Optional ByVal IndInsert As Integer = 0)
        If contextMenu.Items.Contains(mnuItem) = False Then
            contextMenu.Items.Insert(IndInsert, mnuItem)
        End If
    End Sub

    ''' <summary>
    ''' Hides all six paste and create items, then re-shows only mnuPasteSD1 when the first
    ''' clipboard line has at least three tab-separated fields and its first field starts with "[".
    ''' Returns True in that case so the critical-points check is not run.
    ''' </summary>
    Private Function DetectCopiedData(ByVal contextMenu As ContextMenuStrip) As Boolean

        Dim IsVisible As Boolean = False

        mnuPasteSD1.Visible = IsVisible
        mnuPasteList.Visible = IsVisible
        mnuPasteCP1.Visible = IsVisible
        mnuCreateCP1.Visible = IsVisible
        mnuCreateCurveFromList.Visible = IsVisible
        mnuAddNewCurveInNewSlot.Visible = IsVisible

        ' Unless the viewer is in Field usage, a user without ModifySurvey permission is offered
        ' no paste item at all, and the critical-points check still runs afterwards.
        If intViewer <> TypeUsage.Field AndAlso _
              Not User.ModifySurvey Then Return False

        Dim clip As String = CStr(System.Windows.Forms.Clipboard.GetDataObject()?.GetData(System.Windows.Forms.DataFormats.Text))

        ' CStr of a missing text format (or of no data object, Mono's empty clipboard) gives Nothing,
        ' and VB compares Nothing equal to "", so an
        ' empty clipboard is caught here.
        If clip = "" Then

            Return False

        Else

            Dim sLines As String() = clip.Split(Chr(13), Chr(10))

            If sLines.GetUpperBound(0) < 0 Then
                Return False
            End If

            ' Only the first line is inspected; later lines do not affect the decision.
            Dim sObjsInfo As String() = sLines(0).Split(CChar(Chr(9)))

            If sObjsInfo.GetUpperBound(0) <= 1 Then
                Return False
            Else
                If sObjsInfo(0).Trim.StartsWith("[") = False Then Return False

                IsVisible = True
                mnuPasteSD1.Visible = IsVisible
                With contextMenu
                    InsertMenuItem(contextMenu, mnuPasteSD1, 0)

                End With
                Return True
            End If

        End If
    End Function


    ''' <summary>
    ''' Brings the survey tab forward and refills the grids when they show another well, which is
    ''' recognised through GridWellData.Tag. It then clears the old row colour and marks the
    ''' station's row red. StationID is a zero-based row index; values outside the grid's row range
    ''' leave no row highlighted.
    ''' </summary>
    Public Sub HighLightSelectedStation(ByVal curWellID As Integer, ByVal StationID As Integer)
        If Not RightTab.SelectedTab Is tabSurvey Then RightTab.SelectedTab = tabSurvey
        If GridWellData.Tag <> curWellID Then
            FillGrids(curWellID)
        End If
        ' The previously selected row loses its red colour before CurrentRow moves, so only one
        ' station stays marked.
        GridWellData.CurrentRow.ResetBackColor()
        If CurXSurveys(CStr(curWellID)).XSurvey.Count >= 1 Then
            If StationID >= 0 AndAlso GridWellData.DataRows.Count - 1 >= StationID Then
                If Not GridWellData.DataRows(StationID) Is Nothing Then
                    GridWellData.CurrentRow = GridWellData.DataRows(StationID)
                    GridWellData.CurrentRow.BackColor = Color.Red
                    GridWellData.CurrentRow.BringIntoView()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Picks the context menu for the curve under the pointer. A RootPlanID of zero or less gives
    ''' the proposal-curve menu; anything larger gives the target-line menu. The curve index goes
    ''' into the menu's Tag, the menu is reset for tree or scene use, and it is attached to the
    ''' control passed in.
    ''' </summary>
    Public Sub OriginalOrTargetLine(ByRef curControl As Control, ByVal IsTree As Boolean)
        Try
            ' A curve missing from CurXSurveys, or marked deleted, leaves the control's current
            ' menu unchanged.
            If Not CurXSurveys.IsContain(CurContextCurve) Then Exit Sub
            If CurXSurveys(CStr(CurContextCurve)).IsDeleted Then Exit Sub
            If CurXSurveys(CStr(CurContextCurve)).RootPlanID <= 0 Then
                ContextMenuForProposalCurve.Tag = CurContextCurve
                ResetPopupMenuForPropCurve((IsTree))
                curControl.ContextMenuStrip = ContextMenuForProposalCurve
                ContextMenuForProposalCurve.Visible = True
            Else
                ContextMenuForTL.Tag = CurContextCurve
                ResetPopupMenuForTL(IsTree)
                curControl.ContextMenuStrip = ContextMenuForTL
                ContextMenuForTL.Visible = True
            End If

        Catch ex As Exception
            LogException(ex)
            ' With DebugMode on, the message and stack trace are also shown in a box titled with
            ' this method's name.
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "OriginalOrTargetLine")
        End Try
    End Sub

End Class
