Imports System.ComponentModel

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    Public Structure Hplotrgn_Root
        Dim Top As Double
        Dim Bottom As Double
        Dim Right As Double
        Dim Left As Double
    End Structure

    ''' <summary>
    ''' Whole-number rectangle; fields run Left, Top, Right, Bottom, unlike Top, Bottom, Right, Left
    ''' in Hplotrgn_Root.
    ''' </summary>
    Public Structure RECTi
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    Public Structure TIEXYZ
        Dim EW As Double
        Dim NS As Double
        Dim TVD As Double
    End Structure

    Public Structure Comobject

        Dim COMMENT As String
        ''' <summary>
        ''' Long is 64-bit here, as are the other Long fields of this structure.
        ''' </summary>
        Dim plotflag As Long
        ''' <summary>
        ''' Both X and Y are Double, as are Width and height below.
        ''' </summary>
        Dim X, Y As Double
        Dim Width, height As Double
        Dim rgnhandle As Long
        Dim hand As RECTi
        Dim Curve, pntr, extended As Long
        Dim Font As String
        Dim Fontsize As Single
        Dim ForeColor As Long
        Dim backcolor As Long
        Dim FontStyle As Long

    End Structure

    Public Structure HSResults_Type
        Dim MD As Double
        Dim HS As Double
        Dim OD As Double
        Dim ID As Double
        Dim Weight As Double
        Dim INC As Double
        Dim Direction As Double
        Dim Friction As Double
        Dim Tension As Double 'Axial Component
        Dim TorsionLimit As Double
        Dim BuckSinForce As Double
        Dim BuckHelForce As Double
        Dim NormalForce As Double
        Dim TensionCummulative As Double
        Dim TorqueCummulative As Double
    End Structure
    ''' <summary>
    ''' Implicit values run 0 to 4 in declared order; reordering changes what a stored number means.
    ''' </summary>
    Enum SpecialCurve
        TargetCurve
        DrillCurve
        PartCurve
        VirtualCurve
        CustomProjCUrve
    End Enum

    Public Structure TargetInfor
        Dim Targ_Id As Integer
        Dim TargetType As String
        Dim Struct_Id As Integer
        Dim Shape As String
        Dim Name As String
        Dim Easting As Double
        Dim Northing As Double
        Dim TVD As Double
        ''' <summary>
        ''' Private inside a Structure, so only code within TargetInfor can read or set it.
        ''' </summary>
        Private Hoverover As String
        Dim UsingSubseaTVD As Integer

        '----------Dimensions used only in Polygon targets
        Dim Side_A As Double
        Dim Side_B As Double
        Dim XOffset As Double
        Dim YOffset As Double
        Dim Rotation As Double
        '----------

        Dim Thickness As Double
        Dim IsInner As Short
        Dim Visible As Integer
        Dim Slot_Assigned As Integer

        Dim NorthRef As Integer
        Dim TargetRef As Integer
        Dim LocalNS As Double 'Holds local cordinate, used for SVGs
        Dim LocalEW As Double

        Dim RKB_Direction As Single
        Dim RKB_Dip As Single
        Dim RKB_TVD As Single
        Dim TVD_Offset As Single
        Dim Diameter As Single
        Dim Color As Single
        Dim Translucency As Integer
        Dim Texture_Name As String
        Dim Filename As String
        '=================================================
        Dim PolySides As Single
        Dim PolyCoords As String
        Dim Target_ID_Svy As Integer
        Dim VerticesCoords As String
        Dim WallThickness As Double
        Dim ClDir As Double   ' - proposed direction
        Dim Closure As Double  'Closure to Target
        '==========Declaration for mineral Chart=======================
        Dim MinTVD As Double 'Stores minimum tvd value in a structure for a plane
        Dim MaxTVD As Double 'Store maximum tvd value in a structure for a plane
    End Structure

#Region "Events buttons"
    Public Delegate Sub Thisiswhatitdoes()
    Public Delegate Sub ScrollEventEventHandler(ByVal sender As Object, ByVal e As ScrollEventArgs)
    Public Delegate Sub ValueChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' A handler can set e.Cancel to True to stop the expand change.
    ''' </summary>
    Public Delegate Sub TreeView_ItemExpandChangingEventHandler(ByVal sender As Object, ByVal e As CancelEventArgs)
#End Region
    ''' <summary>
    ''' Members without an explicit value count up from refcurv = 0, so adding or moving one
    ''' renumbers every member after it.
    ''' </summary>
    Public Enum ProxItems
        refcurv = 0    'As String 'Reference curve
        CompCurve      'As String 'Compared curve
        MDref          'As Double ' Reference MD in the Reference curve
        MDcomp         'As Double ' Compared MD in the Compared curve
        DT             'As Double '
        DN             'As Double
        DV             'As Double
        PTref          'As Point3D '3 items
        PTT            'As Point3D ' 3 items
        PTN            'As Point3D ' 3 items
        PTV            'As Point3D '3 items
        MDFilter       ' Actual measured depth on the reference curve.
        Plotflag       'As Integer 'Plot flag
        Crossing       'As Boolean )  'Crossing
        ClosestApproach
    End Enum

    ''' <summary>
    ''' Values match the drive codes returned by the Windows GetDriveType function, so they must
    ''' keep these exact numbers.
    ''' </summary>
    Private Enum DriveType As Integer
        Unknown = 0
        NoRootDirectory = 1
        FloppyDrive = 2
        HardDrive = 3
        NetworkDrive = 4
        CompactDisk = 5
        RamDrive = 6
    End Enum

    ''' <summary>
    ''' 63 is the fixed OLECMDID command number for optical zoom; changing it sends a different
    ''' command.
    ''' </summary>
    Public Enum Exec As Integer
        OLECMDID_OPTICAL_ZOOM = 63
    End Enum

    ''' <summary>
    ''' These numbers are the fixed OLECMDEXECOPT options passed along with an OLE command, so they
    ''' must not be renumbered.
    ''' </summary>
    Private Enum execOpt As Integer
        OLECMDEXECOPT_DODEFAULT = 0
        OLECMDEXECOPT_PROMPTUSER = 1
        OLECMDEXECOPT_DONTPROMPTUSER = 2
        OLECMDEXECOPT_SHOWHELP = 3
    End Enum

#End Region

End Class
