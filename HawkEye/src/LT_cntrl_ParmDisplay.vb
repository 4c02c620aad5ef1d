''' <summary>
''' One channel of the logger screen: its value and unit. ControlIndex is the channel's column in the
''' time log; Tag holds its description fields, split on "|". AlertFlag shows the value in alarm colours.
''' </summary>
Public Class LT_cntrl_ParmDisplay
    Inherits UserControl

    Friend WithEvents txtParmValue As New TextBox With {.ReadOnly = True, .Dock = DockStyle.Fill, .TextAlign = HorizontalAlignment.Right}
    Friend WithEvents txtParmUnit As New TextBox With {.ReadOnly = True, .Dock = DockStyle.Right, .Width = 60}
    Public Property ControlIndex As Integer = -1
    Private mAlert As Boolean

    Public Sub New()
        Me.Size = New Size(180, 22)
        Me.Controls.Add(txtParmValue)
        Me.Controls.Add(txtParmUnit)
    End Sub

    Public Property AlertFlag As Boolean
        Get
            Return mAlert
        End Get
        Set(value As Boolean)
            mAlert = value
            txtParmValue.BackColor = If(value, Color.Red, SystemColors.Control)
            txtParmValue.ForeColor = If(value, Color.White, SystemColors.ControlText)
        End Set
    End Property
End Class
