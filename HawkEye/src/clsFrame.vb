''' <summary>A header or footer frame of a printed page (clsPageProperties.PageHeader and PageFooter).</summary>
Public Class clsFrame
End Class
