' Holds the report form's shared state: header and column-heading arrays, survey collections,
' printing and paging flags, and worksheet indexes that the form's other code reads and updates.
' The constructor builds the designer controls, and Dispose releases them along with the form.
Imports HawkEye.BLL
Imports Ab3d
Imports System.ComponentModel
Imports System.Collections.Generic
Imports Excel = Microsoft.Office.Interop.Excel
Imports GemBox
Imports GemBox.Spreadsheet
Imports GemBox.Spreadsheet.WinFormsUtilities
Imports Surveys
Imports Microsoft.Office.Interop.Excel
Imports System.Diagnostics
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports NAVModel
Imports PropertiesExtensions
Imports Winsurv
Imports System.Math

Partial Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even if releasing the components throws.
        Try
            ' Managed components are released only on an explicit dispose, and only when the
            ' designer created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown = New System.Windows.Forms.NumericUpDown()


    Public HavingLatLong As Boolean = False
    Public SelectProjectionOnly As Boolean = False
    Public strUDNS As String = "UD/NS From-Plan"
    Public strLREW As String = "LR/EW From-Plan"
    Private IsNoneForGeo As Boolean = False
    Public Slotdata As New System.Data.DataTable()

    Dim OriginalSurvey As New Surveys.SurveyCollection
    Dim InterpolateSurvey As New Surveys.SurveyCollection
    Dim INITSURV As Double = 0.0
    Dim workingTemplate As String = ""
    Dim strDrawingObject As String = ""
    Dim TotPages As Integer = 0
    ''' <summary>
    ''' WithEvents lets handlers attach to this document's print events through Handles clauses.
    ''' </summary>
    Dim WithEvents pd As New System.Drawing.Printing.PrintDocument()
    Dim PreviewRpt As Boolean = True
    Dim IsPreview As Boolean = True


    ''' <summary>
    ''' A VB array bound is its upper index, so (49) gives 50 slots, 0 to 49; HD0 to HD2, HD11, HD22
    ''' and HEADINGS all share that size.
    ''' </summary>
    Public HD0(49) As MylistItems
    Public HD1(49) As MylistItems
    Public HD2(49) As MylistItems
    ''' <summary>
    ''' Bound 7 gives 8 slots, the same size as CRHeadings.
    ''' </summary>
    Public HCR0(7) As MylistItems
    Public HCR1(7) As MylistItems
    Public HCR2(7) As MylistItems
    Public HCR3(7) As MylistItems
    Public CRHeadings(7) As String
    Public HEADINGS(49) As String
    ''' <summary>
    ''' Bound 100 gives 101 slots, 0 to 100.
    ''' </summary>
    Dim CurrentSurveyProgram(100) As SurveysProgram
    Dim StartSurv As Integer = 0
    Dim HD11(49) As MylistItems
    Dim HD22(49) As MylistItems
    Dim StartIndGridTable As Integer = 0
    Private m_numberOfPagesRendered As Integer = 1
    Dim blnCoverPagenotDrawn = True
    Dim blnLoading As Boolean = True
    Dim blnFirstPass As Boolean = True
    Dim PageNo As Integer = 0
    Dim blnOpacity As Boolean = False
    Dim strLegalDescription As String = ""
    Dim blnNeedToDrawLadderPlot As Boolean = False
    Private increment As Integer = 0
    ''' <summary>
    ''' Fixed sheet positions 0 to 5; looking up a name missing here throws KeyNotFoundException, so
    ''' each new sheet name needs an entry.
    ''' </summary>
    Dim WSNameDict As New Dictionary(Of String, Integer) From {{"NAV Dashboard", 0}, {"Proposal", 1}, {"Meta Data", 2}, {"Survey List", 3}, {"Full Survey Report", 4}, {"Charts", 5}}
    ''' <summary>
    ''' Starts at -1, below any zero-based index.
    ''' </summary>
    Dim curIndexInGrid As Integer = -1
    Dim showTimeSpan As Boolean = False


    Private blnProcessChangecmbMD As Boolean = True
    Dim DataBinding As Boolean = False
    Dim blnHaveUDorLR As Boolean = False
    Dim strCurveChecked As String = ""
    Private BLNPROXIMITYGENERATED As Boolean = False
    Private blnExtend As Boolean = False
    Dim chlProComparedCurvesHeight As Integer = 130

    ''' <summary>
    ''' InitializeComponent must run first so the designer controls exist before other code uses
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
