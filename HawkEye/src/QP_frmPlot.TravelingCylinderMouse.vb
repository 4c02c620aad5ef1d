' Handles mouse and control events on the plot form, mostly for the traveling-cylinder picture
' box. Pointer positions there are turned into a distance and angle from the box centre and shown
' in two labels and the QP_frmLogData pop-up, with fuller details when the pointer is over a
' plotted point. The numeric scale and step controls store an index into the Scales, TCScales or
' TCSteps arrays, and the Set…Index functions convert a value back into such an index. Most
' handlers end by calling UpdateTCPlot, UpdateVertPlot or UpdateXYPlot, and TCPic only paints
' while PaintTCFlag is set.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Drawing.printing
Imports System.IO
Imports System.Object
Imports System.Math
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Exports an SVG to PDF with Inkscape, then opens a file in Adobe Reader or Acrobat, updating
    ''' Form3D.frmProgress along the way.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim AdobeReaderNotInstalledBool As Boolean = True
        Dim AdobeProg As String
        Dim ActiveSurvey As String = ""
        Dim SVGPath As String = ""
        Try
            Dim pdfFile As String = ""
            Dim rkey As Object
            Dim IsLocked As Boolean
            IsLocked = True
            Dim XX As Integer = 0
            ' Tries names SvgToPdf0.pdf up to SvgToPdf20.pdf and stops at the first that is not
            ' locked; after 21 locked names the loop ends with pdfFile still holding
            ' SvgToPdf20.pdf.
            Do
                pdfFile = ApplicationPath & "\SvgToPdf" & XX & ".pdf"
                IsLocked = IsFileLocked(pdfFile) 'defined in modTemplate
                XX += 1
                If XX > 20 Then Exit Do
            Loop While IsLocked = True
            ' The App Paths key's default value holds the full executable path; the machine-wide
            ' entry is read first and the per-user entry only if that is missing.
            rkey = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\inkscape.exe", "", Nothing)
            If rkey Is Nothing Then
                rkey = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\inkscape.exe", "", Nothing)
            End If
            If rkey Is Nothing Then
                MessageBox.Show("Please install Inkscape.", "Need To Install Inkscape", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            AdobeProg = rkey
            ' Wait is True, so this call blocks until Inkscape exits and the PDF is written before
            ' the code goes on.
            Dim FreeID As Integer = Shell(Chr(34) & AdobeProg & Chr(34) & " " & SVGPath & " --export-pdf=" & pdfFile, AppWinStyle.MaximizedFocus, True)
            If ActiveSurvey = "" Then Exit Sub
            Form3D.frmProgress.ProgressBar1.Value = 30
            Form3D.frmProgress.Refresh()
            rkey = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\AcroRd32.exe", "", Nothing)
            Dim rkey2 As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Acrobat.exe", "", Nothing)
            ' Only when neither the Reader nor the Acrobat key exists is the flag cleared; the
            ' Finally block then offers the install.
            If rkey Is Nothing And rkey2 Is Nothing Then
                AdobeReaderNotInstalledBool = False
                Exit Sub
            End If
            Form3D.frmProgress.ProgressBar1.Value = 60
            Form3D.frmProgress.Refresh()
            Form3D.frmProgress.ProgressBar1.Value = 90
            Form3D.frmProgress.Refresh()
            AdobeProg = rkey
            FreeID = Shell(Chr(34) & AdobeProg & Chr(34) & "  " & ActiveSurvey, AppWinStyle.MaximizedFocus, False)
            Exit Sub
        Catch ex As Exception
            LogException(ex)
        Finally
            If AdobeReaderNotInstalledBool = False Then
                Dim result = MessageBox.Show("You need Adobe Reader or Adobe Acrobat to view this file." & vbNewLine & "Do you want to install Adobe Reader now?",
                                             "Need To Install Adobe Reader", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If result = DialogResult.Yes Then
                    LT_Viewer.frm3D.InstallAdobeReader()
                End If
            End If
            Form3D.frmProgress.Hide()
        End Try

    End Sub
    ''' <summary>
    ''' Draws a red bow-tie marker at (X, Y), turned by Angle degrees, with a red line running out
    ''' along the turned axis.
    ''' </summary>
    Public Sub DrawPointer(ByRef GR As Graphics, X As Integer, Y As Integer, Angle As Single)
        Dim PB As PictureBox = VertsecPic
        Dim Size As Size = New Size(12, 12)
        ' Half of the 12-pixel size, so each wing reaches 6 pixels from the centre.
        Dim Width As Integer = Size.Width / 2
        Try
            Dim apoints(5) As Point
            GR.TranslateTransform(X, Y)
            ' The angle is negated so that a positive Angle turns the marker counter-clockwise on
            ' screen, where Y grows downward.
            GR.RotateTransform(-Angle)
            ' The points go (0,0), (-6,-6), (-6,6), (6,-6), (6,6) and back, forming two triangles
            ' that meet at the origin.
            apoints(0) = New Point(0, 0)
            apoints(1) = New Point(0 - Width + 0, 0 - Width + 0)
            apoints(2) = New Point(0 - Width + 0, Width + 0)
            apoints(3) = New Point(Width + 0, 0 - Width + 0)
            apoints(4) = New Point(Width + 0, Width + 0)
            apoints(5) = New Point(0, 0)
            Dim GP As New GraphicsPath
            GP.AddPolygon(apoints)
            Dim p As Point = LogicaltoGraphical(New PointF(MyGraphs.TrackMargin + MyGraphs.TrackWidth, 0), vScaler, 0, 0, 0, 0)
            GR.FillPath(Brushes.Red, GP)
            GP.Dispose()
            ' The line length is the track's right edge in graph units, scaled by the current
            ' vertical zoom relative to its starting value.
            GR.DrawLine(Pens.Red, 0, 0, CInt(p.X * MyGraphs.Vzoomer / initVzoomer), 0)
            ' Clears the translate and rotate so later drawing on GR uses untransformed
            ' coordinates again.
            GR.ResetTransform()
        Catch ex As Exception
            LogException(ex)
            MsgBox(ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub


    Private Sub QP_frmPlot_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        TC_Normal_Mesh.Enable(False)
        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' Searches Scales for an exact match to value and puts the found index into Sender.value,
    ''' which is late bound because Option Strict is Off. The search covers indices 0 through the
    ''' upper bound minus one. With no match, both Sender.value and the result become 7.
    ''' </summary>
    Public Function SetscaleIndex(ByRef Sender As Object, ByVal value As Single) As Integer
        For index = 0 To Scales.GetUpperBound(0) - 1
            If Scales(index) = value Then
                Sender.value = index
                Return index
            End If
        Next
        Sender.value = 7
        Return 7
    End Function
    ''' <summary>
    ''' Same lookup as SetscaleIndex, but against TCScales, also falling back to 7.
    ''' </summary>
    Public Function SetTCscaleIndex(ByRef Sender As Object, ByVal value As Single) As Integer
        For index = 0 To TCScales.GetUpperBound(0) - 1
            If TCScales(index) = value Then
                Sender.value = index
                Return index
            End If
        Next
        Sender.value = 7
        Return 7
    End Function
    ''' <summary>
    ''' Same lookup against TCSteps, but the fallback index is 5.
    ''' </summary>
    Public Function SetTCStepIndex(ByRef Sender As Object, ByVal value As Single) As Integer
        For index = 0 To TCSteps.GetUpperBound(0) - 1
            If TCSteps(index) = value Then
                Sender.value = index
                Return index
            End If
        Next
        Sender.value = 5
        Return 5
    End Function

    ''' <summary>
    ''' One handler serves all four numeric controls and tells them apart by an upper-cased name.
    ''' Each control's value is used directly as an index into its array.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown2.ValueChanged, numericupdown1.ValueChanged, NumericUpDown_TCScale.ValueChanged, NumericUpDown_TCStep.ValueChanged
        ' StartForm is set while the form is being set up, so value changes made during loading do
        ' not rebuild arrays or redraw.
        If StartForm = True Then Exit Sub
        Try
            If sender.name.ToString.ToUpper = "NumericUpDown1".ToUpper Then
                ' Before the vertical scale changes, the arrays are reset twice, once with True
                ' and once without, and the vertical comment arrays are cleared.
                ResetArrays(True)
                ResetArrays()
                ResetCommentArrays(CommScope.Vertical)
                MyGraphs.VScale = Scales(sender.value)
                lblVscale.Text = MyGraphs.VScale.ToString
                UpdateVertPlot()
            ElseIf sender.name.ToString.ToUpper = "NUMERICUPDOWN2" Then
                hResetArrays(True)
                hResetArrays()
                MyGraphs.HScale = Scales(sender.value)
                lblHScale.Text = MyGraphs.HScale.ToString
                UpdateXYPlot()
            ElseIf sender.name.ToString.ToUpper = "NUMERICUPDOWN_TCSCALE" Then
                MyGraphs.TCSCALE = TCScales(sender.value)
                lblScale.Text = MyGraphs.TCSCALE
                UpdateTCPlot()
            ElseIf sender.name.ToString.ToUpper = "NUMERICUPDOWN_TCSTEP" Then
                MyGraphs.TCStep = TCSteps(sender.value)
                lblStep.Text = MyGraphs.TCStep
                UpdateTCPlot()
                UpdateTCPlot()
            End If

            'Do NOT CHANGE Focus in this event or you will lose change after pos TB is changed
            TextBox2.Focus()
            TextBox2.SelectAll()
        Catch ex As Exception
            LogException(ex)
        Finally
            ' Both flags are cleared even when a redraw throws.
            JustUpdateXYText = False
            JustUpdateVertText = False
        End Try
    End Sub

    Private Sub lblVscale_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblVscale.Click

    End Sub

    ''' <summary>
    ''' Converts a pixel position in the traveling-cylinder graph into logical units: (X -
    ''' GraphOFFsetX) / Scaler * VTScale + LogicalXoffset. For example, X = 150, offset 100, Scaler
    ''' 50 and VTScale 10 give 10 plus the logical offset. Y uses the same sign, so a larger pixel Y
    ''' gives a larger logical Y.
    ''' </summary>
    Public Function TCGraphtoLogical(ByVal X As Integer, ByVal Y As Integer,
                                     ByVal GraphOFFsetX As Integer, ByVal GraphOFFsety As Integer, ByVal LogicalXoffset As Single, ByVal LogicalYoffset As Single, ByVal Scaler As Single) As PointF
        Dim retPoint As PointF
        Dim VTScale As Double
        ' Picks LINESET(2) when the grid has ten tics per division and LINESET(1) otherwise.
        VTScale = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1))
        retPoint.X = -(GraphOFFsetX - X) / Scaler * VTScale + LogicalXoffset
        retPoint.Y = -(GraphOFFsety - Y) / Scaler * VTScale + LogicalYoffset
        Return retPoint
    End Function



    Private Sub TCPic_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TCPic.DoubleClick
        UpdateTCPlot()
    End Sub

    Private Sub TCPic_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TCPic.MouseEnter
        If MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then UpdateTCPlot()
    End Sub

    ''' <summary>
    ''' Shows the pointer's offset from the centre of TCPic in labels and the pop-up, and shows
    ''' point details when IsTCPoint finds a plotted point under the pointer.
    ''' </summary>
    Private Sub TCPic_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TCPic.MouseMove
        Dim CenterPoint As PointF = New PointF(sender.WIDTH / 2, sender.HEIGHT / 2)
        ' Gives units per pixel, with 10 × TCSCALE spread across 85% of the width. For example,
        ' TCSCALE 100 and width 400 give 1000 / 340, about 2.94 per pixel.
        Dim scaler As Double = (10 * MyGraphs.TCSCALE) / (0.85 * sender.WIDTH)
        Dim BigCircleRadius As Single = (0.85 * sender.WIDTH)
        Dim Smallborderline As Integer
        Dim borderline As Integer
        Dim XD As Double = -(CenterPoint.X - e.X)
        ' The sign is flipped so that YD is positive above the centre, because screen Y grows
        ' downward.
        Dim YD As Double = (CenterPoint.Y - e.Y)
        ' Atan2(XD, YD) measures clockwise from straight up. A pointer to the right gives 90°, and
        ' one to the left gives -90°.
        Dim AngAzm As Double = Math.Atan2(XD, YD) * 180 / Math.PI
        Dim Str As String = ""
        Dim Str2 As String = ""
        Dim Str3 As String = ""
        Dim TrueSide As Integer = IIf(MyGraphs.Landscape = True, sender.Width, sender.Width)
        Dim TrueSide1 As Integer = IIf(MyGraphs.Landscape = True, sender.Height, sender.Height)
        borderline = IIf(TrueSide < TrueSide1, TrueSide, TrueSide1)
        Smallborderline = IIf(TrueSide < TrueSide1, TrueSide1, TrueSide)
        Dim radius1 As Integer = borderline / 2
        Dim radius2 As Integer = Smallborderline / 2
        Select Case MyGraphs.TCRefOrientation
            Case GraphSettings.TCOrientation.GridNorth
                Str = " AZM"
                Str2 = IIf(XD >= 0, " East", " West")
                Str3 = IIf(YD >= 0, " North", " South")
            Case GraphSettings.TCOrientation.HighSide
                Str = " gTFO"
                Str2 = IIf(XD >= 0, " Right", " Left")
                Str3 = IIf(YD >= 0, " Up", " Down")
            Case GraphSettings.TCOrientation.TrueNorth
                Str = " AZM"
                Str2 = IIf(XD >= 0, " East", " West")
                Str3 = IIf(YD >= 0, " North", " South")
        End Select
        Dim Str1 As String = "Distance: " & Format(scaler * Math.Sqrt((CenterPoint.X - e.X) ^ 2 + (CenterPoint.Y - e.Y) ^ 2 _
                            ), "#.00") & " " & FeetorMeters() & " @ "
        Dim Str4 As String
        If MyGraphs.TCRefOrientation = GraphSettings.TCOrientation.HighSide Then
            ' In high-side mode the size of the angle is shown with L for negative and R for
            ' positive. In other modes negative angles get 360 added, so -90 shows as 270.0°.
            Str4 = Format(IIf(AngAzm < 0, -AngAzm, AngAzm), "#.0") & Chr(176) & IIf(AngAzm < 0, "L ", "R ") & Str
        Else
            Str4 = Format(IIf(AngAzm < 0, AngAzm + 360, AngAzm), "#.0") & Chr(176) & Str
        End If
        Label3.Visible = True
        Label4.Visible = True
        Label3.Text = Format(XD * scaler, "#.00") & " " & FeetorMeters() & Str2
        Label4.Text = Format(YD * scaler, "#.00") & " " & FeetorMeters() & Str3
        ' The pop-up shows only while the pointer is within BigCircleRadius / 2 of the point
        ' CenterPoint, the centre of the box.
        QP_frmLogData.Visible = Math.Sqrt(((e.X - CenterPoint.X) ^ 2) + ((e.Y - CenterPoint.Y) ^ 2)) <= BigCircleRadius / 2
        Dim index As Integer
        ' IsTCPoint does the hit test and sets index. The next line leaves without changing the
        ' pop-up if the region's record index is past the end of TC_DistRecs.
        If IsTCPoint(TC_Pt_Regions, e.X, e.Y, RetRegion, index) Then
            If TC_Pt_Regions(index).LDIndx > QP_TC.TC_DistRecs.GetUpperBound(0) Then Exit Sub
            With QP_TC.TC_DistRecs(TC_Pt_Regions(index).LDIndx).Info
                Select Case MyGraphs.TCRefOrientation
                    Case GraphSettings.TCOrientation.GridNorth
                        Str = " mTFO"
                        Str2 = IIf(XD >= 0, " East", " West")
                        Str3 = IIf(YD >= 0, " North", " South")
                    Case GraphSettings.TCOrientation.HighSide
                        Str = " gTFO"
                        Str2 = IIf(XD >= 0, " Right", " Left")
                        Str3 = IIf(YD >= 0, " Up", " Down")
                    Case GraphSettings.TCOrientation.TrueNorth
                        Str = " mTFO"
                        Str2 = IIf(XD >= 0, " East", " West")
                        Str3 = IIf(YD >= 0, " North", " South")
                End Select
                ' The angle comes from the stored up/down and left/right components, with atan2
                ' taking the up/down value as y. The result is in degrees, between -180 and 180.
                Dim TFOReference As Double = Math.Atan2(.UD_NorthRef, .LR_NorthRef) / (Math.PI / 180)
                Str1 = "\cf7\ Distance: \cf4\ " & Format(.distance, "#.0") & " " & FeetorMeters() & " @ "
                If MyGraphs.TCRefOrientation = GraphSettings.TCOrientation.HighSide Then
                    ' In this branch a negative angle is labelled R and a positive one L.
                    Str4 = Format(IIf(TFOReference < 0, -TFOReference, TFOReference), "#.0") & Chr(176) & IIf(TFOReference < 0,
                            "R ", "L ") & Str & IIf(radAsDrilled.Checked = True, " of As-Drilled", " of Plan")
                Else
                    Str4 = Format(IIf(TFOReference < 0, TFOReference + 360, TFOReference), "#.0") & Chr(176) & Str &
                            IIf(radAsDrilled.Checked = True, " to As-Drilled", " to Plan")
                End If
                ' CurXSurveys is keyed by the string form of the curve numbers.
                Dim dTo As String = CurXSurveys.Item(.ToCurve.ToString).Curvename
                Dim dFrom As String = CurXSurveys.Item(.Fromcurve.ToString).Curvename
                Dim TypeDistance As String = .TypeDist
                Dim MDF As String = Format(.MDFrom, "#.0")
                Dim MDT As String = Format(.MDTo, "#.0")
                Dim IncAzm As String = Format(.FromInc, "#.0") & Chr(176) & " / " & Format(.FromAzm, "#.0") & Chr(176) & " Azm"
                Dim RTFX, RTF As String

                'Force Redraw Of QP_frmLogData
                With QP_frmLogData
                    .AutoSize = True
                    .Label1.Enabled = False
                    .Width = 320
                    .Height = 110
                    ' Places the pop-up's bottom at the pointer height and its left edge at the
                    ' pointer. The header height and the form's own position are added to get
                    ' screen coordinates.
                    .Top = e.Y - .Height + HeaderPic.Height + Me.Top
                    .Left = e.X + Me.Left
                End With
                RTFX = RTFer.GetRTFColor(Color.Green)
                ' Builds rich text on top of RTFer.RTFCOLORSTRING. The \cf7 and \cf4 codes pick
                ' colours from that colour table, and the closing \par} ends the document. A
                ' TypeDist of "TC" is shown as Normal Plane.
                RTF = RTFer.RTFCOLORSTRING & " \b\f0\cf7\cb140\fs16\ From:\cf4\ " & dFrom &
                                                           " @ " & MDF & " " & FeetorMeters() & " MD \line\ " &
                                                           "\b\cf7\cb140\fs16\ @ Inc/Azm:\cf4\ " & IncAzm & " \line\ " &
                                                           "\b\cf7\cb140\fs16\ To: \cf4\ " & dTo &
                                                           " @ " & MDT & " " & FeetorMeters() & " MD \line\ " &
                                                           "\b\cf7\cb140\fs16\ " & Str1 & Str4 &
                                                           " \cf4\line\ " & "\b\cf7\cb140\fs16\ " & "Type:\cf4\ " &
                                                           IIf(.TypeDist = "TC", "Normal Plane", .TypeDist) &
                                                           " \line\" &
            " \b\i\cf109\cb140\fs16\ " & "(Click for 3D View)" & " \i0\line\par}"
                QP_frmLogData.BringToFront()
                QP_frmLogData.Label1.Rtf = RTF
            End With
        Else
            'Force Redraw Of QP_frmLogData
            With QP_frmLogData
                .Label1.Enabled = False
                .Width = 250
                .Height = 20
                .Top = e.Y - .Height + HeaderPic.Height + Me.Top
                .Left = e.X + Me.Left
            End With
            Dim RTF As String = RTFer.RTFCOLORSTRING & " \b\f0\cf7\cb140\fs16\ " & Str1 & " \b\cf4\cb140\fs16\ " & Str4 & " \line\par}"
            QP_frmLogData.BringToFront()
            QP_frmLogData.Label1.Rtf = RTF
        End If
    End Sub

    Private Sub TCPic_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TCPic.MouseUp
        UpdateTCPlot()
    End Sub

    Private Sub TCPic_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TCPic.Paint
        ' PaintTCFlag gates painting, so TCPic draws nothing until it is set. DummyRect serves as
        ' the rectangle argument for screen output.
        If Me.PaintTCFlag = True Then
            PaintTravelingCylinder(e.Graphics, Outputto.Screen, DummyRect)
        End If
    End Sub

    ''' <summary>
    ''' Adds a custom picture in the first empty PBList slot at index 10 or above, then redraws both
    ''' plots.
    ''' </summary>
    Private Sub AddImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddImage.Click
        Dim index As Integer = 10
        Dim PicName As String
        If PBList Is Nothing Then Exit Sub
        ' If every slot from 10 up is filled, the loop ends with index one past the upper bound,
        ' and that value is passed on.
        For index = 10 To PBList.GetUpperBound(0)
            If PBList(index) Is Nothing Then Exit For
        Next
        PicName = DriveName & "HawkEye\Images\green.bmp"
        SetPBInformation(MyGraphs.PlotDisplayType, "CUSTOMPIC", index, True, New Size(150, 150), PicName)
        UpdateVertPlot()
        UpdateXYPlot()
    End Sub

End Class
