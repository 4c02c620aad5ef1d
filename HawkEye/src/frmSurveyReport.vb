' Declares the controls and form-level state of a survey report form, including option check
' boxes, tabs and text inputs. It also holds header strings, data tables, page-geometry integers
' and drawing references. All of these are class fields, so a value set in one method stays
' visible to every later method until it is reassigned.
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Data.SqlClient
Imports Surveys.Survey
Imports System.Globalization.CultureInfo

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets this form's methods attach to these controls through Handles clauses, and
    ''' Friend exposes them to other code in the same assembly.
    ''' </summary>
    Friend WithEvents cmbCriticality As System.Windows.Forms.ComboBox
    Friend WithEvents chkSubseaSwitch As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncludeProjection As System.Windows.Forms.CheckBox
    Friend WithEvents radProjectionOnly As System.Windows.Forms.RadioButton
    Friend WithEvents chlProComparedCurves As System.Windows.Forms.CheckedListBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents chkGlossary As System.Windows.Forms.CheckBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents chkMiningMode As System.Windows.Forms.CheckBox
    Friend WithEvents lblDegree As System.Windows.Forms.Label
    ''' <summary>
    ''' The text box yields a String, so any numeric use of the cut-off must parse it first.
    ''' </summary>
    Friend WithEvents txtCutOffValue As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents tabCoverPage As TabPage
    Friend WithEvents tabHeader As TabPage
    Friend WithEvents tabListOfCurves As TabPage
    Friend WithEvents tabProximity As TabPage
    Friend WithEvents tabExtraData As TabPage
    Friend WithEvents Label10 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents chkAntiCol_InterpolatedSurveys As CheckBox
    Friend WithEvents lblAntiCol_Unit As Label
    ''' <summary>
    ''' The increment is also entered as text and needs parsing before it can be used in arithmetic.
    ''' </summary>
    Friend WithEvents txtAntiCol_Increment As TextBox
    Friend WithEvents chkShowForwardOnly As CheckBox
    Friend WithEvents Label12 As Label

#Region "Public Variables"
    ''' <summary>
    ''' At class level Dim means Private, and arrays start as Nothing, so this must be assigned
    ''' before it is indexed or its Length is read.
    ''' </summary>
    Dim CompRows As DataRow()
    Dim maxTVDInc As Double

    ''' <summary>
    ''' Public, so code outside the form can read or assign this before the form uses it.
    ''' </summary>
    Public Curve As XSurv

    'Variables for printing survey method (sngle/multi)

    Dim HardLineTable As DataTable
    Dim LeasLineTable As DataTable

    ''' <summary>
    ''' These String fields stay Nothing until assigned, though concatenation with &amp; treats
    ''' Nothing as an empty string.
    ''' </summary>
    Dim RefTable As DataTable
    Dim IGRFMODEL As String
    Dim SITENAME As String
    Dim OILCOMPANY As String
    Dim SERVICECOMPANY As String
    Dim FIELDNAME As String
    Dim strLocation As String
    Dim LEASE_WELL As String
    Dim PROVINCE As String
    Dim SURVEYDATE As String
    Dim UWINAME As String
    Dim APINAME As String
    Dim STATE As String
    Dim COUNTY As String
    Dim COUNTRY As String
    Dim SUBMITTER As String
    Dim VSP As String
    Dim EASTING As String
    Dim NORTHING As String
    Dim DLAT As String
    Dim DLONG As String
    Dim PROJECTIONSYSTEM As String
    Dim PROJECTIONGROUP As String
    Dim PROJECTIONDATUM As String
    Dim DECLINATION As String
    Dim BFIELD As String
    Dim RKB As String
    Dim RIGNAME As String
    Dim DIPANGLE As String
    Dim MAGDATE As String
    Dim CONVERGENCE As String
    Dim projectionType As String
    Dim STRUCTELEVATION As String

    Dim JOBID As String

#End Region

    ''' <summary>
    ''' Both arrays are unsized until a ReDim or an assignment gives them elements.
    ''' </summary>
    Dim CSpc() As Single
    Dim Cord() As Integer

    ''' <summary>
    ''' Integer sizes and margins keep page layout in whole units, so any fractional measurement is
    ''' truncated or rounded when stored here.
    ''' </summary>
    Dim intPrintAreaHeight As Integer

#Region "Section to calculate Print Area (page-margin ) for a particular paper orientation"
    Dim intPrintAreaWidth As Integer

    Dim marginLeft As Integer
    Dim marginTop As Integer
    Dim marginRight As Integer
    Dim marginbottom As Integer
#End Region

#Region "Making Arrays for Cordinates"

#End Region

    Dim GR As System.Drawing.Graphics

    Dim CurrentPagesettings As Printing.PageSettings

    Dim TotalPages As Integer 'to hold the total number of pages
    Dim TotalEstimatePages As Integer 'use to estimate the total number of pages by comparing it with how many pages of of drawing
    Dim MagDeclination As Double 'variable to hold magnatic declination
    Dim Grid_Convergence As Double 'variable to hold grid convergence
    ''' <summary>
    ''' Numeric fields start at zero until set.
    ''' </summary>
    Dim CX As Double
    Dim CY As Double

#Region "VB6 to VB.Net Code conversion"
    Dim RefCurveID As Integer

#End Region

#Region "Dictionary to hold Name, Index"
    Dim curGridTable As DataTable
#End Region

#Region "Compare Larger Area and Smaller Area"
    Dim LocalNOrthRef As Boolean 'To detect if North Ref of Larger and Smaller area is same

    Dim curComparedID As Integer
#End Region

    ''' <summary>
    ''' Holds the Date type's default value until assigned.
    ''' </summary>
    Dim checkTime As Date

    ''' <summary>
    ''' Unsized until allocated, like the other array fields.
    ''' </summary>
    Dim arr() As Integer
    Dim MaxDist As Double

End Class
