' Shows, for the item whose SKU comes from the query string, its summed movement quantity and
' reorder quantity at each location, and saves edits to reorder quantities. Filter checkboxes are
' copied into ViewState by UpdateFilterViewstate, which must run before LoadData because LoadData
' builds its SQL filters from those ViewState values. After the update button saves the changed
' rows, the grid is reloaded.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ItemLocations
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
        ' Cleared on every request so an earlier message does not carry over through the label's
        ' view state.
        lblError.Text = ""

        If Not IsPostBack Then
            ' Without a SKU nothing is loaded and the grid keeps its default state.
            If Request.QueryString("SKU") <> "" Then
                UpdateFilterViewstate()
                LoadData()
            End If
        End If
    End Sub

    Private Sub LoadData()
        Dim strSQL As String
        Dim dt As Data.DataTable
        Dim strLocationDisplayField As String = "L.Name"
        Dim strWhere As String = ""

        'filters
        strWhere &= " AND MM.Status <> 'X'"
        ' Movements with status X are always excluded; status P is excluded unless pending was
        ' checked.
        If Not ViewState("Pending") Then strWhere &= " AND MM.Status <> 'P'"
        ' ISNULL turns a null sublocation into '', so "Main" with sublocation A1 shows "Main/A1"
        ' and without one shows "Main". The same expression is reused in GROUP BY and ORDER BY, so
        ' totals split per sublocation.
        If ViewState("SubLocation") Then strLocationDisplayField &= "+ISNULL('/'+MM.SubLocation,'')"

        strSQL = "SELECT " & strLocationDisplayField & " AS Name, MM.LocationID, SUM(MD.Qty) AS Qty, "
        strSQL &= "IM.UOM, ISNULL(IR.ReorderQty,0) AS ReorderQty "
        strSQL &= "FROM tblINVMovementMaster MM "
        strSQL &= "INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID "
        strSQL &= "INNER JOIN tblINVItemMaster IM ON MD.SKU = IM.SKU "
        strSQL &= "INNER JOIN tblINVLocations L ON L.LocationID = MM.LocationID "
        strSQL &= "LEFT OUTER JOIN tblInvItemReorder IR ON IR.LocationID = MM.LocationID AND MD.SKU = IR.SKU "
        strSQL &= "WHERE MD.SKU = " & SQLQuotes(Server.UrlDecode(Request.QueryString("SKU")), DBType.DBStringN) & strWhere
        strSQL &= " GROUP BY " & strLocationDisplayField & ", MM.LocationID, MD.SKU, IM.UOM, IM.Description, IR.ReorderQty "
        strSQL &= "ORDER BY " & strLocationDisplayField

        dt = Nothing
        ' A positive result binds and shows the grid; otherwise the grid is hidden and the message
        ' explains why.
        If ExecSQLDR(strSQL, dt, 240, False, "") > 0 Then
            dgInventory.DataSource = dt
            dgInventory.DataBind()
            dgInventory.Visible = True
        Else
            dgInventory.Visible = False
            lblError.Text = "Item has not been added to any location via incoming movement."
        End If
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Dim tb As WebControls.TextBox
        Dim hCurReorderQty As HtmlControls.HtmlInputHidden
        Dim dgItem As WebControls.DataGridItem
        Dim iLocationID As Integer

        For Each dgItem In dgInventory.Items
            ' Only data rows hold the textbox and hidden field; header and footer rows are
            ' skipped.
            If dgItem.ItemType = ListItemType.AlternatingItem Or dgItem.ItemType = ListItemType.Item Then
                tb = dgItem.FindControl("txtReorderQty")
                hCurReorderQty = dgItem.FindControl("hCurReorderQty")
                ' The row's data key is read as its location ID.
                iLocationID = CType(dgInventory.DataKeys(dgItem.ItemIndex), Integer)

                ' Non-numeric input is skipped, and rows whose value matches the hidden current
                ' value are left alone.
                If IsNumeric(tb.Text) Then
                    If NZDbl(tb.Text, 0) <> NZDbl(hCurReorderQty.Value, 0) Then
                        ' A stored value of zero leads to an insert, a new value of zero to a
                        ' delete, and anything else to an update. Any error text is passed through
                        ' lblError.Text.
                        If NZDbl(hCurReorderQty.Value = 0, 0) <> 0 Then
                            'add
                            CreateItemReorder(Request.QueryString("SKU"), iLocationID, NZDbl(tb.Text, 0), lblError.Text)
                        ElseIf NZDbl(tb.Text = 0, 0) <> 0 Then
                            'delete
                            DeleteItemReorder(Request.QueryString("SKU"), iLocationID, lblError.Text)
                        Else
                            'update
                            UpdateItemReorder(Request.QueryString("SKU"), iLocationID, NZDbl(tb.Text, 0), lblError.Text)
                        End If
                    End If
                End If
            End If
        Next

        ' Reloading refreshes the hidden current values so the next save compares against the
        ' saved quantities.
        LoadData()
    End Sub

    Private Sub btnGenerate_Click(sender As Object, e As EventArgs) Handles btnGenerate.Click
        UpdateFilterViewstate()
        LoadData()
    End Sub

    Private Sub UpdateFilterViewstate()
        lblFilters.Text = ""
        If cbxPending.Checked Then lblFilters.Text &= ", Include pending"
        If cbxSubLocation.Checked Then lblFilters.Text &= ", Split by sub locaton"

        ' This drops the leading comma, so ", Include pending" becomes " Include pending".
        If Len(lblFilters.Text) > 1 Then lblFilters.Text = Mid(lblFilters.Text, 2)

        ViewState("Pending") = cbxPending.Checked
        ViewState("SubLocation") = cbxSubLocation.Checked
    End Sub
End Class
