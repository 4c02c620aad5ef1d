''' <summary>Chooses which curve's MD the quick plot's log track follows.</summary>
Public Class QP_MDTracking

    Private Sub QP_MDTracking_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Each option is checked only when the setting equals its value.
        radWork.Checked = MyGraphs.TrackFollowcurve = TrackFollowCurve.Work_Curve
        radProposal.Checked = MyGraphs.TrackFollowcurve = TrackFollowCurve.Proposal_Curve
        radVertical.Checked = MyGraphs.TrackFollowcurve = TrackFollowCurve.Vertical
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Work wins over Proposal, and when neither is checked the setting falls to Vertical; IIf
        ' returns Object, which is converted to the enum on assignment.
        MyGraphs.TrackFollowcurve = IIf(radWork.Checked, TrackFollowCurve.Work_Curve, IIf(radProposal.Checked, TrackFollowCurve.Proposal_Curve, TrackFollowCurve.Vertical))
    End Sub

End Class
