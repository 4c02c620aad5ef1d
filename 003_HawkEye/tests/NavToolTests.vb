Imports System.Data.SqlClient
Imports System.IO

''' <summary>HawkEye NAV's steering tools on a job brought up on the stand-ins (RTJobFixture): set points, motor yield, active plan, control, BHA.</summary>
Public Class NavToolTests

    ''' <summary>The rows the query returns, each its columns joined by "|".</summary>
    Private Shared Function Rows(ByVal Sql As String) As String()
        Dim found As New List(Of String)
        Using con As New SqlConnection(RTConnect), cmd As New SqlCommand(Sql, con)
            con.Open()
            Using r = cmd.ExecuteReader
                While r.Read
                    found.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r(i), Globalization.CultureInfo.InvariantCulture))))
                End While
            End Using
        End Using
        Return found.ToArray
    End Function

    ''' <summary>Signs the fixture's user in with the role given (UserRightsEnum) and loads the job.</summary>
    Private Shared Sub SignInAs(ByVal j As RTJobFixture, ByVal Role As Integer)
        Dim page As String = Path.Combine(j.Folder, "signin.json")
        File.WriteAllText(page, File.ReadAllText(page).Replace("""role"":3", """role"":" & Role))
        Assert.Equal("", j.SignIn("dd1", "secret"))
        Assert.True(j.Load())
    End Sub

    ''' <summary>
    ''' Job 66: the DD accepts the current set point, the driller's poll shows it, the driller confirms, and the DD's
    ''' poll shows the acknowledgement; the server keeps the set point with both accounts.
    ''' </summary>
    <Fact>
    Public Sub SetPointAcceptedByTheDDIsConfirmedByTheDriller()
        Using j As New RTJobFixture(TypeUsage.NAV)
            SignInAs(j, UserRightsEnum.DD_Driller)
            Dim f As Form3D = j.Form
            f.cmbActInput.Text = "Slide" : f.txtEndMDInput.Text = "2100" : f.txtTargetTFInput.Text = "45" : f.txtWOBInput.Text = "20"
            f.txtDiffPressInput.Text = "300" : f.txtRPMInput.Text = "0" : f.txtSPM1Input.Text = "90" : f.txtMYInput.Text = "12"
            f.rtbDDComment.Text = "hold 45R"
            RTJobFixture.Click(f.btnAcceptCurSP)
            Assert.Equal("Waiting To Acknowledge", f.txtDrillerACK.Text)

            f.CheckNewSetPointsForDriller(1)
            Assert.Equal({"Slide", "2100", "45", "hold 45R", "Confirm"}, {f.DCurActivity.Text, f.DCurEndMD.Text, f.DCurTargetTF.Text, f.txtDDComment.Text, f.btnDrillerConfirm.Text})
            RTJobFixture.Click(f.btnDrillerConfirm)
            f.CheckConfirmationFromDriller(1)
            Assert.Equal("Acknowledged", f.txtDrillerACK.Text)
            Assert.Equal({"1|1|dd1|dd1"}, Rows("SELECT SmallInt1, Acknowledge, DDAcct, DrillerAcct FROM NavSetPts"))
        End Using
    End Sub

    ''' <summary>
    ''' Job 69: the DD takes control (a NAVActiveDD row, the steering buttons enabled); when another DD takes it
    ''' later, the active-DD poll hands the buttons over.
    ''' </summary>
    <Fact>
    Public Sub ControlPassesToTheDDWhoTookItLast()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                SignInAs(j, UserRightsEnum.DD)
                RTJobFixture.Click(j.Form.btnTakeControl)
                Assert.Equal("You Have Control", j.Form.btnTakeControl.Text)
                Assert.Equal({"dd1"}, Rows("SELECT DDAccount FROM NAVActiveDD"))

                Threading.Thread.Sleep(20)
                UserID = "dd2"
                DDTakeControl()
                UserID = "dd1"
                ReadActiveDD()
                Assert.Equal({"Take Control", "User ""dd2"" has control."}, {j.Form.btnTakeControl.Text, j.Form.rtbAlertsForDD.Text})
                Assert.False(j.Form.btnAPSave.Enabled)
            Finally
                LastDDAcct = ""
            End Try
        End Using
    End Sub
End Class
