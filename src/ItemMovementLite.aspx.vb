' Records items against one pending stock movement and shows per-SKU movement totals for a
' location, record date and category. On the first request the lookup controls are filled, then
' the totals grid and the pending item list are loaded from SQL, and the grids' columns are
' reordered last. Adding an item creates the movement master once and keeps its ID in
' ViewState("MovementID"), then writes detail lines. For house pours it may first create a sized
' child item and its parent relationship. Confirming sets the master's status to 'C', negates
' quantities for type 'O', and reloads the page so the next add starts a new movement. Query
' results are cached in ViewState so the grids' NeedDataSource and detail-table handlers can
' rebind on later postbacks without querying again.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports iControls

Public Class ItemMovementLite
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The six totals are added to row by row in dgMoveList_ItemDataBound and written into
    ''' dgMoveList's footer. They start at 0 on each request because ASP.NET builds a new page
    ''' instance per request. ReorderColumns zeroes them again before its rebind so rows are not
    ''' counted twice.
    ''' </summary>
    Dim IncomingQty As Double
    Dim IncomingValue As Double
    Dim OutgoingQty As Double
    Dim OutgoingValue As Double
    Dim BalanceQty As Double
    Dim BalanceValue As Double

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Emits link tags for six stylesheets, each under the folder held in Session("SkinPath");
        ' it runs on every request, postbacks included.
        LitCss.Text = "<LINK href=" & """" & System.Web.HttpContext.Current.Session("SkinPath") & "/css/BizCube.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=" & """" & System.Web.HttpContext.Current.Session("SkinPath") & "/css/iContact/iContact.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=" & """" & System.Web.HttpContext.Current.Session("SkinPath") & "/css/PDate.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=" & """" & System.Web.HttpContext.Current.Session("SkinPath") & "/css/Paging.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=" & """" & System.Web.HttpContext.Current.Session("SkinPath") & "/css/tables.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=" & """" & System.Web.HttpContext.Current.Session("SkinPath") & "/css/iInvMgmt/iInvMgmt.css"" type=""text/css"" rel=""stylesheet"">"

        dteRecDate.xDateTimeFormatInfo = DTFI
        ' The location list cannot be changed by the user, so every query filters on whatever
        ' entry the list holds after BindControls populates it.
        iddlLocation.Enabled = False

        ' lblError is emptied on each request, so only messages appended by this postback's
        ' handlers are shown.
        lblError.Visible = True
        lblError.Text = ""

        If Not Page.IsPostBack Then

            ' First request only: the record date defaults to today and is shown in "d MMM yyyy"
            ' form, upper-cased so the month abbreviation is in capitals; the heading repeats that
            ' text.
            dteRecDate.xDate = Date.Now.Date
            If Len(dteRecDate.Text) > 0 Then
                dteRecDate.Text = UCase(Format(dteRecDate.xDate, "d MMM yyyy"))
            End If
            lblMoveList.Text = "Item movement details for " & dteRecDate.Text

            BindControls()
            LoadData()
            LoadItemList()

            ReorderColumns()
        End If
    End Sub

    ''' <summary>
    ''' Fills dgItemList with the lines of one movement whose master is in status 'P'. Lines whose
    ''' SKU appears as a ChildSKU in any relationship are left out of the top level. Each top-level
    ''' row carries ParentLineNo and ParentSKU, which dgItemList_DetailTableDataBind uses to fetch
    ''' the line shown beneath it. Cost and Sell come back as text: CONVERT style 1 on a MONEY value
    ''' adds thousands separators and two decimals, so 1234.5 becomes "$1,234.50".
    ''' </summary>
    Private Sub LoadItemList(Optional ByVal MovementID As String = "")
        On Error GoTo ErrHandler

        Dim SQL As String = ""
        Dim dt As DataTable = Nothing

        ' All joins are inner, so a line whose item or whose item's type lookup is missing does
        ' not appear.
        SQL = "SELECT im.SKU AS SKU, md.Line_No, md.ParentLineNo, md.ParentSKU, " & _
            "im.Description AS [Name], " & _
            "il.Description AS Type, " & _
            "md.Qty, " & _
            "im.UOM AS Size, " & _
            "'$' + CONVERT(NVARCHAR, (CONVERT(MONEY, im.LastCost)), 1) AS Cost, " & _
            "'$' + CONVERT(NVARCHAR, (CONVERT(MONEY, im.RRP)), 1) AS Sell, " & _
            "im.SupplierName " & _
            "FROM tblINVMovementMaster mm " & _
            "INNER JOIN tblINVMovementDetails md " & _
            "ON mm.MovementID = md.MovementID " & _
            "INNER JOIN tblINVItemMaster im " & _
            "ON md.SKU = im.SKU " & _
            "INNER JOIN tblINVLookup il " & _
            "ON im.Type = il.LookupKey " & _
            "WHERE mm.MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " " & _
            "AND mm.Status = 'P' " & _
            "AND md.SKU NOT IN (SELECT DISTINCT ChildSKU FROM tblINVItemRelationship)"
        FileLog2("ItemMovementLite.LoadItemList.SQLMain: " & SQL, 5)
        ExecSQLDR(SQL, dt)

        ' Cached so dgItemList_NeedDataSource can rebind on later postbacks. If the query fails,
        ' control jumps to the log line and neither ViewState nor the grid is touched.
        ViewState("ItemList") = dt

        If ViewState("ItemList") IsNot Nothing Then dgItemList.DataSource = ViewState("ItemList")
        dgItemList.DataBind()

        Exit Sub
ErrHandler:
        FileLog2("ItemMovementLite.LoadItemList: " & Err.Number & "|" & Err.Description)
    End Sub

    ''' <summary>
    ''' Builds one row per SKU for the chosen location, record date and category (Ref5). It counts
    ''' only nonzero lines of movements in status 'C' or 'D', and skips SKUs listed as a ChildSKU.
    ''' Balance is an inner join, so a SKU appears only if it has such a line of any type. Incoming
    ''' (type 'I') and Outgoing (type 'O') are left joins whose missing sums become 0. Each value is
    ''' quantity times LastCost: 10 in at a LastCost of 2.5 gives 25. Balance sums quantities as
    ''' stored, so once btnConfirm_Click has negated an 'O' movement, 10 in and -4 out give 6.
    ''' </summary>
    Private Sub LoadData()
        On Error GoTo ErrHandler

        Dim SQL As String = ""
        Dim dt As DataTable = Nothing

        ' Supplier is the first matching role's display name and Type comes from a left join, so
        ' an item with no lookup entry still appears, with a null Type.
        SQL = "SELECT im.SKU, " & _
            "im.Description AS [Name], " & _
            "il.Description AS [Type], " & _
            "ISNULL(Incoming.Incoming, 0) AS IncomingQty, " & _
            "ISNULL(Incoming.Incoming * im.LastCost, 0) AS IncomingValue, " & _
            "ISNULL(Outgoing.Outgoing, 0) AS OutgoingQty, " & _
            "ISNULL(Outgoing.Outgoing * im.LastCost, 0) AS OutgoingValue, " & _
            "ISNULL(Balance.Balance, 0) AS BalanceQty, " & _
            "ISNULL(Balance.Balance * im.LastCost, 0) AS BalanceValue, " & _
            "im.UOM, " & _
            "'$' + CONVERT(NVARCHAR, (CONVERT(MONEY, im.LastCost)), 1) AS Cost, " & _
            "'$' + CONVERT(NVARCHAR, (CONVERT(MONEY, im.RRP)), 1) AS Sell, " & _
            "(SELECT TOP 1 DisplayName FROM vwCtcPRoles AS vpr " & _
                "WHERE im.SupplierRoleID = vpr.RoleID) AS Supplier " & _
            "FROM tblINVItemMaster im " & _
            "INNER JOIN " & _
                "(SELECT md.SKU, " & _
                "SUM(md.Qty) AS Balance " & _
                "FROM tblINVMovementMaster mm " & _
                "INNER JOIN tblINVLocations il " & _
                "ON mm.LocationID = il.LocationID " & _
                "LEFT OUTER JOIN vwCtcPRoles vpr " & _
                "ON mm.DeliveryRoleID = vpr.RoleID " & _
                "INNER JOIN tblINVMovementDetails md " & _
                "ON mm.MovementID = md.MovementID " & _
                "WHERE md.Qty <> 0 " & _
                "AND mm.Status IN ('C', 'D') " & _
                "AND mm.LocationID = " & NZInt(iddlLocation.SelectedValue, 0) & " " & _
                "AND mm.RecDate = " & SQLQuotes(dteRecDate.xDate, DBType.DBDate) & " " & _
                "AND mm.Ref5 = " & SQLQuotes(iddlMoveCat.SelectedValue, DBType.DBStringN) & " " & _
                "AND md.SKU NOT IN (SELECT DISTINCT ChildSKU FROM tblINVItemRelationship) " & _
                "GROUP BY SKU) " & _
                "AS Balance " & _
            "ON im.SKU = Balance.SKU " & _
            "LEFT OUTER JOIN " & _
                "(SELECT SKU, " & _
                "SUM(Qty) AS Incoming " & _
                "FROM tblINVMovementMaster mm " & _
                "INNER JOIN tblINVLocations il " & _
                "ON mm.LocationID = il.LocationID " & _
                "LEFT OUTER JOIN vwCtcPRoles vpr " & _
                "ON mm.DeliveryRoleID = vpr.RoleID " & _
                "INNER JOIN tblINVMovementDetails md " & _
                "ON mm.MovementID = md.MovementID " & _
                "WHERE md.Qty <> 0 " & _
                "AND mm.Status IN ('C', 'D') " & _
                "AND mm.LocationID = " & NZInt(iddlLocation.SelectedValue, 0) & " " & _
                "AND mm.[Type] = 'I' " & _
                "AND mm.RecDate = " & SQLQuotes(dteRecDate.xDate, DBType.DBDate) & " " & _
                "AND mm.Ref5 = " & SQLQuotes(iddlMoveCat.SelectedValue, DBType.DBStringN) & " " & _
                "AND md.SKU NOT IN (SELECT DISTINCT ChildSKU FROM tblINVItemRelationship) " & _
                "GROUP BY SKU) " & _
                "AS Incoming " & _
            "ON im.SKU = Incoming.SKU " & _
            "LEFT OUTER JOIN " & _
                "(SELECT SKU, " & _
                "SUM(Qty) AS Outgoing " & _
                "FROM tblINVMovementMaster mm " & _
                "INNER JOIN tblINVLocations il " & _
                "ON mm.LocationID = il.LocationID " & _
                "LEFT OUTER JOIN vwCtcPRoles vpr " & _
                "ON mm.DeliveryRoleID = vpr.RoleID " & _
                "INNER JOIN tblINVMovementDetails md " & _
                "ON mm.MovementID = md.MovementID " & _
                "WHERE md.Qty <> 0 " & _
                "AND mm.Status IN ('C', 'D') " & _
                "AND mm.LocationID = " & NZInt(iddlLocation.SelectedValue, 0) & " " & _
                "AND mm.[Type] = 'O' " & _
                "AND mm.RecDate = " & SQLQuotes(dteRecDate.xDate, DBType.DBDate) & " " & _
                "AND mm.Ref5 = " & SQLQuotes(iddlMoveCat.SelectedValue, DBType.DBStringN) & " " & _
                "AND md.SKU NOT IN (SELECT DISTINCT ChildSKU FROM tblINVItemRelationship) " & _
                "GROUP BY SKU) " & _
                "AS Outgoing " & _
            "ON im.SKU = Outgoing.SKU " & _
            "LEFT OUTER JOIN tblINVLookup il " & _
            "ON im.[Type] = il.LookupKey"

        FileLog2("ItemMovementLite.LoadData.SQL: " & SQL, 5)

        ExecSQLDR(SQL, dt)
        ' Cached for dgMoveList_NeedDataSource. The footer totals are produced while DataBind
        ' below raises ItemDataBound for each row.
        ViewState("MoveList") = dt

        If ViewState("MoveList") IsNot Nothing Then dgMoveList.DataSource = ViewState("MoveList")
        dgMoveList.DataBind()

        Exit Sub
ErrHandler:
        FileLog2("ItemMovementLite.LoadData: " & Err.Number & "|" & Err.Description)
    End Sub

    ''' <summary>
    ''' Adds the entered SKU and quantity to the pending movement. The master is created only when
    ''' ViewState holds no movement ID, so every add before a confirm or reload goes to the same
    ''' movement. Sales type "AC" moves the selected SKU as is. "HP" writes the line against a child
    ''' item whose size matches the chosen house-pour size, creating that child first when none
    ''' exists. Any other sales type writes nothing but still reloads the list. Early exits skip
    ''' that reload.
    ''' </summary>
    Private Sub AddItem()
        On Error GoTo ErrHandler

        Dim SQL As String = ""
        Dim SQLSize As String = ""

        Dim MovementID As String = ""

        Dim strNewSKU As String = ""

        Dim ParentQty As Double = 0

        ' ValidateFields has already appended its own messages to lblError.
        If Not ValidateFields() Then Exit Sub

        If ViewState("MovementID") Is Nothing Then
            MovementID = iInvMgmt.CreateMovementMasterAutoGenID(dteRecDate.Text, iddlLocation.SelectedValue, Nothing, MovementType.Outgoing, "P", , , , , iddlMoveCat.SelectedValue, , , , , iddlMoveType.SelectedValue, lblError.Text)
            ' From here on, later adds, RemoveParent, Remove All and Confirm all act on this
            ' movement until the page is reloaded.
            ViewState("MovementID") = MovementID
        End If

        Select Case irblSalesType.SelectedValue
            Case "AC"
                Dim blnMovedChild As Boolean = False

                blnMovedChild = iInvMgmt2.CreateMovementDetails2(CStr(ViewState("MovementID")), _
                                                                  iactbItemMaster.SKU, _
                                                                  txtQty.Text, _
                                                                  True, _
                                                                  , , , _
                                                                  lblError.Text)
            Case "HP" 'House pour
                ' A SKU already listed as a ChildSKU is moved directly with the entered quantity;
                ' only other SKUs go through the size lookup below.
                If IsAlreadyChild(iactbItemMaster.SKU) Then
                    'the Selected SKU has already a child.
                    Dim blnMovedChild As Boolean = False

                    blnMovedChild = iInvMgmt2.CreateMovementDetails2(CStr(ViewState("MovementID")), _
                                                                      iactbItemMaster.SKU, _
                                                                      txtQty.Text, _
                                                                      True, _
                                                                      , , , _
                                                                      lblError.Text)
                Else
                    'First we must check if there is already a child with exact size, if not we need to create this child.
                    SQLSize = "SELECT im.SKU FROM tblINVItemRelationship ir " & _
                        "INNER JOIN tblINVItemMaster im " & _
                        "ON ir.ChildSKU = im.SKU " & _
                        "WHERE ir.ParentSKU = " & SQLQuotes(iactbItemMaster.SKU, DBType.DBStringN) & " " & _
                        "AND im. Size = " & SQLQuotes(iddlSize.SelectedItem.Text, DBType.DBStringN)
                    FileLog2("ItemMovementLite.AddItem.SQLSize: " & SQLSize, 5)

                    ' The child is matched on its Size text against the selected size's display
                    ' text, not its key. No returned SKU means no child of that size exists yet.
                    Dim strChildSKU As String = NZStr(ExecSQLScalar(SQLSize))
                    If Len(strChildSKU) <= 0 Then
                        'No child exists

                        'we need to generate one
                        strNewSKU = GetNextChildSKU(iactbItemMaster.SKU)

                        ' Without a generated SKU nothing is created. A master made just above
                        ' stays in place, and the item list is not reloaded.
                        If Len(strNewSKU) = 0 Then Exit Sub

                        'Creating a new empty child item
                        If CreateChildItem(iactbItemMaster.SKU, strNewSKU) Then
                            'if all went well we need to update the new item size
                            SQL = "UPDATE tblINVItemMaster " & _
                                "SET Size = " & SQLQuotes(iddlSize.SelectedItem.Text, DBType.DBStringN) & ", " & _
                                "UOM = " & SQLQuotes(iddlSize.SelectedItem.Text, DBType.DBStringN) & ", " & _
                                "PLU = '' " & _
                                "WHERE SKU = " & SQLQuotes(strNewSKU, DBType.DBStringN)

                            ' The new child takes the selected size text as both Size and UOM, and
                            ' its PLU is blanked.
                            ExecSQLNonQuery(SQL)

                            'We need to create the relationship between the sellable and the parent item
                            ParentQty = Math.Round(CDbl(iddlSize.SelectedItem.Value) / GetSize(iactbItemMaster.SKU), 3, MidpointRounding.AwayFromZero)
                            ' ParentQty is the selected size key divided by the parent's size from
                            ' GetSize, rounded to three places with halves away from zero. A key
                            ' of 30 against a parent UOM of "700ml" gives 30 / 700 = 0.042857,
                            ' stored as 0.043. If the parent's size comes back as 0, the Double
                            ' division yields a non-finite value instead of raising an error.
                            CreateItemRelationship(iactbItemMaster.SKU, strNewSKU, "CP", ParentQty, 1, True)
                        Else
                            ' A failed CreateChildItem stops here with no detail line written and
                            ' no reload.
                            Exit Sub
                        End If

                        'Now we can create movement details

                        Dim blnMovedChild As Boolean = False

                        ' The detail line goes against the new child SKU, not the parent the user
                        ' selected.
                        blnMovedChild = iInvMgmt2.CreateMovementDetails2(CStr(ViewState("MovementID")), _
                                                                          strNewSKU, _
                                                                          txtQty.Text, _
                                                                          True, _
                                                                          , , , _
                                                                          lblError.Text)

                    Else
                        'There is already a child which has the same size

                        'Now we can create movement details

                        Dim blnMovedChild As Boolean = False

                        ' An existing child of the matching size takes the line, so repeated house
                        ' pours of one size reuse a single child item.
                        blnMovedChild = iInvMgmt2.CreateMovementDetails2(CStr(ViewState("MovementID")), _
                                                                          strChildSKU, _
                                                                          txtQty.Text, _
                                                                          True, _
                                                                          , , , _
                                                                          lblError.Text)
                    End If
                End If

        End Select

        ' Reloading by the stored ID refreshes dgItemList and its ViewState copy with the new
        ' line.
        LoadItemList(CStr(ViewState("MovementID")))

        Exit Sub
ErrHandler:
        FileLog2("ItemMovementLite.AddItem: " & Err.Number & "|" & Err.Description)
    End Sub

    ''' <summary>
    ''' Fills the detail table under a dgMoveList row with the same per-SKU totals and filters as
    ''' LoadData. The difference is that SKUs listed as a ParentSKU are skipped, instead of those
    ''' listed as a ChildSKU. The outer query keeps rows whose SKU contains the parent's SKU
    ''' anywhere, so "AB" matches both "AB1" and "XAB". Single quotes in the SKU are doubled so the
    ''' LIKE literal stays closed.
    ''' </summary>
    Private Sub dgMoveList_DetailTableDataBind(ByVal source As Object, ByVal e As Telerik.Web.UI.GridDetailTableDataBindEventArgs) Handles dgMoveList.DetailTableDataBind
        Dim SQL As String = ""
        Dim SKU As String = ""
        Dim Dt As DataTable = Nothing

        Dim DataItem As GridDataItem = e.DetailTableView.ParentItem
        SKU = NZStr(DataItem.GetDataKeyValue("SKU"))

        ' Apart from the ParentSKU exclusion and the final LIKE filter, this text matches
        ' LoadData's query, so a change to one normally belongs in both.
        SQL = "SELECT * FROM (SELECT im.SKU, " & _
            "im.Description AS [Name], " & _
            "il.Description AS [Type], " & _
            "ISNULL(Incoming.Incoming, 0) AS IncomingQty, " & _
            "ISNULL(Incoming.Incoming * im.LastCost, 0) AS IncomingValue, " & _
            "ISNULL(Outgoing.Outgoing, 0) AS OutgoingQty, " & _
            "ISNULL(Outgoing.Outgoing * im.LastCost, 0) AS OutgoingValue, " & _
            "ISNULL(Balance.Balance, 0) AS BalanceQty, " & _
            "ISNULL(Balance.Balance * im.LastCost, 0) AS BalanceValue, " & _
            "im.UOM, " & _
            "'$' + CONVERT(NVARCHAR, (CONVERT(MONEY, im.LastCost)), 1) AS Cost, " & _
            "'$' + CONVERT(NVARCHAR, (CONVERT(MONEY, im.RRP)), 1) AS Sell, " & _
            "(SELECT TOP 1 DisplayName FROM vwCtcPRoles AS vpr " & _
                "WHERE im.SupplierRoleID = vpr.RoleID) AS Supplier " & _
            "FROM tblINVItemMaster im " & _
            "INNER JOIN " & _
                "(SELECT md.SKU, " & _
                "SUM(md.Qty) AS Balance " & _
                "FROM tblINVMovementMaster mm " & _
                "INNER JOIN tblINVLocations il " & _
                "ON mm.LocationID = il.LocationID " & _
                "LEFT OUTER JOIN vwCtcPRoles vpr " & _
                "ON mm.DeliveryRoleID = vpr.RoleID " & _
                "INNER JOIN tblINVMovementDetails md " & _
                "ON mm.MovementID = md.MovementID " & _
                "WHERE md.Qty <> 0 " & _
                "AND mm.Status IN ('C', 'D') " & _
                "AND mm.LocationID = " & NZInt(iddlLocation.SelectedValue, 0) & " " & _
                "AND mm.RecDate = " & SQLQuotes(dteRecDate.xDate, DBType.DBDate) & " " & _
                "AND mm.Ref5 = " & SQLQuotes(iddlMoveCat.SelectedValue, DBType.DBStringN) & " " & _
                "AND md.SKU NOT IN (SELECT DISTINCT ParentSKU FROM tblINVItemRelationship) " & _
                "GROUP BY SKU) " & _
                "AS Balance " & _
            "ON im.SKU = Balance.SKU " & _
            "LEFT OUTER JOIN " & _
                "(SELECT SKU, " & _
                "SUM(Qty) AS Incoming " & _
                "FROM tblINVMovementMaster mm " & _
                "INNER JOIN tblINVLocations il " & _
                "ON mm.LocationID = il.LocationID " & _
                "LEFT OUTER JOIN vwCtcPRoles vpr " & _
                "ON mm.DeliveryRoleID = vpr.RoleID " & _
                "INNER JOIN tblINVMovementDetails md " & _
                "ON mm.MovementID = md.MovementID " & _
                "WHERE md.Qty <> 0 " & _
                "AND mm.Status IN ('C', 'D') " & _
                "AND mm.LocationID = " & NZInt(iddlLocation.SelectedValue, 0) & " " & _
                "AND mm.[Type] = 'I' " & _
                "AND mm.RecDate = " & SQLQuotes(dteRecDate.xDate, DBType.DBDate) & " " & _
                "AND mm.Ref5 = " & SQLQuotes(iddlMoveCat.SelectedValue, DBType.DBStringN) & " " & _
                "AND md.SKU NOT IN (SELECT DISTINCT ParentSKU FROM tblINVItemRelationship) " & _
                "GROUP BY SKU) " & _
                "AS Incoming " & _
            "ON im.SKU = Incoming.SKU " & _
            "LEFT OUTER JOIN " & _
                "(SELECT SKU, " & _
                "SUM(Qty) AS Outgoing " & _
                "FROM tblINVMovementMaster mm " & _
                "INNER JOIN tblINVLocations il " & _
                "ON mm.LocationID = il.LocationID " & _
                "LEFT OUTER JOIN vwCtcPRoles vpr " & _
                "ON mm.DeliveryRoleID = vpr.RoleID " & _
                "INNER JOIN tblINVMovementDetails md " & _
                "ON mm.MovementID = md.MovementID " & _
                "WHERE md.Qty <> 0 " & _
                "AND mm.Status IN ('C', 'D') " & _
                "AND mm.LocationID = " & NZInt(iddlLocation.SelectedValue, 0) & " " & _
                "AND mm.[Type] = 'O' " & _
                "AND mm.RecDate = " & SQLQuotes(dteRecDate.xDate, DBType.DBDate) & " " & _
                "AND mm.Ref5 = " & SQLQuotes(iddlMoveCat.SelectedValue, DBType.DBStringN) & " " & _
                "AND md.SKU NOT IN (SELECT DISTINCT ParentSKU FROM tblINVItemRelationship) " & _
                "GROUP BY SKU) " & _
                "AS Outgoing " & _
            "ON im.SKU = Outgoing.SKU " & _
            "LEFT OUTER JOIN tblINVLookup il " & _
            "ON im.[Type] = il.LookupKey) AS final " & _
            "WHERE final.SKU LIKE '%" & Replace(SKU, "'", "''") & "%'"

        ExecSQLDR(SQL, Dt)
        ' Also cached for dgMoveList_NeedDataSource. Each expansion overwrites the cache, so it
        ' holds the rows of the last parent bound.
        ViewState("MovementChildItems") = Dt
        e.DetailTableView.DataSource = ViewState("MovementChildItems")
    End Sub

    ''' <summary>
    ''' Adds each data row's six figures to the page's total fields and colours a row red when its
    ''' BalanceQty is negative. The footer receives whatever has been accumulated by the time it is
    ''' bound.
    ''' </summary>
    Private Sub dgMoveList_ItemDataBound(ByVal sender As Object, ByVal e As GridItemEventArgs) Handles dgMoveList.ItemDataBound
        Dim IncomingQty As Literal
        Dim IncomingValue As Literal
        Dim OutgoingQty As Literal
        Dim OutgoingValue As Literal
        Dim BalanceQty As Literal
        Dim BalanceValue As Literal

        Dim tblIncoming As HtmlControls.HtmlTable = Nothing
        Dim tblOutgoing As HtmlControls.HtmlTable = Nothing
        Dim tblBalance As HtmlControls.HtmlTable = Nothing

        ' Me. is needed on the totals because the local Literal variables share their names.
        If e.Item.ItemType = GridItemType.Item Or e.Item.ItemType = GridItemType.AlternatingItem Then
            Me.IncomingQty += NZDbl(CType(e.Item.DataItem, Data.DataRowView)("IncomingQty"), 0)
            Me.IncomingValue += NZDbl(CType(e.Item.DataItem, Data.DataRowView)("IncomingValue"), 0)
            Me.OutgoingQty += NZDbl(CType(e.Item.DataItem, Data.DataRowView)("OutgoingQty"), 0)
            Me.OutgoingValue += NZDbl(CType(e.Item.DataItem, Data.DataRowView)("OutgoingValue"), 0)
            Me.BalanceQty += NZDbl(CType(e.Item.DataItem, Data.DataRowView)("BalanceQty"), 0)
            Me.BalanceValue += NZDbl(CType(e.Item.DataItem, Data.DataRowView)("BalanceValue"), 0)

            ' Besides the row's ForeColor, each nested table found in the row is coloured
            ' separately, and a table the row lacks is skipped. A zero or positive balance leaves
            ' the row unchanged.
            If NZDbl(CType(e.Item.DataItem, Data.DataRowView)("BalanceQty"), 0) < 0 Then
                e.Item.ForeColor = Drawing.Color.Red
                tblIncoming = CType(e.Item.FindControl("tblIncoming"), HtmlControls.HtmlTable)
                If tblIncoming IsNot Nothing Then tblIncoming.Style.Add("color", "red")
                tblOutgoing = CType(e.Item.FindControl("tblOutgoing"), HtmlControls.HtmlTable)
                If tblOutgoing IsNot Nothing Then tblOutgoing.Style.Add("color", "red")
                tblBalance = CType(e.Item.FindControl("tblBalance"), HtmlControls.HtmlTable)
                If tblBalance IsNot Nothing Then tblBalance.Style.Add("color", "red")
            End If
        ElseIf e.Item.ItemType = GridItemType.Footer Then
            IncomingQty = CType(e.Item.FindControl("litIncomingQty"), Literal)
            IncomingValue = CType(e.Item.FindControl("litIncomingValue"), Literal)
            OutgoingQty = CType(e.Item.FindControl("litOutgoingQty"), Literal)
            OutgoingValue = CType(e.Item.FindControl("litOutgoingValue"), Literal)
            BalanceQty = CType(e.Item.FindControl("litBalanceQty"), Literal)
            BalanceValue = CType(e.Item.FindControl("litBalanceValue"), Literal)
            ' From here, a missing footer Literal only makes its own statements fail, and
            ' execution moves on, so the remaining totals are still written.
            On Error Resume Next
            IncomingQty.Text = Me.IncomingQty
            ' Quantities are written as plain numbers; values get thousands separators and two
            ' decimals, so 1234.5 shows as "1,234.50".
            IncomingValue.Text = Format(Me.IncomingValue, "#,##0.00")
            OutgoingQty.Text = Me.OutgoingQty
            OutgoingValue.Text = Format(Me.OutgoingValue, "#,##0.00")
            BalanceQty.Text = Me.BalanceQty
            BalanceValue.Text = Format(Me.BalanceValue, "#,##0.00")

            ' A pair turns red only when both quantity and value are negative. A total of -3 at a
            ' LastCost of 0 has a value of 0 and stays uncoloured.
            If NZDbl(IncomingQty.Text, 0) < 0 And NZDbl(IncomingValue.Text, 0) < 0 Then
                IncomingQty.Text = "<span style='color:red;'>" & IncomingQty.Text & "</span>"
                IncomingValue.Text = "<span style='color:red;'>" & IncomingValue.Text & "</span>"
            End If

            If NZDbl(OutgoingQty.Text, 0) < 0 And NZDbl(OutgoingValue.Text, 0) < 0 Then
                OutgoingQty.Text = "<span style='color:red;'>" & OutgoingQty.Text & "</span>"
                OutgoingValue.Text = "<span style='color:red;'>" & OutgoingValue.Text & "</span>"
            End If

            If NZDbl(BalanceQty.Text, 0) < 0 And NZDbl(BalanceValue.Text, 0) < 0 Then
                BalanceQty.Text = "<span style='color:red;'>" & BalanceQty.Text & "</span>"
                BalanceValue.Text = "<span style='color:red;'>" & BalanceValue.Text & "</span>"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebinds from the ViewState copies so paging, sorting and expanding do not re-query. A
    ''' request from a detail table leaves the master source alone. The first detail table gets the
    ''' last cached child rows whenever there are any.
    ''' </summary>
    Protected Sub dgMoveList_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles dgMoveList.NeedDataSource
        If Not e.IsFromDetailTable Then
            If ViewState("MoveList") IsNot Nothing Then dgMoveList.DataSource = ViewState("MoveList")
        End If

        If ViewState("MovementChildItems") IsNot Nothing Then
            dgMoveList.MasterTableView.DetailTables(0).DataSource = ViewState("MovementChildItems")
        End If
    End Sub

    Protected Sub dgItemList_DetailTableDataBind(ByVal source As Object, ByVal e As Telerik.Web.UI.GridDetailTableDataBindEventArgs) Handles dgItemList.DetailTableDataBind
        Dim SQL As String = ""
        Dim ParentLineNo As Integer = 0
        Dim ParentSKU As String = ""
        Dim dt As DataTable = Nothing

        Dim dataItem As GridDataItem = e.DetailTableView.ParentItem
        ParentLineNo = NZInt(dataItem.GetDataKeyValue("ParentLineNo"), 0)
        ParentSKU = NZStr(dataItem.GetDataKeyValue("ParentSKU"), "")

        SQL = "SELECT im.SKU AS SKU, im.Description AS [Name], " & _
            "il.Description AS Type, " & _
            "md.Qty, im.UOM AS Size, " & _
            "'$' + CONVERT(NVARCHAR, (CONVERT(MONEY, im.LastCost)), 1) AS Cost, " & _
            "'$' + CONVERT(NVARCHAR, (CONVERT(MONEY, im.RRP)), 1) AS Sell, " & _
            "im.SupplierName " & _
            "FROM tblINVMovementDetails md " & _
            "INNER JOIN tblINVItemMaster im " & _
            "ON md.SKU = im.SKU " & _
            "INNER JOIN tblINVLookup il " & _
            "ON im.Type = il.LookupKey " & _
            "WHERE md.Line_No = " & ParentLineNo & " " & _
            "AND md.MovementID = @p0 " & _
            "AND md.SKU = " & SQLQuotes(ParentSKU, DBType.DBStringN)

        ExecSQLDR(SQL, dt, 240, False, "", {ViewState("MovementID")})

        ViewState("SubItems") = dt
        e.DetailTableView.DataSource = ViewState("SubItems")

    End Sub

    Protected Sub dgItemList_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles dgItemList.ItemCommand
        Dim SQL As String = ""
        Dim intParentLine As Integer
        Select Case e.CommandName
            Case "RemoveParent"
                ' A missing argument becomes 0. Lines of the current pending movement with that
                ' Line_No are deleted, together with the line its detail table shows (a house
                ' pour's ParentLineNo/ParentSKU).
                intParentLine = NZInt(e.CommandArgument, 0)
                Dim dataItem As GridDataItem = CType(e.Item, GridDataItem)

                SQL = "DELETE md FROM tblINVMovementDetails md " & _
                    "INNER JOIN tblINVMovementMaster mm " & _
                    "ON md.MovementID = mm.MovementID " & _
                    "WHERE mm.MovementID = " & SQLQuotes(ViewState("MovementID"), DBType.DBStringN) & " " & _
                    "AND (md.Line_No = " & intParentLine & " OR (md.Line_No = @p0 AND md.SKU = @p1))"
                ExecSQLNonQuery(SQL, 240, False, "", {NZInt(dataItem.GetDataKeyValue("ParentLineNo"), 0), NZStr(dataItem.GetDataKeyValue("ParentSKU"), "")})

                ' Only the item list is refreshed; the totals grid is unaffected because it counts
                ' only status 'C' or 'D'.
                LoadItemList(CStr(ViewState("MovementID")))
        End Select
    End Sub

    ''' <summary>
    ''' Same pattern as dgMoveList_NeedDataSource, applied to the item list and its first detail
    ''' table.
    ''' </summary>
    Protected Sub dgItemList_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles dgItemList.NeedDataSource
        If Not e.IsFromDetailTable Then
            If ViewState("ItemList") IsNot Nothing Then dgItemList.DataSource = ViewState("ItemList")
        End If

        If ViewState("SubItems") IsNot Nothing Then
            dgItemList.MasterTableView.DetailTables(0).DataSource = ViewState("SubItems")
        End If
    End Sub

    ''' <summary>
    ''' Re-runs the totals with the current date, location and category; the item list is left as it
    ''' is.
    ''' </summary>
    Protected Sub btnFilter_Click(sender As Object, e As EventArgs) Handles btnFilter.Click
        LoadData()
    End Sub

    Protected Sub sbtnSave_Click(sender As Object, e As EventArgs) Handles sbtnSave.Click
        AddItem()
    End Sub

    ''' <summary>
    ''' When an item is picked, its UOM with "ml" removed decides whether the second sales-type
    ''' option can be chosen. "700ml" becomes "700" and enables it, while "1l" or a wordy UOM
    ''' disables it. Items(1) is the second entry in the order BindControls populated.
    ''' </summary>
    Private Sub iactbItemMaster_OnChange(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles iactbItemMaster.OnChange
        Dim SQL As String = ""
        Dim strValue As String = ""

        SQL = "SELECT UOM FROM tblINVItemMaster WHERE SKU = " & SQLQuotes(iactbItemMaster.SKU, DBType.DBStringN)
        strValue = Replace(NZStr(ExecSQLScalar(SQL), ""), "ml", "")

        If Not IsNumeric(strValue) Then
            irblSalesType.Items(1).Enabled = False
        Else
            irblSalesType.Items(1).Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Confirms the pending movement. Status 'C' moves it out of LoadItemList's 'P' filter and into
    ''' LoadData's totals. The master's Type is read only when the status update touches a row. For
    ''' 'O' every line's quantity is negated, so 5 becomes -5; for 'I' the quantities stay as
    ''' entered. A detail update that changes no rows is reported, so confirming a movement with no
    ''' lines produces that message.
    ''' </summary>
    Protected Sub btnConfirm_Click(sender As Object, e As EventArgs) Handles btnConfirm.Click
        Dim SQL As String = ""
        Dim SQLChild As String = ""
        Dim SQLType As String = ""
        Dim Type As String = ""

        SQL = "UPDATE tblINVMovementMaster " & _
            "SET Status = 'C' " & _
            "WHERE MovementID = " & SQLQuotes(ViewState("MovementID"), DBType.DBStringN)
        FileLog2("ItemMovementLite.SqlMaster: " & SQL, 5)

        If ExecSQLNonQuery(SQL) > 0 Then

            SQLType = "SELECT Type FROM tblINVMovementMaster " & _
                "WHERE MovementID = " & SQLQuotes(ViewState("MovementID"), DBType.DBStringN)
            FileLog2("ItemMovementLite.SqlType: " & SQLType, 5)

            Type = NZStr(ExecSQLScalar(SQLType))

            Select Case Type
                Case "O"
                    SQLChild = "UPDATE md SET md.Qty = md.Qty * -1 FROM tblINVMovementDetails md " & _
                        "INNER JOIN tblINVMovementMaster mm " & _
                        "ON md.MovementID = mm.MovementID " & _
                        "WHERE mm.MovementID = " & SQLQuotes(ViewState("MovementID"), DBType.DBStringN)
                    FileLog2("ItemMovementLite.SqlChild-O: " & SQLChild, 5)
                Case "I"
                    ' Multiplying by 1 leaves quantities as they are; the statement's row count
                    ' still feeds the check below.
                    SQLChild = "UPDATE md SET md.Qty = md.Qty * 1 FROM tblINVMovementDetails md " & _
                        "INNER JOIN tblINVMovementMaster mm " & _
                        "ON md.MovementID = mm.MovementID " & _
                        "WHERE mm.MovementID = " & SQLQuotes(ViewState("MovementID"), DBType.DBStringN)
                    FileLog2("ItemMovementLite.SqlChild-I: " & SQLChild, 5)
            End Select

            If ExecSQLNonQuery(SQLChild) = 0 Then
                lblError.Text &= "<li>Unable to update movement details!</li>"
            End If

        Else
            lblError.Text &= "<li>Unable to update movement master</li>"
        End If

        LoadData()
        LoadItemList()
        ' Assigning window.location to itself makes the browser request the page again. The next
        ' view is then a first, non-postback load without the stored movement ID.
        Me.Page.ClientScript.RegisterClientScriptBlock(Me.Page.GetType, "Confirmed", "<script type='text/javascript'>window.location = window.location</script>")

    End Sub

    ''' <summary>
    ''' Deletes every detail line of the current movement but leaves its master row. Deleting
    ''' nothing, as with an empty movement, is reported as a failure. The page then reloads the same
    ''' way as after confirming, dropping the stored movement ID.
    ''' </summary>
    Protected Sub cbtnRemoveAll_Click(sender As Object, e As EventArgs) Handles cbtnRemoveAll.Click
        Dim SQL As String = ""

        SQL = "DELETE md FROM tblINVMovementDetails md " & _
            "INNER JOIN tblINVMovementMaster mm " & _
            "ON md.MovementID = mm.MovementID " & _
            "WHERE mm.MovementID = " & SQLQuotes(ViewState("MovementID"), DBType.DBStringN)

        If ExecSQLNonQuery(SQL) = 0 Then
            lblError.Text &= "<li>Unable to cancel movements from item list!</li>"
        End If
        Me.Page.ClientScript.RegisterClientScriptBlock(Me.Page.GetType, "Cancelled", "<script type='text/javascript'>window.location = window.location</script>")
    End Sub

    ''' <summary>
    ''' Only the totals grid's master table is exported; lbtnPDF_Click does the same to PDF.
    ''' </summary>
    Protected Sub lbtnExport_Click(sender As Object, e As EventArgs) Handles lbtnExport.Click
        Me.dgMoveList.MasterTableView.ExportToExcel()
    End Sub

    Protected Sub lbtnPDF_Click(sender As Object, e As EventArgs) Handles lbtnPDF.Click
        Me.dgMoveList.MasterTableView.ExportToPdf()
    End Sub

    Private Sub ReorderColumns()
        Dim ActionCol As GridColumn = Nothing
        Dim f As GridColumn

        Dim arrGcol() As GridColumn
        Dim arrGCol2() As GridColumn

        arrGcol = dgMoveList.MasterTableView.AutoGeneratedColumns
        Dim IncomingCol As GridColumn = dgMoveList.MasterTableView.Columns.FindByUniqueName("Incoming")
        Dim OutgoingCol As GridColumn = dgMoveList.MasterTableView.Columns.FindByUniqueName("Outgoing")
        Dim BalanceCol As GridColumn = dgMoveList.MasterTableView.Columns.FindByUniqueName("Balance")

        If IncomingCol IsNot Nothing Then
            IncomingCol.OrderIndex += arrGcol.Length + 1
        End If

        If OutgoingCol IsNot Nothing Then
            OutgoingCol.OrderIndex += arrGcol.Length + 2
        End If

        If BalanceCol IsNot Nothing Then
            BalanceCol.OrderIndex += arrGcol.Length + 3
        End If

        For Each f In arrGcol
            f.OrderIndex -= 3
        Next
        ' GetColumn looks up these names, which are the column aliases LoadData selects, so
        ' renaming one there requires the same change here.
        dgMoveList.MasterTableView.GetColumn("IncomingQty").Visible = False
        dgMoveList.MasterTableView.GetColumn("IncomingValue").Visible = False
        dgMoveList.MasterTableView.GetColumn("OutgoingQty").Visible = False
        dgMoveList.MasterTableView.GetColumn("OutgoingValue").Visible = False
        dgMoveList.MasterTableView.GetColumn("BalanceQty").Visible = False
        dgMoveList.MasterTableView.GetColumn("BalanceValue").Visible = False
        ' Rebind so the new order and visibility take effect on this request. The rows are bound
        ' again, so the footer totals start over.
        IncomingQty = 0 : IncomingValue = 0 : OutgoingQty = 0 : OutgoingValue = 0 : BalanceQty = 0 : BalanceValue = 0
        dgMoveList.Rebind()

        arrGCol2 = dgItemList.MasterTableView.AutoGeneratedColumns
        ActionCol = dgItemList.MasterTableView.Columns.FindByUniqueName("Action")

        If ActionCol IsNot Nothing Then
            ActionCol.OrderIndex += arrGCol2.Length + 1
        End If

        For Each f In arrGCol2
            f.OrderIndex -= 1
        Next
        ' The handlers read these through GetDataKeyValue, not from cells, so hiding the columns
        ' does not affect them.
        dgItemList.MasterTableView.GetColumn("ParentLineNo").Visible = False
        dgItemList.MasterTableView.GetColumn("ParentSKU").Visible = False
        dgItemList.MasterTableView.GetColumn("Line_No").Visible = False
        dgItemList.Rebind()
    End Sub

    ''' <summary>
    ''' Reformats a changed date the same way as the first load and updates the heading; the grids
    ''' reload only when btnFilter_Click runs.
    ''' </summary>
    Private Sub dteRecDate_TextChanged(sender As Object, e As EventArgs) Handles dteRecDate.TextChanged
        If Len(dteRecDate.Text) > 0 Then
            dteRecDate.Text = UCase(Format(dteRecDate.xDate, "d MMM yyyy"))
        End If
        lblMoveList.Text = "Item movement details for " & dteRecDate.Text
    End Sub

    ''' <summary>
    ''' Points each lookup control at ConnStr, gives it a query plus value and text fields, then has
    ''' it fill itself. Sales type defaults to "AC", so AddItem takes its direct path unless the
    ''' user picks another option. Locations are limited to type 'RT', movement types to key 'O',
    ''' and categories to 'RS' and 'WB' in DispOrder. An error logs and skips every binding after
    ''' the failing one.
    ''' </summary>
    Private Sub BindControls()
        On Error GoTo ErrHandler

        'Bind Sales Type
        irblSalesType.ConnectionString = ConnStr
        irblSalesType.SQLString = "SELECT LookupKey, Description FROM tblINVLookup " & _
            "WHERE LookupCat='SalesType'"
        FileLog2("ItemMovementLite.BindControls.SalesTypeSQL: " & irblSalesType.SQLString, 5)
        irblSalesType.DataValueField = "LookupKey"
        irblSalesType.DataTextField = "Description"
        irblSalesType.Populate()
        irblSalesType.SelectedValue = "AC"

        'Bind Location
        iddlLocation.ConnectionString = ConnStr
        iddlLocation.SQLString = "SELECT DISTINCT LocationID, Name FROM tblINVLocations " & _
            "WHERE [Type] = 'RT'"
        FileLog2("ItemMovementLite.BindControls.LocationSQL: " & iddlLocation.SQLString, 5)
        iddlLocation.DataValueField = "LocationID"
        iddlLocation.DataTextField = "Name"
        iddlLocation.Populate()

        'Bind Movement Type
        iddlMoveType.ConnectionString = ConnStr
        iddlMoveType.SQLString = "SELECT LookupKey, Description FROM tblINVLookup " & _
            "WHERE LookupCat='MovementType' " & _
            "AND LookupKey = 'O' " & _
            "ORDER BY LookupCat, LookupKey"
        FileLog2("ItemMovementLite.BindControls.MovementTypeSQL: " & iddlMoveType.SQLString, 5)
        iddlMoveType.DataValueField = "LookupKey"
        iddlMoveType.DataTextField = "Description"
        iddlMoveType.Populate()

        'Bind Size
        iddlSize.ConnectionString = ConnStr
        ' Sizes are sorted by their key cast to INT, so 30 comes before 100, where text ordering
        ' would put it after. Every key in that category must therefore be an integer, and AddItem
        ' divides by these keys.
        iddlSize.SQLString = "SELECT LookupKey, Description FROM tblINVLookup " & _
            "WHERE LookupCat='HousePourSize' " & _
            "ORDER BY CAST(LookupKey AS INT) ASC"
        FileLog2("ItemMovementLite.BindControls.HousePourSizeSQL: " & iddlSize.SQLString, 5)
        iddlSize.DataValueField = "LookupKey"
        iddlSize.DataTextField = "Description"
        iddlSize.Populate()

        'Bind MoveCat
        iddlMoveCat.ConnectionString = ConnStr
        iddlMoveCat.SQLString = "SELECT LookupKey, Description FROM tblINVLookup " & _
            "WHERE LookupCat='MoveCat' " & _
            "AND LookupKey IN ('RS', 'WB') " & _
            "ORDER BY DispOrder ASC"
        FileLog2("ItemMovementLite.BindControls.MoveCatSQL: " & iddlMoveCat.SQLString, 5)
        iddlMoveCat.DataValueField = "LookupKey"
        iddlMoveCat.DataTextField = "Description"
        iddlMoveCat.Populate()

        Exit Sub
ErrHandler:
        FileLog2("ItemMovementLite.BindControls: " & Err.Number & "|" & Err.Description)
    End Sub

    ''' <summary>
    ''' Lists the selected parent's existing child items, with each child's SKU as the value and its
    ''' Size as the text, replacing whatever iddlSize held.
    ''' </summary>
    Private Sub BindSize()
        On Error GoTo ErrHandler

        'Bind Size
        iddlSize.ConnectionString = ConnStr
        iddlSize.SQLString = "SELECT im.SKU, Size AS [Size] FROM tblINVItemRelationship ir " & _
            "INNER JOIN tblINVITemMaster im " & _
            "ON ir.ChildSKU = im.SKU " & _
            "WHERE ir.ParentSKU = " & SQLQuotes(iactbItemMaster.SKU, DBType.DBStringN)
        FileLog2("ItemMovementLite.BindControls.HousePourSizeSQL: " & iddlSize.SQLString, 5)
        iddlSize.DataValueField = "SKU"
        iddlSize.DataTextField = "Size"
        iddlSize.Populate()

        Exit Sub
ErrHandler:
        FileLog2("ItemMovementLite.BindSize: " & Err.Number & "|" & Err.Description)
    End Sub

    ''' <summary>
    ''' True when the SKU appears as a ChildSKU in some relationship, judged by the first returned
    ''' ID converting to a number above 0.
    ''' </summary>
    Private Function IsAlreadyChild(ByVal SKU As String) As Boolean
        Dim SQL As String = ""

        SQL = "SELECT DISTINCT ID FROM tblINVItemRelationship " & _
            "WHERE ChildSKU = " & SQLQuotes(SKU, DBType.DBStringN)
        If NZInt(ExecSQLScalar(SQL)) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads a number from the item's UOM by removing "ml" and then "l" and casting the rest to
    ''' INT. "700ml" gives 700, while "1l" gives 1, not 1000. A UOM that still holds other
    ''' characters after that makes the CAST fail in SQL.
    ''' </summary>
    Private Function GetSize(ByVal SKU As String) As Double
        Dim SQL As String = ""

        SQL = "SELECT TOP 1 CAST(REPLACE(REPLACE(UOM, '" & "ml" & "', '" & "" & "'), '" & "l" & "', '" & "" & "') AS INT) " & _
              "FROM tblINVItemMaster " & _
              "WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN)

        GetSize = NZDbl(ExecSQLScalar(SQL), 0)
    End Function

    ''' <summary>
    ''' Checks only that a SKU is picked and a quantity typed, appending one message per gap to
    ''' lblError. The quantity text is passed on to CreateMovementDetails2 as typed.
    ''' </summary>
    Private Function ValidateFields() As Boolean
        On Error GoTo ErrHandler

        Dim errCnt As Integer = 0

        If Len(iactbItemMaster.SKU) = 0 Then
            errCnt += 1
            lblError.Text &= "<li>Missing/Invalid SKU. Please select the item before adding to item list.</li>"
        End If

        If Len(txtQty.Text) = 0 Then
            errCnt += 1
            lblError.Text &= "<li>Please specify quantity for movement.</li>"
        End If

        If errCnt = 0 Then
            Return True
        Else
            Return False
        End If

        Exit Function
ErrHandler:
        FileLog2("ItemMovementLite.ValidateFields: " & Err.Number & "|" & Err.Description)
    End Function

End Class
