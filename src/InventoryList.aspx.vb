''' <summary>
''' Lists inventory quantities summed per location and SKU, filtered by the form's controls, in a
''' paged grid with an export link. Every path goes through LoadData, which reads the filters and
''' builds four things in parallel: a SQL WHERE clause, a HAVING clause, the filter label text and
''' the export query string. It hands the SQL to a DGPaging2 instance, which fills dgInventory and
''' pnlPaging. The paging links, page dropdown and generate button differ only in the paging mode
''' they pass, so each postback rebuilds the query from the controls' current values.
''' </summary>
Public Class InventoryList
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblFilters As System.Web.UI.WebControls.Label
    Protected WithEvents txtSKU As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMaxQty As System.Web.UI.WebControls.TextBox
    Protected WithEvents cbxPending As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnGenerate As System.Web.UI.WebControls.Button
    Protected WithEvents trFilters As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents rlb As IGWebAppSecure.RedirectLinkButton
    Protected WithEvents ddlLocation As iControls.iDropDownList
    Protected WithEvents ddlLocationType As iControls.iDropDownList
    Protected WithEvents ddlItemType As iControls.iDropDownList
    Protected WithEvents cmbPage As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTotalPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblResultCount As System.Web.UI.WebControls.Label
    Protected WithEvents FirstPage As System.Web.UI.WebControls.LinkButton
    Protected WithEvents PrevPage As System.Web.UI.WebControls.LinkButton
    Protected WithEvents NextPage As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LastPage As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlPaging As System.Web.UI.WebControls.Panel
    Protected WithEvents pnInventory As System.Web.UI.WebControls.Panel
    Protected WithEvents dgInventory As System.Web.UI.WebControls.DataGrid
    Protected WithEvents rlbExport As IGWebAppSecure.RedirectLinkButton
    Protected WithEvents txtSubLocation As System.Web.UI.WebControls.TextBox

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The dropdowns are filled only on the first request, each with a leading "Any" entry whose
    ''' empty value LoadData reads as no filter. LoadData then runs once, so the grid or filter
    ''' prompt matches the initial control values.
    ''' </summary>
    Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Cleared on every request before any click handler runs, so a message from an earlier
        ' request does not linger.
        lblError.Text = ""
        If Not IsPostBack Then
            ddlItemType.ConnectionString = ConnStr
            ddlItemType.Populate(True, "Any", "")

            ddlLocation.ConnectionString = ConnStr
            ddlLocation.Populate(True, "Any", "")

            ddlLocationType.ConnectionString = ConnStr
            ddlLocationType.Populate(True, "Any", "")


            LoadData()
        End If
    End Sub

    ''' <summary>
    ''' sqlw collects conditions that each start with " AND ", and bFiltered records whether a
    ''' filter strong enough to run the query was given.
    ''' </summary>
    Private Sub LoadData(Optional PagingOpt As DGPaging2.Paging = DGPaging2.Paging.RegenPagingAndGrid)
        Dim bFiltered As Boolean = False, strExportURL As String = ""
        Dim sqlw As String = "", strHaving As String = "", strName As String = ""
        ' Hidden by default; only the no-filter branch at the end shows this row again.
        trFilters.Style.Add("display", "none")
        lblFilters.Text = ""

        ' The name is L.Name, or L.Name plus "/" plus the sublocation when a sublocation filter
        ' applies. The same expression goes into both the field list and GROUP BY, so the two stay
        ' aligned.
        strName = "L.Name"
        If ddlLocation.SelectedValue <> "" Then
            lblFilters.Text &= " Location: " & Server.HtmlEncode(ddlLocation.SelectedItem.Text)
            sqlw = sqlw & " AND MM.LocationID = " & SQLQuotes(ddlLocation.SelectedValue, DBType.DBNumeric)
            strExportURL &= "&Location=" & Server.UrlEncode(ddlLocation.SelectedValue)
            ' The sublocation box only counts when a location is picked; otherwise its text is
            ' ignored.
            If Trim(txtSubLocation.Text) <> "" Then
                lblFilters.Text &= "/" & Server.HtmlEncode(txtSubLocation.Text)
                sqlw = sqlw & " AND MM.SubLocation = " & SQLQuotes(Trim(txtSubLocation.Text), DBType.DBStringN)
                strName &= "+'/'+MM.SubLocation"
                strExportURL &= "&SubLocation=" & Server.UrlEncode(Trim(txtSubLocation.Text))
            End If
            bFiltered = True
        End If

        If ddlLocationType.SelectedValue <> "" Then
            lblFilters.Text &= " Location Type: " & Server.HtmlEncode(ddlLocationType.SelectedItem.Text)
            sqlw = sqlw & " AND L.Type = " & SQLQuotes(ddlLocationType.SelectedValue, DBType.DBStringN)
            strExportURL &= "&LocationType=" & Server.UrlEncode(ddlLocationType.SelectedValue)
            bFiltered = True
        End If

        If Trim(txtSKU.Text) <> "" Then
            lblFilters.Text &= " SKU: " & Server.HtmlEncode(Trim(txtSKU.Text))
            sqlw = sqlw & " AND MD.SKU " & GetMatchCond(Trim(txtSKU.Text))
            strExportURL &= "&SKU=" & Server.UrlEncode(Trim(txtSKU.Text))
            bFiltered = True
        End If

        ' Item type narrows the query but does not set bFiltered, so it cannot start the query on
        ' its own.
        If ddlItemType.SelectedValue <> "" Then
            lblFilters.Text &= " Item Type: " & Server.HtmlEncode(ddlItemType.SelectedItem.Text)
            sqlw = sqlw & " AND IM.Type = " & SQLQuotes(ddlItemType.SelectedValue, DBType.DBStringN)
            strExportURL &= "&ItemType=" & Server.UrlEncode(ddlItemType.SelectedValue)
        End If

        ' Only a numeric value adds this filter, and it goes into HAVING because it tests the
        ' quantity summed per group, not single rows.
        If IsNumeric(Trim(txtMaxQty.Text)) Then
            lblFilters.Text &= " Qty below: " & CStr(NZDbl(Trim(txtMaxQty.Text), 0))
            strHaving = strHaving & " HAVING SUM(Qty) < " & SQLQuotes(Trim(txtMaxQty.Text), DBType.DBNumeric)
            strExportURL &= "&MaxQty=" & Server.UrlEncode(Trim(txtMaxQty.Text))
        End If

        ' Status X rows are always excluded, and P rows are excluded unless pending is checked, so
        ' sqlw is never empty past this point.
        sqlw = sqlw & " AND MM.Status <> 'X' "
        If cbxPending.Checked Then
            lblFilters.Text &= " Include pending"
            strExportURL &= "&IncPending=1"
        Else
            sqlw = sqlw & " AND MM.Status <> 'P'"
        End If

        If bFiltered Then
            ' Dropping the first five characters removes the leading " AND ", e.g. " AND L.Type =
            ' ..." becomes "L.Type = ...".
            If Len(sqlw) > 5 Then
                sqlw = Mid(sqlw, 6)
            End If

            ' Only the first "&" becomes "?", e.g. "&Location=3&SKU=A1" gives
            ' "ILDownload.aspx?Location=3&SKU=A1"; bFiltered ensures at least one parameter exists
            ' here.
            rlbExport.URL = "ILDownload.aspx" & Replace(strExportURL, "&", "?", 1, 1)
            Dim pg As New DGPaging2(dgInventory, pnlPaging, lblError)
            pg.bDisinctResultCount = True
            ' StockLvl compares the reorder quantity with the summed quantity. No reorder row or a
            ' zero reorder gives NA, reorder 10 against a total of 4 gives Low, and reorder 10
            ' against 10 or more gives Good.
            pg.strFields = strName & " AS Name, MM.LocationID, MD.SKU, SUM(MD.Qty) AS Qty, IM.UOM, IM.Description, CASE WHEN ISNULL(IR.ReorderQty,0) = 0 THEN 'NA' WHEN ISNULL(IR.ReorderQty,0) > SUM(MD.Qty) THEN 'Low' ELSE 'Good' END AS StockLvl"
            pg.strFrom = "tblINVMovementMaster MM INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID INNER JOIN tblINVItemMaster IM ON MD.SKU = IM.SKU INNER JOIN tblINVLocations L ON L.LocationID = MM.LocationID LEFT OUTER JOIN tblINVItemReorder IR ON IR.LocationID = L.LocationID AND IR.SKU = MD.SKU"
            pg.strWhere = sqlw
            ' The HAVING text rides at the end of the GROUP BY string, and the reorder quantity is
            ' grouped so the CASE in the field list can use it.
            pg.strGroupBy = strName & ", MM.LocationID, MD.SKU, IM.UOM, IM.Description, ISNULL(IR.ReorderQty,0)" & strHaving
            ' The key joins location ID and SKU with a separator, matching the grouping by location
            ' and SKU.
            pg.strKeyField = "CAST(MM.LocationID AS NVARCHAR)+'|'+MD.SKU"
            pg.strOrderBy = "MM.LocationID, MD.SKU"
            pg.GenGrid(PagingOpt, False, -1)

            HighlightRowOnHover(Me.Page, dgInventory)

            ' The grid and its panel follow whatever visibility GenGrid left on the paging panel.
            dgInventory.Visible = pnlPaging.Visible
            pnInventory.Visible = pnlPaging.Visible
        Else
            pnlPaging.Visible = False
            pnInventory.Visible = False
            lblError.Text = "Location or SKU filters is required."
            trFilters.Style.Remove("display")
        End If
    End Sub

    ''' <summary>
    ''' Each paging handler reruns LoadData with its own mode, so the filters applied are whatever
    ''' the controls hold at the time of the click.
    ''' </summary>
    Private Sub FirstPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstPage.Click
        LoadData(DGPaging2.Paging.GotoFirstPage)
    End Sub

    Private Sub PrevPage_Click(sender As System.Object, e As System.EventArgs) Handles PrevPage.Click
        LoadData(DGPaging2.Paging.GotoPrevPage)
    End Sub

    Private Sub NextPage_Click(sender As System.Object, e As System.EventArgs) Handles NextPage.Click
        LoadData(DGPaging2.Paging.GotoNextPage)
    End Sub

    Private Sub LastPage_Click(sender As System.Object, e As System.EventArgs) Handles LastPage.Click
        LoadData(DGPaging2.Paging.GotoLastPage)
    End Sub

    ''' <summary>
    ''' Choosing a page regenerates only the grid, leaving the paging controls as they are.
    ''' </summary>
    Private Sub cmbPage_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbPage.SelectedIndexChanged
        LoadData(DGPaging2.Paging.RegenGridOnly)
    End Sub

    ''' <summary>
    ''' Uses the default mode, so changed filters rebuild both the paging and the grid.
    ''' </summary>
    Private Sub btnGenerate_Click(sender As System.Object, e As System.EventArgs) Handles btnGenerate.Click
        LoadData()
    End Sub

End Class
