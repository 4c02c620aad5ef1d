' Form3D: downloaded files, the split view and the buttons of the project's curves.
Imports System.IO
Partial Public Class Form3D
    ''' <summary>Downloads FileName from the site folder RemoteFolder into LocalFolder when it is not there yet.</summary>
    Private Function CheckAndTaiFile(ByVal RemoteFolder As String, ByVal LocalFolder As String, ByVal FileName As String) As Boolean
        If File.Exists(Path.Combine(LocalFolder, FileName)) Then Return True
        Return GiveMsg.DownloadFile(RemoteFolder, LocalFolder, FileName)
    End Function

    ''' <summary>The split between the left and right tabs at its saved distance for the tab shown.</summary>
    Private Sub InitializeSixthContainer()
        Dim d As Integer = If(RightTab.SelectedTab Is tabSurvey, SixthContainerTabSurvey, SixthContainerDis)
        If d >= SixthContainer.Panel1MinSize AndAlso d <= SixthContainer.Width - SixthContainer.Panel2MinSize Then SixthContainer.SplitterDistance = d
    End Sub

    ''' <summary>One button a curve of the project in grpProjectCurves, 40 a page (Page 0 or 1, kept in btnPrevious.Tag); arrCurve holds their well IDs.</summary>
    Public Sub LoadCurveButtons(ByVal Page As Integer)
        For i As Integer = grpProjectCurves.Controls.Count - 1 To 0 Step -1
            If grpProjectCurves.Controls(i).Name.StartsWith("btnCurve") Then grpProjectCurves.Controls(i).Dispose()
        Next
        Array.Clear(arrCurve, 0, arrCurve.Length)
        btnPrevious.Tag = Page
        For i As Integer = 0 To arrCurve.GetUpperBound(0)
            Dim k As Integer = Page * 40 + i + 1
            If k > CurXSurveys.Count Then Exit For
            Dim x As XSurv = CurXSurveys(k)
            arrCurve(i) = x.Well_ID
            Dim b As New Button With {.Name = "btnCurve" & i, .Tag = x.Well_ID, .Text = x.Curvename, .Size = New Size(90, 22),
                                      .Location = New Point(6 + (i Mod 2) * 94, 18 + (i \ 2) * 24), .BackColor = Color.FromArgb(-x.LineColor)}
            AddHandler b.MouseHover, AddressOf btnCurve0_MouseHover
            AddHandler b.MouseLeave, AddressOf btnCurve0_MouseLeave
            grpProjectCurves.Controls.Add(b)
        Next
    End Sub

    ''' <summary>The curve of well WellID in RICHINFO: name, type, job and its last station.</summary>
    Private Sub LoadCurveData(ByVal WellID As Object)
        If WellID Is Nothing OrElse Not CurXSurveys.IsContain(CStr(WellID)) Then Exit Sub
        Dim x As XSurv = CurXSurveys(CStr(WellID))
        Dim s As String = x.Curvename & vbLf & "Type: " & x.SurveyType & vbLf & "Job: " & x.Jobno & vbLf & "Stations: " & x.XSurvey.Count
        If x.XSurvey.Count > 0 Then
            Dim l As Surveys.Survey = x.XSurvey(x.XSurvey.Count - 1)
            s &= vbLf & String.Format("MD {0:0.00}  Inc {1:0.00}  Azm {2:0.00}", l.MD, l.Inc, l.Azm) & vbLf & String.Format("TVD {0:0.00}  NS {1:0.00}  EW {2:0.00}", l.TVD, l.NS, l.EW)
        End If
        RICHINFO.Text = s
    End Sub
End Class
