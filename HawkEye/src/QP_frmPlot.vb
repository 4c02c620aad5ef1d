' Declares the controls and instance state of a plotting form whose other partial parts hold the
' logic. The controls are picture boxes for the header, logo, footer and plots, check boxes and
' radio buttons for display options, and a set of buttons and dialogs. The state is page-setup
' text, magnetic values, zoom and offset factors, printer ratios, drawing regions and paths, axis
' label arrays, and an undo stack of GraphSettings. All of these are plain fields with no
' initializers, so each holds its type's default value until other code assigns it.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
<Serializable()>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets Handles clauses elsewhere in the class bind to their
    ''' events; reassigning one of these fields moves those bindings to the new control.
    ''' </summary>
    Friend WithEvents HeaderPic As System.Windows.Forms.PictureBox
    Friend WithEvents LogoPic As System.Windows.Forms.PictureBox
    Friend WithEvents FooterPic As System.Windows.Forms.PictureBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents btnSaveTemplate As System.Windows.Forms.Button
    Friend WithEvents chkLithology As System.Windows.Forms.CheckBox
    Friend WithEvents VertPlotGroup As System.Windows.Forms.GroupBox
    Friend WithEvents radHorizontal As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MinGrid As System.Windows.Forms.CheckBox
    Friend WithEvents MajGrid As System.Windows.Forms.CheckBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents XYBorder As System.Windows.Forms.PictureBox
    Friend WithEvents XYPLOTPic As System.Windows.Forms.PictureBox
    Friend WithEvents VertBorder As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MaxTVD As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ur As System.Windows.Forms.RadioButton
    Friend WithEvents uc As System.Windows.Forms.RadioButton
    Friend WithEvents ul As System.Windows.Forms.RadioButton
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents MR As System.Windows.Forms.RadioButton
    Friend WithEvents mc As System.Windows.Forms.RadioButton
    Friend WithEvents ML As System.Windows.Forms.RadioButton
    Friend WithEvents LR As System.Windows.Forms.RadioButton
    Friend WithEvents lc As System.Windows.Forms.RadioButton
    Friend WithEvents LL As System.Windows.Forms.RadioButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents radMeasure As System.Windows.Forms.RadioButton
    Friend WithEvents radZoom As System.Windows.Forms.RadioButton
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents btnPlotLabels As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents butPVH As System.Windows.Forms.Button
    Friend WithEvents butPH As System.Windows.Forms.Button
    Friend WithEvents butPV As System.Windows.Forms.Button
    Friend WithEvents butHVH As System.Windows.Forms.Button
    Friend WithEvents ButHH As System.Windows.Forms.Button
    Friend WithEvents butHV As System.Windows.Forms.Button
    Friend WithEvents HorzGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TXTVSP As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents radVertical As System.Windows.Forms.RadioButton
    Friend WithEvents vmingrid As System.Windows.Forms.CheckBox
    Friend WithEvents vmajgrid As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents chkProjection As System.Windows.Forms.CheckBox
    Friend WithEvents chkMagnetics As System.Windows.Forms.CheckBox
    Friend WithEvents chkCasingList As System.Windows.Forms.CheckBox
    Friend WithEvents chkTargetList As System.Windows.Forms.CheckBox
    Friend WithEvents chkCasing As System.Windows.Forms.CheckBox
    Friend WithEvents chkLeaselines As System.Windows.Forms.CheckBox
    Friend WithEvents chkHardlines As System.Windows.Forms.CheckBox
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    Friend WithEvents Button3 As Button
    Friend WithEvents MAJORMINOR As System.Windows.Forms.CheckBox
    Friend WithEvents vMAJORMINOR As System.Windows.Forms.CheckBox
    Friend WithEvents Button10 As Button
    Friend WithEvents ChkCRpts As System.Windows.Forms.CheckBox
    Friend WithEvents chkGeoDetics As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents chkLogTrack As CheckBox
    Friend WithEvents chkWhiteout As CheckBox
    Friend WithEvents btnVertAuto As Button
    Friend WithEvents btnHorzAuto As Button
    Friend WithEvents Button11 As Button
    Friend WithEvents VertsecPic As PictureBox
    Friend WithEvents btnAddText As Button
    Friend WithEvents TRACKHEADERPIC As PictureBox
    Friend WithEvents chkShowCRPLines As CheckBox
    Friend WithEvents chkShowTargets As CheckBox
    Friend WithEvents chkEllipse As CheckBox
    Friend WithEvents chk3D As CheckBox
    Friend WithEvents btnGetTemplate As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents chkShowNorthArrow As CheckBox
    Friend WithEvents radTCPanel As RadioButton
    Friend WithEvents radTCMax As RadioButton
    Friend WithEvents Label15 As Label
    Friend WithEvents chShowEllipCylinders As CheckBox

