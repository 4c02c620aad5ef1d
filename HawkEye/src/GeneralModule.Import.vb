Option Strict Off
Imports System.Data.Odbc
Imports System.Data.SqlClient

''' <summary>Copying rows into a table of a LocalDB project file, replacing the rows they stand for.</summary>
Partial Module GeneralModule
    ''' <summary>The values of a SQL list as the callers write it ("'a','b'" or "1,2"), without quotes.</summary>
    Private Function ListValues(ByVal Values As String) As List(Of String)
        Return Values.Split(","c).Select(Function(v) v.Trim).Where(Function(v) v <> "").
            Select(Function(v) If(v.StartsWith("'") AndAlso v.EndsWith("'") AndAlso v.Length > 1, v.Substring(1, v.Length - 2).Replace("''", "'"), v)).ToList
    End Function

    ''' <summary>"[Field] IN (@p0, @p1, ...)" or "[Field] = @p0", with the values added to Command.</summary>
    Private Function FilterText(ByVal Command As IDbCommand, ByVal Field As String, ByVal Values As List(Of String), ByVal Marker As String) As String
        Dim names As New List(Of String)
        For i As Integer = 0 To Values.Count - 1
            Dim p As IDbDataParameter = Command.CreateParameter
            p.ParameterName = "@p" & i
            p.Value = Values(i)
            Command.Parameters.Add(p)
            names.Add(If(Marker = "", p.ParameterName, Marker))
        Next
        Return "[" & Field & "] IN (" & String.Join(", ", names) & ")"
    End Function

    ''' <summary>
    ''' Puts the rows of Source into TableName of the LocalDB file DestFile: the rows whose FilterField
    ''' (or FieldName when FilterField is empty) is in the list Values are deleted first.
    ''' Operator and CloseText are the "IN (" and ")" around the list.
    ''' </summary>
    Public Sub PerformImportToSql(ByVal Source As DataTable, ByVal DestFile As String, ByVal TableName As String, ByVal FieldName As String,
                                  ByVal [Operator] As String, ByVal Values As String, ByVal CloseText As String, ByVal FilterField As String)
        If Source Is Nothing Then Return
        Using con As New SqlConnection(strSQLLocalDB & DestFile)
            Try
                con.Open()
                ReplaceRows(con, Source, TableName, If(FilterField <> "", FilterField, FieldName), ListValues(Values), True)
            Catch ex As Exception
                LogException(ex, "PerformImportToSql " & TableName, "")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Copies the rows of TableName of an Access file whose FieldName matches Value (Operator "="
    ''' or "IN (") into the same table of the LocalDB file DestFile; with blnAppend False the rows
    ''' that match there are deleted first. CloseText closes an "IN (" list; FilterField, when given,
    ''' is the column matched in DestFile.
    ''' </summary>
    Public Sub PerformImportToSql(ByVal AccessConnection As OdbcConnection, ByVal SourceFile As String, ByVal DestFile As String, ByVal TableName As String,
                                  ByVal FieldName As String, ByVal [Operator] As String, ByVal Value As String, ByVal CloseText As String,
                                  ByVal FilterField As String, ByVal blnAppend As Boolean)
        Dim values As List(Of String) = ListValues(Value)
        Dim table As New DataTable(TableName)
        Try
            If AccessConnection.State <> ConnectionState.Open Then
                AccessConnection.ConnectionString = connToWS2 & """" & SourceFile & """"
                AccessConnection.Open()
            End If
            Using cmd As New OdbcCommand
                cmd.Connection = AccessConnection
                cmd.CommandText = "SELECT * FROM [" & TableName & "] WHERE " & FilterText(cmd, FieldName, values, "?")
                Using da As New OdbcDataAdapter(cmd)
                    da.Fill(table)
                End Using
            End Using
            Using con As New SqlConnection(strSQLLocalDB & DestFile)
                con.Open()
                ReplaceRows(con, table, TableName, If(FilterField <> "", FilterField, FieldName), values, Not blnAppend)
            End Using
        Catch ex As Exception
            LogException(ex, "PerformImportToSql " & TableName, SourceFile)
        End Try
    End Sub

    Private Sub ReplaceRows(ByVal con As SqlConnection, ByVal Source As DataTable, ByVal TableName As String, ByVal FilterField As String,
                            ByVal Values As List(Of String), ByVal blnDelete As Boolean)
        If blnDelete AndAlso Values.Count > 0 Then
            Using cmd As New SqlCommand
                cmd.Connection = con
                cmd.CommandText = "DELETE FROM [" & TableName & "] WHERE " & FilterText(cmd, FilterField, Values, "")
                cmd.ExecuteNonQuery()
            End Using
        End If
        If Source.Rows.Count = 0 Then Return
        Using bulk As New SqlBulkCopy(con, SqlBulkCopyOptions.KeepIdentity, Nothing)
            bulk.DestinationTableName = "[" & TableName & "]"
            For Each c As DataColumn In Source.Columns
                bulk.ColumnMappings.Add(c.ColumnName, c.ColumnName)
            Next
            bulk.WriteToServer(Source)
        End Using
    End Sub
End Module
