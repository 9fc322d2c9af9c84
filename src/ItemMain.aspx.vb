Imports System.Web
Imports System.Web.UI.WebControls
Imports HTML = System.Web.UI.HtmlControls
Imports Telerik.Web.UI

Imports BizCubeMain

''' <summary>
''' Shows and edits one inventory item master record chosen by the SKU query-string value, along
''' with a grid of user-defined fields whose rows depend on the selected item type. On the first
''' request Page_Load fills the dropdowns and presets them from the query string. It then loads the
''' stored record when a SKU is given and binds the field grid; the grid's ItemDataBound handler
''' picks one editor per row and fills it from the item's database row. Saving either updates the
''' record named in the query string or creates a new one, then saves the grid's values, runs a
''' post-save procedure, refreshes the parent window and rebinds. State shared across methods is the
''' query-string SKU, ddlType's selected value (which decides which grid rows appear) and lblError,
''' to which several calls append messages. Order matters: dropdowns must be populated before values
''' are assigned, and the grid must be bound after ddlType holds the record's type.
''' </summary>
Public Class ItemMain
    Inherits System.Web.UI.Page
    Private ms As DateTime

#Region " Web Form Designer Generated Code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object
#End Region

#Region "Event Handlers"
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ms = System.DateTime.Now
        ' Cleared on every request so a message from an earlier postback does not stay on screen;
        ' later steps write their errors into it.
        lblError.Text = ""

        If Page.IsPostBack = False Then
            ' Must run before the AssignDDLValue calls below, because a value can only be selected
            ' once the list holds its items.
            BindControls()


            Dim strProdStatus As String, strProdType As String, strProdUOM As String
            ' Optional Status, Type and UOM query values preselect the dropdowns, so a new item
            ' opened from a filtered list starts with those choices.
            strProdStatus = NZStr(Request.QueryString("Status"), "")
            AssignDDLValue(strProdStatus, ddlStatus, False, "", -1, True)

            strProdType = NZStr(Request.QueryString("Type"), "")
            AssignDDLValue(strProdType, ddlType, False, "", -1, True)

            strProdUOM = NZStr(Request.QueryString("UOM"), "")
            AssignDDLValue(strProdUOM, ddlUOM, False, "", -1, True)

            ' The image cell stays hidden until LoadData makes it visible, which only happens when
            ' a SKU is loaded or after a save.
            tdImg.Style.Add("visibility", "hidden")


            iCtcFinance.modBPFinance.PopulateFinCenters(ddlFC, lblFC)
            ' The current finance center is set from whatever PopulateFinCenters left selected in
            ' ddlFC.
            iCtcFinance.modBPFinance.SetCurFinCenter(ddlFC.SelectedValue, False)

            ' A SKU in the query string means an existing item is being edited; without one the
            ' form stays blank for a new item.
            If Request.QueryString("SKU") <> "" Then
                LoadData(True)
            End If
            ' Bound after LoadData so ddlType already holds the stored item's type, since each
            ' grid row's visibility is decided by ddlType.SelectedValue.
            PopulateFields()

        End If

        If Page.IsPostBack = True Then
            ' On a postback the grid is not rebound here, so ItemDataBound does not run; date
            ' picker visibility is therefore re-derived from the other editors in each row.
            DateTextBoxVisibility()

        End If
    End Sub
#End Region


