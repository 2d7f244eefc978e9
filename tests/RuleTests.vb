Imports System.IO
Imports System.Text.RegularExpressions
Imports NUnit.Framework

''' <summary>
''' The rules, branches and error paths that the page's jobs rest on.
''' </summary>
<TestFixture>
Public Class RuleTests

    <SetUp>
    Public Sub FreshDatabase()
        ' The database is rebuilt before every test, so rows changed by one test never leak into
        ' another.
        Site.CreateDatabase()
    End Sub

    <Test>
    Public Sub RefusesVisitorsWithoutTheRole()
        Dim visitor As New Browser()
        visitor.Open(Browser.PageUrl)
        ' An anonymous request is redirected to sign-in with the page path URL-encoded, rather
        ' than being served.
        Assert.That(visitor.Location, [Is].EqualTo("/signin.aspx?ReturnURL=%2fadmin%2fpasswords%2fdefault.aspx"))

        ' This user signs in without the role, so the constructor's final Open of PageUrl leaves
        ' Location on the error redirect.
        Dim user As New Browser("user")
        Assert.That(user.Location, [Is].EqualTo("/error/nonsecurityadmin.aspx"))
    End Sub

    <Test>
    Public Sub RefusesMarkupInAFilter()
        Dim browser As New Browser("admin")
        browser.PostBack("RadGrid1$f$FilterTextBox_PasswordList", changes:=New Dictionary(Of String, String) From {{"RadGrid1$f$FilterTextBox_PasswordList", "<b>Web</b>"}})
        ' ASP.NET request validation rejects the markup before the page handles the postback. Body
        ' holds the error page, while Page keeps the last grid.
        Assert.That(CInt(browser.Response.StatusCode), [Is].EqualTo(500))
        StringAssert.Contains("A potentially dangerous Request.Form value was detected", browser.Body)
    End Sub

    <Test>
    Public Sub PassiveNodeDisablesBothComboBoxes()
        Dim config As String = Path.Combine(Site.Root, "src", "web.config")
        Dim original As String = File.ReadAllText(config)
        Try
            ' Editing web.config restarts the site. The Finally block restores the file and waits
            ' for the normal page, so later tests never meet the passive node.
            File.WriteAllText(config, original.Replace("key=""PassiveNode"" value=""False""", "key=""PassiveNode"" value=""True"""))
            Dim browser As Browser = SignInOnceRestarted(passiveNode:=True)
            StringAssert.Contains("<select disabled=""disabled"" id=""BulkActionsCombobox""", browser.Page)
            StringAssert.Contains("<select disabled=""disabled"" id=""GridActionsComboBox""", browser.Page)
        Finally
            File.WriteAllText(config, original)
            SignInOnceRestarted(passiveNode:=False)
        End Try
    End Sub

    ''' <summary>
    ''' A change to web.config restarts the site a moment later, and a request that meets the old
    ''' application as it unloads fails: this signs in until the page shows the changed node.
    ''' </summary>
    Private Shared Function SignInOnceRestarted(passiveNode As Boolean) As Browser
        ' Up to 30 tries, one second apart, each also bounded by the 10-second client timeout.
        For attempt As Integer = 1 To 30
            Threading.Thread.Sleep(1000)
            Try
                Dim browser As New Browser("admin")
                ' Page stays Nothing when no 200 HTML arrives. Comparing the disabled combo box
                ' with the flag lets this one helper wait for the switch both on and off.
                If browser.Page IsNot Nothing AndAlso browser.Page.Contains("<select disabled=""disabled"" id=""GridActionsComboBox""") = passiveNode Then Return browser
            Catch ex As AggregateException
            End Try
        Next
        Throw New TimeoutException("The site did not restart with the changed web.config.")
    End Function

    <Test>
    Public Sub AllRecordsIsSavedAndAppliedOnTheNextVisit()
        Dim browser As New Browser("admin")
        ' Value 7 shows all records: the twelve shared lists appear with no pager, and the saved
        ' page size is 0.
        browser.PostBack("GridActionsComboBox", changes:=New Dictionary(Of String, String) From {{"GridActionsComboBox", "7"}})
        Assert.That(browser.Lists().Length, [Is].EqualTo(12))
        StringAssert.DoesNotContain("RadGrid1_p", browser.Page)
        Assert.That(Site.Execute("SELECT PageSize FROM GridSettings WHERE UserID = 'admin'"), [Is].EqualTo(0))

        ' A new browser has a new session, so the setting it still gets comes from the saved grid
        ' settings.
        Dim nextVisit As New Browser("admin")
        Assert.That(nextVisit.Lists().Length, [Is].EqualTo(12))
        StringAssert.DoesNotContain("RadGrid1_p", nextVisit.Page)
    End Sub

    <Test>
    Public Sub FilterFunctionsExcludeRows()
        Dim browser As New Browser("admin")
        Dim functions As String() = Regex.Matches(Regex.Match(browser.Page, "<select name=""RadGrid1\$f\$FilterFunction_PasswordList"".*?</select>", RegexOptions.Singleline).Value, "<option[^>]*>([^<]*)<").Cast(Of Match)().Select(Function(item) item.Groups(1).Value).ToArray()
        Assert.That(functions, [Is].EqualTo(New String() {"NoFilter", "Contains", "DoesNotContain", "StartsWith", "EndsWith", "EqualTo", "NotEqualTo", "GreaterThan", "LessThan", "GreaterThanOrEqualTo", "LessThanOrEqualTo"}))

        ' DoesNotContain "web" removes only Web Servers. Of the 11 shared lists left, page 1 shows
        ' 10 and page 2 shows List 12.
        browser.PostBack("RadGrid1$f$FilterFunction_PasswordList", changes:=New Dictionary(Of String, String) From {
            {"RadGrid1$f$FilterTextBox_PasswordList", "web"}, {"RadGrid1$f$FilterFunction_PasswordList", "DoesNotContain"}})
        Assert.That(browser.Lists(), Has.Length.EqualTo(10).And.No.Member("\Infrastructure\Web Servers"))
        browser.PostBack(browser.LinkTarget("2"))
        ' Toggling the IDs is an unrelated postback that checks the filter and page index survive
        ' it.
        browser.PostBack("ToggleIDsButton")
        Assert.That(browser.Lists(), [Is].EqualTo(New String() {"\Team\List 12"}), "the filter and the page keep across postbacks")

        ' Clearing the name filter and keeping lists with two or more passwords leaves only Web
        ' Servers, which has two.
        browser.PostBack("RadGrid1$f$FilterFunction_TotalPasswords", changes:=New Dictionary(Of String, String) From {
            {"RadGrid1$f$FilterTextBox_PasswordList", ""}, {"RadGrid1$f$FilterTextBox_TotalPasswords", "2"}, {"RadGrid1$f$FilterFunction_TotalPasswords", "GreaterThanOrEqualTo"}})
        Assert.That(browser.Lists(), [Is].EqualTo(New String() {"\Infrastructure\Web Servers"}))
    End Sub

End Class
