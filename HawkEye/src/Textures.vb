' Runs a picture-picking dialog. Drive, folder and file lists choose a folder, a scrollbar pages
' through its files sixteen at a time as thumbnails, and one large preview shows a single picture
' either scaled or at its natural size. Loading the form points the folder list at FolderPath,
' which raises the folder-change handler; that handler fills the file list, sets the scrollbar
' range and draws the first page of thumbnails. Picking from the list or clicking a thumbnail
' loads the preview through Placelogo, and a thumbnail click also copies the file into the
' Textures folder under ApplicationPath. The OK button leaves the chosen path in picturePath and
' fileName and sets DialogResult before closing.
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6.Support
Friend Class Textures
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Starting folder for the lists. The load handler copies it into Tag, takes the drive from its
    ''' first two characters, and creates the folder if it is missing.
    ''' </summary>
    Public FolderPath As String = ApplicationPath
    ''' <summary>
    ''' Wildcard pattern handed to the file list on load; it limits which files can be listed and
    ''' paged as thumbnails.
    ''' </summary>
    Public strFilter As String = ""
    ''' <summary>
    ''' When True, both the file-list handler and the thumbnail-click handler reject pictures unless
    ''' their width and height are even and no more than 1024 pixels. When False, any file that
    ''' loads is accepted.
    ''' </summary>
    Public FromTextureForm As Boolean = False
    ''' <summary>
    ''' On entry, its file name is used to preselect a file in the list. On OK with an existing
    ''' file, it holds the full chosen path.
    ''' </summary>
    Public picturePath As String
    Public fileName As String
    ''' <summary>
    ''' True when the preview came from the file list, False when it came from a thumbnail click.
    ''' Returning to the scaled view reloads the preview only in the False case.
    ''' </summary>
    Dim blnFileClick As Boolean
    Dim mvarfile_Name As String
    Dim mvarSource_Name As String
    Dim mvarInitDirectory As String
    Dim LastImageIndex As Short
    Dim TextureFile As String
    ''' <summary>
    ''' Thumbnail slot (0 to 15) of the last accepted click, used to reload the preview when
    ''' switching back to the scaled view.
    ''' </summary>
    Dim indexImage As Integer
    ''' <summary>
    ''' Stays True until the end of the load handler, so the folder change raised during loading
    ''' does not clear the labels and thumbnails.
    ''' </summary>
    Dim blnLoading As Boolean = True
    ''' <summary>
    ''' When True, a file-list selection leaves the thumbnails showing instead of the preview. The
    ''' load handler sets it only around its own preselection.
    ''' </summary>
    Dim blnShowThums As Boolean = True

    Public Sub New()
        MyBase.New()
        ' Registers this object as the shared default instance either when DefInstance is creating
        ' it or when this form type declares the program entry point. Reflection errors are
        ' swallowed, so registration is simply skipped.
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As Textures
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As Textures
        Get
            ' Creates a fresh form whenever none exists or the previous one was closed and
            ' disposed. The flag makes the constructor store the new object as the default.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New Textures()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

    Public Property InitDirectory() As String
        Get
            InitDirectory = mvarInitDirectory
        End Get
        Set(ByVal value As String)
            mvarInitDirectory = value
        End Set
    End Property

    Public Property Source_Name() As String
        Get
            Source_Name = mvarSource_Name
        End Get
        Set(ByVal value As String)
            mvarSource_Name = value
        End Set
    End Property

    Public Property File_Name() As String
        Get
            File_Name = mvarfile_Name
        End Get
        Set(ByVal value As String)
            mvarfile_Name = value
        End Set
    End Property

    Private Sub Textures_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Tag = FolderPath
        File1.Pattern = strFilter
        ' Left of the path gives its drive part, such as "C:" from "C:\Pics", to select in the
        ' drive list.
        Drive1.Drive = Microsoft.VisualBasic.Left(Me.Tag, 2)
        'Open the default path, And exit.
        On Error Resume Next
        Dir1.Path = Me.Tag
        Select Case Err.Number
            Case Is = 0

            Case Is = 76
                If Directory.Exists(Me.Tag) Then
                Else
                    Directory.CreateDirectory(Me.Tag)
                End If
            Case Else
                MsgBox(Err.Description)
        End Select
        lblFileName.Text = System.IO.Path.GetFileName(picturePath)
        Label2.Text = ""
        blnLoading = False
        ' Keeps the thumbnail page visible while the loop below selects the list entry matching
        ' picturePath's file name. The first match wins, and with no match nothing is selected.
        blnShowThums = True
        For i = 0 To File1.Items.Count - 1
            If File1.Items(i) = lblFileName.Text Then
                File1.SelectedIndex = i
                Exit For
            End If
        Next
        blnShowThums = False
    End Sub

    Private Sub File1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles File1.SelectedIndexChanged
        Try
            Dim i As Short
            Dim tmp_Path As String = Dir1.Path
            ' Adds a trailing backslash unless one is present, so a drive root such as "C:\" does
            ' not become "C:\\".
            If Microsoft.VisualBasic.Right(tmp_Path, 1) <> "\" Then tmp_Path = tmp_Path & "\"
            Dim searchFile As String = tmp_Path & File1.Items(File1.SelectedIndex)
            If FromTextureForm Then
                Dim imgTest As Image = Image.FromFile(searchFile.Replace("\"c, Path.DirectorySeparatorChar))
                ' Example: 512x256 passes, while 513x256 or 2048x2048 fails. On failure the
                ' thumbnails are shown again and the method leaves before anything is loaded.
                If imgTest.Width Mod 2 = 0 AndAlso imgTest.Height Mod 2 = 0 AndAlso imgTest.Width <= 1024 AndAlso imgTest.Height <= 1024 Then
                    'good image
                    Label2.Text = ""
                    btnView.Enabled = True
                Else
                    'invalid image
                    Label2.Text = "The selected image is not a valid texture file."
                    lblFileName.Text = ""
                    Image2.Visible = False
                    For i = 0 To 15
                        Image1(i).Visible = True
                    Next i
                    btnView.Enabled = False
                    Exit Sub
                End If
            Else
                Label2.Text = ""
                btnView.Enabled = True
            End If
            blnFileClick = True
            For i = 0 To 15
                Image1(i).Visible = False
            Next i
            Image2.Visible = False
            btnView.Text = "&View Unscaled"
            ' Resets the preview to the full Shape2 area, stretched, before Placelogo shrinks and
            ' centres it to the picture's proportions.
            Image2.SizeMode = PictureBoxSizeMode.StretchImage
            Image2.Width = Shape2.Width
            Image2.Height = Shape2.Height
            Image2.Top = Shape2.Top
            Image2.Left = Shape2.Left
            TextureFile = File1.Items(File1.SelectedIndex)
            If Microsoft.VisualBasic.Right(tmp_Path, 1) <> "\" Then tmp_Path = tmp_Path & "\"
            Placelogo(Image2, tmp_Path & TextureFile)
            ' Tile 0 also gets the picture, and its Tag holds the file name so that later clicks
            ' on that tile can find it.
            Placelogo(Image1(0), tmp_Path & File1.Items(File1.SelectedIndex))
            Image1(0).Tag = TextureFile
            If blnShowThums Then
                Image2.Visible = False
                For i = 0 To 15
                    Image1(i).Visible = True
                Next i
            Else
                Image2.Visible = True
            End If
            lblFileName.Text = File1.Items(File1.SelectedIndex)
            Image2.Refresh()
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    Private Sub Drive1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Drive1.SelectedIndexChanged
        On Error Resume Next
        Dir1.Path = Drive1.Drive
        Select Case Err.Number
            Case Is = 0
            Case Else
                MsgBox(Err.Description)
        End Select
    End Sub

    Private Sub Dir1_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Dir1.Change
        Try
            Image2.Visible = False
            File1.Path = Dir1.Path
            File1.Refresh()
            If blnLoading = False Then
                Label2.Text = ""
                lblFileName.Text = ""
                TextureFile = ""
                For i = 0 To 15
                    Image1(i).Visible = False
                    Image1(i).Image = Nothing
                Next i
            End If

            ' Sizes the scrollbar so that Value runs from 1 to the file count, one step per file.
            ' Maximum minus LargeChange plus 1 equals Count, and Value is the 1-based index of the
            ' first file on the page.
            VScroll1.Maximum = File1.Items.Count + VScroll1.LargeChange - 1
            If File1.Items.Count > 0 Then
                VScroll1.Minimum = 1
                If VScroll1.Value = 1 Then
                    ShowThums()
                Else
                    ' Setting Value raises no redraw here, because the scroll handler reacts only
                    ' to user EndScroll events. ShowThums is therefore called in both branches.
                    VScroll1.Value = 1
                    ShowThums()
                End If
            Else
                ' An empty folder leaves Value at 0, which ShowThums and the scroll handler treat
                ' as nothing to show.
                VScroll1.Minimum = 0
                VScroll1.Value = 0
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shrinks the box along one side so that it keeps the picture's proportions within its current
    ''' size, centres it inside the old bounds, and then loads the picture into it. A missing file
    ''' leaves the box untouched, and errors after the check are ignored. Example: for a 100x100 box
    ''' and a 200x100 picture, the height becomes 50 and the top moves down 25, with the work done
    ''' in twips and converted back.
    ''' </summary>
    Public Sub Placelogo(ByVal Image1 As PictureBox, ByVal Filename As String)
        ' Modified For Version 3.0.0
        If Len(Dir(Filename, FileAttribute.Normal)) = 0 Then
            Exit Sub
        End If
        On Error Resume Next
        Dim Xscale, Yscale As Short
        Xscale = PixelsToTwipsX(Image1.Width)
        Yscale = PixelsToTwipsY(Image1.Height)
        Dim Pic As Image = Image.FromFile(Filename.Replace("\"c, Path.DirectorySeparatorChar))
        ' For wide or square pictures, the height is derived from the width. If that height would
        ' exceed the original height, both sides are scaled down to fit.
        If (Pic.Width >= Pic.Height) Then 'tries to scale prportional to set pic's width
            Image1.Height = TwipsToPixelsY(PixelsToTwipsX(Image1.Width) * (Pic.Height / Pic.Width))
            If PixelsToTwipsY(Image1.Height) > Yscale Then 'new height too tall: try to fit by width
                Image1.Width = TwipsToPixelsX(Yscale / PixelsToTwipsY(Image1.Height) * PixelsToTwipsX(Image1.Width))
                Image1.Height = TwipsToPixelsY(Yscale)
            End If
            Image1.Top = TwipsToPixelsY(PixelsToTwipsY(Image1.Top) + (Yscale - PixelsToTwipsY(Image1.Height)) / 2)
            Image1.Left = TwipsToPixelsX(PixelsToTwipsX(Image1.Left) + (Xscale - PixelsToTwipsX(Image1.Width)) / 2)
        Else 'Height > Width
            Image1.Width = TwipsToPixelsX(PixelsToTwipsX(Image1.Width) * (Pic.Width / Pic.Height))
            If PixelsToTwipsX(Image1.Width) > Xscale Then
                Image1.Height = TwipsToPixelsY((Xscale / Image1.Width) * PixelsToTwipsY(Image1.Height))
                Image1.Width = TwipsToPixelsX(Xscale)
            End If
            Image1.Left = TwipsToPixelsX(PixelsToTwipsX(Image1.Left) + (Xscale - PixelsToTwipsX(Image1.Width)) / 2)
            Image1.Top = TwipsToPixelsY(PixelsToTwipsY(Image1.Top) + (Yscale - PixelsToTwipsY(Image1.Height)) / 2)
        End If
        Pic = Nothing
        Image1.Image = Image.FromFile(Filename.Replace("\"c, Path.DirectorySeparatorChar))
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Draws one page of up to sixteen thumbnails, starting at file Value-1, after first clearing
    ''' all sixteen tiles. The wait cursor is restored in Finally, even when the method exits early
    ''' on Value 0.
    ''' </summary>
    Public Sub ShowThums()
        Dim i As Short
        Dim Index As Short, Pic As Image
        Dim tmp_Path As String, maxTile As Short
        Try
            Me.Cursor = Cursors.WaitCursor
            For i = 0 To 15
                Image1(i).Visible = False
                Image1(i).Image = Nothing
            Next i

            If VScroll1.Value = 0 Then
                Exit Sub
            End If

            ' Clamps the last file to the file count. Example: with 20 files and Value 5, 20 < 21
            ' gives maxTile 20, so files 4 to 19 fill all sixteen tiles. With 10 files and Value
            ' 1, files 0 to 9 fill tiles 0 to 9.
            If VScroll1.Maximum - VScroll1.LargeChange + 1 < VScroll1.Value + 16 Then
                maxTile = VScroll1.Maximum - VScroll1.LargeChange + 1
            Else
                maxTile = VScroll1.Value + 15
            End If
            For index = VScroll1.Value - 1 To maxTile - 1
                ' Maps each file to its tile as (index - start) wrapped into 0 to 15. Example:
                ' with start 4, file 4 goes to tile 0, and file 19 has 19 mod 16 = 3 < 4, so it
                ' goes to 3 + 12 = tile 15.
                If index Mod 16 >= (VScroll1.Value - 1) Mod 16 Then
                    i = index Mod 16 - (VScroll1.Value - 1) Mod 16
                Else
                    i = index Mod 16 + (16 - (VScroll1.Value - 1) Mod 16)
                End If
                Image1(i).Visible = False
                ' Each tile is first reset to its Shape1 frame, because Placelogo resizes and
                ' moves the box it is given.
                Image1(i).Width = Shape1(i).Width
                Image1(i).Height = Shape1(i).Height
                Image1(i).Top = Shape1(i).Top
                Image1(i).Left = Shape1(i).Left
                Image1(i).SizeMode = PictureBoxSizeMode.StretchImage
                tmp_Path = Dir1.Path
                If Microsoft.VisualBasic.Right(tmp_Path, 1) <> "\" Then tmp_Path = tmp_Path & "\"
                Placelogo(Image1(i), tmp_Path & File1.Items(index))
                Image1(i).Tag = File1.Items(index)
                TextureFile = File1.Items(index)
                Image1(i).Visible = True
                Image1(i).Refresh()
            Next index
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Validates the clicked thumbnail's file and copies it into ApplicationPath's Textures folder,
    ''' overwriting any copy already there. The copy is skipped only when the two path strings match
    ''' exactly. The preview then fills the area spanning tile 0 to tile 15, and the scrollbar stays
    ''' disabled until the preview is clicked.
    ''' </summary>
    Private Sub Image1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Image1.Click
        Try
            Dim Index As Short = Image1.GetIndex(eventSender)
            Dim txrToCopy As String
            Dim txrDestination As String
            Dim tmp_Path As String = Dir1.Path
            LastImageIndex = Index
            If Microsoft.VisualBasic.Right(tmp_Path, 1) = "\" Then
                txrToCopy = tmp_Path & Image1(Index).Tag
            Else
                txrToCopy = tmp_Path & "\" & Image1(Index).Tag
            End If

            If FromTextureForm Then
                Dim imgTest As Image = Image.FromFile(txrToCopy.Replace("\"c, Path.DirectorySeparatorChar))
                If imgTest.Width Mod 2 = 0 AndAlso imgTest.Height Mod 2 = 0 AndAlso imgTest.Width <= 1024 AndAlso imgTest.Height <= 1024 Then
                    'good image
                    Label2.Text = ""
                    btnView.Enabled = True
                Else
                    'invalid image
                    Label2.Text = "The selected image is not a valid texture file."
                    btnView.Enabled = False
                    ' A rejected picture leaves the thumbnails, indexImage and the current
                    ' selection unchanged.
                    Exit Sub
                End If
            Else
                Label2.Text = ""
                btnView.Enabled = True
            End If
            txrDestination = ApplicationPath & "\Textures\" & Image1(Index).Tag
            If txrDestination <> txrToCopy Then
                File.Copy(txrToCopy, ApplicationPath & "\Textures\" & Image1(Index).Tag, True)
            End If
            indexImage = Index

            Dim i As Short, iHeight As Short, iWidth As Short

            blnFileClick = False
            For i = 0 To 15
                Image1(i).Visible = False
            Next i
            Image2.Top = Image1(0).Top
            Image2.Left = Image1(0).Left
            ' Spans the full thumbnail grid by measuring from tile 0's top-left corner to tile
            ' 15's bottom-right corner.
            iHeight = PixelsToTwipsY(Image1(15).Top) + PixelsToTwipsY(Image1(15).Height) - PixelsToTwipsY(Image1(0).Top)
            iWidth = PixelsToTwipsX(Image1(15).Left) + PixelsToTwipsX(Image1(15).Width) - PixelsToTwipsX(Image1(0).Left)
            Image2.Width = TwipsToPixelsX(iWidth)
            Image2.Height = TwipsToPixelsY(iHeight)
            Image2.SizeMode = PictureBoxSizeMode.StretchImage
            tmp_Path = Dir1.Path
            LastImageIndex = Index
            If Microsoft.VisualBasic.Right(tmp_Path, 1) = "\" Then
                Placelogo(Image2, tmp_Path & Image1(Index).Tag)
            Else
                Placelogo(Image2, tmp_Path & "\" & Image1(Index).Tag)
            End If

            TextureFile = Image1(Index).Tag
            Image2.Visible = True
            lblFileName.Text = TextureFile
            VScroll1.Enabled = False
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the preview returns to the thumbnail page and enables paging again.
    ''' </summary>
    Private Sub Image2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Image2.Click
        Dim i As Integer

        VScroll1.Enabled = True
        Image2.Visible = False
        For i = 0 To 15
            Image1(i).Visible = True
        Next i
    End Sub

    Private Sub vscroll1_change(ByVal newScrollValue As Integer)
        ' Value 0 only occurs when the folder has no files, so there is nothing to draw.
        If newScrollValue = 0 Then
            Exit Sub
        End If
        Image2.Visible = False
        ShowThums()
    End Sub

    Private Sub vscroll1_Scroll(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ScrollEventArgs) Handles VScroll1.Scroll
        ' Redraws only when a drag or click finishes, not on every intermediate scroll step.
        If eventArgs.Type <> System.Windows.Forms.ScrollEventType.EndScroll Then
            Exit Sub
        End If
        vscroll1_change(eventArgs.NewValue)
    End Sub

    Private Sub Buttons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click, btnView.Click
        Try
            ' The pressed button is told apart by its Tag, read late-bound: 0 runs the OK path and
            ' 1 toggles the preview between natural size and scaled.
            Select Case sender.tag
                Case Is = 0
                    ' DialogResult becomes OK only when a file was chosen and still exists at the
                    ' folder path joined with the label text; otherwise it becomes Cancel. The
                    ' form closes in every case.
                    If TextureFile <> "" Then
                        If Microsoft.VisualBasic.Right(Dir1.Path, 1) = "\" Then
                            picturePath = Dir1.Path & lblFileName.Text
                        Else
                            picturePath = Dir1.Path + "\" & lblFileName.Text
                        End If

                        If IO.File.Exists(picturePath) Then
                            fileName = lblFileName.Text
                            TextureFile = lblFileName.Text
                            Me.DialogResult = Windows.Forms.DialogResult.OK
                        Else
                            Me.DialogResult = Windows.Forms.DialogResult.Cancel
                        End If
                    Else
                        Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    End If
                    Me.Close()

                Case Is = 1
                    Dim Index As Short, tmp_Path As String
                    Image2.Visible = False
                    For Index = 0 To 15
                        Image1(Index).Visible = False
                    Next Index
                    If btnView.Text = "&View Unscaled" Then
                        ' AutoSize shows the picture at its natural size, centred using Shape2's
                        ' width and height.
                        Image2.SizeMode = PictureBoxSizeMode.AutoSize
                        Image2.Left = Shape2.Width / 2 - Image2.Width / 2
                        Image2.Top = Shape2.Height / 2 - Image2.Height / 2
                        Image2.Refresh()
                        btnView.Text = "&View Scaled"
                    Else
                        Image2.SizeMode = PictureBoxSizeMode.StretchImage
                        Image2.Width = Shape2.Width
                        Image2.Height = Shape2.Height
                        Image2.Top = Shape2.Top
                        Image2.Left = Shape2.Left
                        tmp_Path = Dir1.Path
                        If Microsoft.VisualBasic.Right(tmp_Path, 1) <> "\" Then tmp_Path = tmp_Path & "\"
                        ' A preview from the file list is not reloaded here, so it keeps the box
                        ' size set by the unscaled view.
                        If blnFileClick Then
                        Else
                            Placelogo(Image2, tmp_Path & Image1(indexImage).Tag)
                        End If
                        btnView.Text = "&View Unscaled"
                    End If
                    Image2.Visible = True
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Each time this dialog moves, and only while MyParentForm holds "Form3D", Form3D.RenderTV is
    ''' called with 0 and True.
    ''' </summary>
    Private Sub Textures_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Move
        If MyParentForm = "Form3D" Then
            Form3D.RenderTV(0, True)
        End If
    End Sub
End Class
