Namespace Cylaza.Sysatro.CAS.SqlDataLayer

    ' The database behind the Domain classes: SQLite, connection string "CAS" of web.config.
    ' The values are bound to @p0, @p1, ... in their order.
    Public Class SqlHelper

        ''' <summary>
        ''' Each call opens a new connection from the "CAS" connection string. The caller owns both
        ''' the command and its connection and must dispose them.
        ''' </summary>
        Private Shared Function NewCommand(sql As String, values() As Object) As SqliteCommand
            Dim connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            connection.Open()
            Dim command As New SqliteCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                ' A Nothing value is bound as DBNull, so the column gets SQL NULL.
                command.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return command
        End Function

        Public Shared Function GetDataTable(sql As String, ParamArray values() As Object) As DataTable
            ' The connection is disposed together with the command, so it is closed even when the
            ' query throws.
            Using command As SqliteCommand = NewCommand(sql, values), connection As SqliteConnection = command.Connection
                Dim table As New DataTable
                ' Fill leaves an already open connection open, so closing it is left to the Using
                ' block.
                Call New SqliteDataAdapter(command).Fill(table)
                Return table
            End Using
        End Function

        Public Shared Function ExecuteScalar(sql As String, ParamArray values() As Object) As Object
            Using command As SqliteCommand = NewCommand(sql, values), connection As SqliteConnection = command.Connection
                ' Returns the first column of the first row, or Nothing when there are no rows.
                Return command.ExecuteScalar()
            End Using
        End Function

        Public Shared Function ExecuteNonQuery(sql As String, ParamArray values() As Object) As Integer
            Using command As SqliteCommand = NewCommand(sql, values), connection As SqliteConnection = command.Connection
                ' Returns the number of rows changed. SaveNursingNote reads this count to detect
                ' that no note matched.
                Return command.ExecuteNonQuery()
            End Using
        End Function

    End Class

End Namespace
