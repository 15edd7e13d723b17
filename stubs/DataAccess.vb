' Stand-in for the maker's TTDataAccess framework: the one place that opens the loan database.
' The loan database's server cannot run here; SQLite (Microsoft.Data.Sqlite) replaces it, on the
' file named by the environment variable WELNONO_DB. Values go in as parameters @p0, @p1, ...
Imports Microsoft.Data.Sqlite

Namespace TTDataAccess.FRW.TTDataAccess
    Public Class DataAccess
        Private Function FnCommand(ByVal conn As SqliteConnection, ByVal strSql As String, ByVal values() As Object) As SqliteCommand
            Dim cmd As SqliteCommand = conn.CreateCommand()
            cmd.CommandText = strSql
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Private Function FnOpen() As SqliteConnection
            Dim conn As New SqliteConnection("Data Source=" & Environment.GetEnvironmentVariable("WELNONO_DB"))
            conn.Open()
            Return conn
        End Function

        ' Runs a query and returns its rows; every column comes back as text.
        Public Function FnGetDataTable(ByVal strSql As String, ByVal ParamArray values() As Object) As DataTable
            Using conn As SqliteConnection = FnOpen(), rdr As SqliteDataReader = FnCommand(conn, strSql, values).ExecuteReader()
                Dim dt As New DataTable("Table")
                For i As Integer = 0 To rdr.FieldCount - 1
                    dt.Columns.Add(rdr.GetName(i), GetType(String))
                Next
                While rdr.Read()
                    Dim row As DataRow = dt.NewRow()
                    For i As Integer = 0 To rdr.FieldCount - 1
                        If Not rdr.IsDBNull(i) Then row(i) = Convert.ToString(rdr.GetValue(i), Globalization.CultureInfo.InvariantCulture)
                    Next
                    dt.Rows.Add(row)
                End While
                Return dt
            End Using
        End Function

        ' Runs a statement that changes data and returns the number of rows it touched.
        Public Function FnExecNonQuery(ByVal strSql As String, ByVal ParamArray values() As Object) As Integer
            Using conn As SqliteConnection = FnOpen()
                Return FnCommand(conn, strSql, values).ExecuteNonQuery()
            End Using
        End Function
    End Class
End Namespace
