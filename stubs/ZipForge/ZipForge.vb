' Stand-in for ComponentAce ZipForge.NET: opens a zip archive, lists and extracts its entries,
' handing the zip work on to System.IO.Compression.
Imports System.IO
Imports System.IO.Compression
Imports ComponentAce.Compression.Archiver

Namespace ComponentAce.Compression.Archiver
    Public Enum OverwriteMode
        Never
        Always
    End Enum

    Public Class ArchiverOptions
        Public Property Overwrite As OverwriteMode
    End Class

    Public Class ArchiveItem
        Public Property FileName As String
        Public Property StoredPath As String
    End Class
End Namespace

Namespace ComponentAce.Compression.ZipForge
    Public Class ZipForge
        Inherits ComponentModel.Component

        Private Zip As ZipArchive, Mask As String, Found As Integer
        Public Property FileName As String
        Public Property BaseDir As String
        Public ReadOnly Property Options As New ArchiverOptions

        Public Sub OpenArchive(mode As FileMode)
            ' The file is opened for reading only, so this stub can only read an archive that
            ' already exists, while ZipForge itself can also create and update archives.
            Zip = New ZipArchive(File.Open(FileName, mode, FileAccess.Read))
        End Sub

        Public Sub CloseArchive()
            Zip.Dispose()
            Zip = Nothing
        End Sub

        ' "*.*" stands for every entry, as in ZipForge; another mask is matched against the entry name.
        Private Function Fits(entry As ZipArchiveEntry, fileMask As String) As Boolean
            Return fileMask = "*.*" OrElse entry.Name Like fileMask
        End Function

        Public Sub ExtractFiles(fileMask As String)
            For Each entry In Zip.Entries
                If Not Fits(entry, fileMask) Then Continue For
                Dim target = Path.Combine(BaseDir, entry.FullName)
                If entry.Name = "" Then
                    Directory.CreateDirectory(target)
                ElseIf Options.Overwrite = OverwriteMode.Always OrElse Not File.Exists(target) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(target))
                    entry.ExtractToFile(target, True)
                End If
            Next
        End Sub

        Public Function FindFirst(fileMask As String, ByRef item As ArchiveItem) As Boolean
            Mask = fileMask
            Found = -1
            Return FindNext(item)
        End Function

        Public Function FindNext(ByRef item As ArchiveItem) As Boolean
            Found += 1
            Do While Found < Zip.Entries.Count
                Dim entry = Zip.Entries(Found)
                If Fits(entry, Mask) Then
                    item.FileName = entry.Name
                    item.StoredPath = Path.GetDirectoryName(entry.FullName)
                    Return True
                End If
                Found += 1
            Loop
            Return False
        End Function
    End Class
End Namespace
