Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports NUnit.Framework

''' <summary>
''' One test for each job of the page, driven over HTTP as a browser drives it.
''' </summary>
<TestFixture>
Public Class JobTests

    <SetUp>
    Public Sub FreshDatabase()
        ' The database is rebuilt before every test, so a conversion, saved layout or audit row
        ' written by one test never changes what another test sees.
        Site.CreateDatabase()
    End Sub

    <Test>
    Public Sub ViewTheLists()
        ' Signing in leaves browser.Page holding the grid page, because the constructor opens
        ' PageUrl right after the sign-in request.
        Dim browser As New Browser("admin")
        Dim page As String = browser.Page

        StringAssert.Contains(".BaseColor { background-color: #123456; color: #ffffff; }", page)
        StringAssert.IsMatch("<style type=""text/css"">\s+\.RadMenu[^<]*url\('/WebResource\.axd\?[^']+'\)[^<]*</style>", page, "the skin style block with the sprite URL")

        ' The default layout hides the ID column, so only eight header cells render;
        ' ToggleTheIDColumn shows the ninth.
        Assert.That(Regex.Matches(page, "<th").Count, [Is].EqualTo(8), "nine columns, the ID column hidden")
        ' The first page shows ten rows, and only shared lists: the private list appears only
        ' after the type switch in ShowOnlyPrivateLists, and the last two shared lists sit on page
        ' 2 in FilterSortAndPage.
        Assert.That(browser.Lists(), [Is].EqualTo(New String() {"\Infrastructure\Web Servers", "\Team\List 02", "\Team\List 03", "\Team\List 04", "\Team\List 05", "\Team\List 06", "\Team\List 07", "\Team\List 08", "\Team\List 09", "\Team\List 10"}))
        ' Two is the password count of Web Servers, the same TotalPasswords value that the export
        ' gives for list 1.
        StringAssert.Contains("<td align=""center"">2</td>", page)
        StringAssert.IsMatch("i0_NotesImage"" src=""[./]*/images/black-alert-16.png""", page)
        ' The tooltip div holds row 0's guide text and is followed straight away by the radToolTip
        ' script, which the stub writes only when its target is rendered.
        StringAssert.IsMatch("i0_RadToolTip1""[^>]*>\s*Rotate after each release\s*</div><script", page)
        Assert.That(Regex.Matches(page, "id=""RadGrid1_i0_\w+"" src=""/images/yes.png""").Count, [Is].EqualTo(3), "the three ticks")
        ' Row 1 has no guide text, so no notes image is rendered for it, and no tooltip either,
        ' because the stub renders nothing when its target is hidden.
        StringAssert.DoesNotContain("i1_NotesImage", page)
        StringAssert.Contains("WebForm_AutoFocus('RadGrid1_f_FilterTextBox_PasswordList')", page)
    End Sub

    <Test>
    Public Sub ShowOnlyPrivateLists()
        Dim browser As New Browser("admin")
        ' The target names the second radio button, and the posted value overrides whichever radio
        ' button was checked in the scraped form.
        browser.PostBack("PasswordListType$1", changes:=New Dictionary(Of String, String) From {{"PasswordListType", "Private"}})
        Assert.That(browser.Lists(), [Is].EqualTo(New String() {"\Alex\Private Keys"}))
    End Sub

    <Test>
    Public Sub FilterSortAndPage()
        Dim browser As New Browser("admin")
        ' Page 2 holds the eleventh and twelfth shared lists.
        browser.PostBack(browser.LinkTarget("2"))
        Assert.That(browser.Lists(), [Is].EqualTo(New String() {"\Team\List 11", "\Team\List 12"}))

        ' The filter ignores case: "LIST 1" keeps List 10, 11 and 12.
        browser.PostBack("RadGrid1$f$FilterTextBox_PasswordList", changes:=New Dictionary(Of String, String) From {{"RadGrid1$f$FilterTextBox_PasswordList", "LIST 1"}})
        Assert.That(browser.Lists(), [Is].EqualTo(New String() {"\Team\List 10", "\Team\List 11", "\Team\List 12"}))

        browser.PostBack(browser.LinkTarget("Password List"))
        ' A second click on the same header reverses the order, giving 12, 11, 10.
        browser.PostBack(browser.LinkTarget("Password List"))
        Assert.That(browser.Lists(), [Is].EqualTo(New String() {"\Team\List 12", "\Team\List 11", "\Team\List 10"}))

        ' With the filter cleared, all twelve shared lists match again, but the page shows only
        ' ten of them.
        browser.PostBack("RadGrid1$f$FilterTextBox_PasswordList", changes:=New Dictionary(Of String, String) From {{"RadGrid1$f$FilterTextBox_PasswordList", ""}})
        Assert.That(browser.Lists(), Has.Length.EqualTo(10))
    End Sub

    <Test>
    Public Sub OpenAList()
        Dim browser As New Browser("admin")
        ' Redirects are not followed, so Location holds the redirect target rather than the page
        ' it leads to.
        browser.PostBack("RadGrid1$i0$LinkButton1")
        ' "1" XOR "9", the first character of the key, is &H08.
        Assert.That(browser.Location, [Is].EqualTo("/passwords/shared/viewpasswords.aspx?SortSeed=08"))
    End Sub

    <Test>
    Public Sub RowActionsRedirect()
        Dim browser As New Browser("admin")
        Dim redirects As New Dictionary(Of String, String) From {
            {"View Password List Permissions", "/passwords/shared/viewpasswordlistpermissions.aspx?NavFromActionsMenu=True"},
            {"Bulk Permissions for Individual Passwords", "/admin/passwords/bulkpermissionspasswords.aspx?NavFromActionsMenu=True"},
            {"Edit Password List Properties", "/passwords/shared/editpasswordlist.aspx"},
            {"Delete Password List", "/passwords/shared/confirmdeletepasswordlist.aspx"}}
        ' A redirect is not 200 HTML, so browser.Page stays on the grid, and each pass clicks row
        ' 0's menu on the same page.
        For Each redirect As KeyValuePair(Of String, String) In redirects
            browser.ClickMenuItem(0, redirect.Key)
            Assert.That(browser.Location, [Is].EqualTo(redirect.Value), redirect.Key)
        Next
    End Sub

    <Test>
    Public Sub ConvertAListToPrivateAndBack()
        Dim browser As New Browser("admin")
        ' Row 1 is \Team\List 02, whose ID is 2, as the queries below check.
        browser.ClickMenuItem(1, "Convert to Private Password List")
        Assert.That(browser.Lists(), Has.No.Member("\Team\List 02"))
        Assert.That(Site.Execute("SELECT ListType FROM PasswordLists WHERE PasswordListID = 2"), [Is].EqualTo("Private"))
        Assert.That(Site.Execute("SELECT Description FROM Auditing WHERE PasswordListID = 2 AND UserID = 'admin'"), [Is].EqualTo("Alex Admin (admin) converted the Password List with ID 2 to a Private Password List."))

        browser.PostBack("PasswordListType$1", changes:=New Dictionary(Of String, String) From {{"PasswordListType", "Private"}})
        ' In the private view List 02 sorts after \Alex, so it is row 1 again and the next click
        ' converts the same list back.
        Assert.That(browser.Lists(), [Is].EqualTo(New String() {"\Alex\Private Keys", "\Team\List 02"}))
        browser.ClickMenuItem(1, "Convert to Shared Password List")
        Assert.That(browser.Lists(), [Is].EqualTo(New String() {"\Alex\Private Keys"}))
        Assert.That(Site.Execute("SELECT ListType FROM PasswordLists WHERE PasswordListID = 2"), [Is].EqualTo("Shared"))
    End Sub

    <Test>
    Public Sub SaveAndResetTheGridLayout()
        Dim browser As New Browser("admin")
        ' Value 1 saves the current layout under the user, the grid name and the screen
        ' resolution, with the page size of 10 in use.
        browser.PostBack("GridActionsComboBox", changes:=New Dictionary(Of String, String) From {{"GridActionsComboBox", "1"}})
        StringAssert.Contains("displayPopupMessage('Grid Settings Successfully Saved.');", browser.Page)
        Assert.That(Site.Execute("SELECT PageSize FROM GridSettings WHERE UserID = 'admin' AND GridName = 'PasswordsAdmin' AND ScreenResolution = '1920x1080'"), [Is].EqualTo(10))

        browser.PostBack("GridActionsComboBox", changes:=New Dictionary(Of String, String) From {{"GridActionsComboBox", "3"}})
        ' Value 3 switches to a stored layout of page size 20, so all twelve shared lists fit on
        ' one page.
        Assert.That(browser.Lists().Length, [Is].EqualTo(12))
        Assert.That(Site.Execute("SELECT PageSize FROM GridSettings WHERE UserID = 'admin'"), [Is].EqualTo(20))
    End Sub

    <Test>
    Public Sub ToggleTheIDColumn()
        Dim browser As New Browser("admin")
        browser.PostBack("ToggleIDsButton")
        StringAssert.Contains(">PasswordListID</a></th>", browser.Page)
        ' The button toggles, so a second postback hides the column again.
        browser.PostBack("ToggleIDsButton")
        StringAssert.DoesNotContain(">PasswordListID</a></th>", browser.Page)
    End Sub

    <Test>
    Public Sub ExportTheLists()
        Dim browser As New Browser("admin")
        ' The CSV is not text/html, so browser.Page keeps the grid. Splitting on both CR and LF
        ' while dropping empty entries gives one entry per CRLF line: 1 header plus 13 lists makes
        ' 14.
        Dim csv As String() = browser.PostBack("ExportButton").Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.That(browser.Response.Content.Headers.ContentType.MediaType, [Is].EqualTo("text/csv"))
        Assert.That(csv(0), [Is].EqualTo("PasswordListID,PasswordList,TreePath,Description,ListType,SiteLocation,TotalPasswords,AllowExport,TimeBasedAccessRequired,ProvideAccessReason,Guide"))
        ' The export includes the private list 13 as well as the shared ones.
        Assert.That(csv(1), [Is].EqualTo("13,Private Keys,\Alex,,Private,Internal,0,True,False,False,"))
        ' The description Web "front", app servers contains quotes and a comma, so it is wrapped
        ' in quotes with each inner quote doubled.
        Assert.That(csv(2), [Is].EqualTo("1,Web Servers,\Infrastructure,""Web """"front"""", app servers"",Shared,Internal,2,False,True,True,Rotate after each release"))
        Assert.That(csv.Length, [Is].EqualTo(14))
        Assert.That(Site.Execute("SELECT Description FROM Auditing WHERE ActivityType = 'Reporting' AND UserID = 'admin'"), [Is].EqualTo("Alex Admin (admin) exported a list of Password Lists and their settings to a CSV file."))
    End Sub

    <Test>
    Public Sub PerformBulkProcessing()
        Dim browser As New Browser("admin")
        Dim pages As String() = {"bulkpermissions.aspx", "bulkmove.aspx", "bulkimport.aspx", "bulkpasswordresets.aspx", "mobileaccess.aspx"}
        ' Combo values 1 to 5 map to pages(choice - 1), so value 1 leads to bulkpermissions.aspx.
        For choice As Integer = 1 To pages.Length
            browser.PostBack("BulkActionsCombobox", changes:=New Dictionary(Of String, String) From {{"BulkActionsCombobox", choice.ToString()}})
            Assert.That(browser.Location, [Is].EqualTo("/admin/passwords/" & pages(choice - 1)))
        Next
    End Sub

    <Test>
    Public Sub DisableALinkButton()
        Dim button As New LinkButton() With {.Text = "Export", .OnClientClick = "return go();", .CssClass = "stLink"}
        ' The method is shared and is called here without a page. The expected markup has no href
        ' or onclick, a class with a _Disabled suffix, and the aspNetDisabled class that ASP.NET 4
        ' adds to a disabled WebControl.
        admin_sharedpasswords_default.DisableLinkButton(button)
        Dim html As New StringWriter()
        button.RenderControl(New HtmlTextWriter(html))
        Assert.That(html.ToString(), [Is].EqualTo("<a class=""aspNetDisabled stLink_Disabled"" style=""cursor:default;color:gray;"">Export</a>"))
    End Sub

End Class
