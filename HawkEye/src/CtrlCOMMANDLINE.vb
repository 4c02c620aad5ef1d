Namespace Global.HawkEyeCommandline
    ''' <summary>
    ''' The command line under the 3D view. A line naming an object type (TARGET, WELLPATH,
    ''' STRUCTURE, SLOT, JOB, PROJECT, TARGETPLANE, OBJECT) adds the parameter type "&lt;#TYPE&gt;" and
    ''' raises CheckCommand with the tokens entered so far and "TYPE:", joined by "|"; the host puts the
    ''' choices in arrObject and they are listed for picking. "OPTION:x" sets strSelectedOption;
    ''' any other line ("T1:name,...") is kept as a token. Escape clears the command.
    ''' </summary>
    Public Class CtrlCOMMANDLINE
        Inherits UserControl

        Public Event CheckCommand(ByVal strCommand As String)
        Public Typearray As String() = {}
        Public Parmcnt As Integer
        Public arrObject As String() = {}
        Public COMMANDS As String() = {}
        Public strSelectedOption As String = ""
        Private ReadOnly Tokens As New List(Of String)
        Private WithEvents txtCommand As New TextBox With {.Dock = DockStyle.Bottom}
        Private WithEvents lstChoices As New ListBox With {.Dock = DockStyle.Fill}
        Private Shared ReadOnly Types As String() = {"TARGET", "TARGETPLANE", "WELLPATH", "STRUCTURE", "SLOT", "JOB", "PROJECT", "OBJECT"}

        Public Sub New()
            Height = 90
            Controls.Add(lstChoices)
            Controls.Add(txtCommand)
        End Sub

        Public ReadOnly Property IsFocusing As Boolean
            Get
                Return txtCommand.Focused OrElse lstChoices.Focused
            End Get
        End Property

        Private Sub txtCommand_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCommand.KeyDown
            If e.KeyCode = Keys.Escape Then
                Tokens.Clear()
                Parmcnt = 0
                Typearray = {}
                strSelectedOption = ""
                lstChoices.Items.Clear()
                txtCommand.Clear()
            ElseIf e.KeyCode = Keys.Enter AndAlso txtCommand.Text.Trim <> "" Then
                Dim line As String = txtCommand.Text.Trim
                txtCommand.Clear()
                e.SuppressKeyPress = True
                If line.ToUpper.StartsWith("OPTION:") Then
                    strSelectedOption = line.Substring(7).Trim.ToUpper
                ElseIf Array.IndexOf(Types, line.ToUpper) >= 0 Then
                    Parmcnt += 1
                    ReDim Preserve Typearray(Parmcnt - 1)
                    Typearray(Parmcnt - 1) = "<#" & line.ToUpper & ">"
                    arrObject = {}
                    RaiseEvent CheckCommand(String.Join("|", Tokens.Concat({line.ToUpper & ":"})))
                    lstChoices.Items.Clear()
                    lstChoices.Items.AddRange(arrObject.Where(Function(s) s IsNot Nothing).ToArray)
                Else
                    Tokens.Add(line)
                End If
            End If
        End Sub

        Private Sub lstChoices_DoubleClick(sender As Object, e As EventArgs) Handles lstChoices.DoubleClick
            If lstChoices.SelectedItem IsNot Nothing Then txtCommand.Text = CStr(lstChoices.SelectedItem)
            txtCommand.Focus()
        End Sub
    End Class
End Namespace
