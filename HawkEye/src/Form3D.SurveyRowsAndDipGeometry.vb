Imports Surveys

' Form3D: survey rows into a curve, target geometry along and across the dip, comment positions.
Partial Public Class Form3D

    ''' <summary>The well's SURVEYS rows, by MD, as the stations of Stations in place of those it held (their chart label offsets from ISCWSATYPE).</summary>
    Public Sub GetDataTableForXSurv(ByVal WellID As Integer, ByVal Stations As SurveyCollection)
        SURVEYSTableAdapter.Connection.ConnectionString = ConnectString
        Dim t As New Dataset_Target.SURVEYSDataTable
        SURVEYSTableAdapter.FillByWellID(t, WellID)
        Stations.Clear()
        For Each r As DataRow In t.Select("", "MD")
            Dim s As New Survey(CDbl(r("MD")), CDbl(r("Inc")), CDbl(r("AZIMUTH")), If(IsDBNull(r("Comment")), "", CStr(r("Comment")).Trim), If(IsDBNull(r("Type")), "", CStr(r("Type"))))
            s.BHAno = If(IsDBNull(r("BHANo")), 0, r("BHANo"))
            Dim marks() As String = If(IsDBNull(r("ISCWSATYPE")), "", CStr(r("ISCWSATYPE"))).Split("|"c)
            If marks.Length = 4 Then s.XVSPMarks = Val(marks(0)) : s.YVSPMarks = Val(marks(1)) : s.XTopViewMarks = Val(marks(2)) : s.YTopViewMarks = Val(marks(3))
            s.Count = Stations.Count + 1
            Stations.Add(s)
        Next
    End Sub

    ''' <summary>
    ''' Length along an axis that leans Dip (radians) from the vertical toward azimuth Dir (radians), as a target's mesh
    ''' stands: x NS and y -TVD as the scene has them, z EW (the callers take it from the scene's z, which is -EW).
    ''' </summary>
    Public Sub GetAlongHole(ByVal Length As Double, ByVal Dir As Double, ByVal Dip As Double, ByRef X As Single, ByRef Y As Single, ByRef Z As Single)
        X = CSng(Length * Math.Sin(Dip) * Math.Cos(Dir))
        Y = CSng(Length * Math.Cos(Dip))
        Z = CSng(Length * Math.Sin(Dip) * Math.Sin(Dir))
    End Sub

    ''' <summary>The scene vector of Length along the strike, square to the dip direction Dir (radians); the dip does not tilt it.</summary>
    Public Sub GetLateral(ByVal Length As Double, ByVal Dir As Double, ByVal Dip As Double, ByRef X As Single, ByRef Y As Single, ByRef Z As Single)
        X = CSng(Length * Math.Cos(Dir + Math.PI / 2))
        Y = 0
        Z = CSng(Length * Math.Sin(Dir + Math.PI / 2))
    End Sub

    ''' <summary>The apparent dip (degrees) of a plane dipping Dip toward DipDir, seen along azimuth Azm (degrees).</summary>
    Public Function GetStrikeInc(ByVal Azm As Double, ByVal DipDir As Double, ByVal Dip As Double) As Double
        Return Math.Atan(Math.Tan(Dip * Math.PI / 180) * Math.Cos((Azm - DipDir) * Math.PI / 180)) * 180 / Math.PI
    End Function

    ''' <summary>Every curve's comment texts follow its stations again.</summary>
    Public Sub UpdateCoordinatesForComments()
        For Each id As Integer In CurveCommentMeshes.Keys.ToList
            RepositionCurveCommentOn3D(id)
        Next
    End Sub

    ''' <summary>Field Index of the Separator-joined text becomes Value (empty fields are added as needed).</summary>
    Public Sub ModifyString(ByRef Text As String, ByVal Separator As String, ByVal Index As Integer, ByVal Value As Object)
        Dim parts As List(Of String) = If(Text, "").Split({Separator}, StringSplitOptions.None).ToList
        While parts.Count <= Index
            parts.Add("")
        End While
        parts(Index) = CStr(Value)
        Text = String.Join(Separator, parts)
    End Sub

End Class
