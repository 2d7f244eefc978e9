Imports System.Web
Imports Telerik.Web.UI

Namespace Passwordstate

    ''' <summary>
    ''' The page size that each user keeps for each grid and screen resolution. A page size of 0
    ''' means all records, with paging off.
    ''' </summary>
    Public NotInheritable Class GridSetting

        Public Shared Sub LoadGridSettings(gridName As String, screenResolution As String, grid As RadGrid)
            Dim settings As DataTable = Database.Query("SELECT PageSize FROM GridSettings WHERE UserID = ? AND GridName = ? AND ScreenResolution = ?",
                HttpContext.Current.Session("UserID"), gridName, screenResolution)
            If settings.Rows.Count = 0 Then Return
            Dim pageSize As Integer = CInt(settings.Rows(0)("PageSize"))
            grid.AllowPaging = pageSize <> 0
            If pageSize <> 0 Then grid.PageSize = pageSize
        End Sub

        Public Shared Sub SaveGridSettings(gridName As String, screenResolution As String, grid As RadGrid, pageSize As Integer)
            Database.Execute("INSERT OR REPLACE INTO GridSettings (UserID, GridName, ScreenResolution, PageSize) VALUES (?, ?, ?, ?)",
                HttpContext.Current.Session("UserID"), gridName, screenResolution, pageSize)
        End Sub

    End Class

End Namespace
