Option Explicit On

Namespace Global.Surveys

''' <summary>
''' A curve in memory: its stations (XSurvey) and the well, slot, reference and display data the
''' program keeps with it. Xsurveycalculation fills the computed columns of the stations.
''' </summary>
<Serializable()>
Public Class XSurv
    Public Property XSurvey As New SurveyCollection
    Public Property SurveyID As String = ""
    Public Property SurveyType As String = ""
    Public Property Curvename As String = ""
    Public Property Units As Object = ""
    Public Property UnitType As SurvCurvParms
    Public Property IsModified As Boolean
    Public Property IsCurrent As Boolean
    Public Property plotflag As Boolean = True
    Public Property Labelflag As Integer
    Public Property LabelFrequency As Double
    Public Property LineColor As Integer
    Public Property LineType As Integer
    Public Property LINEWIDTH As Integer
    Public Property Line_direction As Integer
    Public Property CalculationType As Integer
    Public Property IndexCurve As Integer
    Public Property IndexCurveType As Integer
    Public Property Well_ID As Integer
    Public Property SlotID As Integer
    Public Property STRUCTID As Integer
    Public Property FIELDID As Integer
    Public Property Project_ID As Integer
    Public Property GroupID As Integer
    Public Property ParentWellID As Integer
    Public Property RootPlanID As Integer
    Public Property DatabaseType As Integer
    Public Property ToolGroup As Integer
    Public Property Jobno As String = ""
    Public Property WellUid As String = ""
    Public Property WellboreUid As String = ""
    Public Property WellboreName As String = ""
    Public Property TrajUid As String = ""
    Public Property TrajName As String = ""
    Public Property dTimLastChange As String = ""
    Public Property TA As String = ""
    Public Property NotUseSurveys As String = ""
    Public Property WellTargets As TARGWELLS
    Public Property ListofMultiNudge As List(Of String)
    Public Property MultiNudge As String
    Public Property LastMultiNudgeIndex As Integer
    ''' <summary>0 grid north, -1 true north.</summary>
    Public Property NORTHREFERENCE As Integer
    Public Property VSP As Double
    Public Property VsRef As Double
    Public Property DIP As Double
    Public Property Rkb As Double
    Public Property RKBTVD As Double
    Public Property Subsea As Double
    Public Property RefTVDtosubsea As Double
    Public Property Ellipsemodel As Integer
    Public Property Ellipse_Flag As Integer
    Public Property CASING_FLAG As Integer
    Public Property BittoSen As Double
    Public Property FNLFSL As Double
    Public Property FELFWL As Double
    Public Property Easting As Double
    Public Property Northing As Double
    Public Property ReferenceEasting As Double
    Public Property ReferenceNorthing As Double
    Public Property FirstSurveyEasting As Double
    Public Property FirstSurveyNorthing As Double
    Public Property TieNS As Double
    Public Property TieEW As Double
    Public Property TieTVD As Double
    Public Property MagDate As Date = Today
    Public Property MagManual As Boolean
    Public Property Latitude As Double
    Public Property Magnetic_Declination As Double
    Public Property BField As Double
    Public Property MDip As Double
    Public Property XVSPMarks As Object = 10
    Public Property YVSPMarks As Object = 10
    Public Property XTopViewMarks As Object = 10
    Public Property YTopViewMarks As Object = 10
    Public Property LookAtMD As Double
    Public Property LookAtStation As Integer
    Public Property CamRadius As Double
    Public Property CamAngle As Double
    Public Property CamVerAngle As Double
    ''' <summary>1 when the curve's sight is shown, 0 when it is hidden.</summary>
    Public Property ShowSight As Integer
    Public Property FreeRotAnnotations As Integer = 1
    Public Property TurnOnComments As Integer
    Public Property LookAtProjection As String = ""
    Public Property ProjectionString As String = ""
    Public Property LithDirection As Double
    Public Property IsDeleted As Boolean
    Public Property IsAdded As Boolean
    Public Property UpdatedOnServer As Boolean
    Public Property ListBHANo As String
    ''' <summary>The curve's node in the tree; not kept when the curve is serialized.</summary>
    <NonSerialized()> Public CheckBoxCurve As Xceed.SmartUI.Controls.OptionList.CheckBoxNode
    Public Property SlideTag As New Dictionary(Of Double, List(Of String))
    Public Property Slide3D As New Dictionary(Of Double, List(Of TrueVision3D.TVMesh))
    Public Property tbldata As DataTable
    Public Property CasingSizes As String = ""
    ''' <summary>Extents of the stations in the 3D frame: X north, Y TVD, Z west (-EW); VS on the section.</summary>
    Public Property MinX As Double
    Public Property MaxX As Double
    Public Property MinY As Double
    Public Property MaxY As Double
    Public Property MinZ As Double
    Public Property MaxZ As Double
    Public Property MinVS As Double
    Public Property MaxVS As Double

    ''' <summary>Appends a station; Xsurveycalculation computes its position.</summary>
    Public Sub AddRow(ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal BHAno As Object, ByVal Type As String,
                      Optional ByVal Comment As String = "", Optional ByVal SurvTie As String = "")
        InsertRow(XSurvey.Count, MD, Inc, Azm, BHAno, Type, Comment, SurvTie)
    End Sub

    ''' <summary>Inserts a station at Index; the stations after it are renumbered.</summary>
    Public Sub InsertRow(ByVal Index As Integer, ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal BHAno As Object, ByVal Type As String,
                         Optional ByVal Comment As String = "", Optional ByVal SurvTie As String = "")
        Dim s As New Survey(MD, Inc, Azm, Comment, Type)
        s.BHAno = If(BHAno, 0)
        s.SurvTie = SurvTie
        ' A curve's first station, added to an empty curve or above its first one, is its tie-in: it stands at the curve's slot and tie offsets from the origin, as the load places it.
        Dim Project As HawkEye.clsProject = HawkEye.GeneralModule.CurProject
        If Index = 0 AndAlso Project IsNot Nothing Then
            HawkEye.GeneralModule.NorthRefXY(False, Project.NorthRef, ReferenceEasting, ReferenceNorthing, FirstSurveyEasting, FirstSurveyNorthing, Project.Convergence, 0, 0, s.EW, s.NS)
            s.Easting = FirstSurveyEasting : s.Northing = FirstSurveyNorthing : s.TVD = TieTVD
        End If
        XSurvey.Insert(Index, s)
        For i As Integer = Index To XSurvey.Count - 1
            XSurvey(i).Count = i + 1
        Next
        IsModified = True
    End Sub

    ''' <summary>Target becomes a copy of this curve's settings, and of its stations when blnWithStations.</summary>
    Public Sub CopyProperties(ByRef Target As XSurv, ByVal blnWithStations As Boolean)
        Target = DirectCast(MemberwiseClone(), XSurv)
        Target.XSurvey = New SurveyCollection
        If blnWithStations Then XSurvey.Copy(Target.XSurvey)
    End Sub

    ''' <summary>Inserts a station where its MD belongs.</summary>
    Public Sub InsertRowWithoutIndex(ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal BHAno As Object, ByVal Type As String,
                                     Optional ByVal Comment As String = "")
        Dim i As Integer = 0
        Do While i < XSurvey.Count AndAlso XSurvey(i).MD < MD
            i += 1
        Loop
        InsertRow(i, MD, Inc, Azm, BHAno, Type, Comment)
    End Sub

    ''' <summary>An inclination-only tool measures no azimuth: such a station keeps the azimuth of the one above.</summary>
    Public Sub CheckIncOnlyTool()
        For i As Integer = 1 To XSurvey.Count - 1
            If XSurvey(i).Type IsNot Nothing AndAlso XSurvey(i).Type.ToUpper.Replace("-", " ").Replace("_", " ").Contains("INC ONLY") Then
                XSurvey(i).Azm = XSurvey(i - 1).Azm
            End If
        Next
    End Sub

    ''' <summary>Puts the stations into tbldata, one row each.</summary>
    Public Sub GetDataFortbldata()
        tbldata = New DataTable("tbldata")
        For Each c As String In {"MD", "Inc", "Azm", "TVD", "NS", "EW", "VS", "DLS", "AbsoluteTVD"}
            tbldata.Columns.Add(c, GetType(Double))
        Next
        For Each s As Survey In XSurvey
            tbldata.Rows.Add(s.MD, s.Inc, s.Azm, s.TVD, s.NS, s.EW, s.VS, s.DLS, s.AbsoluteTVD)
        Next
    End Sub