#Region "Private Methods"
    ''' <summary>
    ''' Status gets no placeholder, so its index 0 is a real value. Type and UOM get a placeholder
    ''' at index 0, and index 1, the first real entry, is preselected when present. For example, a
    ''' list holding the placeholder plus one UOM has Count 2, so that UOM is selected.
    ''' ValidateFields relies on this layout.
    ''' </summary>
    Private Sub BindControls()
        With ddlStatus
            .ConnectionString = ConnStr
            .Populate(False, "", "")
        End With

        With ddlType
            .ConnectionString = ConnStr
            .Populate(True, "--Select type--", "")
        End With
        If ddlType.Items.Count >= 2 Then
            ddlType.SelectedIndex = 1
        End If

        With ddlUOM
            .ConnectionString = ConnStr
            .Populate(True, "--Select UOM--", "")
        End With
        If ddlUOM.Items.Count >= 2 Then
            ddlUOM.SelectedIndex = 1
        End If

        ' The base currency dropdown is only populated when the control exists.
        If Not iddlBaseCurrency Is Nothing Then
            With iddlBaseCurrency
                .ConnectionString = ConnStr
                .Populate(False, "", "")
            End With
        End If
    End Sub

    ''' <summary>
    ''' Grants edit rights when the database function returns a nonzero value; a result that NZInt
    ''' turns into its default of 0 denies them.
    ''' </summary>
    Private Function CanEditItemMaster() As Boolean
        Dim strSQL As String
        strSQL = "SELECT dbo.fnInv_CanEditItemMaster(" & IGWebAppSecure.Main.GetCurrentLoginID() & ");"
        Return NZInt(ExecSQLScalar(strSQL, 240, False, ""), 0) <> 0
    End Function

    ''' <summary>
    ''' A result that NZBool turns into its default counts as False, leaving the SKU box read-only.
    ''' </summary>
    Private Function CanEditSKU(ByVal SKU As String) As Boolean
        Dim strSQL As String
        strSQL = "SELECT dbo.fnInv_CanEditSKU(" & SQLQuotes(SKU, DBType.DBStringN) & ")"
        Return NZBool(ExecSQLScalar(strSQL, 240, False, ""), False)
    End Function

    Private Function CanDeleteSKU(ByVal SKU As String) As Boolean
        Dim strSQL As String
        strSQL = "SELECT dbo.fnInv_CanDeleteSKU(" & SQLQuotes(SKU, DBType.DBStringN) & ")"
        Return NZBool(ExecSQLScalar(strSQL, 240, False, ""), False)
    End Function

    ''' <summary>
    ''' Rights for the Save and Delete buttons and the SKU box are re-evaluated on every call.
    ''' GetDetail True reloads the record into the controls, while False only refreshes rights, the
    ''' image cell and the viewer link; saves use False because the controls already hold the values
    ''' just saved.
    ''' </summary>
    Private Sub LoadData(Optional ByVal GetDetail As Boolean = True)


        Dim strSKU As String = Server.UrlDecode(Request.QueryString("SKU"))
        Dim strType As String
        Dim strUOM As String
        Dim strStatus As String
        Dim strIMGID As String
        Dim strBaseCurrency As String
        Dim strFC As String


        btnSave.Visible = CanEditItemMaster()
        ' Delete is offered only when the user may edit and this SKU may also be deleted.
        btnDelete.Visible = btnSave.Visible AndAlso CanDeleteSKU(strSKU)
        txtSKU.ReadOnly = Not CanEditSKU(strSKU)

        If GetDetail = True Then
            ' The locals are reset before the call and read afterwards to select dropdown values
            ' and the image, so they hold whatever GetItemMasterDetails leaves in them.
            strType = ""
            strUOM = ""
            strStatus = ""
            strIMGID = ""
            strBaseCurrency = String.Empty
            strFC = ""
            txtSKU.Text = strSKU
            iInvMgmt.GetItemMasterDetails(txtSKU.Text, txtDescription.Text, strType, Nothing, Nothing, Nothing, txtLPC.Text, txtRRP.Text, strBaseCurrency, strUOM, strStatus, "-1", "", strIMGID, lblError.Text, strFC)

            AssignDDLValue(strFC, ddlFC, False, "", -1, True)
            AssignDDLValue(strType, ddlType, False, "", -1, True)
            AssignDDLValue(strUOM, ddlUOM, False, "", -1, True)
            AssignDDLValue(strStatus, ddlStatus, False, "", -1, True)
            AssignDDLValue(strBaseCurrency, iddlBaseCurrency, False, "", -1, True)

            ' An image is set only for a positive numeric ID; an empty or non-numeric ID gives 0
            ' from NZInt and leaves the image unset.
            If NZInt(strIMGID, 0) > 0 Then imgShow.ImageUrl = "DownloadImage.aspx?ImgID=" & Server.UrlEncode(strIMGID) & "&ThumbNailID=3"
        End If ''GetDetail = True
        ' The cell is made visible even when no image URL was set.
        tdImg.Style.Item("visibility") = "visible"

        ' The viewer link carries the current Status, Type and UOM selections, each URL-encoded,
        ' with Supplier fixed at -1.
        rbn.URL = "ItemViewer.htm?Supplier=-1&Status=" & Server.UrlEncode(ddlStatus.SelectedValue) & "&Type=" & Server.UrlEncode(ddlType.SelectedValue) & "&UOM=" & Server.UrlEncode(ddlUOM.SelectedValue)
        rbn.Visible = True
    End Sub

#Region "UDFs"
    ''' <summary>
    ''' Reads every field definition in DispOrder. The grid is rebound only when rows come back, so
    ''' with zero rows it keeps its earlier rows; an exception is logged together with the SQL text.
    ''' </summary>
    Private Sub PopulateFields()
        Dim strSQL As String = String.Empty
        Dim dt As DataTable = Nothing
        Try

            strSQL = "SELECT RefFieldID, FieldName, FieldNameMask, FieldType, FieldData, DispOrder, Categories FROM tblINVFieldMap ORDER BY DispOrder ASC"

            If ExecSQLDR(strSQL, dt, 240, False, "") > 0 Then
                Me.dgUDF.DataSource = dt
                dgUDF.DataBind()
            End If
        Catch ex As Exception
            FileLog2("ItemMain>PopulateFields()>ex.Message:" & ex.Message _
                     & vbCrLf & "strSQL:" & strSQL, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once per grid row. A row is shown only when the selected item type appears between
    ''' pipes in its Categories text: with lblCat "|A|B|" and type "B", the search for "|B|"
    ''' succeeds; with type "C" it fails and the row is hidden. The comparison ignores case, and the
    ''' first and last categories only match if the text starts and ends with a pipe.
    ''' </summary>
    Private Sub dgUDF_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles dgUDF.ItemDataBound
        Dim strValue As String = ""
        Dim dt As System.Data.DataTable = Nothing ''tblINVItemMaster.*
        Dim strSKU As String = NZStr(Request.QueryString("SKU"), "")

        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then

            Dim lblFieldNameMask As Label = CType(e.Item.FindControl("lblFieldNameMask"), Label)
            Dim lblFieldData As Label = CType(e.Item.FindControl("lblFieldData"), Label)
            Dim lblCat As Label = CType(e.Item.FindControl("lblCat"), Label)

            Dim dpDate As Telerik.Web.UI.RadDatePicker = CType(e.Item.FindControl("dpDate"), Telerik.Web.UI.RadDatePicker)
            Dim divDate As HTML.HtmlGenericControl = CType(e.Item.FindControl("divDate"), HTML.HtmlGenericControl)
            Dim txtText As System.Web.UI.WebControls.TextBox = CType(e.Item.FindControl("txtText"), TextBox)

            Dim ddlList As DropDownList = CType(e.Item.FindControl("ddlList"), DropDownList)
            Dim txtTextM As TextBox = CType(e.Item.FindControl("txtTextM"), TextBox)
            Dim cbCheck As CheckBox = CType(e.Item.FindControl("cbCheck"), CheckBox)

            Dim lblFieldName As Label = CType(e.Item.FindControl("lblFieldName"), Label)

            Dim lblRefFieldID As Label = CType(e.Item.FindControl("lblRefFieldID"), Label) ''tblINVFieldMap.RefFieldID

            Dim strUDFFn As String

            ' The item's row is queried again for each grid row, with fixed columns plus the
            ' user-defined columns held in SqlSelectUdf.
            If Len(SqlSelectUdf) > 0 Then 'tblINVFieldMap
                strUDFFn = "SELECT TOP(1) SKU,Description,Type,AverageCost,LowestCost,HighestCost,LastCost,RRP,UOM,SupplierRoleID,SupplierName,DefaultImgID,Status,BaseCurrency,CreatedBy,CreatedDate,ModifiedBy,ModifiedDate," & SqlSelectUdf & " FROM tblINVItemMaster WHERE SKU=" & SQLQuotes(strSKU, DBType.DBStringN)
                ExecSQLDR(strUDFFn, dt, 240, False, "")
            End If


            ' The editor is chosen by FieldType: 1 date, 2 and 3 numeric text, 5 list, 7
            ' multi-line text, 8 check box, and any other code plain text. Each case hides its
            ' editor first, then shows it only for a matching type.
            Select Case NZInt(e.Item.DataItem("FieldType"), 0)
                Case 1
                    divDate.Visible = False
                    lblFieldNameMask.Visible = False

                    If InStr(lblCat.Text, "|" & ddlType.SelectedValue & "|", CompareMethod.Text) Then
                        divDate.Visible = True
                        lblFieldNameMask.Visible = True

                        If dt.Rows.Count > 0 Then

                            ' The column is looked up by lblFieldNameMask's text, so that text
                            ' must match a column name returned by the SqlSelectUdf part of the
                            ' query.
                            strValue = NZStr(dt.Rows(0)(lblFieldNameMask.Text), "")


                            If IsDate(strValue) Then
                                Dim dd As Date = Nothing
                                ' The date is formatted to a day-month-year string and converted
                                ' back to Date, so any time of day in the stored value is dropped.
                                dd = Format(CDate(strValue), "d MMM yyyy")

                                dpDate.SelectedDate = dd
                            End If
                        End If

                    End If


                Case 2 ''Integer
                    txtText.Visible = False
                    lblFieldNameMask.Visible = False

                    If txtText IsNot Nothing Then
                        If InStr(lblCat.Text, "|" & ddlType.SelectedValue & "|", CompareMethod.Text) Then

                            txtText.Visible = True
                            lblFieldNameMask.Visible = True
                            If dt.Rows.Count > 0 Then
                                strValue = NZStr(dt.Rows(0)(lblFieldNameMask.Text), "")
                                ' An empty or missing value shows as 0.
                                txtText.Text = NZDec(strValue, 0D)
                                txtText.CssClass = "RightAlignText"
                            End If
                        End If
                    End If

                Case 3 ''Currency
                    txtText.Visible = False
                    lblFieldNameMask.Visible = False

                    If txtText IsNot Nothing Then
                        If InStr(lblCat.Text, "|" & ddlType.SelectedValue & "|", CompareMethod.Text) Then

                            txtText.Visible = True
                            lblFieldNameMask.Visible = True
                            If dt.Rows.Count > 0 Then
                                strValue = NZStr(dt.Rows(0)(lblFieldNameMask.Text), "")
                                ' Currency formatting follows the current culture's symbol and
                                ' separators.
                                txtText.Text = Format(NZDec(strValue, 0D), "Currency")
                                txtText.CssClass = "RightAlignText"
                            End If
                        End If
                    End If

                Case 5 'List
                    ddlList.Visible = False
                    lblFieldNameMask.Visible = False

                    If ddlList IsNot Nothing Then
                        If InStr(lblCat.Text, "|" & ddlType.SelectedValue & "|", CompareMethod.Text) Then

                            ddlList.Visible = True
                            lblFieldNameMask.Visible = True
                            ' The options must be added before the stored value can be matched
                            ' against them.
                            PopulateDropdownList(lblFieldData.Text, ddlList)


                            If dt.Rows.Count > 0 Then
                                strValue = RTrim(LTrim(NZStr(dt.Rows(0)(lblFieldNameMask.Text), "")))
                                ' The match is on trimmed text. When no item matches, FindByText
                                ' gives Nothing, IndexOf returns -1 and the selection is cleared.
                                ddlList.SelectedIndex = ddlList.Items.IndexOf(ddlList.Items.FindByText(strValue))
                            End If
                        End If
                    End If

                Case 7 'Text
                    txtTextM.Visible = False
                    lblFieldNameMask.Visible = False
                    If txtTextM IsNot Nothing Then
                        If InStr(lblCat.Text, "|" & ddlType.SelectedValue & "|", CompareMethod.Text) Then

                            txtTextM.Visible = True
                            lblFieldNameMask.Visible = True
                            If dt.Rows.Count > 0 Then
                                strValue = NZStr(dt.Rows(0)(lblFieldNameMask.Text), "")
                                txtTextM.Text = strValue
                            End If
                        End If
                    End If

                Case 8 'Check
                    cbCheck.Visible = False
                    lblFieldNameMask.Visible = False
                    If cbCheck IsNot Nothing Then
                        If InStr(lblCat.Text, "|" & ddlType.SelectedValue & "|", CompareMethod.Text) Then

                            cbCheck.Visible = True
                            lblFieldNameMask.Visible = True
                            If dt.Rows.Count > 0 Then
                                strValue = NZStr(dt.Rows(0)(lblFieldNameMask.Text), "")
                                ' An empty value leaves the box unchecked; otherwise CBool
                                ' converts texts such as "True", "False" or numeric strings.
                                cbCheck.Checked = strValue <> "" AndAlso CBool(strValue)
                            End If
                        End If
                    End If

                Case Else
                    txtText.Visible = False
                    lblFieldNameMask.Visible = False

                    If txtText IsNot Nothing Then
                        If InStr(lblCat.Text, "|" & ddlType.SelectedValue & "|", CompareMethod.Text) Then

                            txtText.Visible = True
                            lblFieldNameMask.Visible = True
                            If dt.Rows.Count > 0 Then
                                strValue = NZStr(dt.Rows(0)(lblFieldNameMask.Text), "")
                                txtText.Text = strValue
                            End If
                        End If
                    End If

            End Select
            ' A row with no visible editor is hidden entirely, which happens whenever the item
            ' type is not in its categories.
            If dpDate.Visible = False And divDate.Visible = False And
                txtText.Visible = False And ddlList.Visible = False And
                txtTextM.Visible = False And cbCheck.Visible = False Then
                e.Item.Visible = False
            End If
        End If


    End Sub

    ''' <summary>
    ''' FieldData is either a literal list or a query. "Small|Medium|Large" becomes three items,
    ''' each with the same text and value. Text without a pipe is run as SQL; the query's columns
    ''' named dvf and dtf are used when the query mentions those names, otherwise LookupKey and
    ''' Description. Items are added to whatever the list already holds.
    ''' </summary>
    Private Sub PopulateDropdownList(ByVal FieldData As String, ByRef ddl As DropDownList)
        Dim dt As DataTable = Nothing
        Dim aryItems() As String
        Dim objListItem As ListItem
        Dim i As Integer
        Try
            If InStr(FieldData, "|", CompareMethod.Text) > 0 Then
                aryItems = FieldData.Split("|")
                objListItem = Nothing
                For i = LBound(aryItems) To UBound(aryItems)
                    objListItem = New ListItem
                    objListItem.Text = aryItems(i)
                    objListItem.Value = aryItems(i)
                    ddl.Items.Add(objListItem)
                Next
            Else
                If ExecSQLDR(FieldData, dt, 240, False, "") > 0 Then
                    ddl.DataValueField = IIf(InStr(FieldData, "dvf", CompareMethod.Text) > 0, "dvf", "LookupKey")
                    ddl.DataTextField = IIf(InStr(FieldData, "dtf", CompareMethod.Text) > 0, "dtf", "Description")
                    ddl.DataSource = dt
                    ddl.DataBind()
                End If
            End If
        Catch ex As Exception
            FileLog2("ItemMain> PopulateDropDownList> ex.Message> " & ex.Message, 0)
        End Try
    End Sub

#End Region

#End Region


#Region "User Defined Methods"

    ''' <summary>
    ''' Nothing is saved when ValidateFields reports any error. A SKU in the query string means an
    ''' update, which also passes that original SKU so the record can be saved under a changed SKU;
    ''' otherwise a new item is created.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As System.EventArgs) Handles btnSave.Click
        Dim strRRP As String, strLPC As String, tempSKU As String

        strRRP = "" : strLPC = "" : tempSKU = ""
        If ValidateFields(lblError.Text) > 0 Then Exit Sub
        If Request.QueryString("SKU") <> "" Then 'Update
            ' Costs are normalised through NZDbl and CStr; text that is not numeric leaves an
            ' empty string.
            If IsNumeric(txtRRP.Text) Then
                strRRP = CStr(NZDbl(txtRRP.Text, 0))
            End If
            If IsNumeric(txtLPC.Text) Then
                strLPC = CStr(NZDbl(txtLPC.Text, 0))
            End If
            If iInvMgmt.UpdateItemMaster(ddlFC.SelectedValue, txtSKU.Text, txtDescription.Text, ddlType.SelectedValue, Nothing, Nothing, Nothing, strLPC, strRRP, iddlBaseCurrency.SelectedValue, ddlUOM.SelectedValue, ddlStatus.SelectedValue, -1, "", Nothing, lblError.Text, True, Server.UrlDecode(Request.QueryString("SKU"))) > 0 Then
                ' User-defined fields are saved only after the item update returns a positive
                ' result, and a return of 0 from UpdateUserDefineFields is taken as success.
                If iInvMgmt.UpdateUserDefineFields(txtSKU.Text, Me.dgUDF, lblError.Text) = 0 Then
                    iInvMgmt.JSAlert(Page, "Item is saved successfully")

                    ' When the SKU was changed, the top window reopens the viewer on the new SKU,
                    ' because the current query string still names the old one.
                    If Trim(txtSKU.Text) <> Trim(Server.UrlDecode(Request.QueryString("SKU"))) Then
                        ClientScript.RegisterClientScriptBlock(Page.GetType, "itemredirect", "<script>" & IGWebAppSecure.Main.JSPopupWindowCall("ItemViewer.htm?SKU=" & Server.UrlEncode(txtSKU.Text), "_top", 0, 0, False, False, False, True) & "</script>")
                    End If
                    ExecSQLNonQuery("EXEC dbo.spInv_PostUpsertItemMaster " & SQLQuotes(txtSKU.Text, DBType.DBStringN), 240, False, "")
                    iInvMgmt.RefreshParent(Page, "1", False)

                    ' The grid is rebound, and LoadData(False) refreshes rights and the viewer
                    ' link without overwriting the values just saved.
                    PopulateFields()
                    LoadData(False)
                End If
            End If
        Else 'Save
            If IsNumeric(txtRRP.Text) Then
                strRRP = CStr(NZDbl(txtRRP.Text, 0))
            End If
            If IsNumeric(txtLPC.Text) Then
                strLPC = CStr(NZDbl(txtLPC.Text, 0))
            End If
            ' A typed SKU is created as given. With an empty SKU, PreCreateItemMaster returns a
            ' temporary key, and UpdateGUID_SKU turns it into the SKU that is shown.
            If Len(txtSKU.Text) > 0 Then
                If iInvMgmt.CreateItemMaster(ddlFC.SelectedValue, txtSKU.Text, txtDescription.Text, ddlType.SelectedValue, Nothing, Nothing, Nothing, strLPC, strRRP, Nothing, ddlUOM.SelectedValue, ddlStatus.SelectedValue, Nothing, Nothing, Nothing, lblError.Text) > 0 Then
                    tempSKU = txtSKU.Text
                End If
            Else
                tempSKU = iInvMgmt.PreCreateItemMaster(ddlFC.SelectedValue, txtDescription.Text, ddlType.SelectedValue, Nothing, Nothing, Nothing, strLPC, strRRP, ddlUOM.SelectedValue, ddlStatus.SelectedValue, "-1", "", "-1", lblError.Text)
                txtSKU.Text = iInvMgmt.UpdateGUID_SKU(tempSKU)
            End If
            ' An empty tempSKU means creation failed; the error text is already in lblError, so
            ' nothing more is done.
            If Len(tempSKU) > 0 Then
                If iInvMgmt.UpdateUserDefineFields(txtSKU.Text, Me.dgUDF, lblError.Text) = 0 Then
                    ' The SKU box can still be empty after the calls above, which is reported as a
                    ' creation error.
                    If txtSKU.Text <> "" Then
                        txtSKU.ReadOnly = True
                        iInvMgmt.JSAlert(Page, "Item is saved successfully.")
                        ' Unlike the update path, the new item's viewer URL also carries Key=2.
                        ClientScript.RegisterClientScriptBlock(Page.GetType, "itemredirect", "<script>" & IGWebAppSecure.Main.JSPopupWindowCall("ItemViewer.htm?SKU=" & Server.UrlEncode(txtSKU.Text) & "&Key=2", "_top", 0, 0, False, False, False, True) & "</script>")
                        ExecSQLNonQuery("EXEC spInv_PostUpsertItemMaster " & SQLQuotes(txtSKU.Text, DBType.DBStringN), 240, False, "")
                        iInvMgmt.RefreshParent(Page, "1", False)

                        PopulateFields()
                        LoadData(False)
                    Else
                        lblError.Text = "<li>Error creating item master! Please contact software support.</li>"
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' In each grid row the date picker is shown only when none of the other editors is visible.
    ''' Exceptions, such as a row lacking one of the named controls, are logged rather than raised.
    ''' </summary>
    Private Sub DateTextBoxVisibility()
        Dim dpDate As Telerik.Web.UI.RadDatePicker

        Try
            For Each dgItem As System.Web.UI.WebControls.DataGridItem In dgUDF.Items
                dpDate = dgItem.FindControl("dpDate")

                If dpDate IsNot Nothing Then _
                    dpDate.Visible = Not dgItem.FindControl("txtText").Visible And
                                    Not dgItem.FindControl("ddlList").Visible And
                                    Not dgItem.FindControl("txtTextM").Visible And
                                    Not dgItem.FindControl("cbCheck").Visible
            Next
        Catch ex As Exception
            FileLog2("ItemMain>DateTextBoxVisibility()>ex.Message:" & ex.Message, 0)

        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of problems found and appends one list item per problem to strError.
    ''' Blank cost boxes are first set to "0.0000" in the text boxes themselves, so empty costs
    ''' pass. Type and UOM fail at index 0 because that is their placeholder, while Status, which
    ''' has none, fails only with no selection.
    ''' </summary>
    Protected Function ValidateFields(Optional ByRef strError As String = "") As Integer
        Dim intCount As Integer = 0

        txtLPC.Text = IIf(Len(txtLPC.Text) > 0, txtLPC.Text, "0.0000")
        txtRRP.Text = IIf(Len(txtRRP.Text) > 0, txtRRP.Text, "0.0000")
        If ddlType.SelectedIndex <= 0 Then
            intCount += 1
            strError = strError & "<li>Please select Item Type</li>"
        End If
        If ddlStatus.SelectedIndex = -1 Then
            intCount += 1
            strError = strError & "<li>Please select Item Status</li>"

        End If
        If ddlUOM.SelectedIndex <= 0 Then
            intCount += 1
            strError = strError & "<li>Please select Item UOM</li>"
        End If
        If IsNumeric(txtLPC.Text) = False Then
            intCount += 1
            strError = strError & "<li>Please input numeric values for Last Purchase Cost</li>"
        End If


        If IsNumeric(txtRRP.Text) = False Then
            intCount += 1
            strError = strError & "<li>Please input numeric values for Recommended Retail Price</li>"
        End If
        Return intCount
    End Function

    ''' <summary>
    ''' Looks up the allowed item types for a UI field in a dictionary kept in ViewState under
    ''' "FieldType". An entry of "*" matches any type. A missing dictionary, a missing key or any
    ''' other exception yields False.
    ''' </summary>
    Protected Function VisibleField(ByVal ItemType As String, ByVal UIFieldName As String) As Boolean
        Dim dict As Dictionary(Of String, String()) = Nothing
        Dim strArr() As String = Nothing
        Dim strKey As String = String.Empty
        Dim i As Integer

        Try
            dict = CType(Me.ViewState("FieldType"), Dictionary(Of String, String()))
            If dict IsNot Nothing Then
                strArr = dict(UIFieldName)
                For i = LBound(strArr) To UBound(strArr)
                    If strArr(i) = "*" Then
                        Return True
                    End If
                    If strArr(i) = ItemType Then
                        Return True
                    End If
                Next
                Return False
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub ddlType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlType.SelectedIndexChanged
        ' Rebinding makes row visibility follow the new type; it also reloads the stored values,
        ' so unsaved entries in the grid are replaced.
        PopulateFields()
    End Sub

    Private Sub Page_PreRenderComplete(sender As Object, e As System.EventArgs) Handles MyBase.PreRenderComplete
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ' Delete rights are checked again on the server for the SKU currently in the box, not only
        ' through the button's visibility.
        If CanDeleteSKU(txtSKU.Text) Then
            Dim strSQL As String = "DELETE FROM tblINVItemMaster WHERE SKU=" & SQLQuotes(txtSKU.Text, DBType.DBStringN)
            Dim intRecordCount As Integer = ExecSQLNonQuery(strSQL, 240, False, "")

            ' A nonzero row count means the item was removed, so the top window is closed and the
            ' parent list is refreshed.
            If intRecordCount <> 0 Then
                iInvMgmt.JSAlert(Page, "Item is deleted successfully.")
                ClientScript.RegisterClientScriptBlock(Page.GetType, "CloseMe", "<script>top.close()</script>")
                iInvMgmt.RefreshParent(Page, "1", False)
            Else
                lblError.Text = "<li>Error deleting item.</li>"
            End If
        End If
    End Sub
#End Region

End Class
