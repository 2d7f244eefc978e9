Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Drives the served page as a browser does: it keeps the session cookie and posts the page's
''' form back with __EVENTTARGET and __EVENTARGUMENT.
''' </summary>
Public Class Browser

    Public Const PageUrl As String = "/admin/passwords/default.aspx"
    Private ReadOnly client As HttpClient

    ''' <summary>The last response, and the last HTML page that came with status 200.</summary>
    Public Property Response As HttpResponseMessage
    Public Property Body As String
    Public Property Page As String

    Public Sub New(Optional userID As String = Nothing)
        client = New HttpClient(New HttpClientHandler() With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = False}) With {.BaseAddress = New Uri(Site.Address), .Timeout = TimeSpan.FromSeconds(10)}
        ' A browser's user agent: ASP.NET writes the focus script only for up-level browsers.
        client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36")
        If userID IsNot Nothing Then
            Open("/signin.aspx?UserID=" & userID)
            Open(PageUrl)
        End If
    End Sub

    Public ReadOnly Property Location As String
        Get
            Return Response.Headers.Location?.OriginalString
        End Get
    End Property

    Public Function Open(url As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, url))
    End Function

    ''' <summary>
    ''' Posts the page's form back, as a click on the target does, with the given fields changed.
    ''' </summary>
    Public Function PostBack(target As String, Optional argument As String = "", Optional changes As Dictionary(Of String, String) = Nothing) As String
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Page, "<input [^>]*>")
            Dim name As String = Attribute(input.Value, "name")
            If name IsNot Nothing AndAlso (Attribute(input.Value, "type") <> "radio" OrElse input.Value.Contains("checked=")) Then form(name) = If(Attribute(input.Value, "value"), "")
        Next
        For Each list As Match In Regex.Matches(Page, "<select ([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim selected As Match = Regex.Match(list.Groups(2).Value, "<option [^>]*selected=""selected""[^>]*>")
            If Not list.Groups(1).Value.Contains("disabled=") Then form(Attribute(list.Value, "name")) = Attribute(selected.Value, "value")
        Next
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        If changes IsNot Nothing Then
            For Each change As KeyValuePair(Of String, String) In changes
                form(change.Key) = change.Value
            Next
        End If
        Return Send(New HttpRequestMessage(HttpMethod.Post, PageUrl) With {.Content = New FormUrlEncodedContent(form)})
    End Function

    ''' <summary>
    ''' The postback target of the link with this text.
    ''' </summary>
    Public Function LinkTarget(text As String) As String
        Return Regex.Match(Page, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & Regex.Escape(text) & "</a>").Groups(1).Value
    End Function

    ''' <summary>
    ''' Clicks the item with this text in the actions menu of a grid row.
    ''' </summary>
    Public Function ClickMenuItem(row As Integer, text As String) As String
        Dim target As String = "RadGrid1$i" & row & "$RadMenu1"
        Dim argument As String = Regex.Match(Page, "data-text=""" & text & """[^>]*&#39;" & Regex.Escape(target) & "&#39;, &#39;(\d+)&#39;").Groups(1).Value
        Return PostBack(target, argument)
    End Function

    ''' <summary>
    ''' The lists that the grid shows, as the tree paths of their links.
    ''' </summary>
    Public Function Lists() As String()
        Return Regex.Matches(Page, "_LinkButton1""[^>]*>([^<]*)</a>").Cast(Of Match)().Select(Function(link) HttpUtility.HtmlDecode(link.Groups(1).Value)).ToArray()
    End Function

    Private Function Send(request As HttpRequestMessage) As String
        Response = client.SendAsync(request).Result
        Body = Response.Content.ReadAsStringAsync().Result
        If Response.StatusCode = HttpStatusCode.OK AndAlso Response.Content.Headers.ContentType.MediaType = "text/html" Then Page = Body
        Return Body
    End Function

    Private Shared Function Attribute(element As String, name As String) As String
        Dim found As Match = Regex.Match(element, "\s" & name & "=""([^""]*)""")
        Return If(found.Success, HttpUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

End Class
