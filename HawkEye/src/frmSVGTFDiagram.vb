' Shows an SVG file's text in a web browser control.
Imports System.IO

''' <summary>Shows a slide's toolface diagram, the SVG file that SVGToolFaces.DrawTFSVGFile writes.</summary>
Public Class frmSVGTFDiagram

    Public Sub ShowSVG(ByVal SVGFile As String)
        If Not File.Exists(SVGFile) Then Exit Sub
        WebBrowser1.DocumentText = File.ReadAllText(SVGFile)
        Me.Visible = True
    End Sub

    Private Sub frmSVGTFDiagram_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' A user close only hides the form so it can be shown again; other close reasons let it
        ' close.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

End Class
