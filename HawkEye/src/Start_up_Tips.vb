' Builds a list of only the tip images that exist on disk and shows one at a time in the picture
' box, with Previous and Next stepping through the list and each button disabled at its end.
Imports System.IO

''' <summary>Pages through the tip images TL1.png ... TL6.png that Form3D downloads to HawkEye\Images\Startup.</summary>
Public Class Start_up_Tips
    Private Tips As New List(Of String)
    Private TipIndex As Integer

    Private Sub Start_up_Tips_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Tips.Clear()
        For i As Integer = 1 To 6
            ' DriveName is joined straight onto the folder, so it has to end with a separator.
            ' Missing files are skipped, so the list can hold fewer than six.
            Dim strFile As String = DriveName + "HawkEye\Images\Startup\TL" & i & ".png"
            If File.Exists(strFile) Then Tips.Add(strFile)
        Next
        ShowTip(0)
    End Sub

    Private Sub ShowTip(ByVal index As Integer)
        If Tips.Count = 0 Then Exit Sub
        ' Clamps the request, so stepping before the first or past the last tip stays on it. With
        ' no files, the exit above leaves the box empty.
        TipIndex = Math.Max(0, Math.Min(index, Tips.Count - 1))
        If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
        ' Copying into a new Bitmap lets the stream close here while the shown image stays usable.
        Using fs As New FileStream(Tips(TipIndex), FileMode.Open, FileAccess.Read)
            PictureBox1.Image = New Bitmap(Image.FromStream(fs))
        End Using
        btnPrevious.Enabled = TipIndex > 0
        btnNext.Enabled = TipIndex < Tips.Count - 1
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        ShowTip(TipIndex - 1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        ShowTip(TipIndex + 1)
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
