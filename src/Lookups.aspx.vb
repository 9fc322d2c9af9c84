' Lists the tblInvLookup rows for the category picked in ddlCategory in a paged grid, with per-row
' delete and an add link. Each dropdown value has the form "Cat=Name&DO=1", and the category name
' is cut out of it wherever SQL is built. Load_DG is the single place the grid is rebuilt: first
' load, category change, paging, delete and the hRefresh postback all go through it. The "- Lookup
' Edit Group -" entry is appended after Populate when missing, and the dropdown is rebuilt after
' changes to that group.
Imports System.Web.UI
Imports System.Web.UI.WebControls


Public Class iInvMgmtSettings
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            ddlCategory.ConnectionString = ConnStr
            ddlCategory.Populate(False, , )
            ' The lookup-group entry is appended only when Populate did not already supply it, so
            ' it is never listed twice.
            If ddlCategory.Items.FindByValue("Cat=LookupEdit&DO=1") Is Nothing Then
                ddlCategory.Items.Add(New ListItem("- Lookup Edit Group -", "Cat=LookupEdit&DO=1"))
            End If

            Load_DG()
        Else
            ' A non-empty hRefresh on postback triggers a reload. It is cleared first, so later
            ' postbacks reload only if it is set again.
            If hRefresh.Value <> "" Then
                hRefresh.Value = ""
                ' Example: "Cat=LookupEdit&DO=1" split on "&" gives "Cat=LookupEdit", and that
                ' split on "=" gives "LookupEdit".
                If Split(Split(ddlCategory.SelectedValue, "&")(0), "=")(1) = "LookupEdit" Then
                    'Make sure the new lookup group (if it is a new one) is listed b4 we reload the datagrid.
                    ddlCategory.ConnectionString = ConnStr
                    ddlCategory.Populate(False, , )
                    ' After repopulating, the lookup-group entry is selected again when present,
                    ' so the grid stays on the groups.
                    If ddlCategory.Items.FindByValue("Cat=LookupEdit&DO=1") IsNot Nothing Then ddlCategory.SelectedValue = "Cat=LookupEdit&DO=1"
                End If
                Load_DG()

            End If

        End If

        ' Control events such as delete and paging run after Page_Load, so text they put in
        ' lblError is kept for this response.
        lblError.Text = ""
    End Sub

    ''' <summary>
    ''' The default option regenerates both paging and grid. The paging buttons pass a navigation
    ''' option, and the page combo regenerates the grid only.
    ''' </summary>
    Private Sub Load_DG(Optional ByVal PagingOpt As DGPaging2.Paging = DGPaging2.Paging.RegenPagingAndGrid)
        Dim tPgn As DGPaging2 = New DGPaging2(dgSetting, pnlPaging, lblError)
        With tPgn
            .strFields = "LookupCat, LookupKey, Description, DispOrder"
            .strFrom = "tblInvLookup"
            .strWhere = "LookupCat = " & SQLQuotes(Split(Split(ddlCategory.SelectedValue, "&")(0), "=")(1), DBType.DBStringN)
            .strKeyField = "LookupKey"
            .strOrderBy = "DispOrder,LookupKey,Description"
            .GenGrid(PagingOpt, False)
            ' The grid is shown only when GenGrid leaves the paging panel visible.
            dgSetting.Visible = pnlPaging.Visible
        End With
        HighlightRowOnHover(Page, dgSetting)

        lbnAdd.Text = "Add " & ddlCategory.SelectedItem.Text
        ' The whole selected value, for example "Cat=LookupEdit&DO=1", becomes the edit page's
        ' query string.
        lbnAdd.URL = "EditiInvMgmtSetting.aspx?" & ddlCategory.SelectedValue
    End Sub

    Private Sub ddlCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlCategory.SelectedIndexChanged
        Load_DG()
    End Sub

    ''' <summary>
    ''' ItemCreated fires for every row, also when rows are rebuilt on postback. That lets the Click
    ''' handler be attached on each request so delete events reach lbnDelete_Click. Header and
    ''' footer rows are skipped.
    ''' </summary>
    Private Sub dgSetting_ItemCreated(sender As Object, e As DataGridItemEventArgs) Handles dgSetting.ItemCreated
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            CType(e.Item.FindControl("lbnDelete"), LinkButton).Attributes.Add("onClick", "return confirm('Are you sure you want to delete this setting?');")
            AddHandler CType(e.Item.FindControl("lbnDelete"), LinkButton).Click, AddressOf lbnDelete_Click
        End If
    End Sub

    Private Sub lbnDelete_Click(sender As Object, e As EventArgs)
        Dim tCategory As String = Split(Split(ddlCategory.SelectedValue, "&")(0), "=")(1)
        ' The link's parent is the table cell and the cell's parent is the DataGridItem. Its
        ' ItemIndex selects that row's key from DataKeys.
        Dim tKey As String = dgSetting.DataKeys(CType(sender.parent.parent, DataGridItem).ItemIndex)
        Dim strSQL As String = "DELETE FROM tblInvLookup WHERE LookupCat = " & SQLQuotes(tCategory, DBType.DBStringN) & _
            " AND LookupKey = " & SQLQuotes(tKey, DBType.DBStringN)
        ' The grid reloads only if a row was deleted. Deleting a lookup group changes the
        ' dropdown's source, so the dropdown is rebuilt first.
        If ExecSQLNonQuery(strSQL) > 0 Then
            If tCategory = "LookupEdit" Then
                'Make sure the new lookup group (if it is a new one) is listed b4 we reload the datagrid.
                ddlCategory.ConnectionString = ConnStr
                ddlCategory.Populate(False, , )
                If ddlCategory.Items.FindByValue("Cat=LookupEdit&DO=1") Is Nothing Then
                    'Only add this item if it doesn't exist yet.. (This should never come up though)
                    ddlCategory.Items.Add(New ListItem("- Lookup Edit Group -", "Cat=LookupEdit&DO=1"))
                End If
                ddlCategory.SelectedValue = "Cat=LookupEdit&DO=1"
            End If
            Load_DG()
        End If
    End Sub


    Private Sub FirstPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstPage.Click
        Load_DG(DGPaging2.Paging.GotoFirstPage)
    End Sub

    Private Sub PrevPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrevPage.Click
        Load_DG(DGPaging2.Paging.GotoPrevPage)
    End Sub

    Private Sub NextPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextPage.Click
        Load_DG(DGPaging2.Paging.GotoNextPage)
    End Sub

    Private Sub LastPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LastPage.Click
        Load_DG(DGPaging2.Paging.GotoLastPage)
    End Sub

    ''' <summary>
    ''' The page combo keeps the current paging controls and rebuilds only the grid for the chosen
    ''' page.
    ''' </summary>
    Private Sub cmbPage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPage.SelectedIndexChanged
        Load_DG(DGPaging2.Paging.RegenGridOnly)
    End Sub

End Class
