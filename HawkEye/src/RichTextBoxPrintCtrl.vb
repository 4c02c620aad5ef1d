''' <summary>A text box of the quick plot that can draw its text into a printed page.</summary>
Public Class RichTextBoxPrintCtrl
    Inherits RichTextBox

    Public Index As Integer
    Private PrintFormat As StringFormat

    Public Sub New(ByVal Index As Integer)
        Me.Index = Index
        Name = "RTB" & Index
        BorderStyle = BorderStyle.FixedSingle
        ScrollBars = RichTextBoxScrollBars.None
    End Sub

    ''' <summary>
    ''' Draws the characters charFrom to charTo into the given page rectangle and returns the index
    ''' after the last character that fitted, as the page loop expects.
    ''' </summary>
    Public Function Print(ByVal charFrom As Integer, ByVal charTo As Integer, ByVal e As Printing.PrintPageEventArgs, ByVal X As Integer, ByVal Y As Integer, ByVal W As Integer, ByVal H As Integer) As Integer
        If PrintFormat Is Nothing Then PrintFormat = New StringFormat(StringFormatFlags.LineLimit)
        Dim part As String = Text.Substring(charFrom, Math.Max(0, Math.Min(charTo, TextLength) - charFrom))
        Dim fits, lines As Integer
        Dim area As New RectangleF(X, Y, W, H)
        e.Graphics.MeasureString(part, Font, area.Size, PrintFormat, fits, lines)
        e.Graphics.DrawString(part.Substring(0, fits), Font, New SolidBrush(ForeColor), area, PrintFormat)
        Return charFrom + fits
    End Function

    ''' <summary>Frees the formatting kept between Print calls of one print run.</summary>
    Public Sub FormatRangeDone()
        If PrintFormat IsNot Nothing Then PrintFormat.Dispose()
        PrintFormat = Nothing
    End Sub
End Class
