Imports System.Web

Namespace Passwordstate

    Public NotInheritable Class Audit

        ''' <summary>
        ''' Stores an audit record of the signed-in user's activity, with the time.
        ''' </summary>
        Public Shared Sub AddAuditing(activity As String, description As String, passwordListID As Integer, passwordID As Integer)
            Database.Execute("INSERT INTO Auditing (ActivityDate, UserID, ActivityType, Description, PasswordListID, PasswordID) VALUES (?, ?, ?, ?, ?, ?)",
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), HttpContext.Current.Session("UserID"), activity, description, passwordListID, passwordID)
        End Sub

    End Class

End Namespace
