' Runs the toolbar and page controls of a survey report print preview and saves report options
' when the form closes. Toolbar buttons are routed by their Tag text to Print, Close or PageSetup,
' and any other button picks a page layout through SetPages, which sets the preview grid and zoom
' from pd's page size. On closing, the form calls OriginalSurvey.Copy and Xsurveycalculation,
' saves the template and stores each checkbox under the "SurveyReport" section.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Surveys
Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    Private Sub toolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles toolBar1.ButtonClick
        Select Case CType(e.Button.Tag, String)
            Case "Print"
                Print()
                Exit Sub
            Case "Cancel"
                Me.Close()
                Exit Sub
            Case "PageSetup"
                PageSetup()
                Exit Sub
            Case Else
                ' Clearing every button first and then pushing only the clicked one makes the
                ' layout buttons act as one radio group; a button other than the five below is
                ' left unpushed.
                For Each button As ToolBarButton In toolBar1.Buttons
                    button.Pushed = False
                Next

                If e.Button Is tbtOne Then
                    SetPages(1)
                    tbtOne.Pushed = True

                ElseIf e.Button Is tbtTwo Then
                    SetPages(2)
                    tbtTwo.Pushed = True

                ElseIf e.Button Is tbtThree Then
                    SetPages(3)
                    tbtThree.Pushed = True

                ElseIf e.Button Is tbtFour Then
                    SetPages(4)
                    tbtFour.Pushed = True

                ElseIf e.Button Is tbtSix Then
                    SetPages(6)
                    tbtSix.Pushed = True
                End If
        End Select
    End Sub

    'jump to page
    Private Sub numericUpDown1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown1.ValueChanged
        If NumericUpDown1.Value > 0 Then
            ' StartPage counts from zero, so a box value of 3 shows page index 2; a value of zero
            ' or less is ignored.
            PrintPreviewControl1.StartPage() = Fix(NumericUpDown1.Value - 1)
        End If
    End Sub

    'pagesetup 
    Private Sub PageSetup()
        ' The dialog opens on pd's current settings, and only OK copies the edited settings back
        ' to pd.
        PageSetupDialog1.PageSettings = pd.DefaultPageSettings
        Debug.WriteLine(PageSetupDialog1.PageSettings.Margins.ToString)

        If PageSetupDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            pd.DefaultPageSettings = PageSetupDialog1.PageSettings
        End If

        Debug.WriteLine(PageSetupDialog1.PageSettings.Margins.ToString)

        ' The report is refreshed even when the dialog is cancelled.
        RefreshReport()
    End Sub
    Private Sub SetPages(ByVal numberOfPages As Integer)
        m_numberOfPagesRendered = numberOfPages
        ' Even counts become a near-square grid: 2 gives sqrt 1.41, so 2 columns and 1 row; 6
        ' gives sqrt 2.45, so 3 columns and 2 rows. Odd counts such as 3 go in a single row.
        If numberOfPages Mod 2 = 0 Then
            Dim sq As Double = Math.Sqrt(numberOfPages)
            PrintPreviewControl1.Columns = CType(Math.Ceiling(sq), Integer)
            PrintPreviewControl1.Rows = CType(Math.Floor(sq), Integer)
        Else
            PrintPreviewControl1.Columns = numberOfPages
            PrintPreviewControl1.Rows = 1
        End If

        ' The smaller of the width and height scales is used, so the whole grid of pages fits
        ' inside the control in both directions.
        PrintPreviewControl1.Zoom = Math.Min(PrintPreviewControl1.Width / (pd.DefaultPageSettings.Bounds.Width * PrintPreviewControl1.Columns), PrintPreviewControl1.Height / (pd.DefaultPageSettings.Bounds.Height * PrintPreviewControl1.Rows))
    End Sub

    Private Sub frmSurveyReport_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        OriginalSurvey.Copy(Curve.XSurvey)
        ' The calculation runs from index 0 to the last survey index, so a list with 10 entries
        ' passes 9.
        Xsurveycalculation(0, Curve, Curve.XSurvey.Count - 1)

        If radSurveyReport.Checked = True Then SaveTemplateToFile(workingTemplate)


        ' SaveSetting stores each value under the application name and the "SurveyReport" section.
        SaveSetting(strAppName, "SurveyReport", "NorthArrow", chkNorthArrow.Checked)
        SaveSetting(strAppName, "SurveyReport", "Landscape", chkLandScape.Checked)
        SaveSetting(strAppName, "SurveyReport", "BoxComments", chkComments.Checked)
        SaveSetting(strAppName, "SurveyReport", "CoverPage", chkCoverPage.Checked)
        SaveSetting(strAppName, "SurveyReport", "SnapShot", chkSnapShot.Checked)

        SaveSetting(strAppName, "SurveyReport", "GeoDetics", CheckBox1.Checked)
        SaveSetting(strAppName, "SurveyReport", "GeoMagnetics", CheckBox2.Checked)
        SaveSetting(strAppName, "SurveyReport", "Targets", CheckBox3.Checked)
        SaveSetting(strAppName, "SurveyReport", "Casings", CheckBox4.Checked)
        SaveSetting(strAppName, "SurveyReport", "Lithology", chkLithology.Checked)
        SaveSetting(strAppName, "SurveyReport", "HardLines", chkHardLines.Checked)
        SaveSetting(strAppName, "SurveyReport", "LeaseLines", chkLeaseLines.Checked)
        SaveSetting(strAppName, "SurveyReport", "chkWithLith", chkWithLith.Checked)
        SaveSetting(strAppName, "SurveyReport", "chkWithCasing", chkWithCasing.Checked)
        SaveSetting(strAppName, "SurveyReport", "chkWithTarget", chkWithTarget.Checked)
        SaveSetting(strAppName, "SurveyReport", "chkWith3DAnno", chkWith3DAnno.Checked)
        If radLeastDist.Checked = True Then
            ' Projections are rebuilt only for the least distance option when the projection index
            ' is above zero.
            If IndexOfLookAtProjection > 0 Then
                LT_Viewer.frm3D.CreateXProjections(1, False, -1000)
            End If
        End If
    End Sub


End Class
