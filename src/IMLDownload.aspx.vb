Option Strict Off
Imports System.Data
Imports System.Web
''' <summary>
''' Page that sends the filtered item master listing as a file download, as an HTML table that a
''' spreadsheet application opens.
''' </summary>
Public Class IMLDownload
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The export runs only on the first request, and the whole response is built by hand
        ' instead of by the normal page output.
        If Not IsPostBack Then
            'Export to Excel
            HttpContext.Current.Response.Clear()
            ' Buffering holds the output so that headers such as Content-Length can still be added
            ' after the grid has been rendered.
            HttpContext.Current.Response.Buffer = True
            HttpContext.Current.Response.ContentEncoding = System.Text.Encoding.UTF8
            HttpContext.Current.Response.Charset = ""
            ' The file name includes the current date formatted as yyyyMMdd, so each day's
            ' download gets its own name.
            HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=ItemMasterListing_" & Format(Now(), "yyyyMMdd") & ".xls")
            HttpContext.Current.Response.ContentType = "application/vnd.ms-excel"
            LoadData()
            Dim stringWriter As New System.IO.StringWriter()
            Dim htmlTextWriter As New System.Web.UI.HtmlTextWriter(stringWriter)

            ' The grid is rendered into a string writer rather than into the page, so only its
            ' table markup is sent.
            dgItemMaster.RenderControl(htmlTextWriter)
            ' Content-Length is the UTF-8 byte count of the rendered string, not its character
            ' count, because multi-byte characters make the two differ.
            HttpContext.Current.Response.AddHeader("Content-Length", CStr(HttpContext.Current.Response.ContentEncoding.GetByteCount(stringWriter.ToString())))
            HttpContext.Current.Response.Write(stringWriter.ToString())
            ' Ending the response here stops page processing, so the page's own markup is not
            ' appended after the table.
            HttpContext.Current.Response.End()
        End If
    End Sub

    Private Sub LoadData()
        Dim dt As DataTable
        Dim strSQL, sWhere As String
        Dim sError As String = ""

        'Search criteria
        sWhere = String.Empty
        ' Each filter is added with a leading " AND "; GetMatchCond supplies both the operator and
        ' the operand for SKU.
        If Request.QueryString("SKU") <> "" Then sWhere &= " AND SKU " & GetMatchCond(Request.QueryString("SKU"))
        If Request.QueryString("Type") <> "" Then sWhere &= " AND Type = " & SQLQuotes(Request.QueryString("Type"), DBType.DBStringN)
        'MinCost/MaxCost
        If NZDbl(Request.QueryString("MinCost"), 0) > 0 Or NZDbl(Request.QueryString("MaxCost"), 0) > 0 Then
            If NZDbl(Request.QueryString("MinCost"), 0) > 0 And NZDbl(Request.QueryString("MaxCost"), 0) > 0 Then
                Dim sMinCost As String = Request.QueryString("MinCost")
                Dim sMaxCost As String = Request.QueryString("MaxCost")
                ' When both bounds are given in reverse order they are swapped, so MinCost=50 and
                ' MaxCost=10 gives LastCost BETWEEN 10 AND 50.
                If NZDbl(sMinCost, 0) > NZDbl(sMaxCost, 0) Then SwapStr(sMinCost, sMaxCost)
                sWhere &= " AND LastCost BETWEEN " & SQLQuotes(sMinCost, DBType.DBNumeric) & " AND " & SQLQuotes(sMaxCost, DBType.DBNumeric)
            Else
                ' Only one bound is positive here, so a single open-ended comparison is used.
                If NZDbl(Request.QueryString("MinCost"), 0) > 0 Then
                    sWhere &= " AND LastCost >= " & SQLQuotes(Request.QueryString("MinCost"), DBType.DBNumeric)
                Else
                    sWhere &= " AND LastCost <= " & SQLQuotes(Request.QueryString("MaxCost"), DBType.DBNumeric)
                End If
            End If
        End If
        If Request.QueryString("Description") <> "" Then sWhere &= " AND IM.Description " & GetMatchCond(Request.QueryString("Description"))
        If Request.QueryString("Status") <> "" Then sWhere &= " AND Status = " & SQLQuotes(Request.QueryString("Status"), DBType.DBStringN)
        ' NoImg=1 keeps only items that have no default image.
        If NZInt(Request.QueryString("NoImg"), 0) = 1 Then sWhere &= " AND DefaultImgID IS NULL"

        ' This removes the first " AND " (five characters) by keeping the text from character 6,
        ' so " AND SKU ..." becomes " Where SKU ...". When no filter was given, sWhere stays empty
        ' and every item is listed.
        If Len(sWhere) > 5 Then sWhere = " Where " & Mid(sWhere, 6)

        strSQL = "SELECT SKU, ITT.Description AS ItemType, LastCost, IM.Description, ITS.Description AS ItemStatus, DefaultImgID"
        strSQL &= " FROM tblINVItemMaster IM" _
                 & " INNER JOIN tblINVLookup ITT ON IM.Type = ITT.LookupKey AND ITT.LookupCat = 'ItemType'" _
                 & " INNER JOIN tblINVLookup ITS ON IM.Status = ITS.LookupKey AND ITS.LookupCat = 'ItemStatus'" _
                 & sWhere _
                 & " ORDER BY IM.CreatedDate DESC, SKU"
        dt = Nothing
        ' The grid is bound only when ExecSQLDR returns a positive result; otherwise it renders
        ' without rows, and sError is not shown to the user.
        If ExecSQLDR(strSQL, dt, 240, False, sError) > 0 Then
            dgItemMaster.DataSource = dt
            dgItemMaster.DataBind()
        End If
    End Sub

End Class
