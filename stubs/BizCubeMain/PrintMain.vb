' Stand-in for the print server client (BizCubeMain.PrintMain): only the members this application calls.
' A job is a row of tblPrintJobs for a report of tblPrintReports (ReportKey, ReportName, SqlText). Fetching a
' job runs the report's SqlText (parameters @PrintJobID, @LoginID, @Params) and returns the rows as an HTML page:
' as a script that opens it in a window, or as a data: URL for a frame.
Imports iControls

Namespace BizCubeMain
    Public Module PrintMain
        ' Queues ReportKey with Params for LoginID; returns the job ID, or 0 with the reason in ReportName (and strError).
        Public Function RequestPrintReport(ByVal ReportKey As String, ByVal Params As String, ByVal ConnStr As String, ByVal LoginID As Integer,
                                           ByVal Arg5 As String, ByVal Arg6 As String, ByVal Arg7 As Boolean, ByRef ReportName As String,
                                           ByVal Arg9 As Boolean, ByRef strError As String) As Integer
            Try
                Dim dt As DataTable = StubDb.GetTable(ConnStr, "SELECT ReportName FROM tblPrintReports WHERE ReportKey = @p0", ReportKey)
                If dt.Rows.Count = 0 Then
                    strError = "Report " & ReportKey & " is not set up on the print server."
                    ReportName = strError
                    Return 0
                End If
                ReportName = dt.Rows(0)(0) & ""
                Return CInt(StubDb.Scalar(ConnStr, "INSERT INTO tblPrintJobs (ReportKey, LoginID, Params, Status) VALUES (@p0, @p1, @p2, 'Queued'); SELECT CAST(SCOPE_IDENTITY() AS INT)",
                                          ReportKey, LoginID, Params))
            Catch ex As Exception
                strError = "Print request failed: " & ex.Message
                ReportName = strError
                Return 0
            End Try
        End Function

        ' AsScript: a <script> block opening a Width x Height window with the job's page; otherwise a URL for a frame.
        ' Returns "" with the reason in ReportNameOrMsg when the job cannot be produced.
        Public Function FetchPrintJobHTML(ByVal PrintJobID As Integer, ByVal AsScript As Boolean, ByVal Width As Integer, ByVal Height As Integer,
                                          ByRef ReportNameOrMsg As String, ByVal OutputFileName As String) As String
            Try
                Dim job As DataTable = StubDb.GetTable("", "SELECT j.ReportKey, j.LoginID, j.Params, r.ReportName, r.SqlText FROM tblPrintJobs j INNER JOIN tblPrintReports r ON j.ReportKey = r.ReportKey WHERE j.PrintJobID = @p0", PrintJobID)
                If job.Rows.Count = 0 Then ReportNameOrMsg = "Print job " & PrintJobID & " not found." : Return ""
                Dim j As DataRow = job.Rows(0), Enc = Function(o As Object) HttpUtility.HtmlEncode(o & "")
                Dim sb As New Text.StringBuilder("<html><head><title>" & Enc(j("ReportName")) & "</title></head><body><h3>" & Enc(j("ReportName")) &
                                                  "</h3><p>Print job " & PrintJobID & " - " & Enc(OutputFileName) & "</p><table border=""1"" cellspacing=""0"">")
                If Len(j("SqlText") & "") > 0 Then
                    Dim dt As DataTable = StubDb.GetTable("", j("SqlText"), New KeyValuePair(Of String, Object)("@PrintJobID", PrintJobID),
                                                          New KeyValuePair(Of String, Object)("@LoginID", j("LoginID")), New KeyValuePair(Of String, Object)("@Params", j("Params") & ""))
                    sb.Append("<tr>")
                    For Each c As DataColumn In dt.Columns
                        sb.Append("<th>" & Enc(c.ColumnName) & "</th>")
                    Next
                    sb.Append("</tr>")
                    For Each r As DataRow In dt.Rows
                        sb.Append("<tr>")
                        For Each v As Object In r.ItemArray
                            sb.Append("<td>" & Enc(v) & "</td>")
                        Next
                        sb.Append("</tr>")
                    Next
                End If
                sb.Append("</table></body></html>")
                StubDb.Execute("", "UPDATE tblPrintJobs SET Status = 'Printed', OutputFile = @p1 WHERE PrintJobID = @p0", PrintJobID, OutputFileName)
                ReportNameOrMsg = j("ReportName") & ""
                Dim Url As String = "data:text/html;base64," & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(sb.ToString()))
                If Not AsScript Then Return Url
                Return "<script type=""text/javascript"">var pj=window.open('','PrintJob" & PrintJobID & "','width=" & Width & ",height=" & Height &
                       ",resizable=yes,scrollbars=yes');pj.document.write(" & HttpUtility.JavaScriptStringEncode(sb.ToString(), True) & ");pj.document.close();</script>"
            Catch ex As Exception
                ReportNameOrMsg = "Print job failed: " & ex.Message
                Return ""
            End Try
        End Function
    End Module
End Namespace
