Imports System.IO
Imports System.Web

Namespace Passwordstate

    Public NotInheritable Class Common

        ''' <summary>
        ''' Sends a visitor who is not signed in to the sign-in page, which returns to path.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(path As String)
            Dim context As HttpContext = HttpContext.Current
            If Convert.ToString(context.Session("UserID")) = "" Then
                context.Response.Redirect("/signin.aspx?ReturnURL=" & HttpUtility.UrlEncode(path))
            End If
        End Sub

        ''' <summary>
        ''' The style element for a page head, in the colours of the stored system settings.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String
            Dim settings As DataRow = Database.Query("SELECT BaseColor, BaseTextColor FROM SystemSettings").Rows(0)
            Return "<style type=""text/css"">" & Environment.NewLine &
                "    .BaseColor { background-color: " & settings("BaseColor").ToString() & "; color: " & settings("BaseTextColor").ToString() & "; }" & Environment.NewLine &
                "</style>"
        End Function

        ''' <summary>
        ''' Writes the table to the writer as a CSV file download, a header row of column names
        ''' and a line per row, then ends the response. Only the table and the writer have a
        ''' meaning that the callers show; the other arguments do nothing.
        ''' </summary>
        Public Shared Sub CreateCSVfile(option1 As Boolean, table As DataTable, option3 As String, option4 As String, option5 As String, option6 As String, option7 As String, option8 As String, option9 As String, option10 As String, option11 As String, option12 As String, option13 As String, writer As TextWriter, option15 As Boolean, option16 As String)
            Dim response As HttpResponse = HttpContext.Current.Response
            response.ContentType = "text/csv"
            response.AddHeader("Content-Disposition", "attachment; filename=Export.csv")
            writer.WriteLine(String.Join(",", table.Columns.Cast(Of DataColumn)().Select(Function(column) CsvField(column.ColumnName))))
            For Each row As DataRow In table.Rows
                writer.WriteLine(String.Join(",", row.ItemArray.Select(Function(value) CsvField(Convert.ToString(value)))))
            Next
            response.End()
        End Sub

        Private Shared Function CsvField(value As String) As String
            If value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return value
            Return """" & value.Replace("""", """""") & """"
        End Function

    End Class

End Namespace
