Imports System.Configuration
Imports Mono.Data.Sqlite

Namespace Passwordstate

    ''' <summary>
    ''' The application's database: SQLite, through Mono.Data.Sqlite, at the connection string
    ''' named Database in web.config. Statements take their values as ? parameters, in order.
    ''' </summary>
    Public NotInheritable Class Database

        ''' <summary>
        ''' Opens a new connection for every call and hands it back through the command, so the
        ''' caller must dispose both, as Query and Execute do. Each value becomes one unnamed
        ''' parameter bound to the ? marks in order, so a statement with two ? needs two values.
        ''' %NAME% variables in the connection string are expanded first.
        ''' </summary>
        Private Shared Function CreateCommand(sql As String, values As Object()) As SqliteCommand
            Dim connection As New SqliteConnection(Environment.ExpandEnvironmentVariables(ConfigurationManager.ConnectionStrings("Database").ConnectionString))
            connection.Open()
            Dim command As New SqliteCommand(sql, connection)
            For Each value As Object In values
                command.Parameters.Add(New SqliteParameter() With {.Value = value})
            Next
            Return command
        End Function

        Public Shared Function Query(sql As String, ParamArray values As Object()) As DataTable
            ' Disposing the connection in the same Using closes it even when the statement throws.
            Using command As SqliteCommand = CreateCommand(sql, values), connection As SqliteConnection = command.Connection
                Dim table As New DataTable()
                Call New SqliteDataAdapter(command).Fill(table)
                Return table
            End Using
        End Function

        Public Shared Sub Execute(sql As String, ParamArray values As Object())
            Using command As SqliteCommand = CreateCommand(sql, values), connection As SqliteConnection = command.Connection
                command.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
