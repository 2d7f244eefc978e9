Imports System.Web

Namespace Passwordstate

    Public NotInheritable Class PasswordList

        ''' <summary>
        ''' A correlated subquery: each list row gets the count of passwords carrying its
        ''' PasswordListID, 0 where it has none. It names the alias l, so it fits only queries built
        ''' on FromLists.
        ''' </summary>
        Private Const TotalPasswords As String = "(SELECT COUNT(*) FROM Passwords p WHERE p.PasswordListID = l.PasswordListID) AS TotalPasswords"

        ' The lists of one type ("Shared" or "Private"), or of both where the type is "".
        Private Const FromLists As String = " FROM PasswordLists l LEFT JOIN Sites s ON s.SiteID = l.SiteID WHERE l.ListType = ? OR ? = '' ORDER BY l.TreePath, l.PasswordList"

        ''' <summary>
        ''' FromLists has two ? marks and both take listType, which is why the value is passed
        ''' twice. "Shared" keeps shared lists only, while "" makes the second test true for every
        ''' row and returns all of them. || is SQLite concatenation, so CombinedTreePath is
        ''' TreePath, a backslash, then the list name.
        ''' </summary>
        Public Shared Function QueryPasswordLists_Admin(listType As String) As DataTable
            Return Database.Query("SELECT l.PasswordListID, l.PasswordList, l.TreePath, l.TreePath || '\' || l.PasswordList AS CombinedTreePath, l.Description, l.SiteID, s.SiteLocation, " &
                "l.PasswordStrengthPolicyID, l.ImageFileName, l.Guide, " & TotalPasswords & ", l.AllowExport, l.TimeBasedAccessRequired, l.ProvideAccessReason" & FromLists, listType, listType)
        End Function

        Public Shared Function ExportPasswordLists_Admin(listType As String) As DataTable
            Return Database.Query("SELECT l.PasswordListID, l.PasswordList, l.TreePath, l.Description, l.ListType, s.SiteLocation, " & TotalPasswords & ", " &
                "l.AllowExport, l.TimeBasedAccessRequired, l.ProvideAccessReason, l.Guide" & FromLists, listType, listType)
        End Function

        Public Shared Sub ProcessChangingPasswordListToPrivate(passwordListID As Integer)
            ChangeListType(passwordListID, "Private")
        End Sub

        Public Shared Sub ProcessChangingPasswordListToShared(passwordListID As Integer)
            ChangeListType(passwordListID, "Shared")
        End Sub

        ''' <summary>
        ''' The update and the audit insert run on separate connections with no transaction between
        ''' them. An ID that matches no list updates no row but is still audited.
        ''' </summary>
        Private Shared Sub ChangeListType(passwordListID As Integer, listType As String)
            Database.Execute("UPDATE PasswordLists SET ListType = ? WHERE PasswordListID = ?", listType, passwordListID)
            Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
            Audit.AddAuditing("Password List Updated", session("FirstName") & " " & session("Surname") & " (" & session("UserID") & ") converted the Password List with ID " & passwordListID & " to a " & listType & " Password List.", passwordListID, 0)
        End Sub

    End Class

End Namespace
