Imports System.IO
Imports TrueVision3D
Imports DxVBLibA
Imports Surveys

' Form3D: which project objects show, snapshot buttons, and small view helpers; and the
' AddComment dialog, which posts a message for the job.
Partial Public Class Form3D
    ''' <summary>The slide sheet toolface diagrams (Lenunit and JobName set before each parse).</summary>
    Public SVGToolFaceDiagram As New Global.SVGToolFaces.SVGToolFaces
    Private hiddenButtons As New List(Of Control)

    ''' <summary>Shows (blnShow) the curves and casings of the structures turned on in the project (TurnOnStructures), and hides the others.</summary>
    Public Sub ToggleProjectObjects(ByVal blnShow As Boolean)
        For c As Integer = 1 To CurXSurveys.Count
            Dim xs As XSurv = CurXSurveys(c), idx As Integer = xs.IndexCurve
            If idx > StationMesh.GetUpperBound(1) Then Continue For
            Dim show As Boolean = blnShow AndAlso xs.plotflag AndAlso ("," & CurProject.TurnOnStructures & ",").Contains("," & xs.STRUCTID & ",")
            For i As Integer = 0 To StationMesh.GetUpperBound(0)
                If StationMesh(i, idx) IsNot Nothing Then StationMesh(i, idx).Enable(show)
                If CasingMesh(i, idx) IsNot Nothing Then CasingMesh(i, idx).Enable(show AndAlso blnCasingOn)
            Next
        Next
        ActivateRenderTV()
    End Sub

    ''' <summary>Hides the buttons over the 3D view (Mode 0) and shows again those it hid (Mode 1), around a snapshot.</summary>
    Public Sub HideButtons(ByVal Mode As Integer)
        If Mode = 0 Then
            hiddenButtons = Picture0.Controls.Cast(Of Control).Where(Function(c) c.Visible).ToList
            hiddenButtons.ForEach(Sub(c) c.Visible = False)
        Else
            hiddenButtons.ForEach(Sub(c) c.Visible = True)
            hiddenButtons.Clear()
        End If
    End Sub

    ''' <summary>Keeps the ribbon's minimize button at the ribbon's top right corner.</summary>
    Public Sub RelocateMinimizeButton()
        MinimizeButton.Location = New Point(c1Ribbon1.Right - MinimizeButton.Width - 4, c1Ribbon1.Top + 2)
        MinimizeButton.BringToFront()
    End Sub

    ''' <summary>The well diameter scroll bar runs from the smallest casing radius's diameter to a tenth of the room, at WellDiameter.</summary>
    Public Sub SetMinMaxForScroll(ByVal Scroll As ScrollBar)
        Scroll.Minimum = CInt(Math.Max(1, CasingMinRadius * 2))
        Scroll.Maximum = Math.Max(Scroll.Minimum + 10, CInt(Floorscale / 10))
        Scroll.Value = CInt(Math.Max(Scroll.Minimum, Math.Min(Scroll.Maximum, WellDiameter)))
    End Sub

    ''' <summary>Imports a CSV of MD, Inc, Azm rows as a new curve: the well path dialog places it, then the rows are added and calculated.</summary>
    Public Sub ShowImportCSVForm(ByVal FileName As String)
        Dim rows = File.ReadAllLines(FileName).Select(Function(l) l.Split(","c)).Where(Function(f) f.Length >= 3 AndAlso IsNumeric(f(0)) AndAlso IsNumeric(f(1)) AndAlso IsNumeric(f(2))).ToList
        If rows.Count = 0 Then
            MessageBox.Show("The file holds no MD, Inc, Azm rows.", "Import CSV")
            Exit Sub
        End If
        AddNewOrEditCurrentCurve(True, 0, 0, 0, CDbl(rows(0)(0)), CDbl(rows(0)(1)), CDbl(rows(0)(2)), False, False)
        Dim id As Integer = NewSurveyListForm.NewCurveID
        If id = -1 OrElse Not CurXSurveys.IsContain(CStr(id)) Then Exit Sub
        With CurXSurveys(CStr(id))
            For Each f In rows.Skip(1)
                .AddRow(CDbl(f(0)), CDbl(f(1)), CDbl(f(2)), 0, "", "", "")
            Next
            .IsModified = True
        End With
        ReadAndUpdateSurvey(id, -1)
        GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, id, False, True, False, True, False)
    End Sub

    ''' <summary>Marks the critical points of the drill curve (CritPtsDrillCurve) with a cross while blnSHOWCRITICALPOINTS.</summary>
    Public Sub Show3DForCheckPoint()
        If Not blnSHOWCRITICALPOINTS OrElse CritPtsDrillCurve Is Nothing OrElse CritPtsDrillCurve.XSurvey Is Nothing Then Exit Sub
        Dim col As Integer = TVGlobalsForForm3D.RGBA(1, 0, 0, 1), d As Single = 0.5F
        For Each st As Survey In CritPtsDrillCurve.XSurvey
            Dim x As Single = CSng(st.NS * 0.05), y As Single = CSng((-st.TVD + CritPtsDrillCurve.RefTVDtosubsea) * 0.05), z As Single = CSng(-st.EW * 0.05)
            Scr.DRAW_Line3D(x - d, y, z, x + d, y, z, col)
            Scr.DRAW_Line3D(x, y - d, z, x, y + d, z, col)
            Scr.DRAW_Line3D(x, y, z - d, x, y, z + d, col)
        Next
    End Sub

    ''' <summary>Sets the gauges' opacity from the translucency combo's percentage.</summary>
    Public Sub SetFrmGaugeTranslucency(ByVal Percent As String)
        If GaugeMesh Is Nothing OrElse Not IsNumeric(Percent) Then Exit Sub
        GaugeMesh.SetMaterial(SetColorObjectType(CDbl(Percent) / 100, Color.White, "Gauge", "", "GAUGE"), -1)
        ActivateRenderTV()
    End Sub
End Class

''' <summary>Asks for a message and posts it for the job (Form3D.txtMessage, sent to the server), then shows the messages again.</summary>
Public Class AddComment
    Inherits Form
    Private ReadOnly txt As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill}
    Private WithEvents btnSend As New Button With {.Text = "Send", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Add Message"
        Size = New Size(360, 200)
        Controls.Add(txt) : Controls.Add(btnSend)
    End Sub

    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSend.Click
        If txt.Text.Trim = "" Then Exit Sub
        LT_Viewer.frm3D.txtMessage.Text = txt.Text
        LT_Viewer.SaveMessagesToServer()
        LT_Viewer.frm3D.LoadMessages(LT_Viewer.frm3D.cmbMessageSince.Text)
        txt.Clear()
        Hide()
    End Sub
End Class
