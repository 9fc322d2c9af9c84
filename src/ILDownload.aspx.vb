Option Strict On 'Require explicit declaration of variable types: Avoid as an object imposes restrictions
Option Explicit On

Imports System.Web
Imports System.Web.Services
Imports System.Web.UI

Imports System.Data
Imports System.Data.SqlClient

Imports System.IO
Imports System.Text

Public Class ILDownload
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
        'Put user code to initialize the page here
        If Not IsPostBack Then
            Dim HTMLwriter As HtmlTextWriter

            'https://msdn.microsoft.com/en-us/library/ms761477.aspx
            System.Web.HttpContext.Current.Response.Clear()
            ' Buffering holds output until the end, so the Content-Length header can still be
            ' added after the grid is rendered.
            System.Web.HttpContext.Current.Response.Buffer = True

            System.Web.HttpContext.Current.Response.ContentEncoding = Encoding.UTF8
            System.Web.HttpContext.Current.Response.Charset = ""

            System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" & "InventoryListing_" & Format(Now, "yyyyMMdd") & ".xls")
            ' The body is the DataGrid's HTML table, sent with an Excel content type so the
            ' browser hands it to a spreadsheet program.
            System.Web.HttpContext.Current.Response.ContentType = "application/vnd.ms-excel"

            LoadData()

            Dim stringWrite As New StringWriter()
            HTMLwriter = New HtmlTextWriter(stringWrite)

            dgInventory.RenderControl(HTMLwriter)
            ' Length is counted in UTF-8 bytes to match ContentEncoding. The string's character
            ' count would be lower for non-ASCII text.
            System.Web.HttpContext.Current.Response.AddHeader("Content-Length", CStr(Encoding.UTF8.GetByteCount(stringWrite.ToString())))

            System.Web.HttpContext.Current.Response.Write(stringWrite.ToString())
            System.Web.HttpContext.Current.Response.End()

        End If
    End Sub

    Private Sub LoadData()
        Dim Data As DataTable
        Dim strSQL As String

        Dim strSQLWhere As String
        Dim strSQLLocFld As String
        Dim strSQLHav As String

        '=== Inventory table filtering: Location Type, Type, Sub Loc, SKU, Qty Limits

        strSQLWhere = String.Empty
        strSQLLocFld = "L.Name"
        strSQLHav = String.Empty

        '=== Filter by Locations & Sub-Locations
        If Request.QueryString("Location") <> "" Then
            strSQLWhere = strSQLWhere & " AND MM.LocationID = " & SQLQuotes(Request.QueryString("Location"), DBType.DBNumeric)

            If Request.QueryString("SubLocation") <> "" Then
                strSQLWhere = strSQLWhere & " AND MM.SubLocation = " & SQLQuotes(Request.QueryString("SubLocation"), DBType.DBStringN)
                ' strSQLLocFld feeds both SELECT and GROUP BY, so the sub-location is appended to
                ' the name and rows are grouped per sub-location, e.g. "Main/Bin3". It applies
                ' only when a Location is also given.
                strSQLLocFld = strSQLLocFld & "+'/'+MM.SubLocation"
            End If
        End If

        '=== Filter by LocationType
        If Request.QueryString("LocationType") <> "" Then
            strSQLWhere = strSQLWhere & " AND L.Type = " & SQLQuotes(Request.QueryString("LocationType"), DBType.DBStringN)
        End If

        '=== Filter by SKUs - Full or Partial SKUs
        If Request.QueryString("SKU") <> "" Then
            strSQLWhere = strSQLWhere & " AND MD.SKU " & GetMatchCond(Request.QueryString("SKU"))
        End If

        '=== Filter by Type
        If Request.QueryString("ItemType") <> "" Then
            strSQLWhere = strSQLWhere & " AND IM.Type = " & SQLQuotes(Request.QueryString("ItemType"), DBType.DBStringN)
        End If

        '=== Filter by having Qty less than the specified
        If IsNumeric(Request.QueryString("MaxQty")) Then
            ' The location's summed quantity must be strictly below MaxQty. A missing or
            ' non-numeric MaxQty adds no HAVING clause.
            strSQLHav = strSQLHav & " HAVING SUM(Qty) < " & SQLQuotes(Request.QueryString("MaxQty"), DBType.DBNumeric)
        End If

        strSQLWhere = strSQLWhere & " AND MM.Status <> 'X' "
        ' Status 'X' rows are always excluded. Status 'P' rows are included only when IncPending
        ' is exactly 1, and a missing or other value excludes them.
        If NZInt(Request.QueryString("IncPending"), 0) <> 1 Then
            strSQLWhere = strSQLWhere & " AND MM.Status <> 'P'"
        End If

        ' Every filter is prefixed with " AND " (5 characters), and Mid from position 6 drops the
        ' first one. The status filter is always added, so a WHERE clause is always produced. For
        ' example, " AND MM.Status <> 'X' " becomes " WHERE MM.Status <> 'X' ".
        If Len(strSQLWhere) > 5 Then
            strSQLWhere = " WHERE " & Mid(strSQLWhere, 6)
        End If

        '=== Generate the Pivot for the Inventory
        strSQL = "SELECT " & strSQLLocFld & " AS Name, MM.LocationID, MD.SKU, SUM(MD.Qty) AS Qty, IM.UOM, IM.Description, " & _
            "CASE WHEN ISNULL(IR.ReorderQty,0) = 0 THEN 'NA' WHEN ISNULL(IR.ReorderQty,0) > SUM(MD.Qty) THEN 'Low' ELSE 'Good' END AS StockLvl " & _
            "FROM tblINVMovementMaster MM INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID INNER JOIN tblINVItemMaster IM ON MD.SKU = IM.SKU " & _
            "INNER JOIN tblINVLocations L ON L.LocationID = MM.LocationID " & _
            "LEFT OUTER JOIN tblINVItemReorder IR ON IR.LocationID = L.LocationID AND IR.SKU = MD.SKU" & _
            strSQLWhere & " GROUP BY " & strSQLLocFld & ", MM.LocationID, MD.SKU, IM.UOM, IM.Description, ISNULL(IR.ReorderQty,0)" & strSQLHav & " ORDER BY MM.LocationID, MD.SKU"

        Data = Nothing

        ' The grid is bound only when ExecSQLDR returns a positive value; otherwise it renders
        ' unbound.
        If ExecSQLDR(strSQL, Data, 240, False, "") > 0 Then
            dgInventory.DataSource = Data
            dgInventory.DataBind()
        End If


    End Sub


End Class
