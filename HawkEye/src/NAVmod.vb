' Module-level helpers that turn outside data into HawkEye objects. NOVComment reads a free-text
' message and, when it holds a "Deviation Survey", pulls the MD, Inc and Azm values into a new
' Surveys.Survey. GetCasingInfo copies each row of the 3D viewer's tbljobcasing table into a
' caller-supplied casing list by index. The two functions share no state.
Imports NAVGlobals
Imports DMSInputer
Imports CommonHawkeyeClasses
Imports System.Data.SqlClient
Imports Ab3d
Imports Controls = System.Windows.Controls
Imports System.Collections.Generic
Imports Ab3d.Visuals
Imports Ab3d.Common.Cameras
Imports System.Windows.Media.Media3D
Imports System.Windows
Imports System.Linq
Imports Ab3d.DXEngine
Imports WinSurvWPF.Utilities
Imports Xceed.Editors
Imports Xceed.UI
Imports GemBox.Spreadsheet
Imports System
Imports System.Xml.Serialization
Imports FastSerialization

Module NAVmod
    Public JobCasingList As New List(Of LT_Casing)
    Public LastCasingDepth As Single

    ''' <summary>
    ''' Returns a filled Survey for "Deviation Survey" text, an empty Survey for "Connection @" or
    ''' "MW" text, and Nothing otherwise; the first match in that order wins.
    ''' </summary>
    Function NOVComment(StrMsg As String) As Surveys.Survey
        Dim Survey As New Surveys.Survey

        'we will log them if they contains Connection @, Deviation survey, MW
        If StrMsg.Contains("Deviation Survey") Then

            'now remove the heading which is up to this point
            Dim Msg As String = StrMsg.Replace("Deviation Survey", "")

            'at this point the message, looks like 10000ft; I 0.78 AZ 132.2
            'so we can strip out the values by splitting the comment at the semi colon
            Dim stArray() As String = Msg.Split(";"c)
            ' Example: "Deviation Survey 10000ft; I 0.78; AZ 132.2" splits into " 10000ft", " I
            ' 0.78" and " AZ 132.2". Dropping "ft" gives " 10000" for MD, and token 1 of each
            ' label piece gives "0.78" and "132.2".
            stArray(0) = stArray(0).Replace("ft", "")
            Survey.MD = stArray(0)
            Dim IncString = stArray(1).Trim().Split(" ")
            Survey.Inc = IncString(1)
            Dim AzmString = stArray(2).Trim().Split(" ")
            Survey.Azm = AzmString(1)
            Return Survey

        ElseIf StrMsg.Contains("Connection @") Then

        ElseIf StrMsg.Contains("MW") Then


        Else

            Return Nothing
        End If
        Return Survey
    End Function
  
    ''' <summary>
    ''' Overwrites Mycasing(i) rather than adding, so the list must already hold at least as many
    ''' entries as the table has rows.
    ''' </summary>
    Public Function GetCasingInfo(ByRef Mycasing As List(Of LT_Casing)) As Integer
        Try
            ' This is the last row index, not the count: three rows give 2, and an empty table
            ' gives -1.
            Dim CasingCount As Integer = (LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Count) - 1
            Dim find As String = ""
            If LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Count > 0 Then

                For i As Integer = 0 To CasingCount
                    Dim Casing = Mycasing(i)

                    Dim LTCasing As New LT_Casing
                    LTCasing.RunAfter = IIf(IsDBNull(LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Rows(i).Item("run_after_bha_no")), 0, LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Rows(i).Item("run_after_bha_no"))
                    LTCasing.NominalSize = fraconum(LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Rows(i).Item("Size"))
                    LTCasing.ID = fraconum(LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Rows(i).Item("ID"))
                    LTCasing.OD = fraconum(LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Rows(i).Item("OD"))
                    LTCasing.Weight = LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Rows(i).Item("WEight")
                    LTCasing.TopDepth = LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Rows(i).Item("Top Depth")
                    LTCasing.SetDepth = LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Rows(i).Item("Set Depth")
                    Mycasing(i) = LTCasing

                Next
            End If
            Return CasingCount
        Catch ex As Exception
            ' The error path also returns -1, the same as an empty table.
            LogException(ex, "", "")
            MsgBox("GetGasingInfo :" & ex.Message & ex.StackTrace)
            Return -1
        End Try

    End Function

End Module
