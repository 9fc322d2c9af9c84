' Shows and saves one stock movement, either outgoing, incoming or a transfer, as a header plus a
' grid of item lines. On first load the drop-downs are filled, and then either an existing
' movement named by the MoveID query string is loaded or defaults are set for a new one. Item
' lines live in dtItems, which is put into ViewState after each grid bind and read back on every
' postback. Adding an item merges it into that table. Saving picks or adjusts the movement ID,
' writes the header and then one line record per grid row according to the type. Errors from every
' data call are collected in lblError, and the save counts as successful only if it stays empty.
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls
Imports iInvMgmt.iInvMgmt
Imports iInvMgmt.modData

Imports System.Data

Partial Class ItemMovementOut
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Working copy of the item lines (SKU, Description, Qty, UOM, Remarks). The columns are
    ''' declared without a type, so they hold strings, which is why Qty is read back through NZInt.
    ''' LoadDataDG stores the table in ViewState and InitDT restores it.
    ''' </summary>
    Protected dtItems As DataTable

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
        txtDate.xDateTimeFormatInfo = DTFI
        ' Cleared on each request because the data calls below write their errors into this label
        ' by reference, and btnUpdate treats an empty label as success.
        lblError.Text = ""
        If Not IsPostBack Then
            'Populate drop down first before loading data such that the selected value works

            With ddlLocation
                .ConnectionString = ConnStr
                ' The True argument adds a prompt entry, so a count of 2 means there is exactly
                ' one real location, and that location is pre-selected.
                .Populate(True, "--Select a location--", "")
                If .Items.Count = 2 Then
                    .SelectedIndex = 1
                End If

            End With
            With ddlStatus
                .ConnectionString = ConnStr
                .Populate(True, "--Select a status--", "")
                If .Items.Count = 2 Then
                    .SelectedIndex = 1
                End If
            End With

            With ddlType
                .ConnectionString = ConnStr
                ' ddlType gets no prompt entry, so a single type gives a count of 1 and is
                ' selected directly.
                .Populate(False, "", "")
                If .Items.Count = 1 Then
                    .SelectedIndex = 0
                End If
            End With

            With ddlDestLocation
                .ConnectionString = ConnStr
                .Populate(True, "--Select a location--", "")
                If .Items.Count = 2 Then
                    .SelectedIndex = 1
                End If
            End With

            ' A MoveID in the query string means an existing movement is being edited. Making the
            ' ID read-only is the signal btnUpdate later uses to update rather than create. The
            ' type list is hidden, and lblType shows the type instead.
            If Request.QueryString("MoveID") <> "" Then
                txtMoveID.Text = Request.QueryString("MoveID")
                txtMoveID.ReadOnly = True
                ddlType.Visible = False
                LoadData()
            Else
                txtDate.xDate = Now() 'give default date
                SetDisplayRows()
                InitDT()
            End If


        Else
            ' On a postback the table is rebuilt here in Page_Load, which runs before control
            ' events, so btnAdd and btnUpdate work on the lines gathered so far.
            InitDT()
        End If
    End Sub

    Private Sub InitDT()
        ' Nothing in ViewState means this is a fresh page, so an empty five-column table is built.
        ' Otherwise the table saved by LoadDataDG is reused.
        If ViewState("dtItems") Is Nothing Then
            dtItems = New DataTable
            dtItems.Columns.Add(New DataColumn("SKU"))
            dtItems.Columns.Add(New DataColumn("Description"))
            dtItems.Columns.Add(New DataColumn("Qty"))
            dtItems.Columns.Add(New DataColumn("UOM"))
            dtItems.Columns.Add(New DataColumn("Remarks"))
        Else
            dtItems = ViewState("dtItems")
        End If
    End Sub

    Private Sub LoadData()

        Dim ItemMovementDt As String = ""
        Dim ItemMovementFrom As String = ""
        Dim ItemMovementDest As String = ""
        Dim DeliveryRoleID As String = ""
        Dim Ref3 As String
        Dim ItemMovementType As String = ""
        Dim Status As String = ""
        Dim SubLocation As String
        Dim Ref4 As String
        Dim Ref5 As String

        ' The header fields come back through the arguments. Some fill the page controls straight
        ' away, and the rest fill the locals that are read below.
        Call GetMovementMaster( _
            txtMoveID.Text(), ItemMovementDt, ItemMovementFrom, SubLocation, ItemMovementType, Status, litMoveIDRef.Text, _
            txtRefID.Text, txtOrderNo.Text, Ref3, Ref4, Ref5, txtRemarks.Text(), DeliveryRoleID, _
            txtAddress.Text(), Nothing, lblError.Text())

        txtDate.xDate = NZDate(ItemMovementDt, Date.MinValue)
        AssignDDLValue(ItemMovementFrom, ddlLocation, False, "", -1, True)
        AssignDDLValue(Status, ddlStatus, False, "", -1, True)
        txtRoleID.RoleID = NZInt(DeliveryRoleID, 0)
        Call GetMovementDetails(txtMoveID.Text(), dtItems, lblError.Text())

        LoadDataDG()

        ' An outgoing record that refers to another movement is treated as the out half of a
        ' transfer. Type T is shown, and the destination is taken from the location of the
        ' referenced record, which is the third argument of the second GetMovementMaster call.
        If litMoveIDRef.Text() <> "" And (ItemMovementType = "O") Then
            AssignDDLValue("T", ddlType, False, "", -1, True)
            Call GetMovementMaster(litMoveIDRef.Text(), Nothing, ItemMovementDest, _
                Nothing, Nothing, Nothing, Nothing, Nothing, _
                Nothing, Nothing, Nothing, Nothing, Nothing, _
                Nothing, Nothing, Nothing, _
                lblError.Text())
            AssignDDLValue(ItemMovementDest, ddlDestLocation, False, "", -1, True)
        Else
            AssignDDLValue(ItemMovementType, ddlType, False, "", -1, True)
        End If
        ' Shows the type as text because ddlType is hidden in edit mode.
        lblType.Text = "(" & ddlType.SelectedItem.Text & ")"
        SetDisplayRows()

    End Sub

    ''' <summary>
    ''' Each bind also writes the table to ViewState so the next postback can restore it. The paging
    ''' handlers below only rebind the grid.
    ''' </summary>
    Private Sub LoadDataDG(Optional ByVal PagingOpt As DGPaging2.Paging = DGPaging2.Paging.RegenPagingAndGrid)
        dgItems.DataSource = dtItems
        dgItems.DataBind()
        ViewState("dtItems") = dtItems
    End Sub

    Private Sub FirstPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstPage.Click
        LoadDataDG(DGPaging2.Paging.GotoFirstPage)
    End Sub

    Private Sub PrevPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrevPage.Click
        LoadDataDG(DGPaging2.Paging.GotoPrevPage)
    End Sub

    Private Sub NextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextPage.Click
        LoadDataDG(DGPaging2.Paging.GotoNextPage)
    End Sub

    Private Sub LastPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LastPage.Click
        LoadDataDG(DGPaging2.Paging.GotoLastPage)
    End Sub

    Private Sub cmbPage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPage.SelectedIndexChanged
        LoadDataDG(DGPaging2.Paging.RegenGridOnly)
    End Sub


    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim drs() As DataRow
        Dim dr As DataRow

        ' Nothing happens when no SKU has been chosen.
        If txtItemMaster.SKU <> "" Then
            ' The SKU is quoted with SQLQuotes because DataTable.Select takes a filter expression,
            ' not a plain value.
            drs = dtItems.Select("SKU = " & SQLQuotes(txtItemMaster.SKU, DBType.DBString))
            ' A SKU already in the list is merged instead of being added again. For example, an
            ' existing Qty of 5 plus a new entry of 3 becomes 8.
            If drs.Length > 0 Then
                drs(0).BeginEdit()
                drs(0)("Qty") = NZInt(drs(0)("Qty"), 0) + NZInt(txtQty.Text, 0)
                drs(0).EndEdit()
            Else
                Dim ItemDescription As String = ""
                Dim ItemUOM As String = ""

                ' Only the description and UOM are kept from the item master lookup, to fill the
                ' new row.
                Call GetItemMasterDetails(txtItemMaster.SKU, ItemDescription, Nothing, Nothing, Nothing, Nothing, _
                    Nothing, Nothing, "", ItemUOM, Nothing, Nothing, Nothing, Nothing, lblError.Text, Nothing)

                dr = dtItems.NewRow
                dr("SKU") = txtItemMaster.SKU
                dr("Description") = ItemDescription
                dr("UOM") = ItemUOM
                dr("Qty") = NZInt(txtQty.Text, 0)
                dtItems.Rows.Add(dr)
            End If

            ' Clears the inputs, rebinds the grid, and moves focus back to the SKU box so the next
            ' item can be keyed in straight away.
            txtItemMaster.SKU = ""
            txtQty.Text = ""

            LoadDataDG()

            ClientScript.RegisterStartupScript(Page.GetType(), "focusaddress", "<script>document.getElementById('" & txtItemMaster.TextboxClientID & "').focus();</script>")
        End If
    End Sub


    ''' <summary>
    ''' Choosing a delivery role copies that role's address into txtAddress, which is then saved
    ''' with the header of outgoing movements, and moves focus to the address box.
    ''' </summary>
    Private Sub txtRoleID_OnChange(ByVal Sender As Object, ByVal E As System.EventArgs) Handles txtRoleID.OnChange
        iContact.iContact.GetRoleDetails(txtRoleID.RoleID, _
            Nothing, Nothing, Nothing, Nothing, Nothing, _
            Nothing, Nothing, Nothing, Nothing, Nothing, _
            Nothing, Nothing, Nothing, Nothing, Nothing, _
            txtAddress.Text(), _
            Nothing, Nothing, Nothing, Nothing, Nothing, _
            Nothing, Nothing, Nothing, Nothing, Nothing, _
            Nothing, Nothing, Nothing, Nothing, Nothing, _
            Nothing, Nothing, _
            lblError.Text())
        ClientScript.RegisterStartupScript(Page.GetType(), "focusaddress", "<script>document.getElementById('txtAddress').focus();</script>")
    End Sub


    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' Any runtime error inside this handler moves on to the next statement. Failures therefore
        ' show up only through lblError, and they do not stop the remaining calls.
        On Error Resume Next

        If DataOK() Then
            ' A blank ID gets the next generated ID for the selected type, together with its
            ' reference ID.
            If Trim(txtMoveID.Text) = "" Then
                Call GetNextMovementID( _
                    ddlType.SelectedValue, txtMoveID.Text(), litMoveIDRef.Text())
            ElseIf Not txtMoveID.ReadOnly Then
                Dim PromisedMoveIDRef As String
                Dim PromisedMoveID As String
                PromisedMoveID = String.Empty
                PromisedMoveIDRef = String.Empty
                Call GetNextMovementID(ddlType.SelectedValue, PromisedMoveID, PromisedMoveIDRef)

                If txtMoveID.Text <> PromisedMoveID Then
                    If Not Right(txtMoveID.Text, 3) = "-S" & ddlType.SelectedValue And Right(txtMoveID.Text, 3) <> "-TO" Then
                        Select Case ddlType.SelectedValue
                            Case "T"
                                litMoveIDRef.Text = txtMoveID.Text & "-TI"
                                txtMoveID.Text &= "-TO"
                            Case Else
                                txtMoveID.Text &= "-S" & ddlType.SelectedValue
                        End Select
                    End If

                    ' Else new record, we don't have to worry about it
                End If
            End If

            Dim Qty As Double
            Dim Remarks As String
            Dim dgItem As DataGridItem
            Dim Qty2 As Double
            Dim Remarks2 As String
            Dim dgItem2 As DataGridItem
            Dim Qty3 As Double
            Dim Remarks3 As String
            Dim dgItem3 As DataGridItem
            ' A loaded movement keeps its ID: its header is updated and its lines are written afresh.
            Dim bUpdated As Boolean
            ' A loaded movement keeps its ID, so its header is updated. A transfer counts as
            ' updated only when both linked headers change, which is a result of 2.
            If txtMoveID.ReadOnly Then
                If UCase(ddlType.SelectedValue) = "T" Then
                    bUpdated = UpdateMovementMasterDoubleEntry(txtMoveID.Text, litMoveIDRef.Text, Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, , ddlDestLocation.SelectedValue, , ddlStatus.SelectedValue, txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, ddlType.SelectedValue, lblError.Text) = 2
                    ' The lines of the linked incoming half are cleared here whether or not the
                    ' update succeeded.
                    DeleteMovementDetails2(litMoveIDRef.Text)
                Else
                    bUpdated = UpdateMovementMaster(txtMoveID.Text, Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, , , ddlStatus.SelectedValue, , txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, txtRoleID.RoleID, txtAddress.Text, , ddlType.SelectedValue, lblError.Text) > 0
                End If
                ' Old lines are removed only after a successful header update. The Select below
                ' rewrites them only when bUpdated is True.
                If bUpdated Then DeleteMovementDetails2(txtMoveID.Text)
            End If

            Select Case UCase(ddlType.SelectedValue)
                Case "O"
                    ' For a loaded record the earlier update result decides whether lines are
                    ' written. For a new record the header must first be created with a result
                    ' above 0.
                    If If(txtMoveID.ReadOnly, bUpdated, CreateMovementMaster( _
                        txtMoveID.Text(), Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, "", _
                        ddlType.SelectedValue, ddlStatus.SelectedValue, , txtRefID.Text(), txtOrderNo.Text(), , , , _
                        txtRemarks.Text(), txtRoleID.RoleID(), txtAddress.Text(), , ddlType.SelectedValue, lblError.Text()) > 0) Then
                        For Each dgItem In dgItems.Items
                            ' Quantity and remarks are read from the grid's text boxes rather than
                            ' from dtItems, so edits made in the grid are what get saved. The SKU
                            ' comes from the grid's DataKeys at the same row index.
                            Qty = NZDbl(CType(dgItem.FindControl("txtDgQty"), TextBox).Text(), 0)
                            Remarks = NZStr(CType(dgItem.FindControl("txtDgRemarks"), TextBox).Text(), "")
                            ' Outgoing lines are stored as negative quantities. For example, a
                            ' grid quantity of 4 is written as -4, while incoming lines keep the
                            ' value as entered.
                            Call CreateMovementDetails( _
                                txtMoveID.Text(), dgItems.DataKeys(dgItem.ItemIndex()), Qty * -1, Remarks, _
                                , lblError.Text())
                        Next
                    End If
                Case "I"
                    If If(txtMoveID.ReadOnly, bUpdated, CreateMovementMaster( _
                        txtMoveID.Text(), Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, "", _
                        ddlType.SelectedValue, ddlStatus.SelectedValue, , txtRefID.Text(), txtOrderNo.Text(), , , , _
                        txtRemarks.Text(), , , , ddlType.SelectedValue, lblError.Text()) > 0) Then
                        For Each dgItem2 In dgItems.Items
                            Qty2 = NZDbl(CType(dgItem2.FindControl("txtDgQty"), TextBox).Text(), 0)
                            Remarks2 = NZStr(CType(dgItem2.FindControl("txtDgRemarks"), TextBox).Text(), "")
                            Call CreateMovementDetails( _
                                txtMoveID.Text, dgItems.DataKeys(dgItem2.ItemIndex), Qty2, Remarks2, _
                                , lblError.Text())
                        Next
                    End If
                Case "T"

                    ' A transfer writes both linked headers in one call, using the ID and its
                    ' reference ID. Here the date is passed as the xDate value rather than as a
                    ' formatted string.
                    If If(txtMoveID.ReadOnly, bUpdated, CreateMovementMasterDoubleEntry( _
                        txtMoveID.Text(), litMoveIDRef.Text, txtDate.xDate(), ddlLocation.SelectedValue(), "", ddlDestLocation.SelectedValue(), "", ddlStatus.SelectedValue(), , , , , , txtRemarks.Text(), ddlType.SelectedValue(), lblError.Text()) > 0) Then
                        For Each dgItem3 In dgItems.Items
                            Qty3 = NZDbl(CType(dgItem3.FindControl("txtDgQty"), TextBox).Text(), 0)
                            Remarks3 = NZStr(CType(dgItem3.FindControl("txtDgRemarks"), TextBox).Text(), "")
                            ' Each transfer line is written against both movement IDs in a single
                            ' call.
                            Call CreateMovementDetailsDoubleEntry( _
                                txtMoveID.Text(), litMoveIDRef.Text(), dgItems.DataKeys(dgItem3.ItemIndex), Qty3, Remarks3, , lblError.Text())
                        Next
                    End If
            End Select
            ' Success is reported, and the parent window refreshed, only when no data call has
            ' written an error.
            If lblError.Text() = "" Then
                Call JSAlert(Page, "Movement record saved successfully.")
                Call RefreshParent(Page, "1", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True unconditionally, so btnUpdate always goes ahead with the save.
    ''' </summary>
    Private Function DataOK() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Changing the type re-applies the layout, so the fields shown match the new type.
    ''' </summary>
    Private Sub ddlType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlType.SelectedIndexChanged
        SetDisplayRows()
    End Sub

    Private Sub SetDisplayRows()
        '03 Dec 2014 define visibility of rows in layout
        trDest.Visible = False
        trRef.Visible = False
        trOrder.Visible = False
        trRcpt.Visible = False
        trAdd.Visible = False
        lblSrc.Text = "Location:"

        Select Case UCase(ddlType.SelectedValue)
            ' Outgoing shows the reference, order, receipt and address rows. A transfer adds the
            ' destination row and relabels the location as Source. Incoming shows only the
            ' reference and order rows.
            Case "O"
                trRef.Visible = True
                trOrder.Visible = True
                trRcpt.Visible = True
                trAdd.Visible = True
            Case "T"
                trDest.Visible = True
                lblSrc.Text = "Source:"
                trRef.Visible = True
                trOrder.Visible = True
            Case "I"
                trRef.Visible = True
                trOrder.Visible = True
        End Select
    End Sub


    Private Sub dgItems_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgItems.ItemCommand

    End Sub
End Class
