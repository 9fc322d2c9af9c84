Imports System.IO
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports iControls
Imports System.Web
Imports System
Imports System.Data

Public Class IMRDownload
    Inherits System.Web.UI.Page

    Dim dTCurBal, dTCurBalV, dTBal, dTBalV, dTICO, dTICOV, dTOGO, dTOGOV As Double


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

    ''' <summary>
    ''' Builds the whole response by hand: headers first, then the rendered repeater as the body, so
    ''' the browser saves the output as an Excel file named with the current date in yyyyMMdd form
    ''' instead of showing a page.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        HttpContext.Current.Response.Clear()
        HttpContext.Current.Response.Buffer = True
        HttpContext.Current.Response.ContentEncoding = System.Text.Encoding.UTF8
        HttpContext.Current.Response.Charset = ""
        HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=InvMvRpt_" & Format(Now, "yyyyMMdd") & ".xls")
        HttpContext.Current.Response.ContentType = "application/vnd.ms-excel"

        ' Binding happens inside LoadData, which raises ItemDataBound for every row and the
        ' footer, so the totals fields are filled before the repeater is rendered below.
        LoadData()


        Dim StringWrite As New StringWriter()
        Dim HtmlWrite As New HtmlTextWriter(StringWrite)

        ' Only the repeater is rendered, into a string, so the download holds the report markup
        ' and none of the surrounding page.
        rptInventory.RenderControl(HtmlWrite)
        ' The length is taken from the UTF-8 byte count of the same string that is written next,
        ' not its character count, because any non-ASCII character such as "é" takes two bytes and
        ' a character count would undercount.
        HttpContext.Current.Response.AddHeader("Content-Length", CStr(HttpContext.Current.Response.ContentEncoding.GetByteCount(StringWrite.ToString)))
        HttpContext.Current.Response.Write(StringWrite.ToString)
        ' Ending the response here stops the page from running its normal render, which would
        ' otherwise append the full page markup after the report.
        HttpContext.Current.Response.End()

    End Sub

    Private Sub LoadData()
        Dim dt As DataTable
        Dim SQL As String
        Dim SQLCriteria As String = ""
        Dim SKUs() As String
        Dim CriteriaDate As String = ""
        Dim CriteriaSearch As String = ""
        Dim CriteriaSKU As String = ""
        Dim CriteriaIR As String = ""
        Dim CriteriaOGO As String = ""
        Dim Location As String = ""

        ' The numeric location ID is used only to look up a display name for the criteria text;
        ' the SQL filters below use the raw Location query string value.
        Dim iLocID As Integer = NZInt(Request.QueryString("Location"), 0)
        Call GetLocationDetails(iLocID, Nothing, Location, Nothing)

        ' Each part is added only when its query value is present or is a valid date, so a request
        ' with just Location and Type gives "(Location:name, Type:value)".
        ViewState("Criteria") = "(Location:" & Location & IIf(Len(Trim(Request.QueryString("Destination"))) > 0, ", Destination:" & Trim(Request.QueryString("Destination")), "") & IIf(Len(Trim(Request.QueryString("Type"))) > 0, ", Type:" & Trim(Request.QueryString("Type")), "") & IIf(IsDate(Request.QueryString("MinDate")), ", Date From:" & Format(NZDate(Request.QueryString("MinDate"), Nothing), "d MMM yyyy"), "") & IIf(IsDate(Request.QueryString("MaxDate")), ", Date To:" & Format(NZDate(Request.QueryString("MaxDate"), Nothing), "d MMM yyyy"), "") & ")"

        If Request.QueryString("Location") <> "" Then
            ' The same location limits both the movement rows (MM) and the reorder settings joined
            ' through IIR.
            CriteriaSearch = CriteriaSearch & " AND MM.LocationID = " & SQLQuotes(Request.QueryString("Location"), DBType.DBNumeric)
            CriteriaIR = CriteriaIR & " AND IIR.LocationID = " & SQLQuotes(Request.QueryString("Location"), DBType.DBNumeric)
        End If

        If Trim(Request.QueryString("Type")) <> "" Then
            ' Type only narrows the outer item list; it is not part of any movement subquery.
            SQLCriteria = "IM.Type = " & SQLQuotes(Trim(Request.QueryString("Type")), DBType.DBStringN)
        End If

        If Trim(Request.QueryString("Destination")) <> "" Then
            ' Destination is matched against the referenced movement's location name, falling back
            ' to the delivery role's display name when there is no referenced movement.
            CriteriaOGO = CriteriaOGO & " AND ISNULL(RL.Name,PR.DisplayName) " & GetMatchCond(Trim(Request.QueryString("Destination")))
        End If

        If IsDate(Request.QueryString("MinDate")) Or IsDate(Request.QueryString("MaxDate")) Then
            If IsDate(Request.QueryString("MinDate")) And IsDate(Request.QueryString("MaxDate")) Then
                ' The upper bound is the day after MaxDate with a strict less-than, so movements
                ' at any time on the MaxDate day itself are included.
                CriteriaDate = CriteriaDate & " AND MM.RecDate >= " & SQLQuotes(Request.QueryString("MinDate"), DBType.DBDate) & " AND MM.RecDate < " & SQLQuotes(CDate(Request.QueryString("MaxDate")).AddDays(1), DBType.DBDate)
            ElseIf IsDate(Request.QueryString("MinDate")) Then
                CriteriaDate = CriteriaDate & " AND MM.RecDate >= " & SQLQuotes(Request.QueryString("MinDate"), DBType.DBDate)
            Else
                CriteriaDate = CriteriaDate & " AND MM.RecDate < " & SQLQuotes(CDate(Request.QueryString("MaxDate")).AddDays(1), DBType.DBDate)
            End If
        End If

        If Trim(Request.QueryString("SKU")) <> "" Then
            ' Each comma-separated SKU becomes its own " OR MD.SKU ..." clause; Mid(...,5) drops
            ' the leading " OR " so "A,B" yields "(MD.SKU cond(A) OR MD.SKU cond(B))".
            SKUs = Split(Request.QueryString("SKU"), ",")
            Dim SKU As String
            For Each SKU In SKUs
                CriteriaSKU = CriteriaSKU & " OR MD.SKU " & GetMatchCond(Trim(SKU))
            Next
            CriteriaSearch = CriteriaSearch & " AND (" & Mid(CriteriaSKU, 5) & ")"
        End If

        ' The fixed conditions are put in front because every optional piece starts with " AND ",
        ' which keeps the WHERE clause valid when no optional filter is given.
        CriteriaSearch = "MD.Qty <> 0 AND (MM.Status = 'C' OR MM.Status = 'D')" & CriteriaSearch

        SQL = ""
        If Len(CriteriaOGO) > 0 Then
            ' With a destination the report lists only Type 'O' quantities; the other figures are
            ' fixed at zero, and the inner join drops any SKU with no matching movement.
            SQL = "SELECT IM.SKU, IM.Description, UOM, 0 AS CURBAL, 0 AS CURBALV, 0 AS BAL, 0 AS BALV, 0 AS ICO, 0 AS ICOV, ISNULL(OGO.OGO,0) AS OGO, ISNULL(OGO.OGO,0) * LastCost AS OGOV, '' AS Err, 0 AS Reorder FROM tblINVItemMaster IM INNER JOIN (SELECT SKU, SUM(Qty) AS OGO FROM tblINVMovementMaster MM INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID WHERE " & CriteriaSearch & CriteriaOGO & CriteriaDate & " AND MM.Type = 'O' GROUP BY SKU) OGO ON OGO.SKU = IM.SKU " & IIf(Len(SQLCriteria) > 0, " WHERE " & SQLCriteria, "") & " ORDER BY IM.SKU"
        Else
            ' CURBAL ignores the date range while BAL applies it, and both are inner joins, so a
            ' SKU appears only if it has movements inside the range; ICO and OGO are left joins
            ' defaulted to 0. For UOM 'M' with no reorder quantity, 5 is used, so a balance of 3
            ' reads "Low Stock" and -2 reads "Error"; any value is LastCost times its quantity.
            ' The location criteria sit in the reorder join's ON clause, so items without reorder
            ' rows are still listed.
            SQL = "SELECT IM.SKU, IM.Description, UOM, CURBAL.CURBAL, CURBAL.CURBAL * LastCost AS CURBALV, BAL.BAL, BAL.BAL * LastCost AS BALV, ISNULL(ICO.ICO,0) AS ICO, ISNULL(ICO.ICO,0) * LastCost AS ICOV, ISNULL(OGO.OGO,0) AS OGO, ISNULL(OGO.OGO,0) * LastCost AS OGOV, CASE WHEN CURBAL.CURBAL < 0 THEN 'warning' ELSE '' END AS Err, " &
                "CASE WHEN UOM = 'M' THEN ISNULL(ReorderQty,5) ELSE ReorderQty END AS RQty, " &
                "CASE WHEN CURBAL.CURBAL = 0 THEN 'Sold Out' ELSE " &
                "CASE WHEN UOM = 'M' THEN CASE WHEN ISNULL(ReorderQty,5) > CURBAL.CURBAL AND CURBAL.CURBAL > 0 THEN 'Low Stock' WHEN CURBAL.CURBAL < 0 THEN 'Error' ELSE 'Healthy' END " &
                "ELSE CASE WHEN ReorderQty IS NULL THEN 'Undefined' ELSE CASE WHEN ReorderQty > CURBAL.CURBAL THEN 'Low Stock' ELSE 'Healthy' END END END END Reorder " &
                "FROM tblINVItemMaster IM INNER JOIN " &
                "(SELECT SKU, SUM(Qty) AS CURBAL " &
                "FROM tblINVMovementMaster MM INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID" & CriteriaOGO & " INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID WHERE " & CriteriaSearch & " GROUP BY SKU) CURBAL ON CURBAL.SKU = IM.SKU " &
                "INNER JOIN " &
                "(SELECT SKU, SUM(Qty) AS BAL " &
                "FROM tblINVMovementMaster MM INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID" & CriteriaOGO & " INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID WHERE " & CriteriaSearch & CriteriaDate & " GROUP BY SKU) BAL ON BAL.SKU = IM.SKU " &
                "LEFT OUTER JOIN " &
                "(SELECT SKU, SUM(Qty) AS ICO " &
                "FROM tblINVMovementMaster MM INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID" & CriteriaOGO & " INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID WHERE " & CriteriaSearch & CriteriaDate & " AND MM.Type = 'I' GROUP BY SKU) ICO ON ICO.SKU = IM.SKU " &
                "LEFT OUTER JOIN " &
                "(SELECT SKU, SUM(Qty) AS OGO " &
                "FROM tblINVMovementMaster MM INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID" & CriteriaOGO & " INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID WHERE " & CriteriaSearch & CriteriaDate & " AND MM.Type = 'O' GROUP BY SKU) OGO ON OGO.SKU = IM.SKU " &
                "LEFT OUTER JOIN tblINVItemReorder IIR ON IIR.SKU = IM.SKU " &
                CriteriaIR & IIf(Len(SQLCriteria) > 0, " WHERE " & SQLCriteria, "") &
                " ORDER BY IM.SKU"
        End If
        dt = Nothing
        ' The repeater is bound only when the call returns a positive value; otherwise nothing is
        ' bound, so no rows or footer totals are produced.
        If ExecSQLDR(SQL, dt, 240, False, "") > 0 Then
            rptInventory.DataSource = dt
            rptInventory.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Relies on the repeater binding every item before the footer, so the footer reads totals that
    ''' already cover all rows of this request.
    ''' </summary>
    Private Sub rptInventory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptInventory.ItemDataBound
        Dim litCURBAL, litCURBALV, litBAL, litBALV, litICO, litICOV, litOGO, litOGOV As Literal
        If e.Item.ItemType = ListItemType.AlternatingItem Or _
           e.Item.ItemType = ListItemType.Item Then
            ' Item and alternating rows both add to the running totals, so each data row is
            ' counted exactly once.
            dTCurBal += NZDbl(e.Item.DataItem("CURBAL"), 0)
            dTCurBalV += NZDbl(e.Item.DataItem("CURBALV"), 0)
            dTBal += NZDbl(e.Item.DataItem("BAL"), 0)
            dTBalV += NZDbl(e.Item.DataItem("BALV"), 0)
            dTICO += NZDbl(e.Item.DataItem("ICO"), 0)
            dTICOV += NZDbl(e.Item.DataItem("ICOV"), 0)
            dTOGO += NZDbl(e.Item.DataItem("OGO"), 0)
            dTOGOV += NZDbl(e.Item.DataItem("OGOV"), 0)
        ElseIf e.Item.ItemType = ListItemType.Footer Then
            litICO = e.Item.FindControl("litICO")
            litICOV = e.Item.FindControl("litICOV")
            litOGO = e.Item.FindControl("litOGO")
            litOGOV = e.Item.FindControl("litOGOV")
            litBAL = e.Item.FindControl("litBAL")
            litBALV = e.Item.FindControl("litBALV")
            litCURBAL = e.Item.FindControl("litCURBAL")
            litCURBALV = e.Item.FindControl("litCURBALV")
            ' If a footer literal is not found, the remaining assignments still run instead of the
            ' whole download failing.
            On Error Resume Next
            ' Totals use thousands separators and two decimals, so 1234.5 shows as "1,234.50".
            litICO.Text = Format(dTICO, "#,##0.00")
            litICOV.Text = Format(dTICOV, "#,##0.00")
            litOGO.Text = Format(dTOGO, "#,##0.00")
            litOGOV.Text = Format(dTOGOV, "#,##0.00")
            litBAL.Text = Format(dTBal, "#,##0.00")
            litBALV.Text = Format(dTBalV, "#,##0.00")
            litCURBAL.Text = Format(dTCurBal, "#,##0.00")
            litCURBALV.Text = Format(dTCurBalV, "#,##0.00")
        End If
    End Sub

End Class
