' Stand-in for the application's sign-in page, which is not part of this project. Given a user ID
' (and a screen resolution) of a user in the database, it sets the session values that the
' application's pages read and returns to the address it was given; an unknown user is refused.
Imports System.Configuration
Imports System.Web
Imports System.Web.SessionState
Imports Passwordstate

Public Class SignInPage
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim request As HttpRequest = context.Request
        Dim userID As String = request("UserID")
        If String.IsNullOrEmpty(userID) Then
            context.Response.Write("<form method=""get""><input type=""hidden"" name=""ReturnURL"" value=""" & HttpUtility.HtmlAttributeEncode(request("ReturnURL")) & """ />" &
                "User ID <input name=""UserID"" /> Screen resolution <input name=""ScreenResolution"" value=""1920x1080"" /> <input type=""submit"" value=""Sign in"" /></form>")
            Return
        End If

        Dim users As DataTable = Database.Query("SELECT FirstName, Surname FROM Users WHERE UserID = ?", userID)
        If users.Rows.Count = 0 Then
            context.Response.StatusCode = 403
            context.Response.Write("Unknown user: " & HttpUtility.HtmlEncode(userID))
            Return
        End If

        context.Session("UserID") = userID
        context.Session("FirstName") = users.Rows(0)("FirstName")
        context.Session("Surname") = users.Rows(0)("Surname")
        context.Session("ScreenResolution") = If(String.IsNullOrEmpty(request("ScreenResolution")), "1920x1080", request("ScreenResolution"))
        context.Session("PassiveNode") = CBool(ConfigurationManager.AppSettings("PassiveNode"))
        context.Response.Redirect(If(String.IsNullOrEmpty(request("ReturnURL")), "/admin/passwords/default.aspx", request("ReturnURL")))
    End Sub

End Class
