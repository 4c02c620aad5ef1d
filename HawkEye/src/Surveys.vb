' Defines a survey station and a list of stations. Each station maps report column numbers to
' property names through one shared table and reads or writes each property by that name at run
' time. ToArray, the array constructor, the copy constructor and Clone therefore all make the same
' round trip through the column order. The collection copies stations by cloning them. Merge grows
' the list only downward in MD.
Option Explicit On

Namespace Global.Surveys

    ''' <summary>
    ''' One survey station. Cols gives each field its column number, the order of the survey report
    ''' (0 MD, 1 Inc, 2 Azm, 3 TVD, ... 76 course length); GetProperty, ToArray and New(Object())
    ''' work through it.
    ''' </summary>
    <Serializable()>
    Public Class Survey
        ''' <summary>
        ''' The split is on single spaces, so a run of n spaces leaves n - 1 empty names. The 14
        ''' spaces after YTopViewMarks give columns 52 to 64, and the 10 after MinorAxis give 67 to
        ''' 75. That puts MajorAxis at 65, MinorAxis at 66 and CourseLength at 76, 77 entries in
        ''' all. Moving or renaming a name here shifts or breaks every later column.
        ''' </summary>
        Private Shared ReadOnly Cols() As String = Split("MD Inc Azm TVD EW NS VS Closure ClDir TF Turn Build DLS Comment Type AbsoluteTVD " &
            "Covar11 Covar22 Covar33 Covar12 Covar13 Covar23 TFA Easting Northing LeftorRight Upordown IndexOfAnno Leg SurvTie Phi SubSea vtuN vtuE " &
            "MajorSigma MinorSigma vtuD HasChange XVSPMarks Count Latitude Longitude BHAno LatitudeDMS LongitudeDMS AzmTN EWTN NSTN Distance " &
            "YVSPMarks XTopViewMarks YTopViewMarks" & Space(14) & "MajorAxis MinorAxis" & Space(10) & "CourseLength", " ")

        Public Property MD As Double
        Public Property Inc As Double
        Public Property Azm As Double
        ''' <summary>The azimuth as the survey grid shows and edits it.</summary>
        Public Property AZMDisplay As String
            Get
                Return Azm.ToString
            End Get
            Set(value As String)
                ' Non-numeric input is ignored, leaving Azm as it was.
                If IsNumeric(value) Then Azm = CDbl(value)
            End Set
        End Property
        Public Property TVD As Double
        Public Property EW As Double
        Public Property NS As Double
        Public Property VS As Double
        Public Property Closure As Double
        Public Property ClDir As Double
        Public Property TF As Double
        Public Property Turn As Double
        Public Property Build As Double
        Public Property DLS As Double
        Public Property Comment As String = ""
        Public Property Type As String = ""
        Public Property AbsoluteTVD As Double
        Public Property Covar11 As Double
        Public Property Covar22 As Double
        Public Property Covar33 As Double
        Public Property Covar12 As Double
        Public Property Covar13 As Double
        Public Property Covar23 As Double
        Public Property TFA As Double
        Public Property Easting As Double
        Public Property Northing As Double
        Public Property LeftorRight As Double
        Public Property Upordown As Double
        Public Property IndexOfAnno As Object = -1
        Public Property Leg As Object = 0
        Public Property SurvTie As String = ""
        Public Property Phi As Double
        Public Property SubSea As Double
        Public Property vtuN As Double
        Public Property vtuE As Double
        Public Property MajorSigma As Double
        Public Property MinorSigma As Double
        Public Property vtuD As Double
        Public Property HasChange As Boolean
        Public Property XVSPMarks As Object = 10
        Public Property Count As Integer
        Public Property Latitude As Double
        Public Property Longitude As Double
        Public Property BHAno As Object = 0
        Public Property LatitudeDMS As String = ""
        Public Property LongitudeDMS As String = ""
        Public Property AzmTN As Double
        Public Property EWTN As Double
        Public Property NSTN As Double
        Public Property Distance As Double
        Public Property YVSPMarks As Object = 10
        Public Property XTopViewMarks As Object = 10
        Public Property YTopViewMarks As Object = 10
        Public Property MajorAxis As Double
        Public Property MinorAxis As Double
        Public Property CourseLength As Double

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Fields not passed keep their declared defaults. Covar23 comes before Covar13 here,
        ''' unlike the column order.
        ''' </summary>
        Public Sub New(ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double, Optional ByVal Comment As String = "", Optional ByVal Type As String = "",
                       Optional ByVal EW As Double = 0, Optional ByVal NS As Double = 0, Optional ByVal TVD As Double = 0,
                       Optional ByVal Covar11 As Double = 0, Optional ByVal Covar22 As Double = 0, Optional ByVal Covar33 As Double = 0,
                       Optional ByVal Covar12 As Double = 0, Optional ByVal Covar23 As Double = 0, Optional ByVal Covar13 As Double = 0)
            Me.MD = MD : Me.Inc = Inc : Me.Azm = Azm : Me.Comment = Comment : Me.Type = Type
            Me.EW = EW : Me.NS = NS : Me.TVD = TVD
            Me.Covar11 = Covar11 : Me.Covar22 = Covar22 : Me.Covar33 = Covar33
            Me.Covar12 = Covar12 : Me.Covar23 = Covar23 : Me.Covar13 = Covar13
        End Sub

        ''' <summary>Rebuilds a station from the array that ToArray gave.</summary>
        Public Sub New(ByVal Values() As Object)
            ' Only as many entries as both the array and the table have are read, so a short array
            ' leaves later fields at their defaults.
            For i As Integer = 0 To Math.Min(Values.Length, Cols.Length) - 1
                ' Each value is set by late binding, so it has to convert to the property's type
                ' or the constructor throws.
                If Cols(i) <> "" Then CallByName(Me, Cols(i), CallType.Let, Values(i))
            Next
        End Sub

        ''' <summary>The field in report column Index, Nothing for a column that holds none.</summary>
        Public Function GetProperty(ByVal Index As Integer) As Object
            ' Blank and out-of-range columns give Nothing, which ToArray stores for columns 52 to
            ' 64 and 67 to 75.
            If Index < 0 OrElse Index >= Cols.Length OrElse Cols(Index) = "" Then Return Nothing
            Return CallByName(Me, Cols(Index), CallType.Get)
        End Function

        Public Function ToArray() As Object()
            ' The array always has 77 entries, so its index matches the report column.
            Dim arr(Cols.Length - 1) As Object
            For i As Integer = 0 To Cols.Length - 1
                arr(i) = GetProperty(i)
            Next
            Return arr
        End Function

        Public Sub New(ByVal Source As Survey)
            ' Copies through the column array, so only properties named in the table carry over.
            ' AZMDisplay needs no entry because it reads and writes Azm.
            Me.New(Source.ToArray())
        End Sub

        ''' <summary>The closure distance.</summary>
        Public ReadOnly Property Cl As Double
            Get
                Return Closure
            End Get
        End Property

        ''' <summary>The station's columns joined by "|".</summary>
        Public ReadOnly Property RawData As String
            Get
                ' Blank columns still add their separators, so field positions stay countable.
                Return String.Join("|", ToArray())
            End Get
        End Property

        Public Function Clone() As Survey
            Return New Survey(ToArray())
        End Function
    End Class

    ''' <summary>The stations of one curve, in MD order.</summary>
    <Serializable()>
    Public Class SurveyCollection
        Inherits List(Of Survey)

        ''' <summary>Fills Target with copies of these stations.</summary>
        Public Sub Copy(ByRef Target As SurveyCollection)
            ' Target is ByRef, so the caller sees a new list made for Nothing. An existing target
            ' is emptied first.
            If Target Is Nothing Then Target = New SurveyCollection
            Target.Clear()
            For Each s As Survey In Me
                Target.Add(s.Clone)
            Next
        End Sub

        ''' <summary>Appends copies of the stations of Other that lie deeper than the last one here.</summary>
        Public Sub Merge(ByVal Other As SurveyCollection)
            If Other Is Nothing Then Exit Sub
            For Each s As Survey In Other
                ' Each station is compared with the current last one, including stations just
                ' added. For example, a last MD of 1000 and Other MDs of 900, 1100, 1050 and 1200
                ' append only 1100 and 1200.
                If Count = 0 OrElse s.MD > Me(Count - 1).MD Then Add(s.Clone)
            Next
        End Sub
    End Class

End Namespace
