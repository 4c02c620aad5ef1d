' Part of Form3D that declares control fields and adds four helpers: one turns text into
' file-name-safe text, one loads cursors from files, one makes sure tblVector in a local ISCWSA
' database holds an 's' row, and one switches three tab controls to owner-drawn headers.
' CreateCursor records every native cursor handle it loads in a list. The list is created on first
' use, together with a handler on the form's Disposed event, and that handler later destroys the
' recorded handles. CheckSvectorForTblVector runs only when GoodISCWSAConnect is True and routes
' all opening and closing through OpenSQL_Connection and CloseSQL_Connection.
Imports System.Management
Imports Shell32
Imports Ab3d
Imports Ab3d.DirectX
Imports Ab3d.DirectX.Models
Imports Ab3d.Extensions.Forms
Imports Ab3d.Common
Imports Ab3d.Interaction
Imports Ab3d.Visuals
Imports SmartPropertyGrid
Imports System.Security.Cryptography

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets methods in Form3D handle these controls' events through Handles clauses.
    ''' </summary>
    Friend WithEvents cellColumnManagerRow4RotateROP As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellInsertionRow3SlideROP As Xceed.Grid.InsertionCell
    Friend WithEvents cellInsertionRow3RotateROP As Xceed.Grid.InsertionCell
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents txtMessagesList2 As System.Windows.Forms.RichTextBox
    Friend WithEvents chkShowDrillHole As System.Windows.Forms.CheckBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel42 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtMessage2 As System.Windows.Forms.TextBox
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents btnSendMessage2 As System.Windows.Forms.Button
    Friend WithEvents Label98 As System.Windows.Forms.Label
    Friend WithEvents cmbMessageSince2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label169 As System.Windows.Forms.Label
    Friend WithEvents cmbMessageType2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label176 As System.Windows.Forms.Label
    Friend WithEvents cmbReceiver2 As System.Windows.Forms.ComboBox
    Friend WithEvents btnAddMessage As System.Windows.Forms.Button
    Friend WithEvents btnReloadVC As System.Windows.Forms.Button
    Friend WithEvents chkUseHighSideForFrame As System.Windows.Forms.CheckBox
    Friend WithEvents chkFloatFrame As System.Windows.Forms.CheckBox
    Friend WithEvents chkStaticFrame As System.Windows.Forms.CheckBox
    Friend WithEvents btnRefreshVC As System.Windows.Forms.Button
    Friend WithEvents txtTimeSpanActivity As System.Windows.Forms.Label
    Friend WithEvents pnlCurveMenu As System.Windows.Forms.Panel
    Friend WithEvents pnlBot3DForNAV As Panel
    Friend WithEvents txtRS_TF_VC As TextBox
    Friend WithEvents lblMotorYield As Label
    Friend WithEvents chkRotarySteerable As System.Windows.Forms.CheckBox
    Friend WithEvents tblLayout_RS_TF As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlShowSlideTFO As System.Windows.Forms.Panel
    Friend WithEvents chkFromLastSurvey As System.Windows.Forms.CheckBox
    Friend WithEvents Panel20 As Panel
    Friend WithEvents txtStartMDDriller As TextBox
    Friend WithEvents txtTargetTFDriller As TextBox
    Friend WithEvents txtEndMDDriller As TextBox
    Friend WithEvents txtActDriller As TextBox
    Friend WithEvents lblTargetTF As Label
    Friend WithEvents pnlWinSurv3 As Panel
    Friend WithEvents btnCallWinSurv3 As Button
    Friend WithEvents btnHydraulics As Button
    Friend WithEvents TblJobPumpsHydraulicsTableAdapter As Dataset_TargetTableAdapters.tblJobPumpsHydraulicsTableAdapter
    Friend WithEvents btnSendJobToServer As Button
    Friend WithEvents WebBrowser1 As WebBrowser
    Friend WithEvents Button2 As Button
    Friend WithEvents Button1 As Button

    ''' <summary>
    ''' Replaces every character that IO.Path.GetInvalidFileNameChars reports, plus comma, period
    ''' and '#', with an underscore. For example, "Well 1/2.A#3" becomes "Well 1_2_A_3". Because
    ''' periods are replaced too, an extension in the input is not kept: "report.txt" becomes
    ''' "report_txt".
    ''' </summary>
    Private Function RemoveIllegalCharacters(ByVal StringtoCheck As String) As String
        Dim invalidChars() As Char = IO.Path.GetInvalidFileNameChars()
        Dim result As String = StringtoCheck
        For i As Integer = 0 To invalidChars.Length - 1
            result = result.Replace(CStr(invalidChars(i)), "_")
        Next
        result = result.Replace(",", "_")
        result = result.Replace(".", "_")
        result = result.Replace("#", "_")
        Return result
    End Function

    ' for cursors
    Private Declare Function LoadCursorFromFile Lib "user32.dll" Alias "LoadCursorFromFileA" (ByVal filename As String) As Integer
    Private Declare Function DestroyCursor Lib "user32.dll" (ByVal hCursor As IntPtr) As Boolean
    ''' <summary>
    ''' Stays Nothing until the first CreateCursor call, then holds each handle given to a Cursor so
    ''' the handles can be destroyed when the form is disposed.
    ''' </summary>
    Private loadedCursors As System.Collections.Generic.List(Of IntPtr)
    ' Create cursor from file
    Dim new_cursor As IntPtr
    ''' <summary>
    ''' Loads a cursor file through the Win32 API and wraps the handle in a WinForms Cursor. The
    ''' handle is kept in the form-level new_cursor field, which each call overwrites.
    ''' </summary>
    Private Function CreateCursor(ByVal filename As String) As Cursor
        ' Create the cursor.
        new_cursor = CType(LoadCursorFromFile(filename), IntPtr)

        Dim the_cursor As Cursor = New Cursor(new_cursor)
        ' Only the first call creates the list and attaches ReleaseLoadedCursors, so the Disposed
        ' handler is subscribed a single time however many cursors are loaded.
        If loadedCursors Is Nothing Then
            loadedCursors = New System.Collections.Generic.List(Of IntPtr)
            AddHandler Me.Disposed, AddressOf ReleaseLoadedCursors
        End If
        loadedCursors.Add(new_cursor)
        Return the_cursor
    End Function

    ''' <summary>
    ''' Runs on Disposed and destroys each recorded handle. Clearing the list afterwards means a
    ''' later call finds no handles to destroy again.
    ''' </summary>
    Private Sub ReleaseLoadedCursors(ByVal sender As Object, ByVal e As EventArgs)
        For Each handle As IntPtr In loadedCursors
            DestroyCursor(handle)
        Next
        loadedCursors.Clear()
    End Sub

    Public Event TreeView_ItemExpandChanging As TreeView_ItemExpandChangingEventHandler

    Private WithEvents T_D As SD_TDragPlugin.SD_TDragPlugin

    ''' <summary>
    ''' Makes sure tblVector holds a row whose Vector is 's', described as the ISCWSA depth error
    ''' for offshore jobs. It queries first and inserts only when no such row exists, so repeated
    ''' calls add no duplicate rows. The connection string joins strSQLLocalDB with the path of
    ''' ISCWSA.mdf in the application folder.
    ''' </summary>
    Public Sub CheckSvectorForTblVector()
        Try

            If GoodISCWSAConnect = True Then

                Using sqlConnection1 As New SqlClient.SqlConnection(strSQLLocalDB & ApplicationPath & "\ISCWSA.mdf")

                    Dim cmd As SqlClient.SqlCommand
                    Dim reader As SqlClient.SqlDataReader
                    Dim stQuery As String
                    stQuery = "SELECT Vector FROM tblVector WHERE Vector = 's'"
                    OpenSQL_Connection(sqlConnection1)
                    cmd = New SqlClient.SqlCommand(stQuery, sqlConnection1)

                    ' Tries OpenSQL_Connection again if the first attempt left the connection
                    ' closed, because ExecuteReader needs an open connection.
                    If sqlConnection1.State = ConnectionState.Closed Then
                        OpenSQL_Connection(sqlConnection1)
                    End If

                    reader = cmd.ExecuteReader()

                    If reader.HasRows Then

                        ' The reader is closed before the connection is closed. Since the row
                        ' already exists, nothing more is done.
                        reader.Close()
                        CloseSQL_Connection(sqlConnection1)
                    Else
                        reader.Close()
                        CloseSQL_Connection(sqlConnection1)

                        ' Reopens the closed connection for the INSERT. The Using block disposes
                        ' the connection when the method leaves it.
                        OpenSQL_Connection(sqlConnection1)
                        ' SQL statement  
                        Dim sql As String = "INSERT INTO [tblVector]([Vector],[Description]) VALUES ('s', 'Depth error (ISCWSA) for Offshore job')"

                        Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, sqlConnection1)
                        command.ExecuteNonQuery()
                    End If

                End Using
            End If
        Catch ex As Exception

            ' Errors are logged and swallowed, not rethrown. A message with the stack trace is
            ' shown only in DebugMode.
            LogException(ex)
            If DebugMode = True Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Check s vector")
        End Try

    End Sub


    ''' <summary>
    ''' Makes the ribbon tab control and both side tab controls paint their tab headers through
    ''' DrawTabItem, and tints the form background.
    ''' </summary>
    Public Sub RepaintKeyContainers()
        Try

            ' WinForms raises DrawItem only when DrawMode is an owner-draw mode, so these settings
            ' must be in place for the handlers below to be called.
            Me.c1Ribbon1.DrawMode = Windows.Forms.TabDrawMode.OwnerDrawFixed
            Me.LeftTab.DrawMode = Windows.Forms.TabDrawMode.OwnerDrawFixed
            Me.RightTab.DrawMode = Windows.Forms.TabDrawMode.OwnerDrawFixed

            Me.BackColor = Color.PaleGoldenrod

            AddHandler c1Ribbon1.DrawItem, New System.Windows.Forms.DrawItemEventHandler(AddressOf DrawTabItem)
            AddHandler LeftTab.DrawItem, New System.Windows.Forms.DrawItemEventHandler(AddressOf DrawTabItem)
            AddHandler RightTab.DrawItem, New System.Windows.Forms.DrawItemEventHandler(AddressOf DrawTabItem)

        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "RepaintKeyContainers")

        End Try
    End Sub


End Class
