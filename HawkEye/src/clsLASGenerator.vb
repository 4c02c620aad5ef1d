Imports System.IO
Imports System.Globalization
Imports Surveys

''' <summary>
''' Writes a survey curve as a LAS 2.0 file, as MMS, DIMMS and SAY survey lists (space-separated
''' columns under a title line), or as CSV columns chosen by survey field index.
''' </summary>
Public Class clsLASGenerator
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public Function ReadAllText(ByVal FileName As String) As String
        Return File.ReadAllText(FileName)
    End Function

    Private Shared Function F(ByVal V As Double, Optional ByVal Fmt As String = "0.00") As String
        Return V.ToString(Fmt, Inv)
    End Function

    ''' <summary>Writes ~Version, ~Well, ~Curve and ~A sections; Response gets the error text when it fails.</summary>
    Public Function WriteLASFile(ByVal FileName As String, ByVal Curve As XSurv, ByRef Response As String) As Boolean
        Try
            Dim U As String = FeetorMeters().ToUpper
            Dim Null As String = "-999.25"
            Dim S As XSurv = Curve
            Using W As New StreamWriter(FileName)
                W.WriteLine("~Version Information")
                W.WriteLine(" VERS.   2.0 : CWLS LOG ASCII STANDARD - VERSION 2.0")
                W.WriteLine(" WRAP.   NO  : ONE LINE PER DEPTH STEP")
                W.WriteLine("~Well Information")
                Dim Md As IEnumerable(Of Double) = S.XSurvey.Select(Function(x) x.MD)
                W.WriteLine(" STRT." & U & " " & F(If(S.XSurvey.Count > 0, Md.Min, 0)) & " : START DEPTH")
                W.WriteLine(" STOP." & U & " " & F(If(S.XSurvey.Count > 0, Md.Max, 0)) & " : STOP DEPTH")
                W.WriteLine(" STEP." & U & " 0 : STEP (VARIABLE)")
                W.WriteLine(" NULL.   " & Null & " : NULL VALUE")
                W.WriteLine(" WELL.   " & S.Curvename & " : WELL")
                W.WriteLine(" UWI .   " & S.WellboreUid & " : UNIQUE WELL ID")
                W.WriteLine("~Curve Information")
                W.WriteLine(" DEPT." & U & " : MEASURED DEPTH")
                W.WriteLine(" INC .DEG : INCLINATION")
                W.WriteLine(" AZI .DEG : AZIMUTH")
                W.WriteLine(" TVD ." & U & " : TRUE VERTICAL DEPTH")
                W.WriteLine(" NS  ." & U & " : NORTH-SOUTH")
                W.WriteLine(" EW  ." & U & " : EAST-WEST")
                W.WriteLine(" VS  ." & U & " : VERTICAL SECTION")
                W.WriteLine(" DLS .DEG/" & Whatunit() & U & " : DOG-LEG SEVERITY")
                W.WriteLine("~A  DEPT       INC       AZI       TVD        NS        EW        VS       DLS")
                For Each x As Survey In S.XSurvey
                    W.WriteLine(String.Join(" ", {x.MD, x.Inc, x.Azm, x.TVD, x.NS, x.EW, x.VS, x.DLS}.Select(Function(v) F(v).PadLeft(9))))
                Next
            End Using
            Response = ""
            Return True
        Catch ex As Exception
            Response = ex.Message
            LogException(ex)
            Return False
        End Try
    End Function

    Private Sub WriteList(ByVal FileName As String, ByVal Title As String, ByVal Rows As IEnumerable(Of String))
        File.WriteAllLines(FileName, {Title}.Concat(Rows))
    End Sub

    ''' <summary>MD, inclination and azimuth of each station.</summary>
    Public Sub ExportMMS(ByVal Curve As XSurv, ByVal FileName As String)
        WriteList(FileName, Curve.Curvename & "  MD(" & FeetorMeters() & ") INC AZM",
                  Curve.XSurvey.Select(Function(x) F(x.MD).PadLeft(10) & F(x.Inc).PadLeft(8) & F(x.Azm).PadLeft(8)))
    End Sub

    ''' <summary>MD, inclination, azimuth, TVD, north and east of each station.</summary>
    Public Sub ExportDImms(ByVal Curve As XSurv, ByVal FileName As String)
        WriteList(FileName, Curve.Curvename & "  MD INC AZM TVD NS EW (" & FeetorMeters() & ")",
                  Curve.XSurvey.Select(Function(x) String.Join(" ", {x.MD, x.Inc, x.Azm, x.TVD, x.NS, x.EW}.Select(Function(v) F(v).PadLeft(10)))))
    End Sub

    ''' <summary>The stations from StartIndex on, numbered, with MD, inclination and azimuth; False when there are none.</summary>
    Public Function ExportSAY(ByVal StartIndex As Integer, ByVal Curve As XSurv, ByVal FileName As String) As Boolean
        If Curve Is Nothing OrElse Curve.XSurvey.Count <= StartIndex Then Return False
        WriteList(FileName, Curve.Curvename & "  " & (Curve.XSurvey.Count - StartIndex) & " STATIONS",
                  Curve.XSurvey.Skip(StartIndex).Select(Function(x, i) (i + 1).ToString.PadLeft(5) & F(x.MD).PadLeft(11) & F(x.Inc).PadLeft(8) & F(x.Azm).PadLeft(8)))
        Return True
    End Function

    ''' <summary>CSV of the survey fields whose indexes are in Columns (names from Headings), one row per station.</summary>
    Public Sub ExportColumns(ByVal Curve As XSurv, ByVal FileName As String, ByVal Columns() As Integer, ByVal Headings() As String, ByVal WithHeader As Boolean)
        Dim Rows As New List(Of String)
        If WithHeader Then Rows.Add(String.Join(",", Columns.Select(Function(c) Headings(c))))
        For Each x As Survey In Curve.XSurvey
            Rows.Add(String.Join(",", Columns.Select(Function(c) Convert.ToString(x.GetProperty(c), Inv))))
        Next
        File.WriteAllLines(FileName, Rows)
    End Sub
End Class
