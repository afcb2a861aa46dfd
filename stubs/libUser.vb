' Stand-in for the maker's library libUser, which is not to be had: clsTVVReg stands in for the
' remote service and runs the SQL on the MariaDB server that stubs/db.sh starts, through MySqlConnector.
' The connection string is the setting GSPXX_DB (an environment variable), which stubs/db.sh prints.
Namespace libUser
    Public Class clsTVVReg
        Private strConnection As String = Environment.GetEnvironmentVariable("GSPXX_DB")

        ' MariaDB lacks T-SQL's "select TOP n ..." and "execute NAME"
        Private Shared Function ToMariaDb(ByVal strSql As String) As String
            strSql = Regex.Replace(strSql, "^\s*execute\s+(\w+)\s*$", "call $1", RegexOptions.IgnoreCase)
            Dim mTop As Match = Regex.Match(strSql, "^\s*select\s+top\s+(\d+)\s", RegexOptions.IgnoreCase)
            If mTop.Success Then strSql = "select " & strSql.Substring(mTop.Length) & " limit " & mTop.Groups(1).Value
            Return strSql
        End Function

        Public Function GetDataSet(ByVal strSql As String, ByVal strTableName As String) As DataSet
            Try
                Dim dsOut As New DataSet
                Using conn As New MySqlConnection(strConnection)
                    Dim da As New MySqlDataAdapter(ToMariaDb(strSql), conn)
                    da.Fill(dsOut, strTableName)
                End Using
                Return dsOut
            Catch ex As Exception
                PCLASS_B001.pub.clsTTrace.TraceError(ex)
                Return Nothing
            End Try
        End Function

        Public Function ExecuteSQL(ByVal strSql As String) As Integer
            Using conn As New MySqlConnection(strConnection)
                conn.Open()
                Return New MySqlCommand(ToMariaDb(strSql), conn).ExecuteNonQuery()
            End Using
        End Function

        ' inserts the row's non-null columns into strTableName, or into the row's own table where it is ""
        Public Function InsertRowData(ByVal rowIn As DataRow, ByVal strTableName As String) As Integer
            If strTableName.Length = 0 Then strTableName = rowIn.Table.TableName
            Using conn As New MySqlConnection(strConnection)
                Dim cmd As New MySqlCommand("", conn)
                Dim strColumns As New List(Of String), strValues As New List(Of String)
                For Each col As DataColumn In rowIn.Table.Columns
                    If Not IsDBNull(rowIn(col)) Then
                        strColumns.Add("`" & col.ColumnName & "`")
                        strValues.Add("@p" & strValues.Count)
                        cmd.Parameters.AddWithValue(strValues.Last(), rowIn(col))
                    End If
                Next
                cmd.CommandText = "insert into `" & strTableName & "` (" & String.Join(",", strColumns) & ") values (" & String.Join(",", strValues) & ")"
                conn.Open()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
    End Class

    Public Class dsDictSplb
        Inherits DataSet
    End Class
End Namespace
