' Declares the shared data types and small helpers for the viewer module: timestamped remarks,
' survey stations, drilling direction, the TimeLogData field set, data scope and range options,
' and page layout settings. The two IComparer classes order Remarks by Time and RTSurvey by MD for
' the non-generic Sort methods. TimeLogData.Initialize calls EnumerateTimeLogData and then sets
' every instance field to -1. CopyFile copies one named file from the CSV folder to the KPI folder
' under FolderRTJob, without the caller waiting. GetFileNameClass wraps one OpenFileDialog and
' uses WindowWrapper to make the current foreground window its owner.
Imports System.IO

Partial Module LT_Viewer
    ''' <summary>
    ''' A timestamped text entry; myCompareClass sorts these by Time only, so two entries with equal
    ''' Time keep no guaranteed relative order.
    ''' </summary>
    Public Structure Remarks
        Dim Time As DateTime
        Dim Content As String
    End Structure

    ''' <summary>
    ''' One survey station; CompareDouble orders these by MD alone, ignoring Inc, Azm and Comment.
    ''' </summary>
    Public Structure RTSurvey
        Dim MD As Double
        Dim Inc As Double
        Dim Azm As Double
        Dim Comment As String
    End Structure

    Public Class myCompareClass
        Implements IComparer

        ''' <summary>
        ''' CType unboxes each argument, so a non-Remarks element throws InvalidCastException, while
        ''' Nothing becomes a default Remarks whose Time is DateTime.MinValue and sorts first.
        ''' Example: Time 08:00 against 09:30 returns a negative value, so 08:00 comes first.
        ''' </summary>
        Function compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim xx, yy As Remarks
            xx = CType(x, Remarks)
            yy = CType(y, Remarks)
            Return DateTime.Compare(xx.Time, yy.Time)
        End Function
    End Class

    Public Class CompareDouble
        Implements IComparer

        Function compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim xx, yy As RTSurvey
            xx = CType(x, RTSurvey)
            yy = CType(y, RTSurvey)
            ' Double.CompareTo places NaN before every number. Example: MD 1200.5 against 980
            ' returns 1, so 980 sorts first.
            Return xx.MD.CompareTo(yy.MD)
        End Function
    End Class

    ''' <summary>
    ''' Plain holder; none of the properties is computed from another, so whoever fills it must keep
    ''' Average consistent with Sum and Count.
    ''' </summary>
    Private Class DataLimits
        Property Max As Double
        Property Min As Double
        Property Average As Double
        Property Count As Integer
        Property Sum As Double
    End Class

    ''' <summary>
    ''' A mutable structure: a copy made by assignment or ByVal passing is incremented separately,
    ''' so counts added to a copy never reach the original.
    ''' </summary>
    Public Structure SqlHitCounter
        Public Totalhits As Integer
        Public BadConnection As Integer
    End Structure

    ''' <summary>
    ''' Members start at 1, so a variable of this type that was never assigned holds 0 and matches
    ''' none of them.
    ''' </summary>
    Public Enum DRILLINGDIRECTION
        POOH = 1
        STANDING = 2
        GIH = 3
    End Enum

    ''' <summary>
    ''' All fields are 0, the structure default, until Initialize runs, so callers must call it
    ''' before treating -1 as the starting value.
    ''' </summary>
    Public Structure TimeLogData
        Public Sub Initialize()
            EnumerateTimeLogData()
            ' The resets run only after EnumerateTimeLogData returns; if that call throws, every
            ' field keeps its previous value. A field added to the structure also needs a line
            ' here, or it stays 0.
            DateTime = -1
            Activity = -1
            HoleDepth = -1
            BitDepth = -1
            FlowRate = -1
            WOB = -1
            PipePress = -1
            HookLoad = -1
            RPM = -1
            ROP = -1
            Torque = -1
            Inc = -1
            Azm = -1
            GTF = -1
            MTF = -1
            Gamma = -1
            BlockHeight = -1
            TVD = -1
            NS = -1
            EW = -1
            VS = -1
            DLS = -1
            SPM1 = -1
            SPM2 = -1
            SPM3 = -1
            TotalStrokes = -1
            GainedVolume = -1
            FlowOutPercentage = -1
            Inflow = -1
            FlowOutDensity = -1
            FlowInDensity = -1
            TimeDelay = -1
            OutFlowTemp = -1
            InFlowTemp = -1
            UnitOfGas = -1
            MotorRPM = -1
            VolumeOfSettlement = -1
            VolumeOfMixingPit = -1
            VolumeOfSuctionPit = -1
            MDofMWD = -1
            TVDofMWD = -1
            C1 = -1
            C2 = -1
            C3 = -1
            IC4 = -1
            IC5 = -1
            NC5 = -1
            NC4 = -1
            CarbonDioxide = -1
            Gamma2 = -1
            TripTank = -1
            ActivityCode = -1
            LagStrokes = -1
            ECD = -1
            Tank04Volume = -1
            TankVolumeActive = -1

            ShallowResistivity = -1
            DeepResistivity = -1
            ConductivityShallow = -1
            ConductivityDeep = -1
            SonicLog = -1
            CasingPressure = -1
            DepthReturns = -1
            PorosityTool1 = -1
            PorosityTool2 = -1
            FormationDensity = -1
            Caliper = -1
            PorePressureGrad = -1
            FracPressureGrad = -1
            Tank05Volume = -1
            Tank06Volume = -1
            Tank07Volume = -1
            Tank08Volume = -1
            Tank09Volume = -1
            Tank10Volume = -1
            TripTank2 = -1
            IC6 = -1
            NC6 = -1
            Acetylene = -1
            EC5 = -1
            DiffPressure = -1
            HeadPressure = -1
            PressBeforeCheck = -1
            GasTemp = -1
            HeadTemp = -1
            PressAfterCheck = -1
            PressStaticSep = -1
            LiqTemp = -1
            NPHI = -1
            RHOB = -1
            Control_Mode = -1
            Steer_Force = -1
            Steer_Vector = -1
            Build_Force = -1
            Walk_Force = -1
            Target_Inc = -1
            NB_Azm = -1
            NB_Inc = -1
            Rot_Azm = -1
            Time_Since_Up = -1
            Actuator_Force = -1
            Actuator_Vector = -1
            CustomField1 = -1
            CustomField2 = -1
            CustomField3 = -1
            CustomField4 = -1
            CustomField5 = -1
            CustomField6 = -1
            CustomField7 = -1
            CustomField8 = -1
            CustomField9 = -1
            CustomField10 = -1
            CustomField11 = -1
            CustomField12 = -1
            CustomField13 = -1
            CustomField14 = -1
            TorqueGIH = -1
            TorquePOOH = -1
            TorqueStatic = -1
            TensionGIHRotary = -1
            TensionGIH = -1
            TensionPOOHSliding = -1
            TensionPOOHRotary = -1
            TensionDrilling = -1
            tensionSliding = -1
            Drag = -1
            SideForce = -1
            TensionLimit = -1
            TorqueLimit = -1
            FrictionFactor = -1
            Tortuosity = -1

        End Sub

        ''' <summary>
        ''' Inside this structure the name DateTime means this Integer field, so System.DateTime has
        ''' to be written in full here.
        ''' </summary>
        Public DateTime, Activity, HoleDepth, BitDepth, FlowRate, WOB, PipePress, HookLoad, RPM, ROP, Torque As Integer
        Public Inc, Azm, GTF, MTF, Gamma As Integer
        Public BlockHeight, TVD, NS, EW, VS, DLS As Integer
        Public SPM1, SPM2, SPM3, TotalStrokes, GainedVolume, FlowOutPercentage, Inflow, FlowOutDensity, FlowInDensity, TimeDelay As Integer
        Public OutFlowTemp, InFlowTemp, UnitOfGas As Integer
        Public MotorRPM, VolumeOfSettlement, VolumeOfMixingPit, VolumeOfSuctionPit As Integer
        Public MDofMWD, TVDofMWD As Integer
        Public C1, C2, C3, IC4, IC5, NC5, NC4, CarbonDioxide As Integer
        Public Gamma2, TripTank As Integer
        Public ActivityCode, LagStrokes As Integer
        Public ECD As Integer
        Public Tank04Volume As Integer
        Public TankVolumeActive As Integer
        Public ShallowResistivity, DeepResistivity, ConductivityShallow, ConductivityDeep As Integer
        Public SonicLog, CasingPressure As Integer
        Public DepthReturns, PorosityTool1, PorosityTool2, FormationDensity As Integer
        Public Caliper, PorePressureGrad, FracPressureGrad As Integer
        Public Tank05Volume As Integer
        Public Tank06Volume, Tank07Volume, Tank08Volume, Tank09Volume, Tank10Volume As Integer
        Public TripTank2 As Integer
        Public IC6, NC6, Acetylene, EC5 As Integer
        Public DiffPressure, HeadPressure, PressBeforeCheck, GasTemp, HeadTemp, PressAfterCheck As Integer
        Public PressStaticSep, LiqTemp, NPHI, RHOB As Integer
        Public Control_Mode, Steer_Force, Steer_Vector, Build_Force, Walk_Force, Target_Inc As Integer
        Public NB_Azm, NB_Inc, Rot_Azm, Time_Since_Up, Actuator_Force, Actuator_Vector As Integer
        Public CustomField1, CustomField2, CustomField3, CustomField4, CustomField5, CustomField6, CustomField7, CustomField8, CustomField9, CustomField10, CustomField11, CustomField12, CustomField13, CustomField14 As Integer
        Public TorqueGIH, TorquePOOH, TorqueStatic, TensionGIHRotary, TensionGIH, TensionPOOHSliding, TensionPOOHRotary, TensionDrilling, tensionSliding, Drag, SideForce, TensionLimit, TorqueLimit, FrictionFactor, Tortuosity As Integer
        ''' <summary>
        ''' Shared, so one value serves every instance; Initialize never resets it.
        ''' </summary>
        Public Shared indDateTime As Integer = 0
    End Structure

    Public Enum DataScope
        RTLogData = 0 'read the timelog data only from Rig
        AllRTData = 1
    End Enum

    ''' <summary>
    ''' Today is 0, so an unassigned DataRange variable means Today.
    ''' </summary>
    Public Enum DataRange
        Today = 0
        Job = 1 'Original mode where we read all available data acquired by this assembly
        Depth_Range = 2
        Date_Range = 3
        Last24hours = 4
    End Enum

    ''' <summary>
    ''' Being Async Sub, the caller gets control back at the first Await and cannot wait for or
    ''' observe the copy. Example: FolderRTJob "C:\Job" and FileName "a.csv" copy C:\Job\CSV\a.csv
    ''' to C:\Job\KPI\a.csv; FileName is appended as given, so it must be relative to the CSV
    ''' folder.
    ''' </summary>
    Public Async Sub CopyFile(FileName As String)
        Try
            Dim FolderCSV As String = FolderRTJob & "\CSV\"
            If Directory.Exists(FolderCSV) Then
                Dim FolderSave As String = FolderRTJob & "\KPI\"
                ' The KPI folder is created only when the CSV folder exists; otherwise the method
                ' does nothing.
                If Not Directory.Exists(FolderSave) Then Directory.CreateDirectory(FolderSave)
                Dim FilePath As String = FolderCSV & FileName
                Dim FilePath_ As String = FolderSave & FileName
                If File.Exists(FilePath) Then
                    ' FileMode.Open with no access or share argument opens for read and write with
                    ' no sharing, so a source held open elsewhere raises IOException, which the
                    ' Catch handles.
                    Using sourceStream As FileStream = File.Open(FilePath, FileMode.Open)
                        ' File.Create overwrites a KPI file of the same name.
                        Using destinationStream As FileStream = File.Create(FilePath_)
                            Await sourceStream.CopyToAsync(destinationStream)
                        End Using
                    End Using
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            ' Outside DebugMode the failure is only logged and the user sees nothing.
            If (DebugMode = True) Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CopyFile")
            End If
        End Try
    End Sub
