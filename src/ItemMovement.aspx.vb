' Lists the stock movements of one SKU, taken from the query string, in a paged repeater with a
' quantity total in the footer. Page_Load seeds the location, destination and date filters from
' the query string on the first request and calls LoadData. Later postbacks come back through the
' paging and generate handlers, each calling LoadData with a different paging option. LoadData
' turns the filters into a readable summary and an extra WHERE fragment, gives the fields, joins
' and conditions to DGPaging2, and lets it bind rptInventory. rptInventory_ItemDataBound sums Qty
' into dTotal and writes it into the footer.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class ItemMovement
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lblFilters As System.Web.UI.WebControls.Label
    Protected WithEvents txtDestination As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnGenerate As System.Web.UI.WebControls.Button
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents cmbPage As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTotalPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblResultCount As System.Web.UI.WebControls.Label
    Protected WithEvents FirstPage As System.Web.UI.WebControls.LinkButton
    Protected WithEvents PrevPage As System.Web.UI.WebControls.LinkButton
    Protected WithEvents NextPage As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LastPage As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlPaging As System.Web.UI.WebControls.Panel
    Protected WithEvents pnInventory As System.Web.UI.WebControls.Panel
    Protected WithEvents ddlLocation As iControls.iDropDownList
    Protected WithEvents rptInventory As System.Web.UI.WebControls.Repeater
    Protected WithEvents txtMinDate As PeterBlum.PetersDatePackage.DateTextBox
    Protected WithEvents txtMaxDate As PeterBlum.PetersDatePackage.DateTextBox
    Protected WithEvents trFilters As System.Web.UI.HtmlControls.HtmlTableRow

    ''' <summary>
    ''' Running sum of Qty over the rows bound in this request. It starts at zero with each page
    ''' instance and is read when the footer binds.
    ''' </summary>
    Dim dTotal As Decimal

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared on every request so an old error message does not stay on screen after a later
        ' postback.
        lblError.Text = ""
        ' Set on every request, postbacks included, before any handler reads xDate or xIsEmpty.
        txtMinDate.xDateTimeFormatInfo = DTFI
        txtMaxDate.xDateTimeFormatInfo = DTFI
        If Not IsPostBack Then

            ddlLocation.ConnectionString = ConnStr
            ' The placeholder item has the empty value, which LoadData reads as "no location
            ' filter".
            ddlLocation.Populate(True, "-- Select a location --", "")
            AssignDDLValue(Request.QueryString("Location"), ddlLocation)
            txtDestination.Text = Request.QueryString("Destination")
            ' One month before now is passed as the second argument, and now for the maximum
            ' below, so the first view has a date range even without MinDate and MaxDate.
            txtMinDate.xDate = NZDate(Request.QueryString("MinDate"), Now.AddMonths(-1))
            txtMaxDate.xDate = NZDate(Request.QueryString("MaxDate"), Now)
            ' Only the first request loads here; on postbacks the controls keep their state and
            ' the event handlers call LoadData.
            LoadData()
        End If
    End Sub

    Private Sub LoadData(Optional ByVal PagingOpt As DGPaging2.Paging = DGPaging2.Paging.RegenPagingAndGrid)
        Dim dgp As DGPaging2
        Dim strWhere As String = String.Empty

        ' The filter row is hidden and the summary is rebuilt from empty on each load, so filters
        ' removed since the last load drop out of the text.
        trFilters.Style.Add("display", "none")
        lblFilters.Text = ""
        'Filters....
        If ddlLocation.SelectedValue <> "" Then
            lblFilters.Text &= " Location: " & Server.HtmlEncode(ddlLocation.SelectedItem.Text)
            ' Each filter adds a clause that starts with " AND ", so strWhere can be appended
            ' straight after the fixed conditions.
            strWhere &= " AND MM.LocationID = " & SQLQuotes(ddlLocation.SelectedValue, DBType.DBNumeric)
        End If

        If Trim(txtDestination.Text) <> "" Then
            lblFilters.Text &= " Destination: " & Server.HtmlEncode(Trim(txtDestination.Text))
            ' Same CASE as the Destination column in strFields, so the text is matched against the
            ' destination the user sees: the location name for type 'I', otherwise the referenced
            ' movement's location or else the role's display name.
            strWhere &= " AND CASE WHEN MM.Type='I' THEN L.Name ELSE ISNULL(LR.Name,PR.DisplayName) END " & GetMatchCond(Trim(txtDestination.Text))
        End If

        If Not txtMinDate.xIsEmpty Or Not txtMaxDate.xIsEmpty Then
            If Not txtMinDate.xIsEmpty And Not txtMaxDate.xIsEmpty Then
                'Both dates are present, ensure min is less than max
                If txtMinDate.xDate > txtMaxDate.xDate Then
                    SwapDt(txtMinDate.xDate, txtMaxDate.xDate)
                End If
                lblFilters.Text &= " Dated: between " & Format(txtMinDate.xDate, "d MMM yyyy") & " and " & Format(txtMaxDate.xDate, "d MMM yyyy")
                ' The upper bound is the day after the maximum with a strict "<", so the whole
                ' last day is included. For example, 1 Mar to 5 Mar gives RecDate >= 1 Mar and < 6
                ' Mar.
                strWhere &= " AND MM.RecDate >= " & SQLQuotes(txtMinDate.xDate, DBType.DBDate) & " AND MM.RecDate < " & SQLQuotes(txtMaxDate.xDate.AddDays(1), DBType.DBDate)
            ElseIf Not txtMinDate.xIsEmpty Then
                'Only minimum present, so date received after or equal said date
                lblFilters.Text &= " Dated: after " & Format(txtMinDate.xDate, "d MMM yyyy")
                strWhere &= " AND MM.RecDate >= " & SQLQuotes(txtMinDate.xDate, DBType.DBDate)
            Else
                'Only maximum present, so date received before said date
                lblFilters.Text &= " Dated: before " & Format(txtMaxDate.xDate, "d MMM yyyy")
                strWhere &= " AND MM.RecDate < " & SQLQuotes(txtMaxDate.xDate.AddDays(1), DBType.DBDate)
            End If
        End If

        ' Pages of 50 rows. DGPaging2 drives the repeater and the paging panel and reports
        ' problems in lblError.
        dgp = New DGPaging2(rptInventory, 50, pnlPaging, lblError)
        dgp.strFields = "'Mv: '+MM.MovementID AS MvID, MM.RecDate, " &
                        "CASE WHEN MM.Type = 'I' THEN NULL ELSE L.Name END AS Source," &
                        "CASE WHEN MM.Type = 'I' THEN L.Name ELSE ISNULL(LR.Name, PR.DisplayName) END AS Destination, " &
                        "MD.Qty," &
                        "CASE WHEN RM.RecType='DO' THEN 'DO ID: ' ELSE 'GR ID: ' END + RI.RecID AS DOID," &
                        "CASE RMRef.RecType WHEN 'PO' THEN 'PO NO: ' WHEN 'SO' THEN 'SO No: ' WHEN 'Q' THEN 'Quote No: ' END + RI.RefRecID AS RefID," &
                        "RMRef.RecDate AS RefDate," &
                        "CASE WHEN RMRef.Rectype='PO' THEN RMRef.Organisation ELSE NULL END AS BuyFrom "
        ' LR is inner-joined to MMR inside the outer join, so a movement with no referenced
        ' movement still appears, with null LR columns.
        dgp.strFrom = "tblINVMovementMaster MM" & _
                        " INNER JOIN tblINVLocations L ON MM.LocationID = L.LocationID" & _
            " INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID" & _
            " LEFT OUTER JOIN tblINVMovementMaster MMR" & _
                " INNER JOIN tblINVLocations LR ON MMR.LocationID = LR.LocationID" & _
            " ON MM.MovementIDRef = MMR.MovementID" & _
            " LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID" & _
            " LEFT OUTER JOIN tblBPRecItems RI ON MM.MovementID = RI.MovementID AND MD.Line_no=RI.Line_No" & _
            " LEFT OUTER JOIN tblBPRecMain RM ON RI.RecID=RM.RecID AND RM.RecType in ('GR','DO')" & _
            " LEFT OUTER JOIN tblBPRecItems RIRef ON RM.RecID=RIRef.RecID" & _
            " LEFT OUTER JOIN tblBPRecMain RMRef ON RIRef.RefRecID=RMRef.RecID"
        ' Fixed conditions: the SKU from the query string, non-zero quantities, status C or D, and
        ' no movement that an 'O' movement refers to through MovementIDRef. The filter clauses are
        ' appended after these.
        dgp.strWhere = "MD.SKU = " & SQLQuotes(Request.QueryString("SKU"), DBType.DBStringN) & " AND MM.MovementID NOT IN " & _
            "(SELECT MovementIDRef FROM tblINVMovementMaster " & _
            "WHERE MovementIDRef IS NOT NULL AND Type = 'O') AND MD.Qty <> 0 AND (MM.Status = 'C' OR MM.Status = 'D')" & _
            strWhere
        dgp.strKeyField = "MM.MovementID"
        dgp.strOrderBy = "MM.RecDate, MM.MovementID"
        dgp.GenGrid(PagingOpt)

        ' After GenGrid, the repeater and its panel are shown only when the paging panel is shown.
        rptInventory.Visible = pnlPaging.Visible
        pnInventory.Visible = pnlPaging.Visible
    End Sub

    Private Sub FirstPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstPage.Click
        LoadData(DGPaging2.Paging.GotoFirstPage)
    End Sub

    Private Sub PrevPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrevPage.Click
        LoadData(DGPaging2.Paging.GotoPrevPage)
    End Sub

    Private Sub NextPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextPage.Click
        LoadData(DGPaging2.Paging.GotoNextPage)
    End Sub

    Private Sub LastPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LastPage.Click
        LoadData(DGPaging2.Paging.GotoLastPage)
    End Sub

    Private Sub cmbPage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPage.SelectedIndexChanged
        ' Only the page changes here, so the grid is rebuilt without rebuilding the paging
        ' controls.
        LoadData(DGPaging2.Paging.RegenGridOnly)
    End Sub

    Private Sub btnGenerate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGenerate.Click
        ' The filters may have changed, so both the paging controls and the grid are rebuilt.
        LoadData(DGPaging2.Paging.RegenPagingAndGrid)
    End Sub

    Private Sub rptInventory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptInventory.ItemDataBound
        Dim litTotal As Literal

        ' Header and footer rows have no data item, so only normal and alternating rows add to the
        ' total.
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            dTotal += NZDbl(e.Item.DataItem("Qty"))
        Else
            ' The footer binds after all item rows, so dTotal is complete by then. For example,
            ' 1234.5 is shown as "1,234.50".
            If e.Item.ItemType = ListItemType.Footer Then
                litTotal = CType(e.Item.FindControl("litTotal"), Literal)
                ' If the footer template has no litTotal, the failed assignment is skipped and no
                ' total is shown.
                On Error Resume Next
                litTotal.Text = Format(dTotal, "#,##0.00")
            End If
        End If

    End Sub

End Class
