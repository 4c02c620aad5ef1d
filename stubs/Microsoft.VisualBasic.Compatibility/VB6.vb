' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6): the
' drive, folder and file list boxes on the real file system, control arrays, and twip conversion.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support
        Private ReadOnly Dpi As SizeF = ScreenDpi()

        Private Function ScreenDpi() As SizeF
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return New SizeF(g.DpiX, g.DpiY)
            End Using
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * 1440 / Dpi.Width
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * 1440 / Dpi.Height
        End Function

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X * Dpi.Width / 1440
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y * Dpi.Height / 1440
        End Function
    End Module

    ''' <summary>The drives (mount points) of this machine; Drive selects the one holding a path.</summary>
    Public Class DriveListBox
        Inherits ComboBox

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            For Each d As IO.DriveInfo In IO.DriveInfo.GetDrives()
                Items.Add(d.Name)
            Next
        End Sub

        Public Property Drive As String
            Get
                Return CStr(SelectedItem)
            End Get
            Set(ByVal value As String)
                ' The longest drive root that starts the value: "C:" gives C:\, "/home" gives /.
                Dim best As Integer = -1, bestLen As Integer = -1
                For i As Integer = 0 To Items.Count - 1
                    Dim root As String = Items(i).ToString.TrimEnd("\"c, "/"c)
                    If value.StartsWith(root, StringComparison.OrdinalIgnoreCase) AndAlso root.Length > bestLen Then best = i : bestLen = root.Length
                Next
                If best < 0 Then Throw New IO.DriveNotFoundException("Device unavailable: " & value)
                SelectedIndex = best
            End Set
        End Property
    End Class

    ''' <summary>The open folders from the root down to Path, then Path's subfolders; a double click opens one.</summary>
    Public Class DirListBox
        Inherits ListBox
        Private mPath As String = IO.Directory.GetCurrentDirectory()
        Public Event Change As EventHandler

        Private Class Entry
            Public FullPath, Text As String
            Public Overrides Function ToString() As String
                Return Text
            End Function
        End Class

        Public Property Path As String
            Get
                Return mPath
            End Get
            Set(ByVal value As String)
                If Not IO.Directory.Exists(value) Then Throw New IO.DirectoryNotFoundException("Path not found: " & value)
                mPath = value
                Dim chain As New List(Of IO.DirectoryInfo), d As New IO.DirectoryInfo(value)
                Do While d IsNot Nothing
                    chain.Insert(0, d)
                    d = d.Parent
                Loop
                BeginUpdate()
                Items.Clear()
                For i As Integer = 0 To chain.Count - 1
                    Items.Add(New Entry With {.FullPath = chain(i).FullName, .Text = New String(" "c, 2 * i) & chain(i).Name})
                Next
                For Each s As IO.DirectoryInfo In chain.Last.GetDirectories().OrderBy(Function(x) x.Name)
                    Items.Add(New Entry With {.FullPath = s.FullName, .Text = New String(" "c, 2 * chain.Count) & s.Name})
                Next
                EndUpdate()
                RaiseEvent Change(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            If SelectedItem IsNot Nothing Then Path = DirectCast(SelectedItem, Entry).FullPath
        End Sub
    End Class

    ''' <summary>The names of the files in Path that match Pattern (patterns separated by ";").</summary>
    Public Class FileListBox
        Inherits ListBox
        Private mPath As String = IO.Directory.GetCurrentDirectory(), mPattern As String = "*.*"

        Public Property Pattern As String
            Get
                Return mPattern
            End Get
            Set(ByVal value As String)
                mPattern = value
                Refresh()
            End Set
        End Property

        Public Property Path As String
            Get
                Return mPath
            End Get
            Set(ByVal value As String)
                mPath = value
                Refresh()
            End Set
        End Property

        Public Overrides Sub Refresh()
            BeginUpdate()
            Items.Clear()
            If IO.Directory.Exists(mPath) Then
                Dim names As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each p As String In If(mPattern = "", "*", mPattern).Split(";"c)
                    ' Every file that Directory.GetFiles returns is listed, hidden and system
                    ' files included; the library's FileListBox leaves hidden and system files out
                    ' unless its Hidden and System properties are set, and it has no such
                    ' properties here.
                    For Each f As String In IO.Directory.GetFiles(mPath, p.Trim)
                        names.Add(IO.Path.GetFileName(f))
                    Next
                Next
                Items.AddRange(names.ToArray)
            End If
            EndUpdate()
            MyBase.Refresh()
        End Sub
    End Class

    ''' <summary>A VB6 control array: controls registered under an index, whose Click is raised by the array.</summary>
    Public MustInherit Class BaseControlArray(Of T As Control)
        Inherits Component
        Implements ISupportInitialize
        Private ReadOnly controls As New Dictionary(Of Short, T)
        Public Event Click As EventHandler

        Protected Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        Public Sub SetIndex(ByVal o As T, ByVal Index As Short)
            controls(Index) = o
            AddHandler o.Click, Sub(s, e) RaiseEvent Click(s, e)
        End Sub

        Public Function GetIndex(ByVal o As T) As Short
            Return controls.First(Function(p) p.Value Is o).Key
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Short) As T
            Get
                Return controls(Index)
            End Get
        End Property

        ' Nothing to defer: the controls are registered as the designer code runs.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class PictureBoxArray
        Inherits BaseControlArray(Of PictureBox)
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub
    End Class

    Public Class LabelArray
        Inherits BaseControlArray(Of Label)
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub
    End Class

End Namespace
