' Shows inventory items side by side with their prices in up to three chosen sales lists, in a
' paged grid that can be filtered and edited in place. Page_Load and btnGenerate_Click fix the
' chosen lists and filters into ViewState, and LoadData builds the grid query from that saved
' state. The paging and update handlers call SaveData before LoadData, so edits on the visible
' page are written before the grid moves or reloads. btnMU_Click applies a percentage markup over
' cost to every filtered item in one list through direct SQL.
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class SalesListPricing
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Cleared on every request so messages from DataOk, SaveData or the markup check only show
        ' for the postback that produced them.
        lblError.Text = ""
        If Not IsPostBack Then
            ddlType.ConnectionString = ConnStr
            ddlType.Populate(True, "Any", "")
            ddlStatus.ConnectionString = ConnStr
            ddlStatus.Populate(True, "Any", "")
            InitSalesList()
            ViewState("SL1") = ddlSL1.SelectedValue
            ' Once data is shown, the filter row is hidden, and changing a list then offers to
            ' regenerate by clicking btnGenerate. While filters are still visible, the change
            ' waits for an explicit generate.
            ddlSL1.Attributes.Add("onchange", "if (document.getElementById('trFilters').style.display=='none') {if (confirm('Do you want to refresh the data?')) {document.getElementById('btnGenerate').click();}}")
            ViewState("SL2") = ddlSL2.SelectedValue
            ddlSL2.Attributes.Add("onchange", "if (document.getElementById('trFilters').style.display=='none') {if (confirm('Do you want to refresh the data?')) {document.getElementById('btnGenerate').click();}}")
            ViewState("SL3") = ddlSL3.SelectedValue
            ddlSL3.Attributes.Add("onchange", "if (document.getElementById('trFilters').style.display=='none') {if (confirm('Do you want to refresh the data?')) {document.getElementById('btnGenerate').click();}}")

            LoadData(DGPaging2.Paging.RegenPagingAndGrid)
        Else
            ' A non-empty hRefresh on postback repopulates the three list dropdowns and
            ' regenerates the grid. It is emptied first so the next postback does not repeat the
            ' refresh.
            If hRefresh.Value <> "" Then
                hRefresh.Value = ""
                InitSalesList()
                LoadData(DGPaging2.Paging.RegenPagingAndGrid)
            End If
        End If
    End Sub

    ''' <summary>
    ''' All three dropdowns use "0" as the placeholder value. The rest of the page relies on this,
    ''' treating 0 as "no list chosen" in every comparison.
    ''' </summary>
    Private Sub InitSalesList()
        ddlSL1.ConnectionString = ConnStr
        ddlSL1.Populate(True, "--Select a Sales List--", "0")
        ddlSL2.ConnectionString = ConnStr
        ddlSL2.Populate(True, "--Select a Sales List--", "0")
        ddlSL3.ConnectionString = ConnStr
        ddlSL3.Populate(True, "--Select a Sales List--", "0")
    End Sub

    ''' <summary>
    ''' ResetFilter True rebuilds the filter from the input boxes and saves it to ViewState. False
    ''' reuses the filter saved at the last generate, which is how btnMU_Click reloads without
    ''' changing the filter.
    ''' </summary>
    Private Sub LoadData(Optional ByVal PagingOpt As DGPaging2.Paging = DGPaging2.Paging.RegenPagingAndGrid, Optional ByVal ResetFilter As Boolean = True)
        Dim paging As DGPaging2 = Nothing
        Dim strQString As String = String.Empty
        Dim strWhere As String = String.Empty
        Try
            ' The dropdowns are reset from ViewState, so a list picked but not yet generated does
            ' not reach the query. ViewState holds the committed selection that SaveData and
            ' btnMU_Click also read.
            ddlSL1.SelectedValue = ViewState("SL1")
            ddlSL2.SelectedValue = ViewState("SL2")
            ddlSL3.SelectedValue = ViewState("SL3")

            ' The placeholders all carry "0", so a zero here means no sales list is chosen. The
            ' grid and update button are then hidden and nothing is queried.
            If ddlSL1.SelectedValue + ddlSL2.SelectedValue + ddlSL3.SelectedValue = 0 Then
                lblError.Text = "Please select at least 1 sales list"
                btnUpdate.Visible = False
                pnlPaging.Visible = False
                Exit Sub
            End If

            If ResetFilter Then
                trFilters.Style.Add("display", "none")
                lblFilters.Text = ""

                If Trim(txtSKU.Text) <> "" Then
                    lblFilters.Text &= " SKU: " & Server.HtmlEncode(Trim(txtSKU.Text))
                    ' Each active filter feeds three outputs together: readable text for
                    ' lblFilters, an " AND ..." clause for the query, and a query-string pair for
                    ' the export link.
                    strWhere &= " AND IM.[SKU] " & GetMatchCond(Trim(txtSKU.Text))
                    strQString &= "&SKU=" & Server.UrlEncode(Trim(txtSKU.Text))
                End If
                If ddlType.SelectedValue <> "" Then
                    lblFilters.Text &= " Type: " & Server.HtmlEncode(ddlType.SelectedItem.Text)
                    strWhere &= " AND IM.[Type]=" & SQLQuotes(ddlType.SelectedValue, DBType.DBStringN)
                    strQString &= "&Type=" & Server.UrlEncode(ddlType.SelectedValue)
                End If
                If NZDbl(txtMinCost.Text, 0) > 0 Or NZDbl(txtMaxCost.Text, 0) > 0 Then
                    If NZDbl(txtMinCost.Text, 0) > 0 And NZDbl(txtMaxCost.Text, 0) > 0 Then
                        If NZDbl(txtMinCost.Text, 0) > NZDbl(txtMaxCost.Text, 0) Then
                            ' When the minimum exceeds the maximum, SwapStr is called on the two
                            ' texts before they reach BETWEEN, which needs the lower bound first.
                            ' For example, a min of 50 and a max of 10 should give BETWEEN 10 AND
                            ' 50.
                            SwapStr(txtMinCost.Text, txtMaxCost.Text)
                        End If
                        lblFilters.Text &= " Cost: between " & Server.HtmlEncode(txtMinCost.Text) & " and " & Server.HtmlEncode(txtMaxCost.Text)
                        strWhere &= " AND IM.[LastCost] BETWEEN " & SQLQuotes(txtMinCost.Text, DBType.DBNumeric) & " AND " & SQLQuotes(txtMaxCost.Text, DBType.DBNumeric)
                    ElseIf NZDbl(txtMinCost.Text, 0) > 0 Then
                        lblFilters.Text &= " Cost: greater than or equals to " & Server.HtmlEncode(txtMinCost.Text)
                        strWhere &= " AND IM.[LastCost]>=" & SQLQuotes(txtMinCost.Text, DBType.DBNumeric)
                    Else
                        lblFilters.Text &= " Cost: less than or equals to " & Server.HtmlEncode(txtMaxCost.Text)
                        strWhere &= " AND IM.[LastCost]<=" & SQLQuotes(txtMaxCost.Text, DBType.DBNumeric)
                    End If
                    ' Both bounds always go into the export query string, with a blank box sent as
                    ' 0 through NZDbl.
                    strQString &= "&MinCost=" & Server.UrlEncode(NZDbl(txtMinCost.Text, 0)) & "&MaxCost=" & Server.UrlEncode(NZDbl(txtMaxCost.Text, 0))
                End If
                If Trim(txtDescription.Text) <> "" Then
                    lblFilters.Text &= " Description: " & Server.HtmlEncode(Trim(txtDescription.Text))
                    strWhere &= " AND IM.[Description] " & GetMatchCond(Trim(txtDescription.Text))
                    strQString &= "&Description=" & Server.UrlEncode(Trim(txtDescription.Text))
                End If
                If ddlStatus.SelectedValue <> "" Then
                    lblFilters.Text &= " Status: " & Server.HtmlEncode(ddlStatus.SelectedItem.Text)
                    strWhere &= " AND IM.[Status]=" & SQLQuotes(ddlStatus.SelectedValue, DBType.DBStringN)
                    strQString &= "&Status=" & Server.UrlEncode(ddlStatus.SelectedValue)
                End If
                strQString &= "&SL1=" & ddlSL1.SelectedValue & "&SL2=" & ddlSL2.SelectedValue & "&SL3=" & ddlSL3.SelectedValue

                ' Only the first "&" becomes "?". For example, "&SKU=A&SL1=3" gives
                ' "IMLDownload.aspx?SKU=A&SL1=3".
                rlbExport.URL = "IMLDownload.aspx" & Replace(strQString, "&", "?", 1, 1)

                ' Every clause starts with " AND " (five characters), so the leading one is cut
                ' off. For example, " AND IM.[SKU] x" becomes "IM.[SKU] x".
                If Len(strWhere) > 5 Then
                    strWhere = Mid(strWhere, 6)
                End If
                ViewState("strWhere") = strWhere
                ViewState("QString") = strQString
                ViewState("lblFilters") = lblFilters.Text
            End If

            ' The filter is always read back from ViewState, even just after it was saved. This
            ' means paging postbacks use the filter fixed at the last generate, not whatever is
            ' now typed in the boxes.
            strWhere = ViewState("strWhere")
            strQString = ViewState("QString")
            lblFilters.Text = ViewState("lblFilters")

            ' The paging helper pages rptItemSalesList 50 rows at a time and reports through
            ' pnlPaging and lblError, using the field, source, filter, key and sort parts set
            ' below.
            paging = New DGPaging2(rptItemSalesList, 50, pnlPaging, lblError)
            With paging
                .strFields = "IM.[SKU],IM.[LastCost],IM.[Description],IM.[UOM],SL1.[UnitPrice] AS [UPSL1],SL1.[DiscountAmt] AS [DASL1],SL1.[DiscountPct] AS [DPSL1]," &
                    "SL2.[UnitPrice] AS [UPSL2],SL2.[DiscountAmt] AS [DASL2],SL2.[DiscountPct] AS [DPSL2],SL3.[UnitPrice] AS [UPSL3]," &
                    " SL3.[DiscountAmt] AS [DASL3],SL3.[DiscountPct] AS [DPSL3]"
                ' Each list is a separate LEFT OUTER JOIN on SKU plus that list's SLID. Items
                ' missing from a list still appear, with that list's price columns empty.
                .strFrom = "[tblINVItemMaster] IM" &
                    " LEFT OUTER JOIN [tblINVSalesListDetails] SL1 ON IM.[SKU]=SL1.[SKU] AND SL1.[SLID]=" & NZInt(ddlSL1.SelectedValue, 0) &
                    " LEFT OUTER JOIN [tblINVSalesListDetails] SL2 ON IM.[SKU]=SL2.[SKU] AND SL2.[SLID]=" & NZInt(ddlSL2.SelectedValue, 0) &
                    " LEFT OUTER JOIN [tblINVSalesListDetails] SL3 ON IM.[SKU]=SL3.[SKU] AND SL3.[SLID]=" & NZInt(ddlSL3.SelectedValue, 0)
                .strWhere = strWhere
                .strKeyField = "IM.SKU"
                .strOrderBy = "IM.CreatedDate DESC,IM.SKU"
                .GenGrid(PagingOpt, False, -1)
            End With

            ' Remembers the page now shown so cmbPage_SelectedIndexChanged can put the selector
            ' back if saving fails.
            ViewState("PG") = cmbPage.SelectedValue
            rptItemSalesList.Visible = pnlPaging.Visible
            btnUpdate.Visible = pnlPaging.Visible

            ' The generated paging SQL is logged even on success.
            FileLog2("SalesListPricing>LoadData()>paging.GetPagingSQL():" & paging.GetPagingSQL(), 0)
        Catch ex As Exception
            ' The ?. operator covers a failure before paging was created, such as inside the
            ' filter-building steps.
            FileLog2("SalesListPricing>LoadData()>ex.Message:" & ex.Message & vbCrLf & "paging.GetPagingSQL():" & paging?.GetPagingSQL(), 0)
        End Try
    End Sub

    ''' <summary>
    ''' Every page move first saves edits on the current page. If any save fails, only the grid is
    ''' rebuilt at the current position, so the user stays on the page with the problem.
    ''' </summary>
    Private Sub FirstPage_Click(sender As Object, e As EventArgs) Handles FirstPage.Click
        If SaveData() Then
            LoadData(DGPaging2.Paging.GotoFirstPage)
        Else
            LoadData(DGPaging2.Paging.RegenGridOnly)
        End If
    End Sub

    Private Sub PrevPage_Click(sender As Object, e As EventArgs) Handles PrevPage.Click
        If SaveData() Then
            LoadData(DGPaging2.Paging.GotoPrevPage)
        Else
            LoadData(DGPaging2.Paging.RegenGridOnly)
        End If
    End Sub

    Private Sub NextPage_Click(sender As Object, e As EventArgs) Handles NextPage.Click
        If SaveData() Then
            LoadData(DGPaging2.Paging.GotoNextPage)
        Else
            LoadData(DGPaging2.Paging.RegenGridOnly)
        End If
    End Sub

    Private Sub LastPage_Click(sender As Object, e As EventArgs) Handles LastPage.Click
        If SaveData() Then
            LoadData(DGPaging2.Paging.GotoLastPage)
        Else
            LoadData(DGPaging2.Paging.RegenGridOnly)
        End If
    End Sub

    ''' <summary>
    ''' The dropdown has already changed when this runs, so on a failed save it is reset to the page
    ''' stored in ViewState("PG") before the grid is rebuilt.
    ''' </summary>
    Private Sub cmbPage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPage.SelectedIndexChanged
        If SaveData() Then
            LoadData(DGPaging2.Paging.RegenGridOnly)
        Else
            cmbPage.SelectedValue = ViewState("PG")
            LoadData(DGPaging2.Paging.RegenGridOnly)
        End If
    End Sub

    ''' <summary>
    ''' Shared by the generate button and the three per-list go buttons. It packs the chosen lists
    ''' to the left and clears duplicates. For example, (0,4,4) first becomes (4,0,4), and the final
    ''' check clears the third, giving (4,0,0). Likewise (0,0,7) becomes (7,0,0).
    ''' </summary>
    Private Sub btnGenerate_Click(sender As Object, e As EventArgs) Handles btnGenerate.Click, btnSLGo1.Click, btnSLGo2.Click, btnSLGo3.Click
        If ddlSL1.SelectedValue + ddlSL2.SelectedValue + ddlSL3.SelectedValue > 0 Then
            If ddlSL1.SelectedValue = 0 Then
                If ddlSL2.SelectedValue = 0 Then
                    ddlSL1.SelectedValue = ddlSL3.SelectedValue
                    ddlSL3.SelectedValue = 0
                Else
                    ddlSL1.SelectedValue = ddlSL2.SelectedValue
                    ddlSL2.SelectedValue = 0
                End If
            Else
                If ddlSL2.SelectedValue = ddlSL1.SelectedValue Then
                    ddlSL2.SelectedValue = 0
                End If
                If ddlSL3.SelectedValue = ddlSL1.SelectedValue Then
                    ddlSL3.SelectedValue = 0
                End If
            End If
            If (ddlSL2.SelectedValue = 0 And ddlSL3.SelectedValue <> 0 And ddlSL1.SelectedValue <> ddlSL3.SelectedValue) Then
                ddlSL2.SelectedValue = ddlSL3.SelectedValue
                ddlSL3.SelectedValue = 0
            ElseIf ddlSL3.SelectedValue = ddlSL2.SelectedValue Then
                ddlSL3.SelectedValue = 0
            End If
            If (ddlSL3.SelectedValue = ddlSL2.SelectedValue Or ddlSL3.SelectedValue = ddlSL1.SelectedValue) And ddlSL3.SelectedValue <> 0 Then
                ddlSL3.SelectedValue = 0
            End If

        End If

        ' Markup entry is enabled only for slots that hold a list after packing.
        txtMU1.ReadOnly = (ddlSL1.SelectedValue = 0)
        btnMU1.Enabled = (ddlSL1.SelectedValue > 0)
        txtMU2.ReadOnly = (ddlSL2.SelectedValue = 0)
        btnMU2.Enabled = (ddlSL2.SelectedValue > 0)
        txtMU3.ReadOnly = (ddlSL3.SelectedValue = 0)
        btnMU3.Enabled = (ddlSL3.SelectedValue > 0)
        ' Saving the packed selection makes it the committed state used by LoadData, SaveData and
        ' btnMU_Click.
        ViewState("SL1") = ddlSL1.SelectedValue
        ViewState("SL2") = ddlSL2.SelectedValue
        ViewState("SL3") = ddlSL3.SelectedValue

        LoadData(DGPaging2.Paging.RegenPagingAndGrid)
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        ' The result of SaveData is ignored here. The grid is always rebuilt in place, and
        ' SaveData has already shown an alert.
        SaveData()
        LoadData(DGPaging2.Paging.RegenGridOnly)
    End Sub

    Private Sub btnMU_Click(sender As Object, e As EventArgs) Handles btnMU1.Click, btnMU2.Click, btnMU3.Click
        ' The list slot comes from the last character of the button ID, so btnMU2 gives 2. It
        ' picks both the matching txtMU box and ViewState("SL2").
        Dim intSLNo As Integer = CInt(Right(DirectCast(sender, Button).ID, 1))
        Dim txtMU As TextBox = DirectCast(Page.FindControl("txtMU" & intSLNo), TextBox)
        Dim strSQL As String = String.Empty
        Dim strWhere As String = String.Empty
        Dim intSLID As Integer = 0, decMU As Decimal = 0, intAffectedRowCount As Integer = 0
        Try

            If IsNumeric(txtMU.Text) Then
                ' The percentage becomes a multiplier on LastCost. For example, 25 gives 1.25, so
                ' an item costing 8 is priced at 10.
                decMU = 1 + NZDbl(txtMU.Text, 0) / 100
                intSLID = CInt(ViewState("SL" & intSLNo))

                ' Reuses the filter saved by LoadData, so the markup only touches items matching
                ' the current filter. Its clauses use the IM alias, which both statements also
                ' use.
                strWhere = IIf(Len(ViewState("strWhere")) > 0, " WHERE " & ViewState("strWhere"), "")
                ' Two statements run in one batch. The first reprices rows already in the list.
                ' The second inserts rows for filtered items that the list lacks, found where the
                ' LEFT JOIN gives no SLD.SKU.
                strSQL = "UPDATE tblINVSalesListDetails" &
                        " SET UnitPrice = IM.LastCost * " & decMU &
                        " FROM tblINVSalesListDetails SLD INNER JOIN tblINVItemMaster IM ON SLD.SKU = IM.SKU AND SLD.SLID = " & intSLID &
                        strWhere & ";" &
                        "INSERT INTO tblINVSalesListDetails" &
                                " (SLID, SKU, UOM, UnitPrice)" &
                        " SELECT " & intSLID & ", IM.SKU, IM.UOM, IM.LastCost * " & decMU &
                        " FROM tblINVItemMaster IM LEFT OUTER JOIN tblINVSalesListDetails SLD ON IM.SKU = SLD.SKU AND SLD.SLID = " & intSLID &
                        strWhere & IIf(Len(strWhere) > 0, " AND ", " WHERE ") & "SLD.SKU IS NULL;"

                intAffectedRowCount = ExecSQLNonQuery(strSQL, 240, False, "")
                If intAffectedRowCount > 0 Then
                    ' For the list equal to DefaultSalesListID, the new unit prices are also
                    ' copied into tblINVItemMaster.RRP for the same filtered items.
                    If intSLID = DefaultSalesListID Then
                        strSQL = "UPDATE tblINVItemMaster" &
                                " SET RRP = SLD.UnitPrice" &
                                " FROM tblINVItemMaster IM INNER JOIN tblINVSalesListDetails SLD ON IM.SKU = SLD.SKU AND SLD.SLID = " & intSLID & strWhere
                        ExecSQLNonQuery(strSQL, 240, False, "")
                    End If
                    txtMU.Text = ""
                    JSAlert(Page, "Sales List Pricing update successfully (" & intAffectedRowCount & " records updated).")
                    ' ResetFilter False keeps the saved filter in place, because the filter boxes
                    ' may no longer match what was repriced.
                    LoadData(DGPaging2.Paging.RegenPagingAndGrid, False)
                Else
                    JSAlert(Page, "Error updating Sales List Pricing (0 record updated).")
                End If
            Else
                lblError.Text &= "<li>Please key in numeric value for markup.</li>"
            End If

        Catch ex As Exception
            FileLog2("SalesListPricing>btnMU_Click()>ex.Message:" & ex.Message & vbCrLf & "strSQL:" & strSQL, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Compares each visible row's text boxes with the hidden fields holding the values first
    ''' rendered, and writes only the differences. It returns False if any validation or database
    ''' call failed.
    ''' </summary>
    Private Function SaveData() As Boolean
        Dim strDA As String, strDP As String
        Dim intID As Integer, strOldUP As String, strOldDA As String, strOldDP As String, strUOM As String
        Dim intUpdateCount As Integer = 0, intAttemptCount As Integer = 0, intLoopMax As Integer = 1
        Dim strUP As String, blnAllSaved As Boolean = True
        ' Since btnGenerate_Click packs lists to the left, a non-zero third slot means all three
        ' are in use, and a non-zero second slot means two are.
        If ViewState("SL3") <> 0 Then
            intLoopMax = 3
        ElseIf ViewState("SL2") <> 0 Then
            intLoopMax = 2
        End If

        For Each ri As RepeaterItem In rptItemSalesList.Items
            Dim strSKU As String = CType(ri.FindControl("lblSKU"), Label).Text
            strUOM = CType(ri.FindControl("lblUOM"), Label).Text
            For i As Integer = 1 To intLoopMax
                intID = CInt(ViewState("SL" & i))
                If intID > 0 Then
                    strUP = CType(ri.FindControl("txtUP" & i), TextBox).Text
                    strDA = CType(ri.FindControl("txtDA" & i), TextBox).Text
                    strDP = CType(ri.FindControl("txtDP" & i), TextBox).Text
                    strOldUP = CType(ri.FindControl("hUP" & i), HtmlInputHidden).Value
                    strOldDA = CType(ri.FindControl("hDA" & i), HtmlInputHidden).Value
                    strOldDP = CType(ri.FindControl("hDP" & i), HtmlInputHidden).Value
                    ' A row that fails validation is skipped. It does not count as an attempt, but it
                    ' clears blnAllSaved so the page is not left with the edit unsaved.
                    If DataOk(strSKU, intID, NZDbl(strUP, 0), NZDbl(strDA, 0), NZDbl(strDP, 0)) Then
                        ' A cleared unit price where one existed deletes the row. A new price
                        ' where none existed creates it. Any other change to price, discount
                        ' amount or discount percent updates it. A return of 0 from any call
                        ' counts as a failure.
                        If strUP = "" And strOldUP <> "" Then
                            intAttemptCount += 1
                            Dim intDelRtn As Integer = DeleteSalesListDetails(intID, strSKU, lblError.Text)
                            If intDelRtn = 0 Then
                                blnAllSaved = False
                            Else
                                intUpdateCount += 1
                            End If
                        ElseIf strOldUP = "" And strUP <> "" Then
                            intAttemptCount += 1
                            Dim intCreateRtn As Integer = CreateSalesListDetails(intID, strSKU, strUOM, strUP, strDA, strDP, lblError.Text)
                            If intCreateRtn = 0 Then
                                blnAllSaved = False
                            Else
                                intUpdateCount += 1
                            End If
                        ElseIf strUP <> strOldUP Or strDA <> strOldDA Or strDP <> strOldDP Then
                            intAttemptCount += 1
                            Dim intUpdtRtn As Integer = UpdateSalesListDetails(intID, strSKU, strUOM, strUP, strDA, strDP, lblError.Text, True, Nothing, Nothing)
                            If intUpdtRtn = 0 Then
                                blnAllSaved = False
                            Else
                                intUpdateCount += 1
                            End If
                        End If
                    Else
                        blnAllSaved = False
                    End If
                End If
            Next
        Next
        ' A success alert appears only when something was saved with no failures. Partial or total
        ' failure shows saved over attempted, and no attempts shows the no-change message.
        If intUpdateCount > 0 Then
            If blnAllSaved Then
                JSAlert(Page, "Sales List Pricing update successfully (" & intUpdateCount & " records updated).")
            Else
                JSAlert(Page, "Error updating Sales List Pricing (" & intUpdateCount & "/" & intAttemptCount & " records updated).")
            End If
        ElseIf intAttemptCount > 0 Then
            JSAlert(Page, "Error updating Sales List Pricing (" & intUpdateCount & "/" & intAttemptCount & " records updated).")
        Else
            JSAlert(Page, "No changes detected. No record updated.")
        End If
        Return blnAllSaved
    End Function

    'validate data, return true if all data are valid
    Private Function DataOk(ByVal SKU As String, ByVal SLID As Integer, ByVal UP As Double, ByVal DA As Double, ByVal DP As Double) As Boolean
        ' Blank fields reach here as 0 through NZDbl and pass. Negative values fail, as does a
        ' discount percent above 100. Every failing rule adds its own line to lblError.
        Dim blnRtn As Boolean = True
        If UP < 0 Then
            blnRtn = False
            lblError.Text &= "Unit price for " & SKU & " (" & ddlSL1.Items.FindByValue(SLID).Text & ") must be > 0.<br>"
        End If
        If DA < 0 Then
            blnRtn = False
            lblError.Text &= "Discount amount for " & SKU & " (" & ddlSL1.Items.FindByValue(SLID).Text & ") must be > 0.<br>"
        End If
        If DP < 0 Or DP > 100 Then
            blnRtn = False
            lblError.Text &= "Discount % for " & SKU & " (" & ddlSL1.Items.FindByValue(SLID).Text & ") must be between 0 and 100.<br>"
        End If
        Return blnRtn
    End Function
End Class
