' Form3D's state for imports (WinSERVE, COMPASS), recent files and the logos.
Partial Public Class Form3D
    ''' <summary>The 20 targets of a WinSERVE file (ResetTargetArray sizes them): x/y (,0) offset and (,1) size.</summary>
    Public target_x(,), target_y(,), target_ns(), target_ew(), target_TVD(), TARGET_THICKNESS(), target_rotate(), Target_Inc(), Target_AZM() As Double
    Public target_shape(), Target_Type(), TARGET_TEXTURE(), Target_Name() As String
    ''' <summary>COMPASS import: the header indexes kept by FilterEDMFileByDistance_SurveyCollection (",i,j,"), the reference well.</summary>
    Public strEnd As String = ",", refWellID As String = ""
    Public arrWellInfo, arrWellList As List(Of WellEdmObject)
    ''' <summary>The plan rows sent from 2D SWell, "|"-separated (ProcessForSwell).</summary>
    Public arrSWell() As String = {}
    ''' <summary>Tool types given to COMPASS stations: with no covariances, and by default.</summary>
    Public strUnknownTool As String = "UNKNOWN", strEDMDefaultToolType As String = "MWD"
    Public inputCompanyName As String = ""
    Public sngGridDistance As Single = CSng(GetSetting(strAppName, "Form3DSettings", "sngGridDistance", "200"))
    Public InfoTrackOn As Boolean
    Public DefaultCompanyLogo, DefaultClientLogo As String
    ''' <summary>The copy of the project file taken before a paste (CopyAndPasteSheet restores it on failure).</summary>
    Public BackUpDataFile As String = ""

    ''' <summary>GaldeRo's name for the open data file.</summary>
    Public Property GaldeRoFilePath As String
        Get
            Return HawkEyeFilePath
        End Get
        Set(value As String)
            HawkEyeFilePath = value
        End Set
    End Property

    ''' <summary>GaldeRo's name for the recent data files.</summary>
    Public ReadOnly Property OpenedGalderoFiles As Collection
        Get
            Return OpenedHawkeyeFiles
        End Get
    End Property
End Class

Public Module SideTrackState
    ''' <summary>Set while the side-track dialog for a curve is open.</summary>
    Public blnAddSideTrackForCurve As Boolean
End Module