End Module

Namespace MyNamespace
''' <summary>
''' Adapts a raw window handle to IWin32Window so it can be passed as a dialog owner; the handle is
''' stored without checks.
''' </summary>
Public Class WindowWrapper
    Implements System.Windows.Forms.IWin32Window

    Private _hwnd As IntPtr

    Public ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle

        Get

            Return _hwnd

        End Get

    End Property

    Public Sub New(ByVal handle As IntPtr)

        _hwnd = handle

    End Sub
End Class

''' <summary>
''' Every property passes through to the same dialog instance, so a FileName set before GetFileName
''' becomes the initial entry and reading it afterwards gives the result.
''' </summary>
Public Class GetFileNameClass
    Private _oFileDialog As New OpenFileDialog

    ''' <summary>
    ''' Win32 GetForegroundWindow returns the handle of whichever window is in front, which can
    ''' belong to another process or be zero.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function GetForegroundWindow() As IntPtr
    End Function

    Public Property FileName() As String
        Get
            Return _oFileDialog.FileName
        End Get
        Set(ByVal Value As String)
            _oFileDialog.FileName = Value
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return _oFileDialog.Filter
        End Get
        Set(ByVal Value As String)
            _oFileDialog.Filter = Value
        End Set
    End Property

    Public Property InitialDirectory() As String
        Get
            Return _oFileDialog.InitialDirectory
        End Get
        Set(ByVal Value As String)
            _oFileDialog.InitialDirectory = Value
        End Set
    End Property

    ''' <summary>
    ''' Any result other than OK, such as Cancel, clears FileName, so an empty FileName afterwards
    ''' means nothing was chosen.
    ''' </summary>
    Public Sub GetFileName()
        Dim _hWND As IntPtr
        _hWND = GetForegroundWindow()
        Dim myWindow As New MyNamespace.WindowWrapper(_hWND)
        If Not _oFileDialog.ShowDialog(myWindow) = Windows.Forms.DialogResult.OK Then
            _oFileDialog.FileName = String.Empty
        End If
        myWindow = Nothing
    End Sub

End Class
End Namespace

''' <summary>
''' Page layout settings, with defaults of an 8.5 by 11 page, 1.7 header height and 0.4 footer
''' height. No setter validates its value, and PageFrames, PageHeader and PageFooter return the held
''' objects, so changes made through them change this instance.
''' </summary>
Public Class clsPageProperties
    Private _FooterHeight As Single = 0.4
    Private _HeaderHeight As Single = 1.7
    Private _LineBelowHeader As Boolean = True
    Private _LineOverFooter As Boolean = True
    Private _PageFooter As New clsFrame
    ''' <summary>
    ''' A Microsoft.VisualBasic.Collection, whose indexes start at 1.
    ''' </summary>
    Private _PageFrames As New Collection
    Private _PageFrameOn As Boolean = True
    Private _PageHeader As New clsFrame
    Private _Pagename As String = "Default 81/2 by 11"
    Private _PageSize As Drawing.SizeF = New Drawing.SizeF(8.5!, 11.0!)
    Private _ScaletoPageSize As Boolean = False

    Public Property PageFrames() As Collection
        Get
            Return _PageFrames
        End Get
        Set(ByVal value As Collection)
            _PageFrames = value
        End Set
    End Property

    ''' <summary>
    ''' SizeF is a structure, so the getter returns a copy; change the size by assigning a whole new
    ''' SizeF.
    ''' </summary>
    Public Property PageSize() As System.Drawing.SizeF
        Get
            Return _PageSize
        End Get
        Set(ByVal value As System.Drawing.SizeF)
            _PageSize = value
        End Set
    End Property

    Public Property FooterHeight() As Single
        Get
            Return _FooterHeight
        End Get
        Set(ByVal value As Single)
            _FooterHeight = value
        End Set
    End Property

    Public Property HeaderHeight() As Single
        Get
            Return _HeaderHeight
        End Get
        Set(ByVal value As Single)
            _HeaderHeight = value
        End Set
    End Property

    Public Property PageFrameOn() As Boolean
        Get
            Return _PageFrameOn
        End Get
        Set(ByVal value As Boolean)
            _PageFrameOn = value
        End Set
    End Property

    Public Property Pagename() As String
        Get
            Return _Pagename
        End Get
        Set(ByVal value As String)
            _Pagename = value
        End Set
    End Property

    Public Property ScaletoPageSize() As Boolean
        Get
            Return _ScaletoPageSize
        End Get
        Set(ByVal value As Boolean)
            _ScaletoPageSize = value
        End Set
    End Property

    Public Property LineOverFooter() As Boolean
        Get
            Return _LineOverFooter
        End Get
        Set(ByVal value As Boolean)
            _LineOverFooter = value
        End Set
    End Property

    Public Property LineBelowHeader() As Boolean
        Get
            Return _LineBelowHeader
        End Get
        Set(ByVal value As Boolean)
            _LineBelowHeader = value
        End Set
    End Property

    Public Property PageHeader() As clsFrame
        Get
            Return _PageHeader
        End Get
        Set(ByVal value As clsFrame)
            _PageHeader = value
        End Set
    End Property

    Public Property PageFooter() As clsFrame
        Get
            Return _PageFooter
        End Get
        Set(ByVal value As clsFrame)
            _PageFooter = value
        End Set
    End Property

End Class
