Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Runs the business classes' queries on the PharmacyStore connection string of web.config. The
    ''' values are bound in order to the parameters @p0, @p1 and so on.
    ''' </summary>
    Friend Module DataAccess

        Private Function CreateCommand(ByVal sql As String, ByVal connection As NpgsqlConnection, ByVal values() As Object) As NpgsqlCommand
            Dim command As New NpgsqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return command
        End Function

        Private Function CreateConnection() As NpgsqlConnection
            Return New NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PharmacyStore").ConnectionString)
        End Function

        Public Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using connection As NpgsqlConnection = CreateConnection(), adapter As New NpgsqlDataAdapter(CreateCommand(sql, connection, values))
                adapter.Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>The first column of the first row, DBNull where there is no row or no value.</summary>
        Public Function GetValue(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Using connection As NpgsqlConnection = CreateConnection(), command As NpgsqlCommand = CreateCommand(sql, connection, values)
                connection.Open()
                Return If(command.ExecuteScalar(), DBNull.Value)
            End Using
        End Function

    End Module

End Namespace
