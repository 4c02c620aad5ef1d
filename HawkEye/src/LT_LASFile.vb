Imports System.Drawing.Drawing2D

''' <summary>One sample of a log curve: acquisition time, depth and value (-999.25 is null).</summary>
Public Class LT_DATAPT
    Public Property aqTime As DateTime
    Public Property MD As Double
    Public Property Value As Double
End Class

''' <summary>Counts and bounds of a curve's samples; nulls (-999.25) are counted, not measured.</summary>
Public Class LT_CurveStatistics
    Public MinValue As Double = Double.MaxValue
    Public MaxValue As Double = Double.MinValue
    Public NullCount As Integer
    Public TCount As Integer
End Class

''' <summary>A curve of a LAS file: its samples and the track settings that draw it.</summary>
Public Class LT_Curve
    Public Property LASCurveData As New List(Of LT_DATAPT)
    Public Property Min As Double
    Public Property Max As Double
    Public Property Mnemonic As String
    Public Property Units As String = ""
    Public Property TrackSettings As LT_LogTrackSettings

    Public ReadOnly Property CurveStatistics As LT_CurveStatistics
        Get
            Dim S As New LT_CurveStatistics
            For Each P As LT_DATAPT In LASCurveData
                S.TCount += 1
                If P.Value = -999.25 Then
                    S.NullCount += 1
                Else
                    S.MinValue = Math.Min(S.MinValue, P.Value)
                    S.MaxValue = Math.Max(S.MaxValue, P.Value)
                End If
            Next
            Return S
        End Get
    End Property
End Class

''' <summary>A time or depth log file: its curves, and the log definitions (templates) that show them.</summary>
Public Class LT_LASFile
    Public Property CurveData As New List(Of LT_Curve)
    Public Property LogList As New List(Of LT_LogDefinition)
End Class

''' <summary>The files of the real-time job: 0 time log, 1 surface depth log, 2 LWD depth log, 4 second time log.</summary>
Public Class LT_LASProject
    Public Property ProjectDataFiles As New List(Of LT_LASFile)
End Class

''' <summary>Index of a template in a file's LogList.</summary>
Public Enum RT_Template
    RealTimeTemplate1 = 0
    RealtimeTemplate2 = 1
    RealtimeTemplate3 = 2
    RealTimeTemplate4 = 3
    RealtimeTemplate5 = 4
    RealtimeTemplate6 = 5
End Enum

Public Enum LT_LogGraphic
    LogwithHeader
    LogwithHeaderandTitle
End Enum

''' <summary>A log layout: tracks from left to right, scale, and the depth window shown.</summary>
Public Class LT_LogDefinition
    Public Enum Lt_LogType
        Time
        Depth
    End Enum
    ''' <summary>Depth units per inch are LogLogicalScale / LogScale.</summary>
    Public Enum LT_EnumLogScale
        LOG_200F = 200
    End Enum

    Public Property LogName As String = ""
    Public Property TypeLog As Lt_LogType
    Public Property LogScale As LT_EnumLogScale = LT_EnumLogScale.LOG_200F
    Public Property LogLogicalScale As Single = 50000
    Public Property MinDepth As Single
    Public Property MAXDEPTH As Single
    Public Property MaxHeader As Single
    Public Property TracksCollection As New List(Of LT_LogTrack)
End Class

''' <summary>Where a track lies on the log bitmap.</summary>
Public Class LT_TrackBounds
    Public Property Bounds As Rectangle
End Class

Public Class LT_LogTrack
    Public Enum LT_EnumTrackType
        Linear
        Log
        DoubleLinear
        DoubleLog
        DepthMD
        DepthTVD
        DepthMDTVD
        Time
        Description
        RTBitDepth
        RTHoleDepth
        Sonic
    End Enum

    Public Property TrackType As LT_EnumTrackType
    Public Property Width As Integer = 100
    Public Property LogTrackSettings As New List(Of LT_LogTrackSettings)
    <Newtonsoft.Json.JsonIgnore> Public Property TrackBounds As New LT_TrackBounds
End Class

''' <summary>How one curve is drawn in its track: scale ends (text, empty for depth tracks), pen and header.</summary>
Public Class LT_LogTrackSettings
    Public Enum LT_MakeTics
        None
        Left
        Right
    End Enum

    Public Property Mnemonic As String
    Public Property Units As String = " "
    Public Property Description As String = " "
    Public Property Leftval As String = "0"
    Public Property RightVal As String = "100"
    Public Property CurveColor As Color = Color.Black
    Public Property CurveThickness As Single = 1
    Public Property DashStyle As DashStyle = DashStyle.Solid
    Public Property MakeTics As LT_MakeTics
    Public Property ShowTrackBar As Boolean
    Public Property LogTrackHeaderIndex As Integer
    Public Property HeaderStyle As Integer
    ''' <summary>Index of the drawn curve in the file's CurveData.</summary>
    Public Property RTLogCurveInfo As Integer = -1
End Class

''' <summary>The two colours of a gradient fill.</summary>
Public Class ColorLinearGradient
    Public Property ColorA As Color
    Public Property ColorB As Color
End Class
