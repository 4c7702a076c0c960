Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>Reads and writes the database named by the connection string "CAS" in web.config.</summary>
    Friend Module DataAccess
        Function OpenConnection() As NpgsqlConnection
            Dim connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            connection.Open()
            Return connection
        End Function

        ''' <summary>A command whose @p0, @p1, ... take the values in that order (Nothing as NULL).</summary>
        Function NewCommand(ByVal connection As NpgsqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As NpgsqlCommand
            Dim command As New NpgsqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return command
        End Function

        Function GetTable(ByVal tableName As String, ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable(tableName)
            Using connection As NpgsqlConnection = OpenConnection()
                Call New NpgsqlDataAdapter(NewCommand(connection, sql, values)).Fill(table)
            End Using
            Return table
        End Function
    End Module
End Namespace
