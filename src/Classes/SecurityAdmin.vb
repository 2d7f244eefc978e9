Imports System.Web

Namespace Passwordstate

    Public NotInheritable Class SecurityAdmin

        ''' <summary>
        ''' Whether the signed-in user holds the security administrator role.
        ''' </summary>
        Public Shared Function QueryIfSecurityAdminRole(role As String) As Boolean
            Return Database.Query("SELECT Role FROM SecurityAdminRoles WHERE UserID = ? AND Role = ?", HttpContext.Current.Session("UserID"), role).Rows.Count > 0
        End Function

    End Class

End Namespace
