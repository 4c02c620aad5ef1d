' Holds Form3D's small helper types and several of its event handlers. Data flows out of the form
' in two places: the visible columns of gridMY are written to a CSV file, which is then opened
' with its associated program, and the message box's RTF is recoloured on click. Other handlers
' push the form's state back into the 3D view: a new gradient channel updates the slides and the
' virtual-curve materials, and a resize of Picture0 re-renders it. Two buttons step a shared zoom
' level that PerformZoom applies to the embedded web browser.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging.ImageAttributes
Imports System.IO
Imports System.Windows.Forms
Imports System.Math
Imports CoordinateConverter
Imports Ab3d.DXEngine.Wpf.Models
Imports ShineitProject
Imports ClassGyro
Imports Ab3d.Assimp.Texture
Imports Ab3d.Assimp
Imports Ab3d.Common.Models
Imports Ab3d.DXEngine
Imports Ab3d.Utilities

Partial Public Class Form3D
    Inherits Form

    Public Structure MyColor
        Public Red As Short
        Public Green As Short
        Public Blue As Short
        Public Alpha As Short

        ''' <summary>
        ''' Adds value to every channel, capping each at Short.MaxValue. The sum is done in Integer
        ''' so it cannot overflow Short before the cap; for example, Red 32760 plus 10 gives 32767.
        ''' </summary>
        Public Sub Brighten(value As Short)
            Red = Math.Min(CInt(Short.MaxValue), CInt(Red) + CInt(value))
            Green = Math.Min(CInt(Short.MaxValue), CInt(Green) + CInt(value))
            Blue = Math.Min(CInt(Short.MaxValue), CInt(Blue) + CInt(value))
            Alpha = Math.Min(CInt(Short.MaxValue), CInt(Alpha) + CInt(value))
        End Sub
    End Structure


    Public Class FilesHelper
        ''' <summary>
        ''' Same search as the three-argument overload, but it reports a miss to the user.
        ''' </summary>
        Public Shared Function FindingFileName(path As String, name As String) As String

            Return FindingFileName(path, name, True)

        End Function

        ''' <summary>
        ''' Tries path\name first, then inserts one more ApplicationPath segment before name on each
        ''' of 11 attempts (i from 0 to 10). It returns the first path that exists, or "" when none
        ''' do, so callers must check for the empty string.
        ''' </summary>
        Public Shared Function FindingFileName(path As String, name As String, showMessage As Boolean) As String
            Dim newPath As String = "\"
            For i As Integer = 0 To 10
                If File.Exists(path & newPath & name) Then
                    Return path & newPath & name

                Else
                    newPath = newPath & ApplicationPath & "\"
                End If
            Next

            If showMessage Then
                MessageBox.Show("File " & name & " is not found", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' Pairs a product name with a bought flag, both readable and writable.
    ''' </summary>
    Private Class CheckList
        Public Sub New(productName As String, isBought As Boolean)
            m_product = productName
            m_bought = isBought
        End Sub

        Public Property Product() As String
            Get
                Return m_product
            End Get
            Set(value As String)
                m_product = Value
            End Set
        End Property
        Private m_product As String
        Public Property Bought() As Boolean
            Get
                Return m_bought
            End Get
            Set(value As Boolean)
                m_bought = Value
            End Set
        End Property
        Private m_bought As Boolean
    End Class

    Private Sub btnOpenCSVFile_Click(sender As Object, e As EventArgs) Handles btnOpenCSVFile.Click
        Try
            Dim FileName As String = ""

            ' Output goes under C:\HawkEye\NAV for the current well, and the export runs only when
            ' CheckFolderPath returns True. The folder text in FileName is then extended with the
            ' CSV name.
            If QuickSurveyCalculator.CheckFolderPath("C:\HawkEye\NAV\", LT_Viewer.curJob.wellname, FileName) Then
                FileName = LocalPath(FileName & "\AllSurveys_Analysis.csv")
                Dim wr As New StreamWriter(FileName)

                Dim line As String = ""
                For R As Integer = 0 To gridMY.DataRows.Count - 1
                    Dim line2 As String
                    ' The header is built only while handling row 0, so an empty grid writes an
                    ' empty file with no header.
                    If R = 0 Then
                        For cl = 0 To gridMY.Columns.Count - 1
                            If gridMY.Columns(cl).Visible = True Then
                                line = line & gridMY.Columns(cl).Title & ","
                            End If
                        Next
                        line = line.TrimEnd(",")
                        line = line & vbCrLf
                    End If

                    line2 = ""
                    ' Each cell is matched to the column at the same index, so only cells of
                    ' visible columns are written and the row order follows the column order.
                    For cl = 0 To gridMY.DataRows(R).Cells.Count - 1
                        If gridMY.Columns(cl).Visible = True Then
                            line2 = line2 & (gridMY.DataRows(R).Cells(cl).Value & ",")
                        End If
                    Next
                    line = line & line2.TrimEnd(",") & vbCrLf
                Next
                ' TrimEnd treats vbCrLf as a set of characters, so it strips every trailing CR and
                ' LF.
                line = line.TrimEnd(vbCrLf)
                wr.Write(line)
                wr.Close()

                If System.IO.File.Exists(FileName) = True Then
                    ' Opens the written file with whatever program the shell associates with .csv.
                    System.Diagnostics.Process.Start(FileName)
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "btnOpenCSVFile_Click")
            End If

        End Try

    End Sub

    Private Sub cmbGradientChannel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGradientChannel.SelectedIndexChanged
        If blnForm3DLoading Then Exit Sub

        Try
            ' Focus moves to the 3D picture before the change is applied.
            Picture0.Select()
            Picture0.Focus()

            ' Indices 0 to 5 map to R, G, B, A, Heat and HeatAlt. Any other index, such as -1 when
            ' nothing is selected, leaves intChannelGradient unchanged, but the slides and
            ' materials are still refreshed.
            Select Case cmbGradientChannel.SelectedIndex
                Case 0
                    intChannelGradient = Channels.R
                Case 1
                    intChannelGradient = Channels.G
                Case 2
                    intChannelGradient = Channels.B
                Case 3
                    intChannelGradient = Channels.A
                Case 4
                    intChannelGradient = Channels.Heat
                Case 5
                    intChannelGradient = Channels.HeatAlt
            End Select


            ChangeAllSlidesForTF()
            ChangeMaterialsForVirtualCurve()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "cmbActInput_TextChanged")
            End If
        Finally
            ' Runs whether the update succeeds or throws.
            CurDrillModeChangedByNAV = False
        End Try
    End Sub

    Private Sub Form3D_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Lets pending window messages, such as painting, be processed as soon as the form is
        ' shown.
        Application.DoEvents()
    End Sub

    Private Sub txtMessagesLists_Click(sender As Object, e As EventArgs) Handles txtMessagesList2.Click
        Try

            Dim str1 As String = txtMessagesList.Rtf
            ' The color index is taken from the digits in the four characters just before the
            ' first "....". For example, "\cf3 ...." yields "cf3 " and then 3. If the marker is
            ' missing, k becomes -5, Substring throws, and the error is only logged.
            Dim k As Integer = str1.IndexOf("....") - 4
            Dim str2 As String = str1.Substring(k, 4)
            Dim sb As New System.Text.StringBuilder(str2.Length)
            For Each c As Char In str2
                If Char.IsDigit(c) Then
                    sb.Append(c)
                End If
            Next
            Dim CurColorIndex1 As Integer = Integer.Parse(sb.ToString())

            ' A second index is read in the same way from before the first "__".
            k = str1.IndexOf("__") - 4
            str2 = str1.Substring(k, 4)
            sb = New System.Text.StringBuilder(str2.Length)
            For Each c As Char In str2
                If Char.IsDigit(c) Then
                    sb.Append(c)
                End If
            Next
            Dim CurColorIndex2 As Integer = Integer.Parse(sb.ToString())

            ' Every run formatted as "\cf<second>\b" is switched to the first color, and the same
            ' RTF is then copied into the second list.
            txtMessagesList.Rtf = Replace(txtMessagesList.Rtf, "\cf" & CurColorIndex2 & "\b", "\cf" & CurColorIndex1 & "\b")
            txtMessagesList2.Rtf = txtMessagesList.Rtf

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "txtMessagesLists_Click")
            End If
        End Try
    End Sub

    Private Sub Picture0_SizeChanged(sender As Object, e As EventArgs) Handles Picture0.SizeChanged
        Try
            If blnForm3DLoading Then Exit Sub
            ' Re-renders view 0 for the new size, except while the form is still loading.
            RenderTV(0, True)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Picture0_SizeChanged")
            End If
        End Try
    End Sub


    Public Sub GetDataFromTblJobCasingToTblWellpathCasing(CurWellID As Integer)
        Try
            ' Loads the casing rows for CurWellID into DataSet_Target.tblWellPathCasing through
            ' the table adapter.
            TblWellPathCasingTableAdapter.FillByWellID(DataSet_Target.tblWellPathCasing, CurWellID)
            If DataSet_Target.tblWellPathCasing.Rows.Count > 0 Then
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetDataFromTblJobCasingToTblWellpathCasing")
            End If
        End Try
    End Sub


    Public Sub PerformZoom(Value As Integer)
        Try

            Dim obj As Object = Nothing
            ' ExecWB is called late-bound on the browser's ActiveX object. With
            ' OLECMDID_OPTICAL_ZOOM, Value is the zoom percentage.
            Dim WEB As Object = WebBrowser1.ActiveXInstance
            WEB.ExecWB(Exec.OLECMDID_OPTICAL_ZOOM, execOpt.OLECMDEXECOPT_PROMPTUSER, Value, IntPtr.Zero)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' InitialZoom holds the running level. Each click raises it by 10 (for example, 100
        ' becomes 110) and reapplies it.
        InitialZoom += 10
        PerformZoom(InitialZoom)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Lowers the shared zoom level by 10 and reapplies it.
        InitialZoom = InitialZoom - 10
        PerformZoom(InitialZoom)
    End Sub
End Class
