' Builds four property grids when the control loads and lays them side by side in row 1 of
' TableLayoutPanel1, one per column. All four grids share the same handlers. A double-click on any
' of them asks frmmodDD to expand or collapse categories.
Imports VisualHint.SmartPropertyGrid
Imports Surveys
Imports Surveys.CalculationEngine
Imports System.Windows.Forms.DataVisualization
Imports System.Windows.Forms.DataVisualization.Charting

Imports CoolSoft.NumericUpDownEx.VB

Public Class DD_PolicyControl
    Public Enum PolicyType
        Vertical
        Curve
        Tangent
        Lateral
    End Enum
#Region "Property List"


    ''' <summary>
    ''' Declares four elements, indices 0 to 3, which the load loop fills one by one.
    ''' </summary>
    Dim PG(3) As VisualHint.SmartPropertyGrid.PropertyGrid


#Region "Property Events"
    Sub PolicyPropertyChanged(Sender As Object, e As EventArgs)
    End Sub

    Sub PGDOUBLECLICK(SENDER As Object, E As MouseEventArgs)
        Dim Grid As VisualHint.SmartPropertyGrid.PropertyGrid = SENDER
        ' The current openclosetog value of frmmodDD is passed to ExpandCats.
        frmmodDD.ExpandCats(frmmodDD.openclosetog)
    End Sub

    Sub PropertySelected(sender As Object, e As PropertySelectedEventArgs)
        Dim Grid As VisualHint.SmartPropertyGrid.PropertyGrid = sender
        ' The enumerator is moved to its first entry before its Property is read.
        e.PropertyEnum.MoveFirst()
        Dim SelectedId = e.PropertyEnum.Property.Id
    End Sub
#End Region

#End Region

    Private Sub DD_PolicyControl_Load(sender As Object, e As EventArgs) Handles Me.Load


        For CNT As Integer = 0 To 3

            PG(CNT) = New DD_PolicyGrid
            PG(CNT).Font = New Font("Arial", 12, FontStyle.Bold)
            ' Each policy's grid fills its phase's column, under the policy's label.
            PG(CNT).Dock = DockStyle.Fill
            ' Grid CNT goes to column CNT, so array order matches left-to-right column order.
            TableLayoutPanel1.Controls.Add(PG(CNT), CNT, 1)
            AddHandler PG(CNT).PropertyChanged, AddressOf PolicyPropertyChanged
            AddHandler PG(CNT).DoubleClick, AddressOf PGDOUBLECLICK
            AddHandler PG(CNT).PropertySelected, AddressOf PropertySelected
        Next

    End Sub



End Class