#Region "globals"
    ''' <summary>
    ''' Like every Boolean field below, this starts as False until it is assigned.
    ''' </summary>
    Dim blnloading As Boolean

    ''page setup info
    Dim sitename As String
    ''' <summary>
    ''' Page-setup values are kept as Strings, including coordinates, elevations and dates, so any
    ''' arithmetic on them needs a conversion first, and each stays Nothing until set.
    ''' </summary>
    Dim OilCompany As String
    Dim ServiceCompany As String
    Dim FieldName As String
    Dim strLocation As String
    Dim LEASE_WELL As String
    Dim Province As String
    Dim Surveydate As String
    Dim UWINAME As String
    Dim APINAME As String
    Dim State As String
    Dim County As String
    Dim COUNTRY As String
    Dim Submitter As String
    Dim VSP As String
    Dim Easting As String
    Dim Northing As String
    Dim DLAT As String
    Dim DLONG As String
    Dim ProjectionSystem As String
    Dim ProjectionGroup As String
    Dim ProjectionDatum As String
    Dim Declination As String
    Dim RKB As String
    Dim Rigname As String
    Dim MagDate As String
    Dim Convergence As String
    Dim projectionType As String
    Dim STRUCTELEVATION As String
    Dim JOBID As String
    Dim IGRFMODEL As String

    ''magnetics of project
    Dim MagDeclination As Double
    ''' <summary>
    ''' These are numeric Double fields held apart from the Declination and Convergence strings
    ''' above, so updating one form does not change the other.
    ''' </summary>
    Dim Grid_Convergence As Double

    ''' <summary>
    ''' Both start at 0.0, so dividing by them before they are set gives infinity or NaN rather than
    ''' an exception.
    ''' </summary>
    Dim PW As Double
    Dim PH As Double
    Friend WithEvents PrintPreviewDialog1 As PrintPreviewDialog
    Friend WithEvents PD As PrintDocument
    ''' <summary>
    ''' Holds serialization objects as fields, separate from the Serializable attribute on the
    ''' class.
    ''' </summary>
    Dim LabelInfo As System.Runtime.Serialization.SerializationInfo
    Dim MyContext As System.Runtime.Serialization.StreamingContext
    Dim StartForm As Boolean
    Private groupProjection As GroupBox
    Dim groupboxLocation As Point
    ''' <summary>
    ''' These arrays are declared without bounds, so they are Nothing until ReDim or an assignment
    ''' creates them, and indexing them earlier throws NullReferenceException.
    ''' </summary>
    Dim TCScales() As Single
    Dim TCSteps() As Single
    Dim Scales() As Single
    ''' <summary>
    ''' Starts at the enum's zero value, SmoothingMode.Default, until another mode is assigned.
    ''' </summary>
    Dim DrawQuality As SmoothingMode

    Dim PaintXYflag As Boolean

    ''' <summary>
    ''' The stack is not created here, so it is Nothing until constructed; once filled it returns
    ''' the most recently pushed GraphSettings first.
    ''' </summary>
    Public UndoStack As Stack(Of GraphSettings)
    ''' <summary>
    ''' This Integer is kept separately from UndoStack.Count, so code that pushes or pops must
    ''' update it as well to keep the two consistent.
    ''' </summary>
    Public UndoStackPtr As Integer

    Public UndoingFlag As Boolean

    ''' <summary>
    ''' These two offset pairs are Public Integers that start at 0, so whole-pixel values are all
    ''' they can hold.
    ''' </summary>
    Public XY_XOFF As Integer
    Public XY_Yoff As Integer

    'newer version
    Public vXY_XOFF As Integer
    Public vXY_Yoff As Integer

    ''' <summary>
    ''' These Single factors start at 0, so multiplying a coordinate by one before it is assigned
    ''' collapses that coordinate to zero.
    ''' </summary>
    Public VZoomer As Single
    Public Zoomer As Single
    Public vScaler As Single   'Veriable to scale output
    Dim ToggleXY As Boolean
    Dim ToggleVert As Boolean

    ''' <summary>
    ''' Region objects wrap GDI+ resources and implement IDisposable, so a region replaced in this
    ''' field should be disposed first.
    ''' </summary>
    Private ScratchRegion As Region
    Private LithologyRegion As Region

    Dim LogoRegion As Region

    ''' <summary>
    ''' Each ClsLabels array is unallocated until sized elsewhere, so its length cannot be read
    ''' before then.
    ''' </summary>
    Dim AxisUpper() As ClsLabels
    Dim AxisLower() As ClsLabels

    ''' <summary>
    ''' section right axis
    ''' </summary>
    ''' <remarks></remarks>
    Dim vSECAXISRIGHT() As ClsLabels
    ''' <summary>
    ''' section left axis
    ''' </summary>
    ''' <remarks></remarks>
    Dim VSECAXISLEFT() As ClsLabels

    ''' <summary>
    ''' plan east west right axis
    ''' </summary>
    ''' <remarks></remarks>
    Dim hEWAxisRIGHT() As ClsLabels
    ''' <summary>
    ''' plan east west left axis
    ''' </summary>
    ''' <remarks></remarks>
    Dim hEWAxisLEFT() As ClsLabels

    ''' <summary>
    ''' hasection axis up
    ''' </summary>
    ''' <remarks></remarks>
    Dim hAxisUpper() As ClsLabels
    ''' <summary>
    ''' hasection axis down
    ''' </summary>
    ''' <remarks></remarks>
    Dim hAxisLower() As ClsLabels

    Dim CrPtLabels() As ClsLabels

    ''' <summary>
    ''' The TC point regions are private, while the HV set is Public so other classes can read or
    ''' replace it.
    ''' </summary>
    Dim TC_Pt_Regions() As QP_clsPTRegion
    Public HV_Pt_Regions() As QP_clsPTRegion

