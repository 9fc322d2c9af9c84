''' <summary>Sends a table to the browser as an HTML table that spreadsheet programs open (.xls).</summary>
Public Module modExport
    ''' <summary>
    ''' Writes a header row from the column names, then one row per DataRow in column order; the
    ''' whole table is built in memory before the response is touched.
    ''' </summary>
    Public Sub SendHTML(dt As DataTable, FileName As String)
        Dim r As HttpResponse = HttpContext.Current.Response
        Dim sb As New StringBuilder("<table border=""1""><tr>")
        For Each dc As DataColumn In dt.Columns
            sb.Append("<th>").Append(HttpUtility.HtmlEncode(dc.ColumnName)).Append("</th>")
        Next
        sb.Append("</tr>")
        For Each dr As DataRow In dt.Rows
            sb.Append("<tr>")
            For Each v As Object In dr.ItemArray
                sb.Append("<td>").Append(HttpUtility.HtmlEncode(NZStr(v))).Append("</td>")
            Next
            sb.Append("</tr>")
        Next
        sb.Append("</table>")
        ' Clear drops any page output already buffered, so the file holds only the table; End then
        ' stops the page's processing here.
        r.Clear()
        r.ContentType = "application/vnd.ms-excel"
        r.AddHeader("Content-Disposition", "attachment; filename=" & FileName)
        r.Write(sb.ToString())
        r.End()
    End Sub
End Module
