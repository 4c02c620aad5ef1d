' Lets the user design a sight image from two colors, a background color, two textures, a style, a
' size and two of four patterns, previews it in Picture1 through DrawSight, and stores each choice
' with the VB registry settings under section FrmMakeCircle. There are two parallel key sets:
' plain names when radWork is checked and names ending in Pro when radProposal is checked.
' GetSettings picks the set and loads the controls from it, the change handlers save each edit at
' once to that set, and FormClosed rewrites the whole set through SaveSettings. blnloading stops
' the handlers from saving while the form is first filled. OK asks the 3D view to redraw its sight
' images and saves the hidden compass picture before closing.
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Diagnostics
Imports System.Windows.Forms

Friend Class frmSightMaker
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set from the selected size divided by 10, both in GetSettings and in optSize_CheckedChanged;
    ''' for example "50" gives 5 and "500" gives 50.
    ''' </summary>
    Dim SC As Short
    Dim filename As String
    ''' <summary>
    ''' Lowercased text of a style radio button; GetSettings only tests it against "staggered", and
    ''' any other value selects optStyle1.
    ''' </summary>
    Dim selectedStyle As String
    ''' <summary>
    ''' Size as text, such as "10" or "200", matching the Text of one optSize button; it is saved
    ''' unchanged under the size key.
    ''' </summary>
    Dim selectedSize As String
    Dim flagPattern() As Boolean = {False, False, True, True}
    Dim UsingBrushes As Collection = New Collection
    ''' <summary>
    ''' VB Collection (1-based) that holds the tags of the two checked pattern boxes, oldest first;
    ''' CheckBox_Click uses it as a two-slot queue.
    ''' </summary>
    Dim colPattern As New Collection

    ''' <summary>
    ''' Registry value names for the active mode, filled by GetSettings; the click handlers save
    ''' under these, so work and proposal edits never overwrite each other.
    ''' </summary>
    Dim strlblColor0 As String
    Dim strlblColor1 As String
    Dim strtxtBackColor As String
    Dim stroptSize As String
    Dim stroptStyle As String
    Dim strpicTex0 As String
    Dim strpicTex1 As String
    Dim strselectPatterns As String


    ''' <summary>
    ''' True until the first GetSettings and the combo setup finish, so the CheckedChanged and
    ''' SelectedValueChanged handlers skip saving while the controls are being set from code.
    ''' </summary>
    Private blnloading As Boolean = True

    ''' <summary>
    ''' Loads the stored settings first, then fills the magnetic-to-high-side combo and only then
    ''' clears blnloading, so none of these assignments are written back as user edits.
    ''' </summary>
    Private Sub frmSightMaker_Load(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.SuspendLayout()
            GetSettings()

            Dim fontt As New Font("Tahoma", 10, FontStyle.Bold, GraphicsUnit.Point, 1)

                ComboBox1.Font = fontt

                ComboBox1.Items.Clear()

                ' 25 entries from 0.0 to 12.0 in steps of 0.5, for example loop value 7 gives
                ' "3.5".
                For valueLoop As Integer = 0 To 24
                    ComboBox1.Items.Add(Format(valueLoop * 0.5, "0.0"))
                Next valueLoop


            ' A Field viewer shows and edits the global MagnetictoHighSide value; any other viewer
            ' shows the envelope's value and gets a disabled combo below.
            If GeneralModule.intViewer = TypeUsage.Field Then

                ComboBox1.Text = Format(GeneralModule.MagnetictoHighSide, "0.0")
            Else

                ComboBox1.Text = DDEnvelope.Mag2Highside

            End If

            blnloading = False
            Me.ResumeLayout()
            Me.Cursor = Cursors.Arrow

            If intViewer <> TypeUsage.Field Then

                ' Only these three roles get the extra tooltip line that names where the value can
                ' be changed; the combo is disabled for every non-Field viewer regardless of role.
                Select Case User.Role
                    Case WellUserRole.Admin, WellUserRole.Designer, WellUserRole.DirectionalDriller
                        Dim th As String = ToolTip1.GetToolTip(ComboBox1)
                        th = th & vbCrLf & "Go to RT Envelop to edit this switch value."
                        ToolTip1.SetToolTip(ComboBox1, th)
                End Select

                ComboBox1.Enabled = False
            End If

        Catch ex As Exception
            LogException(ex, "", "")

            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "frmSightMaker_Load")
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Reads the active key set into the controls; it is called on load and again whenever the
    ''' work/proposal radio is clicked. Each missing value falls back to a default: white colors, a
    ''' light gray background, circular style, size 50, the greenbrown texture and patterns 0 and 1.
    ''' </summary>
    Sub GetSettings()
        Try

            ' If neither radio is checked, the key names keep their earlier values.
            If radWork.Checked Then
                strlblColor0 = "lblColor0"
                strlblColor1 = "lblColor1"
                strtxtBackColor = "textBackColor"
                stroptStyle = "optStyle"
                stroptSize = "optSize"
                strpicTex0 = "picTex0"
                strpicTex1 = "picTex1"
                strselectPatterns = "selectPatterns"
            ElseIf radProposal.Checked Then

                strlblColor0 = "lblColor0Pro"
                strlblColor1 = "lblColor1Pro"
                strtxtBackColor = "textBackColorPro"
                stroptStyle = "optStylePro"
                stroptSize = "optSizePro"
                strpicTex0 = "picTex0Pro"
                strpicTex1 = "picTex1Pro"
                strselectPatterns = "selectPatternsPro"

            End If

            If GetSetting(strAppName, "FrmMakeCircle", strlblColor0, "") <> "" Then

                ' Colors are stored as the integer from Color.ToArgb, so the text is converted
                ' back with CInt before FromArgb.
                lblColor0.BackColor = Color.FromArgb(CInt(GetSetting(strAppName, "FrmMakeCircle", strlblColor0, "")))
            Else
                lblColor0.BackColor = Color.White
            End If


            If GetSetting(strAppName, "FrmMakeCircle", strlblColor1, "") <> "" Then
                lblColor1.BackColor = Color.FromArgb(CInt(GetSetting(strAppName, "FrmMakeCircle", strlblColor1, "")))
            Else
                lblColor1.BackColor = Color.White
            End If

            If GetSetting(strAppName, "FrmMakeCircle", strtxtBackColor, "") <> "" Then
                Label2.BackColor = Color.FromArgb(CInt(GetSetting(strAppName, "FrmMakeCircle", strtxtBackColor, "")))
            Else
                Label2.BackColor = Color.LightGray
            End If

            If GetSetting(strAppName, "FrmMakeCircle", stroptStyle, "") <> "" Then
                selectedStyle = GetSetting(strAppName, "FrmMakeCircle", stroptStyle, "")
                If selectedStyle = "staggered" Then
                    optStyle0.Checked = True
                Else
                    optStyle1.Checked = True
                End If
            Else
                selectedStyle = "circular"
                optStyle1.Checked = True
            End If


            Dim r As Integer
            Dim temp As RadioButton = Nothing
            Dim strPicTex0Temp As String
            Dim strPicTex1Temp As String

            Dim optSizeAsParamVal As Object = GetSetting(strAppName, "FrmMakeCircle", stroptSize, "")

            ' The setting is held as Object, so this test and IsNumeric are late bound;
            ' non-numeric text falls back to "50".
            If optSizeAsParamVal IsNot Nothing AndAlso optSizeAsParamVal <> "" Then

                If IsNumeric(optSizeAsParamVal) Then selectedSize = CStr(optSizeAsParamVal) Else selectedSize = CStr(50)

                SC = CShort(Val(selectedSize) / 10)

                ' Only the six preset sizes select a button and set temp; the case compares the
                ' raw text, so "50" matches but "50.0" would not.
                Select Case selectedSize
                    Case "10"
                        optSize10.Checked = True
                        temp = optSize10
                    Case "20"
                        optSize20.Checked = True
                        temp = optSize20
                    Case "50"
                        optSize50.Checked = True
                        temp = optSize50
                    Case "100"
                        optSize100.Checked = True
                        temp = optSize100
                    Case "200"
                        optSize200.Checked = True
                        temp = optSize200
                    Case "500"
                        optSize500.Checked = True
                        temp = optSize500
                End Select

            Else

                selectedSize = CStr(50)
                optSize50.Checked = True
                temp = optSize50

            End If

            strPicTex0Temp = GetSetting(strAppName, "FrmMakeCircle", strpicTex0, "")

            If strPicTex0Temp <> "" Then

                ' A stored texture path that no longer exists on disk is replaced by the default
                ' texture instead of failing in Image.FromFile.
                If My.Computer.FileSystem.FileExists(strPicTex0Temp) = False Then

                    strPicTex0Temp = ApplicationPath & "\Textures\greenbrown.bmp"

                End If

            Else
                strPicTex0Temp = ApplicationPath & "\Textures\greenbrown.bmp"
            End If

            ' Backslashes are swapped for the platform separator only for loading; Tag keeps the
            ' stored form, which SaveSettings and picTex_Click write back.
            picTex0.Image = Image.FromFile(strPicTex0Temp.Replace("\"c, IO.Path.DirectorySeparatorChar))
            picTex0.Tag = strPicTex0Temp

            strPicTex1Temp = GetSetting(strAppName, "FrmMakeCircle", strpicTex1, "")

            If strPicTex1Temp <> "" Then

                If My.Computer.FileSystem.FileExists(strPicTex1Temp) = False Then
                    strPicTex1Temp = ApplicationPath & "\Textures\greenbrown.bmp"
                End If

            Else
                strPicTex1Temp = ApplicationPath & "\Textures\greenbrown.bmp"
            End If

            picTex1.Image = Image.FromFile(strPicTex1Temp.Replace("\"c, IO.Path.DirectorySeparatorChar))
            picTex1.Tag = strPicTex1Temp

            colPattern.Clear()
            If GetSetting(strAppName, "FrmMakeCircle", strselectPatterns, "") <> "" Then
                ' Only the first two fields are read, so both "0,1" from CheckBox_Click and "0,1,"
                ' from SaveSettings, whose Split gives an empty third item, load the same way.
                Dim tmpSplit() As String = Split(GetSetting(strAppName, "FrmMakeCircle", strselectPatterns, ""), ",")
                For r = 0 To 1
                    colPattern.Add(CInt(tmpSplit(r)))
                Next
            Else
                colPattern.Add(0)
                colPattern.Add(1)

            End If

            'All unchecked
            With Me
                .CheckBox1.Checked = False
                .CheckBox2.Checked = False
                .CheckBox3.Checked = False
                .CheckBox4.Checked = False
            End With

            ' Checks the box for each stored pattern number; for example "2,0" checks CheckBox3
            ' and CheckBox1.
            For r = 1 To 2
                Select Case colPattern.Item(r)
                    Case 0 : CheckBox1.Checked = True
                    Case 1 : CheckBox2.Checked = True
                    Case 2 : CheckBox3.Checked = True
                    Case 3 : CheckBox4.Checked = True
                End Select
            Next r

            ' Checking another size button and then temp again makes temp's CheckedChanged fire
            ' even when it was already checked. After a mode switch blnloading is False, so the
            ' handler runs for the passing button and then for temp, ending with SC, selectedSize
            ' and the saved key taken from temp.
            If temp Is optSize10 Then
                optSize20.Checked = True
                temp.Checked = True
            Else
                optSize10.Checked = True
                temp.Checked = True
            End If

            ' picCompass is a hidden 2048 by 2048 surface; its Paint handler draws the compass at
            ' that width, and btnOK_Click passes it to SavePicCompass.
            Dim newSize As New System.Drawing.Size(2048, 2048)
            picCompass.Size = newSize
            picCompass.Visible = False

            chkDirectionalCompass.Checked = ShowDirectionalCompass

        Catch ex As Exception
            LogException(ex, "", "")

            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The mode that is checked when the form closes decides which key set SaveSettings rewrites.
    ''' </summary>
    Private Sub frmSightMaker_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        If radWork.Checked = True Then
            SaveSettings(True)
        ElseIf radProposal.Checked = True Then
            SaveSettings(False)
        End If

    End Sub

    ''' <summary>
    ''' Writes the whole current state under fixed key names, the plain set when blnWorkSaving is
    ''' True and the Pro set otherwise. MagtoHS is shared by both modes and is written first in
    ''' either case.
    ''' </summary>
    Public Sub SaveSettings(ByVal blnWorkSaving As Boolean)

        SaveSetting(strAppName, "FrmMakeCircle", "MagtoHS", Format(GeneralModule.MagnetictoHighSide, ""))

        If blnWorkSaving Then

            SaveSetting(strAppName, "FrmMakeCircle", "lblColor0", lblColor0.BackColor.ToArgb.ToString)
            SaveSetting(strAppName, "FrmMakeCircle", "lblColor1", lblColor1.BackColor.ToArgb.ToString)

            If Me.picTex0.Tag IsNot Nothing Then
                SaveSetting(strAppName, "FrmMakeCircle", "picTex0", Me.picTex0.Tag.ToString)
            End If

            If Me.picTex1.Tag IsNot Nothing Then
                SaveSetting(strAppName, "FrmMakeCircle", "picTex1", Me.picTex1.Tag.ToString)
            End If

            Dim strPattern As String = ""
            Dim r As Integer

            For r = 1 To 2
                ' Produces a trailing comma, for example "1,3,", which GetSettings tolerates by
                ' reading only the first two fields.
                strPattern = strPattern & (colPattern.Item(r) & ",")
            Next r

            SaveSetting(strAppName, "FrmMakeCircle", "selectPatterns", strPattern)
            SaveSetting(strAppName, "FrmMakeCircle", "optSize", selectedSize)
            SaveSetting(strAppName, "FrmMakeCircle", "optStyle", selectedStyle)
            SaveSetting(strAppName, "FrmMakeCircle", "textBackColor", Label2.BackColor.ToArgb.ToString)

        ElseIf blnWorkSaving = False Then

            SaveSetting(strAppName, "FrmMakeCircle", "lblColor0Pro", lblColor0.BackColor.ToArgb.ToString)
            SaveSetting(strAppName, "FrmMakeCircle", "lblColor1Pro", lblColor1.BackColor.ToArgb.ToString)

            If Me.picTex0.Tag IsNot Nothing Then
                SaveSetting(strAppName, "FrmMakeCircle", "picTex0Pro", Me.picTex0.Tag.ToString)
            End If

            If Me.picTex1.Tag IsNot Nothing Then
                SaveSetting(strAppName, "FrmMakeCircle", "picTex1Pro", Me.picTex1.Tag.ToString)
            End If

            Dim strPattern As String = ""
            Dim r As Integer

            For r = 1 To 2
                strPattern = strPattern & (colPattern.Item(r) & ",")
            Next r

            SaveSetting(strAppName, "FrmMakeCircle", "selectPatternsPro", strPattern)
            SaveSetting(strAppName, "FrmMakeCircle", "optSizePro", selectedSize)
            SaveSetting(strAppName, "FrmMakeCircle", "optStylePro", selectedStyle)
            SaveSetting(strAppName, "FrmMakeCircle", "textBackColorPro", Label2.BackColor.ToArgb.ToString)

        End If

    End Sub


    ''' <summary>
    ''' Returns the fractional part of i / 2: 0 for even numbers and 0.5 for odd ones, including
    ''' negatives because Int floors (-3 gives -1.5 - (-2) = 0.5).
    ''' </summary>
    Function even(ByRef i As Short) As Single
        Return i / 2 - Int(i / 2)
    End Function

    Private Sub Picture1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Picture1.Paint
        ' PictureScale is reset to 1 before every preview paint; DrawSight also receives the box
        ' width and whether work mode is selected.
        PictureScale = 1
        DrawSight(e, Picture1.Width, radWork.Checked)
    End Sub

    Private Sub lblColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblColor1.Click, lblColor0.Click
        If CommonDialog1Color.ShowDialog = DialogResult.OK Then
            Dim newColor As Color = CommonDialog1Color.Color
            sender.BackColor = newColor

            ' The color label's name picks which of the two color keys of the active mode is
            ' updated.
            If sender.name.ToString = "lblColor0" Then
                SaveSetting(strAppName, "FrmMakeCircle", strlblColor0, CStr(newColor.ToArgb))
            Else
                SaveSetting(strAppName, "FrmMakeCircle", strlblColor1, CStr(newColor.ToArgb))
            End If

        End If
        ' Repaints even when the dialog is cancelled.
        Picture1.Refresh()
    End Sub

    Private Sub optStyle_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optStyle1.CheckedChanged, optStyle0.CheckedChanged
        If blnloading Then Exit Sub
        ' The handler does not check sender.Checked, so it stores the text of whichever style
        ' button raised the event.
        selectedStyle = sender.text.ToString.ToLower
        SaveSetting(strAppName, "FrmMakeCircle", stroptStyle, selectedStyle)
        Picture1.Refresh()
    End Sub

    Private Sub optSize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSize10.CheckedChanged, optSize20.CheckedChanged, optSize50.CheckedChanged, optSize100.CheckedChanged, optSize200.CheckedChanged, optSize500.CheckedChanged
        If blnloading Then Exit Sub
        ' Both the button being cleared and the one being set raise CheckedChanged; only the newly
        ' checked one updates SC and the stored size, for example "200" gives SC 20.
        If sender.Checked Then
            SC = CShort(Val(sender.Text) / 10)
            selectedSize = sender.text.ToString.ToLower
            SaveSetting(strAppName, "FrmMakeCircle", stroptSize, selectedSize)
            Picture1.Refresh()
        End If
    End Sub

    Private Sub SavePicture_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles SavePicture.Click

        Try
            With sdlgTextFile
                .AddExtension = True
                .CheckPathExists = False
                .CreatePrompt = True
                .OverwritePrompt = True
                .ValidateNames = True
                .ShowHelp = True

                .DefaultExt = ".bmp"
                .FileName = ApplicationPath & "\SightImages\WorkSight.bmp"

                .Filter = "Pictures (*.bmp;*.ico)|*.bmp"
                'Specify default filter
                .FilterIndex = 0
                'Display the Save As dialog box
                If .ShowDialog = DialogResult.OK Then
                    filename = .FileName
                    ' Captures the preview at its current on-screen size through DrawToBitmap, not
                    ' at any larger size.
                    Dim bmp As New Bitmap(Picture1.Width, Picture1.Height)
                    Dim rect As New Rectangle(0, 0, Picture1.Width, Picture1.Height)
                    Picture1.DrawToBitmap(bmp, rect)

                    If bmp IsNot Nothing Then
                        bmp.Save(filename)
                    End If
                End If
            End With
        Catch ex As Exception
            LogException(ex, "", "")
            ' Unlike the other handlers, save failures are always shown to the user, not only in
            ' DebugMode.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

    End Sub


    Private Sub Label2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label2.Click
        If CommonDialog1Color.ShowDialog = DialogResult.OK Then
            Dim newColor As Color = CommonDialog1Color.Color
            sender.BackColor = newColor


            SaveSetting(strAppName, "FrmMakeCircle", strtxtBackColor, CStr(newColor.ToArgb))

        End If
        Picture1.Refresh()
    End Sub

    ''' <summary>
    ''' Opens the Textures picker in the Textures folder, starting at the path in the clicked box's
    ''' Tag; on OK it loads the chosen image, stores its path in Tag and in the matching key, and
    ''' repaints. The Using block disposes the picker on every path.
    ''' </summary>
    Private Sub picTex_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picTex1.Click, picTex0.Click

        ' Records this form's name in MyParentForm before the picker opens.
        MyParentForm = Me.Name
        Using Picture_Renamed As New Textures

            Picture_Renamed.FolderPath = GeneralModule.ApplicationPath & "\Textures"
            Picture_Renamed.strFilter = "*.bmp"
            Picture_Renamed.FromTextureForm = True
            Picture_Renamed.picturePath = CStr(sender.tag)
            Picture_Renamed.Location = New Point(CInt(Me.Width / 2 - Picture_Renamed.Width / 2), _
                                        CInt(Me.Height / 2 - Picture_Renamed.Height / 2))

            If Picture_Renamed.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Picture_Renamed.Focus()
                Picture_Renamed.TopMost = True
                sender.Image = Image.FromFile(Picture_Renamed.picturePath.Replace("\"c, IO.Path.DirectorySeparatorChar))
                sender.tag = Picture_Renamed.picturePath

                If sender.name.ToString = "picTex0" Then
                    SaveSetting(strAppName, "FrmMakeCircle", strpicTex0, CStr(sender.tag))
                Else
                    SaveSetting(strAppName, "FrmMakeCircle", strpicTex1, CStr(sender.tag))
                End If

                Picture1.Refresh()

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Keeps exactly two patterns checked: checking a new box unchecks and drops the oldest entry
    ''' and appends the new box's Tag, and clicking a checked box checks it again. For example, with
    ''' {0,1} a click on another box clears CheckBox1 and gives {1, tag}. Setting Checked from code
    ''' does not raise Click, so the unchecking here does not re-enter this handler.
    ''' </summary>
    Private Sub CheckBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox4.Click, CheckBox3.Click _
        , CheckBox2.Click, CheckBox1.Click

        If blnloading Then Exit Sub

        Dim chosenPattern As String
        Dim r As Integer

        If sender.checked Then
            If colPattern.Count >= 1 Then

                Select Case colPattern.Item(CInt(1))
                    Case 0 : CheckBox1.Checked = False
                    Case 1 : CheckBox2.Checked = False
                    Case 2 : CheckBox3.Checked = False
                    Case 3 : CheckBox4.Checked = False
                End Select

                colPattern.Remove(1)

            End If
            colPattern.Add(sender.tag)
        Else
            sender.checked = True
        End If

        chosenPattern = ""
        For r = 1 To colPattern.Count
            chosenPattern = chosenPattern & (colPattern.Item(CInt(r)) & ",")
        Next r
        ' Saved without a trailing comma, for example "1,2".
        chosenPattern = chosenPattern.TrimEnd(","c)
        SaveSetting(strAppName, "FrmMakeCircle", strselectPatterns, chosenPattern)

        Picture1.Refresh()

    End Sub

    ''' <summary>
    ''' Switching between work and proposal reloads every control from the other key set before
    ''' repainting.
    ''' </summary>
    Private Sub radCurveType_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles radWork.Click, radProposal.Click
        GetSettings()
        PictureScale = 1
        Picture1.Refresh()
    End Sub

    Sub SavePicture1()

        LT_Viewer.frm3D.ReDrawSightImages()

    End Sub

    ''' <summary>
    ''' The 3D view redraws its sight images, the hidden compass surface is refreshed and saved, and
    ''' then the form closes, which runs the FormClosed save.
    ''' </summary>
    Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click

        Try
            Me.SavePicture1()
            picCompass.Refresh()
            SavePicCompass(Me.picCompass)
            Me.Close()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub


    Private Sub frmSightMaker_Move(sender As Object, e As System.EventArgs) Handles MyBase.Move
        ' Every move of this form calls RenderTV on the default Form3D instance with 0 and True.
        My.Forms.Form3D.RenderTV(0, True)
    End Sub

    Private Sub ComboBox1_SelectedValueChanged(sender As Object, e As System.EventArgs) Handles ComboBox1.SelectedValueChanged
        If blnloading Then Exit Sub
        ' Only the in-memory global changes here; it reaches the settings store as MagtoHS when
        ' SaveSettings runs on close.
        MagnetictoHighSide = CSng(ComboBox1.Text)
    End Sub

    Private Sub PicCompass_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles picCompass.Paint
        DrawCompass(e, picCompass.Width)
    End Sub

    Private Sub chkDirectionalCompass_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkDirectionalCompass.CheckedChanged
        If blnloading Then Exit Sub
        ShowDirectionalCompass = chkDirectionalCompass.Checked
        ' Unlike the sight options, this flag is saved in section 3DSpace and only as the global
        ' value, not per work or proposal mode.
        SaveSetting(strAppName, "3DSpace", "ShowDirectionalCompass", CStr(ShowDirectionalCompass))
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged

    End Sub

End Class
