Imports Surveys

''' <summary>
''' Lists the surveys of curve indexCurve that were marked not used. On OK, outList holds the checked
''' ones, and the curve's not-used list keeps only the others.
''' </summary>
Public Class frmListNotUsedSurveys
    Public indexCurve As Integer
    Public outList As New List(Of Survey)
    Private NotUsed As List(Of Survey)

    Private Sub frmListNotUsedSurveys_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        NotUsed = LT_Viewer.frm3D.DecodeNotUsedSurveys(CurXSurveys(CStr(indexCurve)))
        If NotUsed Is Nothing Then NotUsed = New List(Of Survey)
        For Each s As Survey In NotUsed
            lstSurveys.Items.Add("MD " & Format(s.MD, "0.00") & "   Inc " & Format(s.Inc, "0.00") & "   Azm " & Format(s.Azm, "0.00") & "   " & s.Type)
        Next
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        outList.Clear()
        Dim keep As New List(Of Survey)
        For i As Integer = 0 To NotUsed.Count - 1
            If lstSurveys.GetItemChecked(i) Then outList.Add(NotUsed(i)) Else keep.Add(NotUsed(i))
        Next
        LT_Viewer.frm3D.GetNotUseSurveys(CurXSurveys(CStr(indexCurve)), keep)
    End Sub

End Class
