''' <summary>The projections' progress window: the same window as ProgressInfo.</summary>
Public Class ProjectionProgress
    Inherits ProgressInfo
End Class
