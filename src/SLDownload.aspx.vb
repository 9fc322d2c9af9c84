Imports System.IO

Public Class SLDownload
    Inherits System.Web.UI.Page

    Protected WithEvents dgSalesLists As Global.System.Web.UI.WebControls.DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the first GET exports. The grid is written as HTML under an .xls name and content
        ' type, so a spreadsheet program opens it.
        If Not IsPostBack Then
            'Export to Excel
            HttpContext.Current.Response.Clear()
            HttpContext.Current.Response.Buffer = True
            HttpContext.Current.Response.ContentEncoding = System.Text.Encoding.UTF8
            HttpContext.Current.Response.Charset = ""
            ' The filename carries the server's current date as yyyyMMdd.
            HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=SalesListing_" & Format(Now(), "yyyyMMdd") & ".xls")
            HttpContext.Current.Response.ContentType = "application/vnd.ms-excel"
            LoadData()
            Dim stringWriter As New StringWriter()
            ' Rendering into a string first lets the byte length be sent before the body.
            dgSalesLists.RenderControl(New HtmlTextWriter(stringWriter))
            ' The length is counted in UTF-8 bytes to match ContentEncoding, since characters
            ' outside ASCII take more than one byte.
            HttpContext.Current.Response.AddHeader("Content-Length", CStr(Encoding.UTF8.GetByteCount(stringWriter.ToString())))
            HttpContext.Current.Response.Write(stringWriter.ToString())
            ' Ending the response keeps the page's own markup from following the grid.
            HttpContext.Current.Response.End()
        End If
    End Sub

    ''' <summary>The sales lists that SalesLists shows for the filters its export link passes, ordered by priority.</summary>
    Private Sub LoadData()
        Dim sWhere As String = String.Empty, qs As NameValueCollection = Request.QueryString, prms As New List(Of Object)
        ' Each call stores a value in prms and returns its placeholder by position, @p0 for the
        ' first and @p1 for the second, so filter text never enters the SQL itself.
        Dim P = Function(Value As Object) As String
                    prms.Add(Value)
                    Return "@p" & (prms.Count - 1)
                End Function
        ' Description takes the match syntax of GetMatchCond (=x, >x, <x, >=x, <=x, <>x, otherwise contains x).
        If qs("Description") <> "" Then
            ' Two-character operators come first, so ">=5" splits into ">=" and "5" rather than
            ' ">" and "=5". Text with no leading operator falls to LIKE %text%.
            Dim m As Match = Regex.Match(qs("Description"), "^(>=|<=|<>|[=<>])(.*)$", RegexOptions.Singleline)
            sWhere &= " AND SL.Description " & If(m.Success, m.Groups(1).Value & " " & P(Trim(m.Groups(2).Value)), "LIKE " & P("%" & qs("Description") & "%"))
        End If
        If qs("Type") <> "" Then sWhere &= " AND SL.Type = " & P(qs("Type"))
        If qs("Location") <> "" Then sWhere &= " AND SF.LocationID = " & P(NZInt(qs("Location"), 0))
        If qs("ContactGroup") <> "" Then sWhere &= " AND SF.ForTagName = " & P(qs("ContactGroup"))
        ' With both dates, a list must start by MinDate and run to MaxDate. An open ActiveTo
        ' counts as today, and ActiveTo is shifted one day later before comparing.
        If IsDate(qs("MinDate")) And IsDate(qs("MaxDate")) Then
            sWhere &= " AND SF.ActiveFrom <= " & P(CDate(qs("MinDate"))) & " AND ISNULL(DATEADD(d,1,SF.ActiveTo),GETDATE()) >= " & P(CDate(qs("MaxDate")))
        ElseIf IsDate(qs("MinDate")) Then
            sWhere &= " AND SF.ActiveFrom >= " & P(CDate(qs("MinDate")))
        ElseIf IsDate(qs("MaxDate")) Then
            sWhere &= " AND ISNULL(SF.ActiveTo,GETDATE()) <= " & P(CDate(qs("MaxDate")))
        End If
        ' Each condition begins with " AND ", which is five characters. Dropping the first one
        ' turns " AND SL.Type = @p0" into " WHERE SL.Type = @p0".
        If Len(sWhere) > 5 Then sWhere = " WHERE " & Mid(sWhere, 6)
        Dim strSQL As String = "SELECT SL.SLID, SL.Description, SLT.Description AS Type, IL.Name AS Location, SF.ForTagName AS ContactGroup, SF.ActiveFrom, SF.ActiveTo, SF.Priority" &
            " FROM tblINVSalesList SL INNER JOIN tblINVLookup SLT ON SL.Type = SLT.LookupKey AND SLT.LookupCat = 'SalesListType'" &
            " INNER JOIN tblINVSalesListFor SF ON SL.SLID = SF.SLID LEFT OUTER JOIN tblINVLocations IL ON SF.LocationID = IL.LocationID" &
            sWhere & " ORDER BY SF.Priority, SL.SLID"
        Dim dt As DataTable = Nothing
        ' prms is passed in the order the @p names were issued.
        ExecSQLDR(strSQL, dt, 240, False, "", prms)
        dgSalesLists.DataSource = dt
        dgSalesLists.DataBind()
    End Sub

End Class
