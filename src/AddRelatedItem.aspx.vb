' Code-behind for a popup page that adds or edits rows in tblINVItemRelationship for the item
' whose SKU arrives in the query string. On first load, Page_Load fills the dropdowns, reads the
' "mode" and "add" parameters, and shows one of two input sections: the child-item section
' (divAddChild) or the relationship section (divAddRel). Later button postbacks run DataOk, which
' checks only the visible sections. They then call AddNewRelationship, SaveChanges or
' AddNewChildItem, which build SQL text and run it through the shared ExecSQL helpers. On success
' the page registers a script that reloads the opener window and closes the popup.
Imports System.Data.SqlClient
Imports Telerik.Web.UI

Imports System.Data


Partial Public Class AddRelatedItem
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These four fields are not kept between requests, so Page_Load fills them again on every
    ''' request, postbacks included. Click handlers run after Load and see the same values.
    ''' </summary>
    Dim Mode As String = String.Empty
    Dim Add As String = String.Empty
    Dim RelID As Integer = 0
    Dim SKU As String = String.Empty


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        iInvMgmt2.WriteCss(LitCss)

        lblError.Text = ""

        ' A missing parameter gives an empty string, or 0 for "id". In that case no Select Case
        ' branch matches and the page shows no input section.
        SKU = NZStr(Request.QueryString("SKU"), "")
        Add = NZStr(Request.QueryString("add"), "")
        Mode = NZStr(Request.QueryString("mode"), "")
        RelID = NZInt(Request.QueryString("id"), 0)

        If Not Page.IsPostBack Then

            'Bind controls
            BindControls()
            ' Sections and default values are set only on the first request. After that, the
            ' posted control state carries them through postbacks.
            Select Case Mode
                Case "new"
                    Select Case Add
                        Case "chd" 'add a child item
                            lblTitle.Text = "Add New Child Item"
                            ' The allowed-type filter is applied only when adding a child item. It
                            ' can remove "CP" or "PC" from the relationship type list, so it must
                            ' run after BindControls has populated that list.
                            ReBindControls()
                            divAddChild.Style("display") = "block"
                            txtQty.Text = 1
                        Case "rel" 'add a relationship
                            lblTitle.Text = "Add New Relationship"
                            divAddRel.Style("display") = "block"
                            sbtnAdd.Text = "Add Relationship"
                            txtChildQty.Text = "1"
                            txtParentQty.Text = "1"
                            ' IndexOf returns -1 when no "PC" item exists, for example after
                            ' ReBindControls removed it, and that clears the selection.
                            ddlRelType.SelectedIndex = ddlRelType.Items.IndexOf(ddlRelType.Items.FindByValue("PC"))
                            actbSKU.Focus()
                    End Select

                Case "edit"
                    lblTitle.Text = "Edit Relationship"
                    divAddRel.Style("display") = "block"
                    sbtnAdd.Text = "Save Changes"
                    'Load data
                    LoadData()
                    ' In edit mode the type cannot change. SaveChanges never writes the Type
                    ' column, so the loaded type stays as the record key alongside RelID.
                    ddlRelType.Enabled = False
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Removes the "CP" and "PC" options from ddlRelType when the current item's type is not
    ''' allowed for them. Each rule is a pipe-separated list in tblINVLookup. For example, with
    ''' AllowTypes "A|B" and item type "C", Found stays 0 and the option is removed. A value of "*"
    ''' keeps the option for every type. An empty or missing value is logged, and the option is
    ''' kept.
    ''' </summary>
    Private Sub ReBindControls()
        Dim strSQL As String = String.Empty

        Dim sType As String = String.Empty
        Dim sAllowTypes As String = String.Empty
        Dim aTypes() As String = Nothing
        Dim Found As Integer = 0

        Try
            'Get item master details
            GetItemMasterDetails(SKU, Nothing, sType, Nothing, Nothing, Nothing, Nothing, Nothing, "", _
                                 Nothing, Nothing, Nothing, Nothing, Nothing, lblError.Text, Nothing)

            'Bind CP
            '****************************************************
            strSQL = "SELECT TOP 1 Description FROM " & _
                "tblINVLookup WHERE LookupCat = 'ItemRelCP' " & _
                "AND LookupKey = 'AllowTypes'"
            ' The code relies on GetItemMasterDetails above to put the item's type into sType,
            ' which is then compared against each entry in the list.
            sAllowTypes = NZStr(ExecSQLScalar(strSQL), "")
            If Trim(sAllowTypes) = "" Then
                FileLog2("AddRelatedItem", "ReBindControls", "Sql, CP: " & strSQL)
            ElseIf sAllowTypes <> "*" Then
                aTypes = sAllowTypes.Split(CChar("|"))
                For Each aType In aTypes
                    If sType = aType Then Found = Found + 1
                Next
                ' Found only needs to be non-zero, so repeated matches in the list make no
                ' difference.
                If Found = 0 Then
                    ddlRelType.Items.Remove(ddlRelType.Items.FindByValue("CP"))
                End If
            End If

            'Bind PC
            '*******************************************************
            strSQL = String.Empty
            ' The counters are reset before the PC rule is read so the CP result does not carry
            ' over.
            sAllowTypes = String.Empty
            aTypes = Nothing
            Found = 0
            strSQL = "SELECT TOP 1 Description FROM " & _
                "tblINVLookup WHERE LookupCat = 'ItemRelPC' " & _
                "AND LookupKey = 'AllowTypes'"
            sAllowTypes = NZStr(ExecSQLScalar(strSQL), "")
            If Trim(sAllowTypes) = "" Then
                FileLog2("AddRelatedItem", "ReBindControls", "Sql, PC: " & strSQL)
            ElseIf sAllowTypes <> "*" Then
                aTypes = sAllowTypes.Split(CChar("|"))
                For Each aType In aTypes
                    If sType = aType Then Found = Found + 1
                Next
                If Found = 0 Then
                    ddlRelType.Items.Remove(ddlRelType.Items.FindByValue("PC"))
                End If
            End If

        Catch ex As Exception
            ' Any failure is logged only. Options already removed stay removed, and the rest of
            ' the list is left as bound.
            FileLog2("AddRelatedItem", "ReBindControls", "ex.Message: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the relationship section from the row whose ID equals RelID. The loop copies each
    ''' returned row, so if more than one row came back, the last row would set the controls. When
    ''' no row is found, the query is logged and the controls keep the defaults from BindControls.
    ''' </summary>
    Private Sub LoadData()
        Dim strSQL As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim dr As DataRow
        Try
            strSQL = "SELECT ID, ParentSKU, ParentQty, ChildSKU, ChildQty, " & _
                "Type, ActiveBit FROM tblINVItemrelationship WHERE ID = " &
                SQLQuotes(RelID, DBType.DBStringN)

            If ExecSQLDR(strSQL, dt) > 0 Then
                For Each dr In dt.Rows
                    ddlRelType.SelectedIndex = ddlRelType.Items.IndexOf(ddlRelType.Items.FindByValue(NZStr(dr("Type"), "")))
                    ' ActiveBit is converted to an integer so that its text ("0" or "1") matches
                    ' the status list values. BindControls uses "1" for that list.
                    iddlRelStatus.SelectedIndex = iddlRelStatus.Items.IndexOf(iddlRelStatus.Items.FindByValue(Convert.ToInt32(dr("ActiveBit"))))
                    txtChildQty.Text = NZStr(dr("ChildQty"), "")
                    txtParentQty.Text = NZStr(dr("ParentQty"), "")
                    ' The SKU control receives the child SKU. AddNewRelationship and SaveChanges
                    ' both read the child side back from it.
                    actbSKU.SKU = NZStr(dr("ChildSKU"), "")
                Next
            Else
                FileLog2("AddRelatedItem", "LoadData", "Sql: " & strSQL)
            End If
        Catch ex As Exception
            FileLog2("AddRelatedItem", "LoadData", "ex.Message: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Populates all three lists from ConnStr. Page_Load calls this before any branch sets
    ''' selections, because selecting by value needs the items to exist already.
    ''' </summary>
    Private Sub BindControls()

        'Bind dropdownlist controls
        With ddlRelType
            .ConnectionString = ConnStr
            .Populate()
        End With

        With iddlRelStatus
            .ConnectionString = ConnStr
            .Populate()
            ' New relationships default to the status with value "1".
            .SelectedIndex = .Items.IndexOf(.Items.FindByValue("1"))
        End With

        With ddlChildUOM
            .ConnectionString = ConnStr
            ' Passes a placeholder entry for the UOM list. DataOk treats an empty SelectedValue as
            ' "no UOM chosen".
            .Populate(True, "- Select UOM -")
        End With

    End Sub


    ''' <summary>
    ''' Returns the number of failed checks and appends one &lt;li&gt; message per failure to
    ''' Message. Only sections whose inline display style is "block" are validated. A result of 0
    ''' means the data passed. Callers pass lblError.Text, so the messages appear on the page.
    ''' </summary>
    Private Function DataOk(Optional ByRef Message As String = "") As Integer
        Dim errCount As Integer = 0

        'Validate
        If divAddChild.Style("display") = "block" Then
            ' An empty quantity and a non-numeric quantity are separate messages. ElseIf makes
            ' sure at most one of them is counted per field.
            If txtQty.Text = "" Then
                errCount = errCount + 1
                Message = Message & "<li>Please enter Quantity</li>"
            ElseIf Not IsNumeric(txtQty.Text) Then
                errCount = errCount + 1
                Message = Message & "<li>Please enter numeric value for Quantity</li>"
            End If

            If ddlChildUOM.SelectedValue = "" Then
                errCount = errCount + 1
                Message = Message & "<li>Please select UOM</li>"
            End If
        End If

        If divAddRel.Style("display") = "block" Then
            If actbSKU.SKU = "" Then
                errCount = errCount + 1
                Message = Message & "<li>Please enter SKU</li>"
            End If

            If txtChildQty.Text = "" Then
                errCount = errCount + 1
                Message = Message & "<li>Please enter Child Qty</li>"
            ElseIf Not IsNumeric(txtChildQty.Text) Then
                errCount = errCount + 1
                Message = Message & "<li>Please enter numeric value for Child Qty</li>"
            End If

            If txtParentQty.Text = "" Then
                errCount = errCount + 1
                Message = Message & "<li>Please enter Parent Qty</li>"
            ElseIf Not IsNumeric(txtParentQty.Text) Then
                errCount = errCount + 1
                Message = Message & "<li>Please enter numeric value for Parent Qty</li>"
            End If
        End If

        ' Checks the type and status lists when the divRel section is visible. SelectedIndex is -1
        ' when nothing is selected.
        If divRel.Style("display") = "block" Then
            If ddlRelType.SelectedIndex = -1 Then
                errCount = errCount + 1
                Message = Message & "<li>Please select relationship type</li>"
            End If

            If iddlRelStatus.SelectedIndex = -1 Then
                errCount = errCount + 1
                Message = Message & "<li>Please select relationship status</li>"
            End If
        End If

        Return errCount
    End Function

    ''' <summary>
    ''' Handles both "new" (relationship) and "edit" modes. Each branch closes the popup and reloads
    ''' the opener only when its save method returns a value greater than 0. Otherwise lblError
    ''' keeps the messages.
    ''' </summary>
    Protected Sub sbtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sbtnAdd.Click
        Dim ErrCount As Integer = DataOk(lblError.Text)

        If ErrCount > 0 Then
            FileLog2("AddRelatedItem", "BindControls", "lblError.Text: " & lblError.Text)
            Exit Sub
        End If

        Select Case Mode
            Case "new"
                If AddNewRelationship() > 0 Then
                    'refresh parent page and close window
                    ClientScript.RegisterStartupScript(Page.GetType, "RelAdded", "<script type='text/javascript'>window.opener.location = window.opener.location; self.close();</script>")
                End If
            Case "edit"
                If SaveChanges() > 0 Then
                    ClientScript.RegisterStartupScript(Page.GetType, "RelUpdated", "<script type='text/javascript'>window.opener.location = window.opener.location; self.close();</script>")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Creates a new item by copying the parent's tblINVItemMaster row under the SKU returned by
    ''' GetNextChildSKU. It then links parent and child in tblINVItemRelationship. It returns 1 only
    ''' when both inserts affect rows. It returns 0 on validation errors, insert failures or
    ''' exceptions. It also returns 0 without a message when the next SKU is blank.
    ''' </summary>
    Private Function AddNewChildItem() As Integer
        Dim strSQL As String = String.Empty
        Dim sNextChildSKU As String = String.Empty
        Dim dbQty As Double = 0
        Dim sUDFList As String = String.Empty
        Dim sUOMQty As String = String.Empty
        Dim sParentQty As String = String.Empty
        Dim strUDF As String = String.Empty
        Dim sUDFs As String = String.Empty

        If DataOk(lblError.Text) > 0 Then
            AddNewChildItem = 0
            FileLog2("AddRelatedItem", "AddNewChildItem", "lblError.text: " & lblError.Text)
            Exit Function
        End If

        'add new child item to tblINVItemMaster, 
        'calculate new child quantity per UOM
        'add relationship in tblINVItemrelationship
        Try
            ' The new SKU is fetched before any insert, and both INSERT statements use it.
            sNextChildSKU = GetNextChildSKU(SKU)

            ' When no next SKU comes back, both inserts are skipped and the function returns its
            ' default of 0.
            If Trim(sNextChildSKU) <> "" Then
                'Get parent qty and item maaster details
                GetItemMasterDetails(SKU, Nothing, Nothing, Nothing, _
                                     Nothing, Nothing, Nothing, _
                                     Nothing, "", sParentQty, _
                                     Nothing, Nothing, Nothing, Nothing, lblError.Text, Nothing)
                'remove - from end
                sParentQty = sParentQty.Substring(0, sParentQty.Length - 2)
                'validate numeric value for parent quantity
                If Not IsNumeric(sParentQty) Then sParentQty = "1"

                'remove 5- from ddl list unit value
                sUOMQty = ddlChildUOM.SelectedValue
                ' Drops the last two characters of the selected UOM value to leave its quantity. A
                ' value shorter than two characters makes Substring throw, and the Catch block
                ' then returns 0.
                sUOMQty = sUOMQty.Substring(0, sUOMQty.Length - 2)
                'validate numeric value for UOM quantity
                If Not IsNumeric(sUOMQty) Then sUOMQty = "1"

                'New child quantity per UOM
                dbQty = CInt(sUOMQty) / CInt(sParentQty)
                ' The ratio is rounded to four decimals. For example, a UOM quantity of 12 and a
                ' parent quantity of 6 give 2. A UOM quantity of 1 and a parent quantity of 3 give
                ' 0.3333.
                dbQty = FormatNumber(dbQty, 4)

                'Get item setup UDF for quotation
                strUDF = "DECLARE @UDFs NVARCHAR(MAX); " & _
                "SELECT @UDFs = COALESCE(@UDFs + ', ', '') + RefFieldID FROM tblINVFieldMap " &
                "WHERE GetUDFList = 1; " & _
                "SELECT @UDFs" 'extract UDF
                ' This yields a comma-joined list of RefFieldID columns, prefixed with ", ". The
                ' same text goes into both the INSERT column list and the SELECT list, so each
                ' listed field is copied from the parent row into the matching column.
                sUDFs = NZStr(ExecSQLScalar(strUDF), "")
                If Len(sUDFs) > 0 Then
                    sUDFs = ", " & sUDFs
                Else
                    sUDFs = ""
                End If

                strUDF = "SELECT dbo.fnINV_GetUDFList()"
                sUDFList = NZStr(ExecSQLScalar(strUDF), "")

                If Len(sUDFList) > 0 Then
                    sUDFList = ", " & sUDFList
                Else
                    sUDFList = ""
                End If

                'Add new child item
                strSQL = "INSERT INTO tblINVItemMaster(SKU, Description, Type, " & _
                    "AverageCost, LowestCost, HighestCost, LastCost, RRP, " & _
                    "UOM, SupplierRoleID, SupplierName, DefaultImgID, Status, " & _
                    "CreatedBy, CreatedDate, ModifiedBy, ModifiedDate, BaseCurrency" & _
                    sUDFs & ") SELECT " & _
                    SQLQuotes(sNextChildSKU, DBType.DBStringN) & ", Description, Type, " & _
                    "AverageCost, LowestCost, HighestCost, LastCost * " & _
                    SQLQuotes(dbQty, DBType.DBNumeric) & ", RRP * " & _
                    SQLQuotes(dbQty, DBType.DBNumeric) & ", " & _
                    SQLQuotes(ddlChildUOM.SelectedValue, DBType.DBStringN) & ", " & _
                    "SupplierRoleID, SupplierName, DefaultImgID, Status, " & _
                    SQLQuotes(IGWebAppSecure.Main.GetCurrentLoginID(), DBType.DBNumeric) & ", GETDATE(), " & _
                    SQLQuotes(IGWebAppSecure.Main.GetCurrentLoginID(), DBType.DBNumeric) & ", GETDATE(), BaseCurrency" & _
                    sUDFs & " FROM tblINVItemMaster WHERE SKU = " & _
                    SQLQuotes(SKU, DBType.DBStringN)

                ' The INSERT ... SELECT copies the parent row but multiplies LastCost and RRP by
                ' dbQty. It also sets the new UOM and stamps the current login and GETDATE() as
                ' creator and modifier. If the parent SKU row is missing, zero rows are inserted
                ' and this branch fails.
                If ExecSQLNonQuery(strSQL) > 0 Then
                    'Add new relationship
                    strSQL = "INSERT INTO tblINVItemRelationship(ParentSKU, ParentQty, ChildSKU, ChildQty, Type, ActiveBit)" &
                        " VALUES(" & SQLQuotes(SKU, DBType.DBStringN) & ", " & SQLQuotes(dbQty * CDbl(txtQty.Text), DBType.DBNumeric) & ", " & _
                        SQLQuotes(sNextChildSKU, DBType.DBStringN) & ", " & SQLQuotes(txtQty.Text, DBType.DBNumeric) & ", " & _
                        SQLQuotes(ddlRelType.SelectedValue, DBType.DBStringN) & ", " & SQLQuotes(iddlRelStatus.SelectedValue, DBType.DBNumeric) & ")"

                    ' The relationship's ParentQty is dbQty times the entered quantity. For
                    ' example, with dbQty 2 and a quantity of 3, ParentQty is 6 and ChildQty is 3.
                    If ExecSQLNonQuery(strSQL) > 0 Then
                        AddNewChildItem = 1
                    Else
                        AddNewChildItem = 0
                        lblError.Text = "<li>Error adding new relationship</li>"
                        FileLog2("AddRelatedItem", "AddNewChildItem", "Sql: " & strSQL)
                    End If
                Else
                    AddNewChildItem = 0
                    lblError.Text = "<li>Error adding new child item</li>"
                    FileLog2("AddRelatedItem", "AddNewChildItem", "Sql: " & strSQL)
                End If
            End If

        Catch ex As Exception
            AddNewChildItem = 0
            FileLog2("AddRelatedItem", "AddNewChildItem", "ex.Message: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Inserts one relationship from the visible fields and returns 1 on success. It returns 0 when
    ''' validation fails, when a matching relationship already exists, when the insert affects no
    ''' rows, or when an exception occurs.
    ''' </summary>
    Private Function AddNewRelationship() As Integer
        Dim strSQL As String = String.Empty
        Dim strSQL2 As String = String.Empty
        Dim ID As Integer = 0

        If DataOk(lblError.Text) > 0 Then
            AddNewRelationship = 0
            Exit Function
        End If

        'Check existing relationship


        'Add new relationship
        Try
            ' A relationship counts as a duplicate when ParentSKU, ChildSKU and Type all match.
            ' The same pair can therefore be stored once per type.
            strSQL2 = "SELECT ID FROM tblINVItemRelationship WHERE ParentSKU = " & _
                SQLQuotes(SKU, DBType.DBStringN) & " AND ChildSKU = " & SQLQuotes(actbSKU.SKU, DBType.DBStringN) & _
                " AND Type = " & SQLQuotes(ddlRelType.SelectedValue, DBType.DBStringN)
            ' An empty result becomes 0, which lets the insert go ahead.
            ID = NZInt(ExecSQLScalar(strSQL2), 0)

            If ID > 0 Then
                lblError.Text = "<li>Existing relationship, please double check fields</li>"
                AddNewRelationship = 0
                Exit Function
            End If

            strSQL = "INSERT INTO tblINVItemRelationship(ParentSKU, ParentQty, ChildSKU, ChildQty, Type, ActiveBit)" &
                " VALUES(" & SQLQuotes(SKU, DBType.DBStringN) & ", " & SQLQuotes(txtParentQty.Text, DBType.DBNumeric) & ", " & _
                SQLQuotes(actbSKU.SKU, DBType.DBStringN) & ", " & SQLQuotes(txtChildQty.Text, DBType.DBNumeric) & ", " & _
                SQLQuotes(ddlRelType.SelectedValue, DBType.DBStringN) & ", " & SQLQuotes(iddlRelStatus.SelectedValue, DBType.DBNumeric) & ")"

            ' Zero or fewer affected rows counts as a failure. The failure is shown to the user
            ' and the SQL is logged.
            If ExecSQLNonQuery(strSQL) <= 0 Then
                AddNewRelationship = 0
                lblError.Text = "<li>Error inserting new relationship</li>"
                FileLog2("AddRelatedItem", "AddNewRelationship", "Sql: " & strSQL)
            Else
                AddNewRelationship = 1
            End If
        Catch ex As Exception
            AddNewRelationship = 0
            FileLog2("AddRelatedItem", "AddNewRelationship", "ex.Message: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Updates the child SKU, both quantities and the status of the row identified by RelID. It
    ''' returns 1 when at least one row changed, and 0 on validation failure, no match or an
    ''' exception.
    ''' </summary>
    Private Function SaveChanges() As Integer
        Dim strSQL As String = String.Empty

        If DataOk(lblError.Text) > 0 Then
            SaveChanges = 0
            Exit Function
        End If

        Try
            strSQL = "UPDATE tblINVItemRelationship SET ChildSKU = " & SQLQuotes(actbSKU.SKU, DBType.DBStringN) & ", " &
                "ChildQty = " & SQLQuotes(txtChildQty.Text, DBType.DBNumeric) & ", " &
                "ParentQty = " & SQLQuotes(txtParentQty.Text, DBType.DBNumeric) & ", " &
                "ActiveBit = " & SQLQuotes(iddlRelStatus.SelectedValue, DBType.DBNumeric) &
                " WHERE ID = " & SQLQuotes(RelID, DBType.DBStringN)

            ' If RelID is 0 or points to a row that no longer exists, no row is affected, so the
            ' update is reported as an error.
            If ExecSQLNonQuery(strSQL) <= 0 Then
                lblError.Text = "<li>Error updating item relationship</li>"
                FileLog2("AddRelatedItem", "SaveChanges", "Sql: " & strSQL)
                SaveChanges = 0
                Exit Function
            End If
            SaveChanges = 1
        Catch ex As Exception
            SaveChanges = 0
            FileLog2("AddRelatedItem", "SaveChanges", "ex.Message: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Closes the popup without reloading the opener, so nothing on the parent page changes.
    ''' </summary>
    Protected Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ClientScript.RegisterStartupScript(Page.GetType, "Cancelled", "<script type='text/javascript'>self.close();</script>")
    End Sub

    ''' <summary>
    ''' Does the same as btnCancel and uses the same script key. Only one registration runs per
    ''' postback, so the shared key causes no clash.
    ''' </summary>
    Private Sub btnCancel2_Click(sender As Object, e As EventArgs) Handles btnCancel2.Click
        ClientScript.RegisterStartupScript(Page.GetType, "Cancelled", "<script type='text/javascript'>self.close();</script>")
    End Sub

    ''' <summary>
    ''' AddNewChildItem runs DataOk again, so a validation failure can add the same messages to
    ''' lblError a second time. The early exit here stops that from happening.
    ''' </summary>
    Private Sub sbAddChild_Click(sender As Object, e As EventArgs) Handles sbAddChild.Click
        If DataOk(lblError.Text) > 0 Then
            Exit Sub
        End If

        If AddNewChildItem() > 0 Then
            'refresh parent page and close window
            ClientScript.RegisterStartupScript(Page.GetType, "ChildAdded", "<script type='text/javascript'>window.opener.location = window.opener.location; self.close();</script>")
        End If
    End Sub
End Class
