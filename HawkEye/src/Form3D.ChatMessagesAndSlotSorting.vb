' Keeps the slot tree, the chat message panel and several 3D view settings in step with user
' choices. Slot sorting starts in SortAllSlotsOnTreeView, which either sorts each structure's
' children by name or hands them to SortSlotsByDist; both read the shared strSortSlot, which
' radName_CheckedChanged sets and saves. The message handlers set the LT_Viewer filter fields and
' then reload the list, and LoadMessages turns the period chosen in a combo box into a start time.
' Most handlers return early while blnForm3DLoading is set, so loading the saved settings into the
' controls does not set off reloads, redraws or saves.
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.Win32

Imports System.Drawing.Printing
Imports System.Convert
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.TabbedGroup
Imports Xceed.SmartUI.Controls.TreeView

Imports System.Math
Imports HawkEye.ISCWSA
Imports HawkEye.Geodetics
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Imports System.Runtime.InteropServices
Imports System.Reflection.Emit
Imports System.EventArgs
Imports SmartPropertyGrid
Imports CoolSoft.NumericUpDownEx.VB
Imports System.Net.NetworkInformation
Imports System.Threading.Thread
Imports System.Security.Permissions
Imports System.Runtime
Imports System.Timers
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents grdSeperationFactor As System.Windows.Forms.DataGridView
    Friend WithEvents txtCurveVSDir As System.Windows.Forms.TextBox
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    ''' <summary>
    ''' The text of the selected item is passed unchanged to LoadMessages, so the items must match
    ''' its Case labels exactly.
    ''' </summary>
    Friend WithEvents cmbMessageSince As System.Windows.Forms.ComboBox
    Friend WithEvents radName As System.Windows.Forms.RadioButton
    Friend WithEvents txtMessagesList As System.Windows.Forms.RichTextBox
    Friend WithEvents cmbMessageType As System.Windows.Forms.ComboBox
    Friend WithEvents cmbWellTrans As System.Windows.Forms.ComboBox

    Public Sub SortAllSlotsOnTreeView()
        Try
            ' selectedNode is read after SearchSlotNode runs for the last structure and drilling
            ' site; if it is still Nothing, nothing is sorted.
            If CurProject Is Nothing Then Exit Sub
            SearchSlotNode(CurProject.LastStructure, CurProject.LastDrillingSite)
            If selectedNode Is Nothing Then Exit Sub
            If selectedNode.Tag.ToString.StartsWith("SLO") Then
                ' A node tagged "SLO" is a slot, and its grandparent holds the structure nodes
                ' whose children get sorted.
                Dim Wellnode As Xceed.SmartUI.Controls.TreeView.Node = selectedNode.ParentItem.ParentItem
                For i As Int32 = 0 To Wellnode.Items.Count - 1
                    If Wellnode.Items(i) Is Nothing Then
                        Continue For
                    Else
                        If Wellnode.Items(i).Tag.ToString.StartsWith("STR") Then
                            If strSortSlot = "Name" Then
                                Wellnode.Items(i).Items.Sort()

                                'Sort Slot Search to the end of the list
                                Try
                                    Dim intCount As Int32 = Wellnode.Items(i).Items.Count()
                                    If intCount > 0 Then
                                        ' The scan runs from the end and stops at the first key
                                        ' starting with "STS". Only that one node moves to the
                                        ' last position after the name sort.
                                        For s As Int32 = intCount - 1 To 0 Step -1
                                            If Wellnode.Items(i).Items(s).Key.StartsWith("STS") Then
                                                Wellnode.Items(i).Items(s).Index = intCount - 1
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                    LogException(ex, "", "")
                                End Try

                            ElseIf strSortSlot = "Distance" Then
                                SortSlotsByDist(Wellnode.Items(i))
                            End If
                        End If
                    End If

                Next
                ' Collapsing and then expanding the node redraws it, so the new child order shows.
                selectedNode.Expanded = False
                selectedNode.Expanded = True
            End If

        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Reorders the slot children of one node by their distance from the project origin. It uses
    ''' the shared Slot_Sort_Table as scratch space, which is cleared at the start of each call.
    ''' </summary>
    Public Sub SortSlotsByDist(NodeToFill As Xceed.SmartUI.Controls.TreeView.Node)
        Try
            Slot_Sort_Table.Rows.Clear()
            For i As Int32 = 0 To NodeToFill.Items.Count - 1
                ' Only children whose key starts with "SLO" go into the table. Other children get
                ' no row, and this method never moves them.
                If NodeToFill.Items(i).Key.StartsWith("SLO") Then
                    Dim ParsedString As String() = NodeToFill.Items(i).Tag.ToString.Split("`")

                    Dim NewRow As DataRow = Slot_Sort_Table.NewRow
                    ' Column 0 holds the node key. It is used later to find the node again in
                    ' NodeToFill.Items.
                    NewRow(0) = NodeToFill.Items(i).Key.ToString
                    If ParsedString.GetUpperBound(0) >= 5 Then
                        ' Fields 4 and 5 of the backtick-separated tag are the slot's easting and
                        ' northing; the distance is taken from the project origin. A tag without
                        ' them gets distance 0, so that slot sorts first.
                        NewRow(1) = Sqrt((CurProject.OriginEasting - CDbl(ParsedString(4))) ^ 2 +
                                                 (CurProject.OriginNorthing - CDbl(ParsedString(5))) ^ 2)
                    Else
                        NewRow(1) = 0
                    End If

                    Slot_Sort_Table.Rows.Add(NewRow)
                End If
            Next
            ' A single slot needs no reordering.
            If Slot_Sort_Table.Rows.Count > 1 Then
                Dim SortedRows() As DataRow
                ' The filter keeps every row with a key, and the sort string orders the rows from
                ' nearest to farthest.
                SortedRows = Slot_Sort_Table.Select("SlotNodeID <> ''", "Distance ASC")
                For i As Int32 = 0 To SortedRows.GetUpperBound(0)
                    ' Positions 0 to n-1 are given in ascending distance, so the nearest slot is
                    ' placed first.
                    NodeToFill.Items(SortedRows(i)(0)).index = i
                Next
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
        End Try
    End Sub

    Private Sub radName_CheckedChanged(sender As Object, e As EventArgs)
        If blnForm3DLoading Then Exit Sub
        If radName.Checked Then
            strSortSlot = "Name"
        Else
            strSortSlot = "Distance"
        End If
        ' The choice is stored under "Form3DSettings" before the tree is sorted again. Any state
        ' other than radName checked counts as "Distance".
        SaveSetting(strAppName, "Form3DSettings", "strSortSlot", strSortSlot)
        SortAllSlotsOnTreeView()
    End Sub

    Private Sub btnAlertRefresh_Click(sender As Object, e As EventArgs)
        If cmbRefCurveForSepFactor.SelectedIndex = -1 Then Exit Sub
        ' Combo position 0 maps to item 1 of CurXSurveys, so the list and the combo have to stay
        ' in the same order.
        Dim well_id As Int32 = CurXSurveys(cmbRefCurveForSepFactor.SelectedIndex + 1).Well_ID
        ProximityCompCurveChanged_Modified(well_id, 0, 5, minCriticality, 0, "", False)
        ' The grid is bound again after ProximityCompCurveChanged_Modified so that it shows the
        ' newly filled DatasetSeparationFactor.
        grdSeperationFactor.DataSource = DatasetSeparationFactor
        ' The first grid row is selected only when the ladder plot table has rows.
        If DatasetSeparationFactor.Tables("tblLadderPlot").Rows.Count > 0 Then
            If Not grdSeperationFactor Is Nothing AndAlso grdSeperationFactor.Rows.Count > 0 Then
                grdSeperationFactor.Rows(0).Selected = True
            End If
        End If

    End Sub
    Public Sub TestConnection()
        Try
            With Me.TblProjectsTableAdapter
                ' The connection string is set again before the fill, so a failed fill shows that
                ' the current ConnectString or server cannot be used. The error is logged, and
                ' shown too in debug mode.
                .Connection.ConnectionString = ConnectString
                .FillByProjectID(DataSet_Target.tblProjects, CurProject.Project_ID)
            End With
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub txtCurveVSDir_LostFocus(sender As Object, e As EventArgs)
        With txtCurveVSDir
            ' Text that is not a number is left as typed.
            If Not IsNumeric(.Text) Then Exit Sub
            Dim Azm As Double = .Text
            NormalizeAzm(Azm)
            .Text = Azm
        End With
    End Sub
    ''' <summary>
    ''' If the fixed file exists, its whole text is read and deserialized as a WITSML trajectory
    ''' collection. Parse errors are logged and are not passed on.
    ''' </summary>
    Private Sub TestDeserialize()
        Dim sr As StreamReader
        Dim Str As String = "C:\Temp\Result.xml"
        If File.Exists(Str) Then
            Dim x As String = ""
            Dim Result As Object
            sr = My.Computer.FileSystem.OpenTextFileReader(Str)
            x = sr.ReadToEnd()
            sr.Close()
            sr = Nothing
            Dim s As XmlSerializer = New XmlSerializer(GetType(WITSML_1_3_1_1.obj_trajectorys))
            Dim t As StringReader = New StringReader(x)
            Dim xmlTextReader As XmlTextReader = New XmlTextReader(t)
            ' With no resolver set, the reader does not fetch external references named in the
            ' XML.
            xmlTextReader.XmlResolver = Nothing
            Result = New Object
            Try
                Result = s.Deserialize(xmlTextReader)
                xmlTextReader.Close()
                t.Close()
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            Finally
                xmlTextReader.Close()
                t.Close()
            End Try
        End If
    End Sub
    Private Sub GetBHAData()
        Try
            ' GetBHAData
            Dim str As String = ""
            ' The work curve is looked up by the string form of indexWorkCurve, which makes it a
            ' key lookup rather than a position.
            Dim Jobno As String = CurXSurveys(CStr(indexWorkCurve)).Jobno
            ' The BHA number comes from the last survey station of the work curve. A curve with no
            ' stations fails here, and the catch logs the error.
            Dim intBHANo As String = CurXSurveys(CStr(indexWorkCurve)).XSurvey(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count - 1).BHAno
            ' Each block below fills one typed table for the job and adds a header and one
            ' tab-separated line per row to the report. A block whose table is empty adds nothing.
            str &= "BHA No = " & intBHANo & vbCrLf

            ' Filling tblBHAtems
            TblBHAitemsTableAdapter.FillByJobNoAndBHANo(DataSet_Target.tblBHAitems, Jobno, intBHANo)
            If DataSet_Target.tblBHAitems.Count > 0 Then
                str &= "Serial Number" & vbTab & vbTab & "Description" & vbCrLf
                For t As Int32 = 0 To DataSet_Target.tblBHAitems.Count - 1
                    str &= DataSet_Target.tblBHAitems.Rows(t)("Serial Number") & vbTab & DataSet_Target.tblBHAitems.Rows(t)("Description") & vbCrLf
                Next
            End If

            ' Filling tblBHAHYDINPUTS
            TBLBHAHYDINPUTSTableAdapter.FillByJobIDAndBHANo(DataSet_Target.TBLBHAHYDINPUTS, Jobno, intBHANo)
            If DataSet_Target.TBLBHAHYDINPUTS.Count > 0 Then
                str &= vbCrLf
                str &= "Depth" & vbTab & vbTab & "Flowrate" & vbCrLf
                For t As Int32 = 0 To DataSet_Target.TBLBHAHYDINPUTS.Count - 1
                    str &= DataSet_Target.TBLBHAHYDINPUTS.Rows(t)("Depth") & vbTab & DataSet_Target.TBLBHAHYDINPUTS.Rows(t)("Flowrate") & vbCrLf
                Next
            End If

            ' Filling tblJOBUNITS
            TblJOBUNITSTableAdapter.FillByJobID(DataSet_Target.tblJOBUNITS, Jobno)
            If DataSet_Target.tblJOBUNITS.Count > 0 Then
                str &= vbCrLf
                str &= "Measurement" & vbTab & "Unit" & vbCrLf
                For t As Int32 = 0 To DataSet_Target.tblJOBUNITS.Count - 1
                    str &= DataSet_Target.tblJOBUNITS.Rows(t)("Measurement") & vbTab & vbTab & DataSet_Target.tblJOBUNITS.Rows(t)("Unit") & vbCrLf
                Next
            End If

            ' Filling tbljobcasing
            TbljobcasingTableAdapter.FillByJobID(DataSet_Target.tbljobcasing, Jobno)
            If DataSet_Target.tbljobcasing.Count > 0 Then
                str &= vbCrLf
                str &= "Size" & vbTab & "Weight" & vbCrLf
                For t As Int32 = 0 To DataSet_Target.tbljobcasing.Count - 1
                    str &= DataSet_Target.tbljobcasing.Rows(t)("Size") & vbTab & vbTab & DataSet_Target.tbljobcasing.Rows(t)("Weight") & vbCrLf
                Next
            End If

            ' fill table TBKTBLTOOLGROUPS
            TBKTBLTOOLGROUPSTableAdapter.Fill(DataSet_Target.TBKTBLTOOLGROUPS)
            ' The tool-groups table is loaded in full, not filtered by job, and only its row count
            ' is reported.
            str &= vbCrLf & "Number of rows in table TBKTblToolGroups = " & DataSet_Target.TBKTBLTOOLGROUPS.Rows.Count & vbCrLf
            ' The whole report is shown in one message box.
            MessageBox.Show(str)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetBHAData")
        End Try
    End Sub
    Private Sub TestCodeWhenPressingPeriod()
        frmGetTimeLog.Show()
    End Sub
    Private Sub txtMessage_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtMessage2.KeyPress, txtMessage.KeyPress
        ' Only the Enter key sends a message, and the text box is not cleared here.
        If Asc(e.KeyChar) = Keys.Enter Then
            ' The sender's lower-case name picks which box's text is sent. The same name is also
            ' passed on to UpdateChatMessagesToDB.
            If sender.name.ToString.ToLower = "txtmessage2" Then
                ' The message is stamped with the current UTC time and sent to "All" with type
                ' "Chat".
                LT_Viewer.UpdateChatMessagesToDB(Now.ToUniversalTime, UserID, "All", "Chat", txtMessage2.Text, sender.name.ToString.ToLower)
            Else
                LT_Viewer.UpdateChatMessagesToDB(Now.ToUniversalTime, UserID, "All", "Chat", txtMessage.Text, sender.name.ToString.ToLower)
            End If


        End If
    End Sub

    Private Sub cmbMessageType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        'Set Message Type so that we do not keep reading all messages but just the ones we need
        LT_Viewer.intMSType = cmbMessageType.SelectedIndex
        If Not blnForm3DLoading Then
            txtMessagesList.Focus()
            Call UpdateMessagesList()
        End If
        ' Focus goes back to the input box, so the user can keep typing after changing the filter.
        txtMessage.Focus()
    End Sub
    Private Sub cmbMessageType2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbMessageType2.SelectedIndexChanged
        'Set Message Type so that we do not keep reading all messages but just the ones we need
        LT_Viewer.intMSType = cmbMessageType2.SelectedIndex

        If Not blnForm3DLoading Then
            txtMessagesList2.Focus()
            Call UpdateMessagesList()
        End If
        txtMessage2.Focus()
    End Sub
    Private Sub cmbMessageSince_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        Try
            If blnForm3DLoading Then Exit Sub
            txtMessagesList.Focus()
            ' Any error while resetting the message period is logged, and the handler does not
            ' pass it on.
            Call LoadMessages(cmbMessageSince.Text)
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub
    Private Sub Panel5_Resize(sender As Object, e As EventArgs) Handles Panel5.Resize
        If Not Form3DLoaded Then Exit Sub
        ' Font resizing is skipped until the form has finished loading, because resize events also
        ' fire while controls are first laid out.
        ResizefontsforTabSetPoints(Panel5)
    End Sub
    Private Sub cmbMessageSince2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbMessageSince2.SelectedIndexChanged
        Try
            If blnForm3DLoading Then Exit Sub
            txtMessagesList2.Focus()
            ' This mirrors cmbMessageSince for the second message panel, and both call the same
            ' LoadMessages.
            Call LoadMessages(cmbMessageSince2.Text)
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Each "N days" option goes back N-1 days, and the time is then cut to 00:00:01 of that day.
    ''' Example: "2 days" chosen at 15:00 on a Tuesday starts at 00:00:01 on Monday, so it covers
    ''' yesterday and today. "1 day" covers today only.
    ''' </summary>
    Public Sub LoadMessages(ByVal strOption As String)
        Dim StartingDate As DateTime
        Select Case strOption
            Case "the beginning of job"
                ' Going back thirty years is treated as covering every message of the job.
                StartingDate = Now.AddYears(-30)
            Case "1 day"
                StartingDate = Now.AddDays(0)
            Case "2 days"
                StartingDate = Now.AddDays(-1)
            Case "3 days"
                StartingDate = Now.AddDays(-2)
            Case "4 days"
                StartingDate = Now.AddDays(-3)
            Case "5 days"
                StartingDate = Now.AddDays(-4)
            Case "6 days"
                StartingDate = Now.AddDays(-5)
            Case "1 week"
                ' The week options follow the same rule, with N weeks going back 7N-1 days. The
                ' month options do not follow it, because they subtract 30, 60 or 90 days in full.
                StartingDate = Now.AddDays(-6)
            Case "2 weeks"
                StartingDate = Now.AddDays(-13)
            Case "3 weeks"
                StartingDate = Now.AddDays(-20)
            Case "4 weeks"
                StartingDate = Now.AddDays(-27)
            Case "1 month"
                StartingDate = Now.AddDays(-30)
            Case "2 months"
                StartingDate = Now.AddDays(-60)
            Case "3 months"
                StartingDate = Now.AddDays(-90)

        End Select
        ' Local midnight plus one second of the start day is converted to UTC, because the
        ' messages carry UTC times. An option that matches no case leaves StartingDate at its
        ' default value.
        LT_Viewer.ResetMessageVar(New System.DateTime(StartingDate.Year, StartingDate.Month, StartingDate.Day, 0, 0, 1).ToUniversalTime)
    End Sub

    Private Sub rbConfig_Click(sender As Object, e As EventArgs) Handles rbConfig.Click
        If LoggerScreen IsNot Nothing Then
            ' The logger screen is closed only when it is open and visible, before the job
            ' configuration form is shown.
            If LoggerScreen.Visible Then LoggerScreen.Close()
        End If
        JobConfiguration.Show()

    End Sub

    Private Sub chkShowEllipses_CheckedChanged(sender As Object, e As EventArgs)
        If blnForm3DLoading Then Exit Sub
        blnDrawEllipsesOnChart = sender.Checked
        ' The ISCWSA values are recalculated only when ellipses are switched on. Turning them off
        ' just sets the redraw flag so they are cleared.
        If blnDrawEllipsesOnChart Then RecalculateISCWSA()
        blnRedrawEllipses = True
        ' SmallLoop picks up blnRedrawEllipses, so the flag must be set before it is called.
        SmallLoop()
    End Sub

    Private Sub updSurveySteps_ValueChanged(sender As Object, e As EventArgs)
        If blnForm3DLoading Then Exit Sub
        intEllipStep = sender.value
        ' The step count is saved at once, so it is kept for the next session.
        SaveSetting(strAppName, "3DSpace", "intEllipStep", intEllipStep)
        blnRedrawEllipses = True
        SmallLoop()
    End Sub

    Private Sub cmbWellTrans_SelectedIndexChanged(sender As Object, e As EventArgs)
        If blnForm3DLoading Then Exit Sub
        If RunShineItDll AndAlso Show3DGauges Then
            ' The combo text is a percentage. For example, "40" gives a translucency of 0.4, and
            ' the text must be numeric for CDbl to convert it.
            frmGaugeTranslucency = CDbl(cmbWellTrans.Text) / 100
            SaveSetting(strAppName, "Chart2D", "frmGaugeTranslucency", frmGaugeTranslucency)
            SetFrmGaugeTranslucency(cmbWellTrans.Text)
        Else
            WellTranslucency = CDbl(cmbWellTrans.Text) / 100
            ' The HLA translucency follows the well value scaled by dblScaleTrans. With 0.4 and a
            ' scale of 0.5, it becomes 0.2.
            HlaTranslucency = dblScaleTrans * WellTranslucency
            SaveSetting(strAppName, "Chart2D", "WellTranslucency", WellTranslucency)

            ChangeWellTranslucency()
        End If
        ' The 3D view is rendered again whichever branch ran.
        RenderTV(0, False)
    End Sub
End Class
