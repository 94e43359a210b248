Namespace DBHelper

    ''' <summary>
    ''' Database access shared by the screens. dsnCompType names the provider and dsnCompStr holds
    ''' the connection string; both are set at start from the settings. The database speaks the
    ''' MySQL dialect (MariaDB), reached through MySql.Data.
    ''' </summary>
    Public Module DBFunctions
        Public dsnCompType As String = "MySql.Data.MySqlClient"
        Public dsnCompStr As String = ""

        ''' <summary>
        ''' Runs a query and returns its rows. Values may be passed after the query as the
        ''' parameters @p0, @p1, ... in that order. A failed query gives an empty table, never
        ''' Nothing, and its error is written to the error output.
        ''' </summary>
        Public Function getdata(ByVal dsnType As String, ByVal dsnStr As String, ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Try
                Using conn As New MySqlConnection(dsnStr), adapter As New MySqlDataAdapter(NewCommand(conn, sql, values))
                    adapter.Fill(table)
                End Using
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message & " [" & sql & "]")
            End Try
            Return table
        End Function

        ''' <summary>
        ''' Runs a statement, with parameters as for getdata. Returns "" on success, else the
        ''' error text.
        ''' </summary>
        Public Function exec_sql(ByVal dsnType As String, ByVal dsnStr As String, ByVal sql As String, ByVal ParamArray values() As Object) As String
            Try
                Using conn As New MySqlConnection(dsnStr), cmd As MySqlCommand = NewCommand(conn, sql, values)
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>Whether a row of the table matches the condition.</summary>
        Public Function check_tranexist(ByVal dsnType As String, ByVal dsnStr As String, ByVal table As String, ByVal condition As String) As Boolean
            Return getdata(dsnType, dsnStr, "select 1 from " & table & " where " & condition & " limit 1").Rows.Count > 0
        End Function

        ''' <summary>The branch row of that code, with its name in brandesc.</summary>
        Public Function GetADBranches(ByVal brancode As String) As DataTable
            Return getdata(dsnCompType, dsnCompStr, "select brancode, brandesc from adbranch where brancode=@p0", Val(brancode))
        End Function

        Private Function NewCommand(ByVal conn As MySqlConnection, ByVal sql As String, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, conn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function
    End Module

End Namespace
