' Builds an inventory movement report for one required location, optionally narrowed by item type,
' destination, date range and a comma-separated SKU list, and shows it in a paged repeater.
' Page_Load fills the dropdowns once and runs LoadData. Each paging button, page-number change and
' the Generate button reruns LoadData with a different paging option, so the filters are rebuilt
' from the controls on every request. LoadData turns the filters into SQL fragments, hands them to
' a DGPaging2 object that runs the paged query and binds rptInventory, and points the export link
' at the same filters. During binding, ItemDataBound adds each row's quantities and values into
' fields that are written into the footer totals.
Imports System
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports iControls.iDropDownList
Imports PeterBlum.PetersDatePackage.DateTextBox

Public Class InvMvRpt
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared on every request because LoadData only appends to this label.
        lblError.Text = ""
        ' The date format is assigned before any event handler reads xDate from these boxes.
        txtMinDate.xDateTimeFormatInfo = DTFI
        txtMaxDate.xDateTimeFormatInfo = DTFI

        ' The dropdowns are filled only on the first request, so a postback keeps the user's
        ' selections.
        If Not IsPostBack Then
            ddlType.ConnectionString = ConnStr
            ' The placeholder has an empty value, and LoadData reads an empty value as no type
            ' filter.
            ddlType.Populate(True, "Any", "")

            ddlLocation.ConnectionString = ConnStr
            ' An empty location value makes LoadData skip the query and ask for a location.
            ddlLocation.Populate(True, "-- Select a location --", "")

            LoadData(DGPaging2.Paging.RegenPagingAndGrid)
        End If
    End Sub

    ''' <summary>
    ''' Builds separate fragments because they land in different places: strPFilter, strDestFilter
    ''' and strDateFilter go inside each movement subquery, strIRFilter goes into the reorder join's
    ''' ON clause, and strTypeFilter becomes the outer WHERE.
    ''' </summary>
    Private Sub LoadData(Optional ByVal PagingOpt As DGPaging2.Paging = DGPaging2.Paging.RegenPagingAndGrid)

        ' The filter row is hidden by default and shown again only when no location was chosen.
        trFilters.Style.Add("display", "none")
        lblFilters.Text = ""
        ' Set only by the location filter, so location alone decides whether the report runs.
        Dim bValid As Boolean = False
        Dim strPFilter As String = "" ' for inventory list from Movements
        Dim strIRFilter As String = ""
        Dim strExportURL As String = ""
        Dim strTypeFilter As String = ""
        Dim strDateFilter As String = ""
        Dim strDestFilter As String = ""
        Dim strSKUFilter As String = ""

        ' Create clause for location
        If ddlLocation.SelectedValue <> "" Then
            lblFilters.Text &= " Location: " & Server.HtmlEncode(ddlLocation.SelectedItem.Text)
            ' Each strPFilter piece starts with " AND " because the base condition is put in front
            ' later.
            strPFilter &= " AND MM.LocationID = " & SQLQuotes(ddlLocation.SelectedValue, DBType.DBNumeric)
            strIRFilter &= " AND IIR.LocationID = " & SQLQuotes(ddlLocation.SelectedValue, DBType.DBNumeric)
            strExportURL &= "&Location=" & Server.UrlEncode(ddlLocation.SelectedValue)
            bValid = True
        End If

        ' Create clause for Type
        If ddlType.SelectedValue <> "" Then
            lblFilters.Text &= " Type: " & Server.HtmlEncode(ddlType.SelectedItem.Text)
            ' This is the only clause in strTypeFilter and it is used as the whole WHERE, so it
            ' has no leading AND.
            strTypeFilter &= "IM.Type = " & SQLQuotes(ddlType.SelectedValue, DBType.DBStringN)
            strExportURL &= "&Type=" & Server.UrlEncode(ddlType.SelectedValue)
        End If

        If Trim(txtDestination.Text) <> "" Then
            lblFilters.Text &= " Destination: " & Server.HtmlEncode(Trim(txtDestination.Text))
            ' Matches the referenced movement's location name, or the delivery role's display name
            ' when that is null; GetMatchCond supplies the comparison placed after the expression.
            strDestFilter &= " AND ISNULL(RL.Name,PR.DisplayName) " & GetMatchCond(Trim(txtDestination.Text))
            strExportURL &= "&Destination=" & Server.UrlEncode(Trim(txtDestination.Text))
        End If

        ' Runs only when at least one date box is filled.
        If Not (txtMinDate.xIsEmpty And txtMaxDate.xIsEmpty) Then
            If Not (txtMinDate.xIsEmpty) And Not (txtMaxDate.xIsEmpty) Then
                ' A reversed range is swapped so the query still returns rows.
                If txtMinDate.xDate > txtMaxDate.xDate Then
                    SwapDt(txtMinDate.xDate, txtMaxDate.xDate)
                End If

                lblFilters.Text &= " Dated: between " & Format(txtMinDate.xDate, "d MMM yyyy") & " and " & Format(txtMaxDate.xDate, "d MMM yyyy")

                ' The upper bound is the day after the max date with a strict less-than, so the
                ' whole max day is included. For example, a max of 5 Mar gives RecDate < 6 Mar,
                ' which keeps a record at 5 Mar 23:59.
                strDateFilter &= " AND MM.RecDate >= " & _
                    SQLQuotes(txtMinDate.xDate, DBType.DBDate) & _
                    " AND MM.RecDate < " & SQLQuotes(txtMaxDate.xDate.AddDays(1), DBType.DBDate)

            Else
                If Not txtMinDate.xIsEmpty Then
                    lblFilters.Text &= " Dated: after " & Format(txtMinDate.xDate, "d MMM yyyy")

                    ' With only a min date, the bound is inclusive from the start of that day.
                    strDateFilter &= " AND MM.RecDate >= " & SQLQuotes(txtMinDate.xDate, DBType.DBDate)
                Else
                    lblFilters.Text &= " Dated: before " & Format(txtMaxDate.xDate, "d MMM yyyy")
                    strDateFilter &= " AND MM.RecDate < " & _
                        SQLQuotes(txtMaxDate.xDate.AddDays(1), DBType.DBDate)
                End If
            End If
            ' The export link gets the dates in the same "d MMM yyyy" form as the label, after any
            ' swap.
            strExportURL &= IIf(txtMinDate.xIsEmpty, "", "&MinDate=" & Format(txtMinDate.xDate, "d MMM yyyy")) & IIf(txtMaxDate.xIsEmpty, "", "&MaxDate=" & Format(txtMaxDate.xDate, "d MMM yyyy"))
        End If

        If Trim(txtSKU.Text) <> "" Then
            lblFilters.Text &= " SKU: " & Server.HtmlEncode(Trim(txtSKU.Text))

            ' Each comma-separated entry is trimmed and becomes its own OR'd match.
            Dim strSKUs() As String = Split(txtSKU.Text, ",")
            Dim strSKU As String

            For Each strSKU In strSKUs
                strSKUFilter &= " OR MD.SKU " & GetMatchCond(Trim(strSKU))
            Next

            ' Mid from position 5 drops the leading " OR " (4 characters). For "A,B" this gives
            ' "MD.SKU x OR MD.SKU y", and the parentheses stop the OR from escaping the AND chain.
            strPFilter &= " AND (" & Mid(strSKUFilter, 5) & ")"
            strExportURL &= "&SKU=" & Server.UrlEncode(Trim(txtSKU.Text))
        End If

        If bValid = True Then
            ' The base condition keeps only nonzero detail quantities on movements with status C
            ' or D, and the appended filters follow it.
            strPFilter = "MD.Qty <> 0 AND (MM.Status = 'C' OR MM.Status = 'D')" & strPFilter

            ' The first "&" becomes "?" to start the query string. Location is always set here, so
            ' strExportURL is never empty.
            rlbExport.URL = "IMRDownload.aspx" & Replace(strExportURL, "&", "?", 1, 1)

            ' 50 rows per page; paging controls go in pnlPaging and messages in lblError.
            Dim PSQL As New DGPaging2(rptInventory, 50, pnlPaging, lblError)
            If Len(strDestFilter) > 0 Then
                ' With a destination, only the Type 'O' sum is computed. The balance and Type 'I'
                ' columns are fixed at zero, and the inner join lists only SKUs that have matching
                ' 'O' movements.
                PSQL.strFields = "IM.SKU, IM.Description, UOM, 0 AS CURBAL, 0 AS CURBALV, 0 AS BAL, 0 AS BALV, 0 AS ICO, 0 AS ICOV, ISNULL(OGO.OGO,0) AS OGO, ISNULL(OGO.OGO,0) * LastCost AS OGOV, '' AS Err, 0 AS Reorder"
                PSQL.strFrom = "tblINVItemMaster IM INNER JOIN (SELECT SKU, SUM(Qty) AS OGO FROM tblINVMovementMaster MM INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID WHERE " & strPFilter & strDestFilter & strDateFilter & " AND MM.Type = 'O' GROUP BY SKU) OGO ON OGO.SKU = IM.SKU"
            Else
                ' Err flags a negative current balance. Reorder: a zero balance gives Sold Out.
                ' For UOM 'M' the reorder level defaults to 5, so a balance of 3 is Low Stock, -2
                ' is Error and 7 is Healthy. For other UOMs a null ReorderQty is Undefined,
                ' otherwise a ReorderQty above the balance is Low Stock.
                PSQL.strFields = "IM.SKU, IM.Description, UOM, CURBAL.CURBAL, CURBAL.CURBAL * LastCost AS CURBALV, BAL.BAL, BAL.BAL * LastCost AS BALV, ISNULL(ICO.ICO,0) AS ICO, ISNULL(ICO.ICO,0) * LastCost AS ICOV, ISNULL(OGO.OGO,0) AS OGO, ISNULL(OGO.OGO,0) * LastCost AS OGOV, CASE WHEN CURBAL.CURBAL < 0 THEN 'warning' ELSE '' END AS Err, CASE WHEN UOM = 'M' THEN ISNULL(ReorderQty,5) ELSE ReorderQty END AS RQty, " & _
                                    "CASE WHEN CURBAL.CURBAL = 0 " & _
                                    "THEN 'Sold Out' " & _
                                    "ELSE " & _
                                        "CASE WHEN UOM = 'M' " & _
                                        "THEN CASE WHEN ISNULL(ReorderQty,5) > CURBAL.CURBAL AND CURBAL.CURBAL > 0 " & _
                                                "THEN 'Low Stock' " & _
                                                "WHEN CURBAL.CURBAL < 0 " & _
                                                "THEN 'Error' " & _
                                                "ELSE 'Healthy' " & _
                                                "END " & _
                                        "ELSE CASE WHEN ReorderQty IS NULL " & _
                                              "THEN 'Undefined' " & _
                                              "ELSE CASE WHEN ReorderQty > CURBAL.CURBAL " & _
                                                    "THEN 'Low Stock' " & _
                                                    "ELSE 'Healthy' " & _
                                                    "END " & _
                                              "END " & _
                                        "END " & _
                                    "END Reorder"
                ' CURBAL leaves out the date filter while BAL applies it, and both are inner
                ' joins, so a SKU needs matching movements overall and in the range. ICO and OGO
                ' are left joins for Type 'I' and 'O', with ISNULL giving 0. strIRFilter, which
                ' starts with " AND ", extends the reorder join condition to the selected
                ' location.
                PSQL.strFrom = "tblINVItemMaster IM INNER JOIN (SELECT SKU, SUM(Qty) AS CURBAL FROM tblINVMovementMaster MM INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID WHERE " & strPFilter & strDestFilter & " GROUP BY SKU) CURBAL ON CURBAL.SKU = IM.SKU INNER JOIN (SELECT SKU, SUM(Qty) AS BAL FROM tblINVMovementMaster MM INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID WHERE " & strPFilter & strDestFilter & strDateFilter & " GROUP BY SKU) BAL ON BAL.SKU = IM.SKU LEFT OUTER JOIN (SELECT SKU, SUM(Qty) AS ICO FROM tblINVMovementMaster MM INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID WHERE " & strPFilter & strDestFilter & strDateFilter & " AND MM.Type = 'I' GROUP BY SKU) ICO ON ICO.SKU = IM.SKU LEFT OUTER JOIN (SELECT SKU, SUM(Qty) AS OGO FROM tblINVMovementMaster MM INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID WHERE " & strPFilter & strDestFilter & strDateFilter & " AND MM.Type = 'O' GROUP BY SKU) OGO ON OGO.SKU = IM.SKU LEFT OUTER JOIN tblINVItemReorder IIR ON IIR.SKU = IM.SKU " & strIRFilter
            End If
            ' Empty when the type is Any.
            PSQL.strWhere = strTypeFilter
            PSQL.strKeyField = "IM.SKU"
            PSQL.strOrderBy = "IM.SKU"
            ' Logs the generated paging SQL before it runs.
            FileLog2("123:" & PSQL.GetPagingSQL, 0)
            PSQL.GenGrid(PagingOpt, False, -1)
            ' The repeater and its panel follow the visibility GenGrid left on the paging panel.
            rptInventory.Visible = pnlPaging.Visible
            pnInventory.Visible = pnlPaging.Visible

            ' Only the paged rows are shown in destination mode, so the user is told to export for
            ' the full list.
            If Len(strDestFilter) > 0 Then
                lblError.Text &= "*When destination is specified, you need to export to excel to see all records."
                PSQL.PageLinkUpdate(True)
            End If
        Else
            ' Without a location nothing is queried, and the filter row is shown so the user can
            ' pick one.
            pnlPaging.Visible = False
            pnInventory.Visible = False
            lblError.Text &= "Location is required."
            trFilters.Style.Remove("display")
        End If
    End Sub

    Private Sub FirstPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstPage.Click
        LoadData(DGPaging2.Paging.GotoFirstPage)
    End Sub

    Private Sub PrevPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrevPage.Click
        LoadData(DGPaging2.Paging.GotoPrevPage)
    End Sub

    Private Sub NextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextPage.Click
        LoadData(DGPaging2.Paging.GotoNextPage)
    End Sub

    Private Sub LastPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LastPage.Click
        LoadData(DGPaging2.Paging.GotoLastPage)
    End Sub

    Private Sub cmbPage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPage.SelectedIndexChanged
        ' Choosing a page number only regenerates the grid, while the Generate button regenerates
        ' the paging as well.
        LoadData(DGPaging2.Paging.RegenGridOnly)
    End Sub

    Private Sub btnGenerate_Click(sender As Object, e As EventArgs) Handles btnGenerate.Click
        LoadData(DGPaging2.Paging.RegenPagingAndGrid)
    End Sub

    ''' <summary>
    ''' Running totals for the footer. They live on the page instance, so each request starts from
    ''' zero and sums only the rows bound in that request.
    ''' </summary>
    Dim dTCurBal As Double, dTCurBalV As Double
    Dim dTBal As Double, dTBalV As Double
    Dim dTICO As Double, dTICOV As Double
    Dim dTOGO As Double, dTOGOV As Double

    Private Sub rptInventory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptInventory.ItemDataBound
        ' Only data rows add to the totals. The footer is bound after the items, so the sums are
        ' complete when it is written.
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            ' NZDbl with 0 keeps null columns from breaking the sums.
            dTCurBal += NZDbl(e.Item.DataItem("CURBAL"), 0)
            dTCurBalV += NZDbl(e.Item.DataItem("CURBALV"), 0)
            dTBal += NZDbl(e.Item.DataItem("BAL"), 0)
            dTBalV += NZDbl(e.Item.DataItem("BALV"), 0)
            dTICO += NZDbl(e.Item.DataItem("ICO"), 0)
            dTICOV += NZDbl(e.Item.DataItem("ICOV"), 0)
            dTOGO += NZDbl(e.Item.DataItem("OGO"), 0)
            dTOGOV += NZDbl(e.Item.DataItem("OGOV"), 0)
        ElseIf e.Item.ItemType = ListItemType.Footer Then
            ' The footer literals are looked up by ID in the repeater's footer template.
            Dim lbICO As Literal = e.Item.FindControl("litICO")
            Dim lbICOV As Literal = e.Item.FindControl("litICOV")
            Dim lbOGO As Literal = e.Item.FindControl("litOGO")
            Dim lbOGOV As Literal = e.Item.FindControl("litOGOV")

            Dim lbBAL As Literal = e.Item.FindControl("litBAL")
            Dim lbBALV As Literal = e.Item.FindControl("litBALV")

            Dim lbCURBAL As Literal = e.Item.FindControl("litCURBAL")
            Dim lbCURBALV As Literal = e.Item.FindControl("litCURBALV")

            ' Resume Next lets the remaining totals still be written if one literal is missing
            ' from the footer.
            On Error Resume Next
            lbICO.Text = Format(dTICO, "#,##0.00")
            lbICOV.Text = Format(dTICOV, "#,##0.00")
            lbOGO.Text = Format(dTOGO, "#,##0.00")
            lbOGOV.Text = Format(dTOGOV, "#,##0.00")

            lbBAL.Text = Format(dTBal, "#,##0.00")
            lbBALV.Text = Format(dTBalV, "#,##0.00")

            lbCURBAL.Text = Format(dTCurBal, "#,##0.00")
            lbCURBALV.Text = Format(dTCurBalV, "#,##0.00")
        End If
    End Sub
End Class