#Region " Printing variables"
    Dim sizefactor As Single    'Variable used for faction of actual form being aquired up ie.altered wmfplaceable size
    Dim Counts As SizeF   'Variable used to hold length width of text to print
    Dim i_Xpixels As Integer   'Resolution on printer X and Y
    Dim i_Ypixels As Integer
    Dim i_DesignX As Integer    'Textbox variables from page setup
    Dim i_DesignY As Integer
    Dim l_sin_OrigFactorX As Single  'Ratio Change of Page Rubber Sheeting
    Dim l_sin_OrigFactorY As Single
    Dim l_sin_FontFactor As Single   'Variable used to calculate font to print

    ''' <summary>
    ''' Both ratios start at 0 and hold Single precision only.
    ''' </summary>
    Dim PrintRat As Single
    Dim ScreenRat As Single

#Region " for double buffering"
    ''' <summary>
    ''' All of these start as Nothing, so none of them can produce a buffer until assigned.
    ''' </summary>
    Dim picBuf As BufferedGraphicsContext
    Dim PicBufMethods As BufferedGraphicsContext
    Dim PicBufManager As BufferedGraphicsManager
    Dim currentContext As BufferedGraphicsContext
#End Region

    Dim initVzoomer As Single

#End Region
#End Region
    ''' <summary>
    ''' The field's type is LeftButtonMode, declared within QP_frmPlot itself.
    ''' </summary>
    Dim Measuremode As QP_frmPlot.LeftButtonMode
    Public LoadingNewTemplate As Boolean
    Private blnShowNavonHV As Boolean
    ''' <summary>
    ''' These Button arrays are Nothing until sized, and PControls is Public, so code outside the
    ''' form can replace the whole array.
    ''' </summary>
    Private Pnames() As Button
    Private projstr() As String
    Public PControls() As Button
    Private CurrentProjection As GroupBox
    Private LastProjection As GroupBox
    Dim ProjForm As Form
    Dim BitProjForm As Form
    Dim pnlNav As Control
    Private btn3dX As Button
    Private btn3DResize As Button
    Public btn3DMove As Button
    ''' <summary>
    ''' The saved location, size and resize state let a 3D view's placement be recorded and
    ''' restored; they start at Point.Empty, Size.Empty and False.
    ''' </summary>
    Dim Push3DLocation As Point
    Dim Push3Dsize As Size
    Dim Push3dResizeState As Boolean

    Dim LastTCPosition As Integer

    Private TCHasBeenCalculated As Boolean

    ''' <summary>
    ''' These start at 0 and False until assigned.
    ''' </summary>
    Dim STX As Integer
    Dim STY As Integer
    Dim MDOWN As Boolean

    Dim TPT As Point
    Dim TPtF As PointF
    Dim PaintVertFlag As Boolean
    Dim PaintTCFlag As Boolean
    Dim DummyRect As Rectangle
    Dim labfix As Boolean
    Dim labLine As Boolean

    ''' <summary>
    ''' Graphics objects hold device resources and implement IDisposable, so one kept in a field
    ''' stays open until it is disposed.
    ''' </summary>
    Dim BufGR As Graphics
    Dim HBufGR As Graphics

    Dim ShowTimeSpan As Boolean
    Dim countLoop As Integer
    ''' <summary>
    ''' A Date field starts at Date.MinValue rather than Nothing, so elapsed-time arithmetic before
    ''' assignment gives a very large span.
    ''' </summary>
    Dim curTime As Date

    ''' <summary>
    ''' GraphicsPath, like Region, implements IDisposable, so these fields own GDI+ resources
    ''' whenever they are set.
    ''' </summary>
    Dim CircularRegion As Region
    Dim TC3DREGION As Region
    Private TC3DPATH As GraphicsPath
    Private TCpath As GraphicsPath
    Dim OverXYPLOT As Boolean
    Dim STX1 As Integer
    Dim STY1 As Integer
    Private AName As String
    Dim myindex As Integer
    Dim Rwidth As Integer
    Dim Rheight As Integer
    Dim MeasureFlag As Boolean
    Dim ZoomFlag As Boolean
    Dim StartPT As PointF
    Dim gStartPT As Point
    Dim gEndPT As Point
    Dim EndPT As PointF
    Dim SOFFS As Point
    ''' <summary>
    ''' The field's type is the mindist type from Proximity.
    ''' </summary>
    Dim QP_Dist As Proximity.mindist
    Dim QP_InTrackFlag As Boolean
    Dim moveflag As Boolean
    Dim CentPT As Point

    Dim NewPT As PointF
    Dim Shift As Point
    Dim LITHOLOGYFLAG As Boolean
    Private TRACKFLAG As Boolean
    Dim JustUpdateXYText As Boolean
    Dim JustUpdateVertText As Boolean
    ''' <summary>
    ''' Being Shared, this one Graphics is common to every QP_frmPlot instance, so a second open
    ''' form that assigns it replaces the object the first form sees.
    ''' </summary>
    Public Shared GR As Graphics
    Dim VertSectFile As String

    Dim Region1 As Region
    Dim pageno As Integer

    Dim Image3DPath As String
    Public intSideMax As Integer
    Dim HeadResizeFlag As Boolean

    ''' <summary>
    ''' These bounds start at 0.0, so a minimum and maximum that are both unset give a zero span,
    ''' and dividing by that span yields infinity or NaN.
    ''' </summary>
    Dim MinXTop As Double
    Dim MinYTop As Double
    Dim MaxXTop As Double
    Dim MaxYTop As Double
    Dim MinXVert As Double
    Dim MinYVert As Double
    Dim MaxXVert As Double
    Dim MaxYVert As Double
    Dim panloc As Point
    Dim curLoc As Point

    ''' <summary>
    ''' ScaleText is a Public Single starting at 0, so scaling text by it before it is set yields
    ''' zero size.
    ''' </summary>
    Public ScaleText As Single
    Dim CX As Double
    Dim CY As Double

    Dim FirstDetect As Boolean
    Dim RetRegion As Region
    Private lastradButton As String
    Dim ProximityForm As Form
    Dim frm3dTabs As Control

    ''' <summary>
    ''' The TabPage array starts as Nothing until it is created.
    ''' </summary>
    Dim arrTabs As TabPage()
    Dim ProjFormStart As Point
    Dim BITPROJFORMSTART As Point
End Class
