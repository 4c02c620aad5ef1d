' Mutable record for one point: a USE flag, a Stage label, nine Double values from MD to TFO and a
' Closure string. Each setter stores its value first and then raises PropertyChanged under the
' property's name. It does so on every assignment, even a repeat of the same value. Unlike
' NavBackboneProperties it raises no PropertyChanging event, and no setter derives one value from
' another.
Imports System.Runtime.CompilerServices
Imports System.ComponentModel

Public Class NavCoordinates
    Implements INotifyPropertyChanged
    Private _Use As Boolean
    ''' <summary>
    ''' Stage and Closure start as Nothing and the numeric fields start at 0 until assigned.
    ''' </summary>
    Private _Stage As String
    Private _MD As Double
    Private _CL As Double
    Private _Inc As Double
    Private _Azm As Double
    Private _TVD As Double
    Private _NS As Double
    Private _EW As Double
    Private _DLS As Double
    Private _TFO As Double
    Private _Closure As String
    ''' <summary>
    ''' With no access modifier this property is Public by VB's default. Listeners see the name
    ''' "USE", just as INC and Azm report their property spellings rather than _Inc and _Azm.
    ''' </summary>
    Property USE As Boolean
        Get
            Return _Use
        End Get
        Set(value As Boolean)
            _Use = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property Stage As String
        Get
            Return _Stage
        End Get
        Set(value As String)
            _Stage = value
            NotifyPropertyChanged()

        End Set
    End Property
    Public Property MD As Double
        Get
            Return _MD
        End Get
        Set(value As Double)
            _MD = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property CL As Double
        Get
            Return _CL
        End Get
        Set(value As Double)
            _CL = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property INC As Double
        Get
            Return _Inc
        End Get
        Set(value As Double)
            _Inc = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property Azm As Double
        Get
            Return _Azm
        End Get
        Set(value As Double)
            _Azm = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property TVD As Double
        Get
            Return _TVD
        End Get
        Set(value As Double)
            _TVD = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property NS As Double
        Get
            Return _NS
        End Get
        Set(value As Double)
            _NS = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property EW As Double
        Get
            Return _EW
        End Get
        Set(value As Double)
            _EW = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property DLS As Double
        Get
            Return _DLS
        End Get
        Set(value As Double)
            _DLS = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property TFO As Double
        Get
            Return _TFO
        End Get
        Set(value As Double)
            _TFO = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Closure is kept as free text, so assignment does no numeric check or formatting.
    ''' </summary>
    Public Property Closure As String
        Get
            Return _Closure
        End Get
        Set(value As String)
            _Closure = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised after the field is written, so a handler reading the getter sees the new value.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
