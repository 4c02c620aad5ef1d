Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>The sight editor with its texture picker, and the Home ribbon's BHA Input.</summary>
Public Class SightEditorTests
    ''' <summary>A click as the user's, on a control that has no PerformClick.</summary>
    Private Shared Sub Click(ByVal c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>Runs a job and returns the errors that reached the message loop, which would otherwise end the test run as Mono ends the program.</summary>
    Private Shared Function Errors(ByVal job As Action) As List(Of Exception)
        Dim found As New List(Of Exception)
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(s, e) found.Add(e.Exception)
        AddHandler Application.ThreadException, onError
        Try
            job()
        Finally
            RemoveHandler Application.ThreadException, onError
        End Try
        Return found
    End Function

    ''' <summary>
    ''' The sight editor opens as the ribbon opens it, its first texture box takes softblue.bmp from the picker's thumbnails of
    ''' the Textures folder, and OK saves that texture and draws the work sight with it, the second texture the default greenbrown.bmp.
    ''' </summary>
    <Fact>
    Public Sub SightEditorTakesATextureFromThePickerAndSavesIt()
        GeneralModule.ApplicationPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
        SaveSetting(strAppName, "FrmMakeCircle", "picTex0", "")
        SaveSetting(strAppName, "FrmMakeCircle", "picTex1", "")
        SaveSetting(strAppName, "FrmMakeCircle", "selectPatterns", "2,3")
        Using f As New Form3D
            LT_Viewer.frm3D = f
            TVEngineSettings(f, f.Picture0)
            Dim asked, thumbShown As Boolean, deadline As Date = Now.AddSeconds(30)
            Dim user As New Timer With {.Interval = 200}
            AddHandler user.Tick, Sub()
                                      For Each o As Form In Application.OpenForms.Cast(Of Form).ToArray
                                          If TypeOf o Is Textures Then
                                              Dim t As Textures = o
                                              Dim thumb As PictureBox = Enumerable.Range(0, 16).Select(Function(i) t.Image1(CShort(i))).FirstOrDefault(Function(p) CStr(p.Tag) = "softblue.bmp")
                                              thumbShown = thumb IsNot Nothing AndAlso thumb.Image IsNot Nothing
                                              If thumb IsNot Nothing Then Click(thumb)
                                              t.btnOK.PerformClick()
                                          ElseIf TypeOf o Is frmSightMaker Then
                                              Dim s As frmSightMaker = o
                                              If CStr(s.picTex0.Tag).EndsWith("softblue.bmp") OrElse Now > deadline Then
                                                  s.btnOK.PerformClick()
                                              ElseIf Not asked Then
                                                  ' The picker is modal: it is opened from the message loop, so this timer goes on.
                                                  asked = True : s.BeginInvoke(Sub() Click(s.picTex0))
                                              End If
                                          End If
                                      Next
                                  End Sub
            user.Start()
            Assert.Empty(Errors(Sub() TrueVision3D_Stuffs.ShowTheSightMaker(False)))
            user.Dispose()
            Assert.True(thumbShown)
        End Using
        Dim chosen As String = GetSetting(strAppName, "FrmMakeCircle", "picTex0", "")
        Assert.Equal("softblue.bmp", IO.Path.GetFileName(chosen.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Assert.Equal("2,3,", GetSetting(strAppName, "FrmMakeCircle", "selectPatterns", ""))
        ' The outer ring (radius 9 to 10 of 10) is drawn in the first texture, the next one in the second.
        Using sight As New Bitmap(IO.Path.Combine(GeneralModule.ApplicationPath, "SightImages", "WorkSight.bmp"))
            Dim c As Integer = sight.Width \ 2, dr As Integer = sight.Width \ 20
            Assert.Equal(Color.FromArgb(150, 180, 220).ToArgb, sight.GetPixel(c, c - CInt(9.5 * dr)).ToArgb)
            Assert.Equal(Color.FromArgb(120, 110, 60).ToArgb, sight.GetPixel(c, c - CInt(8.5 * dr)).ToArgb)
        End Using
        DeleteSetting(strAppName, "FrmMakeCircle")
    End Sub

    ''' <summary>
    ''' The Home ribbon's BHA Input opens the BHA input form, not the button that shares its name. The form's Load reads the
    ''' project database, which is absent here: its error is collected, and the form comes up empty.
    ''' </summary>
    <Fact>
    Public Sub BHAInputOpensTheBHAInputForm()
        Using f As New Form3D
            Errors(Sub() Click(f.BHAInput))
            Dim bha As BHAInput = Application.OpenForms.OfType(Of BHAInput).Single
            Assert.True(bha.Visible)
            bha.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The sight editor in the RT viewer shows the RT envelope's magnetic-to-high-side switch, and OK keeps and saves the
    ''' local value, which only the field viewer edits.
    ''' </summary>
    <Fact>
    Public Sub SightEditorOutsideTheFieldViewerKeepsTheLocalSwitch()
        GeneralModule.ApplicationPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
        Dim local As Single = MagnetictoHighSide, envelope As Double = DDEnvelope.Mag2Highside
        MagnetictoHighSide = 3 : DDEnvelope.Mag2Highside = 7.5 : intViewer = TypeUsage.RTViewer
        Try
            Using f As New Form3D
                LT_Viewer.frm3D = f
                TVEngineSettings(f, f.Picture0)
                Dim s As New frmSightMaker
                s.Show()
                Assert.Equal("7.5", s.ComboBox1.Text)
                s.btnOK.PerformClick()
            End Using
            Assert.Equal(3.0F, MagnetictoHighSide)
            Assert.Equal("3", GetSetting(strAppName, "FrmMakeCircle", "MagtoHS", ""))
        Finally
            intViewer = TypeUsage.Field : MagnetictoHighSide = local : DDEnvelope.Mag2Highside = envelope
            DeleteSetting(strAppName, "FrmMakeCircle")
        End Try
    End Sub

    ''' <summary>
    ''' The texture picker paged on to its second file, then sent by the user to another folder: that folder's thumbnails
    ''' show from its first file.
    ''' </summary>
    <Fact>
    Public Sub TexturePickerShowsAnotherFolderAfterPaging()
        Dim textures As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Textures")
        Dim other As String = IO.Path.Combine(IO.Path.GetTempPath(), "tex-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(other)
        For Each name As String In {"greenbrown.bmp", "waterfall_color.bmp"}
            IO.File.Copy(IO.Path.Combine(textures, name), IO.Path.Combine(other, name))
        Next
        Using t As New Textures With {.FolderPath = textures, .strFilter = "*.bmp"}
            t.Show()
            t.VScroll1.Value = 2
            t.ShowThums()
            t.Dir1.Path = other
            Assert.Equal("greenbrown.bmp", CStr(t.Image1(0).Tag))
            Assert.True(t.Image1(0).Visible)
            Assert.NotNull(t.Image1(0).Image)
        End Using
        IO.Directory.Delete(other, True)
    End Sub
End Class