End Class

''' <summary>Curve settings object that a curve carries (XSurv.UnitType).</summary>
<Serializable()>
Public Class SurvCurvParms
End Class

''' <summary>The target IDs assigned to a well.</summary>
<Serializable()>
Public Class TARGWELLS
    Inherits List(Of Integer)
End Class

End Namespace

''' <summary>
''' The loaded curves (CurXSurveys, curXProjections): by key (String, the curve's SurveyID, or a Long
''' holding it as the callers' WellID parameters do) or by position (an Integer, from 1).
''' </summary>
Public Class XSurvs
    Private ReadOnly Keys As New List(Of String)
    Private ReadOnly Curves As New List(Of Surveys.XSurv)

    Default Public ReadOnly Property Item(ByVal Index As Object) As Surveys.XSurv
        Get
            If TypeOf Index Is String OrElse TypeOf Index Is Long Then Return Curves(Keys.IndexOf(CStr(Index)))
            Return Curves(CInt(Index) - 1)
        End Get
    End Property

    Public ReadOnly Property Items(ByVal Index As Object) As Surveys.XSurv
        Get
            Return Item(Index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Curves.Count
        End Get
    End Property

    ''' <summary>Whether a curve has this key: callers ask with the curve's SurveyID, as text or as a number.</summary>
    Public Function IsContain(ByVal Index As Object) As Boolean
        Return Index IsNot Nothing AndAlso Keys.Contains(CStr(Index))
    End Function

    Public Sub Add(ByVal Curve As Surveys.XSurv, ByVal Key As String)
        If Keys.Contains(Key) Then Throw New ArgumentException("Key already in the collection: " & Key)
        Keys.Add(Key)
        Curves.Add(Curve)
    End Sub

    Public Sub Clear()
        Keys.Clear()
        Curves.Clear()
    End Sub
End Class
