Option Strict Off

''' <summary>
''' The logger screen of real-time mode: the log viewer (HawkeyeLog) beside the readouts of the newest
''' time-log row (date, time, interval, activity) and one LT_cntrl_ParmDisplay per channel in pnlChannels.
''' </summary>
Public Class frmLoggerScreen
    Inherits Form

    Friend txtDate2, txtTime2, lblInterval, txtActivity2 As Label
    ''' <summary>Holds only LT_cntrl_ParmDisplay controls: UpdateTimeLogForNewPanel converts each one.</summary>
    Friend pnlChannels As New Panel With {.Dock = DockStyle.Fill}
    Private pnlNames As New Panel With {.Dock = DockStyle.Left, .Width = 120}
    Private Const RowHeight As Integer = 24
    ''' <summary>The time log's column map (LT_Viewer.arrTimeIndex) that the readouts were made for.</summary>
    Friend TimeIndex() As Integer

    Public Sub New()
        Size = New Size(1000, 750)
        Dim Log As New cntrl_GridTrackControl With {.Dock = DockStyle.Fill}
        Dim Side As New Panel With {.Dock = DockStyle.Right, .Width = 310, .AutoScroll = True}
        Dim Head As New TableLayoutPanel With {.Dock = DockStyle.Top, .Height = 4 * RowHeight, .ColumnCount = 2, .RowCount = 4}
        txtDate2 = New Label With {.Text = "-", .AutoSize = True}
        txtTime2 = New Label With {.Text = "-", .AutoSize = True}
        lblInterval = New Label With {.Text = "-", .AutoSize = True}
        txtActivity2 = New Label With {.Text = "-", .AutoSize = True}
        Dim Captions() As String = {"Date", "Time", "Interval", "Activity"}
        Dim Values() As Label = {txtDate2, txtTime2, lblInterval, txtActivity2}
        For i As Integer = 0 To 3
            Head.Controls.Add(New Label With {.Text = Captions(i), .AutoSize = True}, 0, i)
            Head.Controls.Add(Values(i), 1, i)
        Next
        Dim Channels As New Panel With {.Dock = DockStyle.Top}
        Channels.Controls.Add(pnlChannels)
        Channels.Controls.Add(pnlNames)
        Side.Controls.Add(Channels)
        Side.Controls.Add(Head)
        Controls.Add(Log)
        Controls.Add(Side)
    End Sub

    ''' <summary>
    ''' One readout per time-log column mapped to a channel (Tag "column|channel name", ControlIndex the
    ''' channel), then the last survey's values (column -1), and the first time template in the viewer.
    ''' </summary>
    Public Sub LoadChannels()
        pnlChannels.Controls.Clear()
        pnlNames.Controls.Clear()
        Dim Items As New List(Of String)
        TimeIndex = LT_Viewer.arrTimeIndex
        If LT_Viewer.arrTimeIndex IsNot Nothing Then
            For k As Integer = 0 To LT_Viewer.arrTimeIndex.GetUpperBound(0)
                If LT_Viewer.arrTimeIndex(k) > 0 Then Items.Add(k & "|" & LT_Viewer.GetChannelName(LT_Viewer.arrTimeIndex(k)) & "|" & LT_Viewer.arrTimeIndex(k))
            Next
        End If
        For Each s As String In {"MD_MWD", "TVD_MWD", "INC", "AZM", "NS", "EW", "VS", "DLS"}
            Items.Add("-1|" & s & "|-1")
        Next
        For Each s As String In Items
            Dim p() As String = s.Split("|"c)
            Dim Y As Integer = pnlChannels.Controls.Count * RowHeight
            pnlNames.Controls.Add(New Label With {.Text = p(1).Replace("_MWD", ""), .Location = New Point(2, Y + 3), .AutoSize = True})
            pnlChannels.Controls.Add(New LT_cntrl_ParmDisplay With {.Tag = p(0) & "|" & p(1), .ControlIndex = CInt(p(2)), .Location = New Point(0, Y)})
        Next
        pnlChannels.Parent.Height = pnlChannels.Controls.Count * RowHeight
        If LT_Viewer.curJob.timeloguid <> "" Then HawkeyeLog.ToolStripDropDownButton2.DropDownItems("mnuTemplate1").PerformClick()
    End Sub
End Class
