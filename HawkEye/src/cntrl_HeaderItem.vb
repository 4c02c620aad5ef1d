Imports System.Drawing.Drawing2D

''' <summary>
''' Header item of one curve in the log viewer: mnemonic, unit, left and right scale values and a sample
''' of the curve's line; the trackbar steps through the log scale values (LVA) of log tracks.
''' </summary>
Public Class cntrl_HeaderItem
    Inherits UserControl

    Friend WithEvents lblmnem As New Label With {.AutoSize = True, .Font = New Font("Tahoma", 8, FontStyle.Bold), .BackColor = Color.Transparent}
    Friend WithEvents lblUnit As New Label With {.AutoSize = True, .Font = New Font("Tahoma", 7), .BackColor = Color.Transparent}
    Friend WithEvents lblLeft As New Label With {.AutoSize = True, .Font = New Font("Tahoma", 7), .Location = New Point(2, 15), .BackColor = Color.Transparent}
    Friend WithEvents lblRT As New Label With {.AutoSize = True, .Font = New Font("Tahoma", 7), .Anchor = AnchorStyles.Top Or AnchorStyles.Right, .BackColor = Color.Transparent}
    Friend WithEvents TrackBar As New LT_HeaderTrackBar
    Friend ToolTip1 As New ToolTip

    Public DASHSTYLE As DashStyle = DashStyle.Solid
    Public LINECOLOR As Color = Color.Black
    Public LINEWIDTH As Single = 1
    Public SHOWTRACKBAR As Boolean
    Public LogHeaderIndex As Integer
    Public HeaderStyle As Integer
    Public TrackIndex As Integer
    Public CurveIndex As Integer
    ''' <summary>Log scale values of the trackbar's positions (GETLVA).</summary>
    Public LVA As Single()

    Public Sub New()
        Me.Size = New Size(100, 30)
        Me.BackColor = Color.White
        Me.DoubleBuffered = True
        lblRT.Location = New Point(Me.Width - 30, 15)
        Me.Controls.AddRange(New Control() {lblmnem, lblUnit, lblLeft, lblRT, TrackBar})
    End Sub

    ''' <summary>Redraws the sample line with the current colour, dash style and width.</summary>
    Public Sub UPDATELINE()
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using pn As New Pen(LINECOLOR, LINEWIDTH) With {.DashStyle = DASHSTYLE}
            e.Graphics.DrawLine(pn, 3, Me.Height \ 2, Me.Width - 3, Me.Height \ 2)
        End Using
        e.Graphics.DrawRectangle(Pens.Black, 0, 0, Me.Width - 1, Me.Height - 1)
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        lblRT.Left = Me.Width - lblRT.Width - 2
    End Sub
End Class

''' <summary>The header item's trackbar, ranged by MinValue/MaxValue; a value outside the range is held at its end.</summary>
Public Class LT_HeaderTrackBar
    Inherits TrackBar

    Public Sub New()
        Me.AutoSize = False
        Me.Height = 12
        Me.TickStyle = TickStyle.None
        Me.Dock = DockStyle.Bottom
        Me.Visible = False
    End Sub

    Public Property MinValue As Integer
        Get
            Return Minimum
        End Get
        Set(v As Integer)
            Minimum = v
        End Set
    End Property

    Public Property MaxValue As Integer
        Get
            Return Maximum
        End Get
        Set(v As Integer)
            Maximum = v
        End Set
    End Property

    Public Shadows Property Value As Integer
        Get
            Return MyBase.Value
        End Get
        Set(v As Integer)
            MyBase.Value = Math.Max(Minimum, Math.Min(Maximum, v))
        End Set
    End Property

    ''' <summary>Colours the bar with its curve's line colour.</summary>
    Public Sub updateButtonUpColors()
        Dim H As cntrl_HeaderItem = TryCast(Parent, cntrl_HeaderItem)
        If H IsNot Nothing Then Me.BackColor = H.LINECOLOR
    End Sub
End Class
