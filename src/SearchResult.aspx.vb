' Shows a paged grid of items that belong to one saved search, given by the csid query value, for
' the current login, and lets the user change each item's shortlist quantity in place. On first
' load the search ID is kept in ViewState, written into the SearchBar frame, and the grid is
' built. On a postback raised as UpdateSL, changed quantities are saved, the SearchBar frame is
' told, and the grid is rebuilt. LoadData reads the search ID from ViewState, so the first load
' must store it before any paging handler runs.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class SearchResult : Inherits System.Web.UI.Page

    'This placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared on every request so that only messages from this request's work are shown.
        lblError.Text = ""
        If (Not IsPostBack) Then
            If (Request.QueryString("csid") <> "") Then
                Me.ViewState("CSID") = Request.QueryString("csid")
                ' A csid that converts to 0 or less skips the script below, but the grid is still
                ' loaded with that value.
                Dim intCSID As Integer = modData.NZInt(Me.ViewState("CSID"), 0)
                If intCSID > 0 Then
                    ' Writes the ID into the hCSID field of the sibling SearchBar frame; the
                    ' invariant culture keeps the number free of local formatting.
                    ClientScript.RegisterClientScriptBlock(Page.GetType(), "ForceUpward", "<script>window.parent.frames['SearchBar'].document.getElementById('hCSID').value = " & intCSID.ToString(System.Globalization.CultureInfo.InvariantCulture) & ";</script>")
                End If
                Call Me.LoadData(DGPaging2.Paging.RegenPagingAndGrid)
            End If
        Else
            ' Only the UpdateSL event saves; paging postbacks are handled by their own Click
            ' handlers.
            If (Request.Item(postEventSourceID) = "UpdateSL") Then
                If Me.UpdateSL Then
                    ' The grid is reloaded only on full success, so the hidden old quantities
                    ' match what is stored; on failure the user's entries and lblError stay
                    ' visible.
                    ClientScript.RegisterStartupScript(Page.GetType(), "succ", "<script>window.parent.frames['SearchBar'].__doPostBack('UpdateSuccess','');</script>")
                    Call Me.LoadData(DGPaging2.Paging.RegenPagingAndGrid)
                End If
            End If
            Call iInvMgmt.HighlightRowOnHover(Page, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns False if any create, update or delete returns 0 or less, yet still processes every
    ''' remaining row. Only rows whose typed value differs from the hidden old value are written.
    ''' For example, old 0 and typed 3 creates, old 3 and typed 5 updates, and old 3 and blank
    ''' deletes.
    ''' </summary>
    Private Function UpdateSL() As Boolean
        UpdateSL = True
        Dim txtQty As TextBox
        Dim hQty As HtmlControls.HtmlInputHidden
        For Each dgi As DataGridItem In dgResult.Items
            txtQty = dgi.FindControl("txtQty")
            hQty = dgi.FindControl("hQty")
            ' Rows missing either control are skipped.
            If Not txtQty Is Nothing And Not hQty Is Nothing Then
                Dim strSKU As String = dgResult.DataKeys(dgi.ItemIndex)
                Dim intValue As Integer = modData.NZInt(txtQty.Text, 0)
                Dim intOldValue As Integer = modData.NZInt(hQty.Value, 0)
                If intOldValue <> intValue Then
                    If intValue > 0 Then
                        If intOldValue > 0 Then
                            UpdateSL = (iInvMgmt.UpdateSKUShortlist(strSKU, IGWebAppSecure.Main.GetCurrentLoginID, intValue, lblError.Text) > 0) And UpdateSL
                        Else
                            UpdateSL = (iInvMgmt.CreateSKUShortlist(strSKU, IGWebAppSecure.Main.GetCurrentLoginID, intValue, lblError.Text) > 0) And UpdateSL
                        End If
                    Else
                        UpdateSL = (iInvMgmt.DeleteSKUShortlist(strSKU, IGWebAppSecure.Main.GetCurrentLoginID, lblError.Text) > 0) And UpdateSL
                    End If
                End If
            End If
        Next
        txtQty = Nothing
        hQty = Nothing
    End Function


    Private Sub LoadData(Optional ByVal PagingOpt As DGPaging2.Paging = DGPaging2.Paging.RegenPagingAndGrid)
        Dim dgp As DGPaging2 = New DGPaging2(dgResult, pnlPaging, lblError)
        With dgp
            .strFields = "IM.SKU, IM.Description, LKT.Description AS ItemType, LKS.Description AS ItemStatus, SupplierName, ISNULL(S0.Qty,0) AS Qty"
            ' S0, joined on SearchID 0, supplies this login's own shortlist quantity, defaulting
            ' to 0 through ISNULL. SN limits the rows to SKUs in this search, and items lacking a
            ' matching type or status lookup drop out.
            .strFrom = "tblINVItemMaster IM LEFT OUTER JOIN tblINVShortlist S0 ON IM.SKU = S0.SKU AND S0.SearchID = 0 AND S0.LoginID = " & IGWebAppSecure.Main.GetCurrentLoginID & " INNER JOIN tblINVShortlist SN ON IM.SKU = SN.SKU " & _
                        "INNER JOIN tblINVLookup LKT ON LKT.LookupKey = IM.Type AND LKT.LookupCat = 'ItemType' " & _
                        "INNER JOIN tblINVLookup LKS ON LKS.LookupKey = IM.Status AND LKS.LookupCat = 'ItemStatus'"
            .strWhere = "SN.SearchID = " & modData.NZInt(Me.ViewState("CSID"), 0) & " AND SN.LoginID = " & IGWebAppSecure.Main.GetCurrentLoginID
            .strKeyField = "IM.SKU"
            .strOrderBy = "IM.SKU"
            .GenGrid(PagingOpt, False, -1)
        End With
        Call iInvMgmt.HighlightRowOnHover(Page, dgResult)
        ' The grid's visibility follows the paging panel as left by GenGrid.
        dgResult.Visible = pnlPaging.Visible
        If dgResult.Items.Count = 0 Then
            lblError.Text = "No matching records found.<br>Please refine your search.<br>"
        End If
    End Sub

    Private Sub dgResult_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgResult.ItemDataBound

    End Sub

    Private Sub FirstPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstPage.Click
        Call LoadData(DGPaging2.Paging.GotoFirstPage)
    End Sub
    Private Sub PrevPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrevPage.Click
        Call LoadData(DGPaging2.Paging.GotoPrevPage)
    End Sub
    Private Sub NextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextPage.Click
        Call LoadData(DGPaging2.Paging.GotoNextPage)
    End Sub
    Private Sub LastPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LastPage.Click
        Call LoadData(DGPaging2.Paging.GotoLastPage)
    End Sub
    Private Sub cmbPage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPage.SelectedIndexChanged
        ' Rebuilds only the grid for the chosen page and leaves the paging controls as they are.
        Call LoadData(DGPaging2.Paging.RegenGridOnly)
    End Sub
End Class
