Imports System.IO
Imports System.Net.Http
Imports Mono.Data.Sqlite
Imports NUnit.Framework

''' <summary>
''' Starts the site with the start command on a test database of its own, and stops it after the
''' tests. Each test gets a fresh database made from the schema and the rows below.
''' </summary>
<SetUpFixture>
Public Class Site

    ''' <summary>
    ''' Loopback address whose port matches the PORT value that Start passes to the start script.
    ''' </summary>
    Public Const Address As String = "http://127.0.0.1:18080"
    ''' <summary>
    ''' Four levels above the test output directory, the folder that holds start.sh and src.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", ".."))
    Public Shared ReadOnly DatabaseFile As String = Path.Combine(Root, "src", "App_Data", "test.db")
    ''' <summary>
    ''' Kept from Start so that Stop can signal the same process.
    ''' </summary>
    Private Shared server As Process

    ' Twelve shared lists, so that the grid has two pages of ten, and one private list.
    Private Const TestRows As String =
        "INSERT INTO SystemSettings VALUES ('#123456', '#ffffff');" &
        "INSERT INTO Users VALUES ('admin', 'Alex', 'Admin'), ('user', 'Una', 'User');" &
        "INSERT INTO SecurityAdminRoles VALUES ('admin', 'PS Password Lists');" &
        "INSERT INTO Sites VALUES (1, 'Internal');" &
        "INSERT INTO PasswordLists VALUES (1, 'Web Servers', '\Infrastructure', 'Web ""front"", app servers', 'Shared', 1, 7, NULL, 'Rotate after each release', 'False', 'True', 'True');" &
        "WITH RECURSIVE n(i) AS (SELECT 2 UNION ALL SELECT i + 1 FROM n WHERE i < 12) " &
        "INSERT INTO PasswordLists (PasswordListID, PasswordList, TreePath, ListType, SiteID, PasswordStrengthPolicyID) SELECT i, 'List ' || substr('0' || i, -2), '\Team', 'Shared', 1, 7 FROM n;" &
        "INSERT INTO PasswordLists (PasswordListID, PasswordList, TreePath, ListType, SiteID, PasswordStrengthPolicyID) VALUES (13, 'Private Keys', '\Alex', 'Private', 1, 7);" &
        "INSERT INTO Passwords (PasswordListID, Title) VALUES (1, 'web01'), (1, 'web02');"

    <OneTimeSetUp>
    Public Sub Start()
        CreateDatabase()
        ' UseShellExecute must be False for the EnvironmentVariables set below to take effect.
        Dim start As New ProcessStartInfo("bash", Path.Combine(Root, "start.sh")) With {.UseShellExecute = False}
        start.EnvironmentVariables("PORT") = "18080"
        start.EnvironmentVariables("FCGI_PORT") = "19080"
        start.EnvironmentVariables("DATABASE_FILE") = "test.db"
        server = Process.Start(start)
        Using client As New HttpClient()
            ' Polls the sign-in page up to 120 times, one second apart, which gives the site about
            ' two minutes to come up.
            For attempt As Integer = 1 To 120
                Try
                    ' A refused connection comes through Result as an AggregateException and is
                    ' swallowed. A non-success status also falls through to the next attempt.
                    If client.GetAsync(Address & "/signin.aspx").Result.IsSuccessStatusCode Then Return
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(1000)
            Next
        End Using
        Assert.Fail("The site did not start.")
    End Sub

    <OneTimeTearDown>
    Public Sub [Stop]()
        ' kill sends SIGTERM to the bash process started in Start. This WaitForExit waits only for
        ' kill itself.
        Process.Start("kill", "-TERM " & server.Id).WaitForExit()
        ' Waits up to 30 seconds, then deletes the database even if the process has not exited.
        server.WaitForExit(30000)
        File.Delete(DatabaseFile)
    End Sub

    Public Shared Sub CreateDatabase()
        File.Delete(DatabaseFile)
        ' The schema and the rows run as one batch, so schema.sql must end with a complete
        ' statement.
        Execute(File.ReadAllText(Path.Combine(Root, "src", "App_Data", "schema.sql")) & TestRows)
    End Sub

    Public Shared Function Execute(sql As String) As Object
        ' SQLite creates the file on open when it is missing, which is how CreateDatabase gets a
        ' new database after the delete.
        Using connection As New SqliteConnection("Data Source=" & DatabaseFile)
            connection.Open()
            Using command As New SqliteCommand(sql, connection)
                ' Returns the first column of the first row, or Nothing when there is no row.
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

End Class
