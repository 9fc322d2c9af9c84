Imports System.IO
Imports System.Web
Imports System.Web.UI

Partial Public Class MLDownload
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Serves the movement listing as a downloaded spreadsheet file instead of a normal page.
    ''' Page_Load sets the attachment headers, calls LoadData to query movements filtered by
    ''' query-string values and bind them to dgMovementMaster, renders that grid to an HTML string,
    ''' and writes it as the whole response. LoadData must run before RenderControl, or the grid
    ''' renders without rows.
    ''' </summary>
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        HttpContext.Current.Response.Clear()
        HttpContext.Current.Response.Buffer = True
        HttpContext.Current.Response.ContentEncoding = System.Text.UTF8Encoding.UTF8
        HttpContext.Current.Response.Charset = ""
        ' The filename carries the current date in yyyyMMdd form, so downloads from different days
        ' get distinct names.
        HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=MovementListing_" & Format(Now, "yyyyMMdd") & ".xls")
        HttpContext.Current.Response.ContentType = "application/vnd.ms-excel"
        LoadData()
        Dim tw As Web.UI.HtmlTextWriter
        Dim sw As New StringWriter
        tw = New HtmlTextWriter(sw)
        dgMovementMaster.RenderControl(tw)
        ' The length counts UTF-8 bytes, not characters, since a character such as "é" is one
        ' character but two bytes.
        HttpContext.Current.Response.AddHeader("Content-Length", CStr(HttpContext.Current.Response.ContentEncoding.GetByteCount(sw.ToString)))
        HttpContext.Current.Response.Write(sw.ToString)
        ' Ending the response here keeps the page's own markup from being appended after the grid
        ' HTML.
        HttpContext.Current.Response.End()
    End Sub
    Private Sub LoadData()
        Dim strWhere As String = String.Empty
        ' A missing parameter comes back as Nothing, which VB compares equal to "", so it is
        ' skipped like an empty one.
        If Request.QueryString("MoveID") <> "" Then
            strWhere &= " AND MM.MovementID " & GetMatchCond(Request.QueryString("MoveID"))
        End If
        ' Values that are not valid dates are ignored. Both dates give an inclusive BETWEEN, and a
        ' single date gives an open-ended bound.
        If IsDate(Request.QueryString("MinDate")) Or IsDate(Request.QueryString("MaxDate")) Then
            If IsDate(Request.QueryString("MinDate")) And IsDate(Request.QueryString("MaxDate")) Then
                strWhere &= " AND MM.RecDate BETWEEN " & SQLQuotes(Request.QueryString("MinDate"), DBType.DBDate) & " AND " & SQLQuotes(Request.QueryString("MaxDate"), DBType.DBDate)
            ElseIf IsDate(Request.QueryString("MinDate")) Then
                strWhere &= " AND MM.RecDate >= " & SQLQuotes(Request.QueryString("MinDate"), DBType.DBDate)
            Else
                strWhere &= " AND MM.RecDate <= " & SQLQuotes(Request.QueryString("MaxDate"), DBType.DBDate)
            End If
        End If
        If Request.QueryString("Type") <> "" Then strWhere &= " AND MM.Type = " & SQLQuotes(Request.QueryString("Type"), DBType.DBStringN)
        If Request.QueryString("Status") <> "" Then strWhere &= " AND MM.Status = " & SQLQuotes(Request.QueryString("Status"), DBType.DBStringN)
        ' Every filter starts with " AND " (five characters), so Mid from the sixth character
        ' swaps the first one for " WHERE ". For example, " AND MM.Type = x" becomes " WHERE
        ' MM.Type = x". With no filters, no WHERE is added.
        If Len(strWhere) > 5 Then strWhere = " WHERE " & Mid(strWhere, 6)
        ' Type 'O' takes its source from the movement's own location, and type 'I' takes its
        ' destination from it. The other end comes from the referenced movement's location, or
        ' else the delivery role's name. Any other type uses that fallback for both ends.
        Dim SQL As String = "SELECT MM.MovementID, MM.RecDate, CASE WHEN MM.Type='O' THEN CL.Name ELSE ISNULL(RL.Name,PR.DisplayName) END AS Src, CASE WHEN MM.Type='I' THEN CL.Name ELSE ISNULL(RL.Name,PR.DisplayName) END AS Dest, " &
                           "CASE WHEN MM.MovementIDRef IS NOT NULL THEN 'Transfer ' ELSE '' END + MVT.Description AS Type, MVS.Description AS Status FROM tblINVMovementMaster MM INNER JOIN tblINVLookup MVT ON MM.Type = " &
                           "MVT.LookupKey AND MVT.LookupCat = 'MovementType' INNER JOIN tblINVLookup MVS ON MM.Status = MVS.LookupKey AND MVS.LookupCat = 'MovementStatus' INNER JOIN tblINVLocations CL ON MM.LocationID = " &
                           "CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID" & strWhere & " ORDER BY MM.RecDate DESC, MM.MovementID DESC"
        Dim dt As DataTable = Nothing
        ' The grid is bound only when ExecSQLDR returns True.
        If ExecSQLDR(SQL, dt, 240, False, "") Then
            dgMovementMaster.DataSource = dt
            dgMovementMaster.DataBind()
        End If

    End Sub

End Class
