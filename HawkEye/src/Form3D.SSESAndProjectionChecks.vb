Imports Surveys
Imports System.Math

Partial Public Class Form3D
    ''' <summary>Only one auto-calculated projection at a time: checking one box unchecks the others.</summary>
    Public Sub CheckMultipleProjections(ByVal sender As Object)
        If Not sender.Checked Then Exit Sub
        For Each chk As CheckBox In {chkMDAutoCalc2, chkTVDAutoCalc2, chkQuijaAutoCalc2, chkSlantAutoCalc2, chkAlignedAutoCalc2, chkHorizontalAutoCalc2, chkBOTAutoCalc2, chkTLAutoCalc}
            If chk IsNot Nothing AndAlso chk IsNot sender AndAlso chk.Checked Then chk.Checked = False
        Next
    End Sub

    ''' <summary>Shows or hides the TOT/TCL/BOT (SSES) projection controls.</summary>
    Public Sub ShowSSESProj(ByVal blnShow As Boolean)
        For Each c As Control In New Control() {TOTMinDist, TOTDLS1, TOTDLS2, TOTTangent, TCLMinDist, TCLDLS1, TCLDLS2, TCLTangent, BOTMinDist, BOTDLS1, BOTDLS2, BOTTangent, btnTOTReport, btnTCLReport, btnBOTReport}
            If c IsNot Nothing Then c.Visible = blnShow
        Next
    End Sub

    ''' <summary>IDs of the SSES curves (RootPlanID -1 TOT, -2 TCL, -3 BOT); 0 where none.</summary>
    Public Function Search_SSES_Curves() As Integer()
        Dim ids(2) As Integer
        If CurXSurveys IsNot Nothing Then
            For k As Integer = 1 To CurXSurveys.Count
                Dim r As Integer = CurXSurveys(k).RootPlanID
                If r <= -1 AndAlso r >= -3 AndAlso Not CurXSurveys(k).IsDeleted Then ids(-r - 1) = CurXSurveys(k).Well_ID
            Next
        End If
        HaveSSESCurves = ids(0) > 0 OrElse ids(1) > 0 OrElse ids(2) > 0
        Return ids
    End Function

    ''' <summary>Straight-line MD, inclination and azimuth from point 1 to point 2.</summary>
    Public Sub CaclMdIncAzm(ByVal TVD1 As Double, ByVal NS1 As Double, ByVal EW1 As Double, ByVal TVD2 As Double, ByVal NS2 As Double, ByVal EW2 As Double,
                            ByRef MD As Double, ByRef Inc As Double, ByRef Azm As Double)
        Dim dV As Double = TVD2 - TVD1, dN As Double = NS2 - NS1, dE As Double = EW2 - EW1
        Dim dH As Double = Sqrt(dN * dN + dE * dE)
        MD = Sqrt(dH * dH + dV * dV)
        Inc = Atan2(dH, dV) * 180 / PI
        Azm = Atan2(dE, dN) * 180 / PI
        If Azm < 0 Then Azm += 360
    End Sub

    ''' <summary>Copies the motor yield into a projection form and marks a DLS above it in red.</summary>
    Public Sub CheckDLS1andDLS2WithMotorYield(ByVal txtDLS1 As TextBox, ByVal txtDLS2 As TextBox, ByVal txtMY As TextBox, ByVal txtMYSource As TextBox)
        txtMY.Text = txtMYSource.Text
        For Each t As TextBox In {txtDLS1, txtDLS2}
            t.ForeColor = If(IsNumeric(t.Text) AndAlso IsNumeric(txtMY.Text) AndAlso Abs(CDbl(t.Text)) > CDbl(txtMY.Text), Color.Red, Color.Black)
        Next
    End Sub
End Class
