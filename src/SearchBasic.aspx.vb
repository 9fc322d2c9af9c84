Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Telerik.Web.UI
Imports iCtcFinance.PRM
Imports IGWebAppSecure

''' <summary>
''' Search bar page that runs item searches into numbered layers of tblINVShortlist rows per login
''' (SearchID 1, 2, …), keeps a saved shortlist under SearchID 0, and drives the sibling
''' 'SearchResult' frame by rewriting its URL from startup scripts.
''' </summary>
Public Class SearchBasic
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMsg.Text = ""

        ' Setup runs only on first load. hCSID holds the current search layer, CID prefixes the
        ' cookie keys, and BP is the result page name, JavaScript-encoded because it is spliced
        ' into the client scripts below.
        If Not Page.IsPostBack Then
            hCSID.Value = 0
            ViewState("CID") = "NS"
            ViewState("BP") = HttpUtility.JavaScriptStringEncode(Request.QueryString("bp"))

            ' Each of the Search, Clear and View buttons swaps BP for PleaseWait.aspx in the
            ' result frame's URL before posting back. SendData later swaps it back, so any
            ' postback from these buttons must end in a SendData call.
            btnViewTog.Attributes.Add("onClick", "ChangeDisplay(this);return false;")
            btnClearSL.Attributes.Add("onClick", "window.parent.frames['SearchResult'].document.location.href = window.parent.frames['SearchResult'].document.location.href.replace('" & ViewState("BP") & "','PleaseWait.aspx')")
            btnViewSL.Attributes.Add("onClick", "window.parent.frames['SearchResult'].document.location.href = window.parent.frames['SearchResult'].document.location.href.replace('" & ViewState("BP") & "','PleaseWait.aspx')")
            ' Makes the result frame post back with event 'UpdateSL'; return false keeps this page
            ' from posting back itself.
            btnUpdateSL.Attributes.Add("onClick", "window.parent.frames['SearchResult'].__doPostBack('UpdateSL','');return false;")
            btnSearch.Attributes.Add("onClick", "window.parent.frames['SearchResult'].document.location.href = window.parent.frames['SearchResult'].document.location.href.replace('" & ViewState("BP") & "','PleaseWait.aspx')")

            ' Connection strings must be set before Populate, and Populate must run before
            ' UserSettings, because restoring saved selections needs the list items to exist.
            ddlSearch1.ConnectionString = ConnStr
            ddlSearch2.ConnectionString = ConnStr
            ddlSearch3.ConnectionString = ConnStr
            ddlSearch4.ConnectionString = ConnStr
            ddlType.ConnectionString = ConnStr
            ddlStatus.ConnectionString = ConnStr
            ddlSearch1.Populate(True, "Select Search Field", "-1")
            ddlSearch2.Populate(True, "Select Search Field", "-1")
            ddlSearch3.Populate(True, "Select Search Field", "-1")
            ddlSearch4.Populate(True, "Select Search Field", "-1")
            ddlType.Populate(True, "Select a Type", "-1")
            ddlStatus.Populate(True, "Select a Status", "-1")
            UserSettings(False)

            ' With hCSID at 0, this removes every search layer left from earlier visits and keeps
            ' only the saved shortlist (SearchID 0).
            ResetSearch()
            GenerateSLCount()
        Else
            ' A postback whose event source is "UpdateSuccess" refreshes the count. The panel is
            ' hidden when the shortlist is non-empty.
            If Request.Item(postEventSourceID) = "UpdateSuccess" Then    ' Update Success
                GenerateSLCount()
                UpdateDisplay(NZInt(lblSL.Text) > 0)
                lblMsg.Text = "Shortlist updated."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set0 skips the query and shows 0 with the print area hidden. Otherwise it counts distinct
    ''' SKUs in SearchID 0 that still join to tblINVItemMaster, and the print area shows only when
    ''' that count is above zero.
    ''' </summary>
    Private Sub GenerateSLCount(Optional ByVal Set0 As Boolean = False)
        If Set0 Then
            lblSL.Text = 0
            dvSLPrint.Visible = False
        Else
            lblSL.Text = NZInt(ExecSQLScalar("SELECT COUNT(Distinct IM.SKU) FROM tblINVShortlist SL INNER JOIN tblINVItemMaster IM ON SL.SKU = IM.SKU WHERE LoginID = " & GetCurrentLoginID() & " AND SearchID = 0"), 0)
            dvSLPrint.Visible = (NZInt(lblSL.Text) > 0)
        End If
    End Sub

    ''' <summary>
    ''' CSID -1 shows the saved shortlist (csid=0); a CSID above 0 shows that layer; CSID 0 adds no
    ''' csid. Both branches use the key "ShowResult", so one script is registered per request.
    ''' </summary>
    Private Sub SendData(Optional ByVal CSID As Integer = -1, Optional ByVal Hide As Boolean = False)
        UpdateDisplay(Hide)
        If CSID <> -1 Then
            ' The script strips the result frame's query string, puts BP back in place of
            ' PleaseWait.aspx and appends the SearchBar frame's query plus csid. If no '?'
            ' results, the first '&' becomes '?'; for example "PleaseWait.aspx?a=1" with an empty
            ' bar query and CSID 3 gives "BP?csid=3". location.replace adds no history entry.
            ClientScript.RegisterStartupScript(Me.Page.GetType(), "ShowResult", "<script>var newpage = window.parent.frames['SearchResult'].document.location.href.replace(/^([^?]+)\?.+$/,'$1').replace('PleaseWait.aspx','" & ViewState("BP") & "') + window.parent.frames['SearchBar'].document.location.search" & IIf(CSID > 0, " + '&csid=" & CSID & "'", "") & ";window.parent.frames['SearchResult'].document.location.replace((newpage.indexOf('?')==-1)?newpage.replace(/\&/,'?'):newpage);</script>")
        Else
            ClientScript.RegisterStartupScript(Me.Page.GetType(), "ShowResult", "<script>var newpage = window.parent.frames['SearchResult'].document.location.href.replace(/^([^?]+)\?.+$/,'$1').replace('PleaseWait.aspx','" & ViewState("BP") & "') + window.parent.frames['SearchBar'].document.location.search + '&csid=0';window.parent.frames['SearchResult'].document.location.replace((newpage.indexOf('?')==-1)?newpage.replace(/\&/,'?'):newpage);</script>")
        End If
    End Sub

    ''' <summary>
    ''' Hiding also shrinks the parent's 'frmTop' element to 66. Showing removes only the panel
    ''' style and leaves that height unchanged. The toggle's text records the state, and
    ''' btnPrint_Click reads it.
    ''' </summary>
    Private Sub UpdateDisplay(Optional ByVal hide As Boolean = False)
        If hide Then
            btnViewTog.Text = "Show"
            pnSearch.Style.Add("display", "none")

            ClientScript.RegisterStartupScript(Me.Page.GetType(), "HidePanel", "<script>window.parent.document.getElementById('frmTop').style.height='66';</script>")
        Else
            btnViewTog.Text = "Hide"
            pnSearch.Style.Remove("display")
        End If
    End Sub

    Private Sub ResetSearch()
        ' Deletes all layers above the current hCSID, so a new layer numbered hCSID + 1 never
        ' collides with stale rows.
        ExecSQLNonQuery("DELETE FROM tblINVShortlist WHERE (SearchID > " & Val(hCSID.Value) & ") AND LoginID = " & GetCurrentLoginID())
    End Sub

    Private Sub UserSettings(ByVal Save As Boolean)
        ' Any failing line, such as a cookie "cbxa" value that will not convert to Boolean, is
        ' skipped and the rest still runs.
        On Error Resume Next
        Dim cook As HttpCookie

        If Save Then
            ' One cookie per login. Keys are CID plus dd1–dd6 for the six lists and cbxa for the
            ' auto-hide box, and the cookie expires 50 years ahead.
            cook = Request.Cookies("iInventory" & GetCurrentLoginID())
            If cook Is Nothing Then
                cook = New HttpCookie("iInventory" & GetCurrentLoginID())
            End If

            cook.Values.Item(ViewState("CID") & "dd1") = ddlSearch1.SelectedValue
            cook.Values.Item(ViewState("CID") & "dd2") = ddlSearch2.SelectedValue
            cook.Values.Item(ViewState("CID") & "dd3") = ddlSearch3.SelectedValue
            cook.Values.Item(ViewState("CID") & "dd4") = ddlSearch4.SelectedValue
            cook.Values.Item(ViewState("CID") & "dd5") = ddlType.SelectedValue
            cook.Values.Item(ViewState("CID") & "dd6") = ddlStatus.SelectedValue
            cook.Values.Item(ViewState("CID") & "cbxa") = cbxAHide.Checked

            cook.Expires = System.DateTime.Now.AddYears(50)
            Response.Cookies.Add(cook)
        Else
            cook = Request.Cookies("iInventory" & GetCurrentLoginID())
            If Not cook Is Nothing Then
                AssignDDLValue(cook.Values.Item(ViewState("CID") & "dd1"), ddlSearch1, False, "", -1, True)
                AssignDDLValue(cook.Values.Item(ViewState("CID") & "dd2"), ddlSearch2, False, "", -1, True)
                AssignDDLValue(cook.Values.Item(ViewState("CID") & "dd3"), ddlSearch3, False, "", -1, True)
                AssignDDLValue(cook.Values.Item(ViewState("CID") & "dd4"), ddlSearch4, False, "", -1, True)
                AssignDDLValue(cook.Values.Item(ViewState("CID") & "dd5"), ddlType, False, "", -1, True)
                AssignDDLValue(cook.Values.Item(ViewState("CID") & "dd6"), ddlStatus, False, "", -1, True)

                cbxAHide.Checked = cook.Values.Item(ViewState("CID") & "cbxa")
            Else
                ' Without a cookie, the first four lists fall back to fixed fields, matched by
                ' item text that starts with two non-breaking spaces (ChrW(160)).
                Dim itm As ListItem
                itm = ddlSearch1.Items.FindByText(ChrW(160) & ChrW(160) & "SKU")       ' The HTML code for space is better
                If Not itm Is Nothing Then ddlSearch1.SelectedValue = itm.Value
                itm = ddlSearch2.Items.FindByText(ChrW(160) & ChrW(160) & "Description")       ' The HTML code for space is better
                If Not itm Is Nothing Then ddlSearch2.SelectedValue = itm.Value
                itm = ddlSearch3.Items.FindByText(ChrW(160) & ChrW(160) & "Supplier")       ' The HTML code for space is better
                If Not itm Is Nothing Then ddlSearch3.SelectedValue = itm.Value
                itm = ddlSearch4.Items.FindByText(ChrW(160) & ChrW(160) & "RRP")       ' The HTML code for space is better
                If Not itm Is Nothing Then ddlSearch4.SelectedValue = itm.Value
            End If
        End If
        cook = Nothing
    End Sub

    ''' <summary>
    ''' Stores the current selections as this login's defaults for later first loads.
    ''' </summary>
    Private Sub lbnDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbnDefault.Click
        UserSettings(True)
        UpdateDisplay(False)
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim intItemCount As Integer
        ' And binds tighter than Or, so each text row counts only when it has both a field and
        ' non-blank text; Type or Status counts on its own.
        If ddlSearch1.SelectedValue <> "-1" And Trim(txtSearch1.Text) <> "" Or _
            ddlSearch2.SelectedValue <> "-1" And Trim(txtSearch2.Text) <> "" Or _
            ddlSearch3.SelectedValue <> "-1" And Trim(txtSearch3.Text) <> "" Or _
            ddlSearch4.SelectedValue <> "-1" And Trim(txtSearch4.Text) <> "" Or _
            ddlType.SelectedValue <> "-1" Or _
            ddlStatus.SelectedValue <> "-1" Then

            Dim ddl As DropDownList
            Dim txt As TextBox
            Dim strWhere As String = String.Empty
            For i As Integer = 1 To 4
                ddl = Page.FindControl("ddlSearch" & CStr(i))
                txt = Page.FindControl("txtSearch" & CStr(i))
                ' The text box is URL-decoded and written back, so the decoded text is what is
                ' used and shown.
                txt.Text = Server.UrlDecode(txt.Text)
                If ddl.SelectedValue <> "-1" And Trim(txt.Text) <> "" Then
                    ' The dropdown value may hold several fields separated by "|"; all of them,
                    ' with the text, go to GetStrWhere for a LIKE match. Each row's condition is
                    ' joined to the others with AND.
                    strWhere &= IIf(strWhere <> "", " AND ", "") & GetStrWhere(System.Text.RegularExpressions.Regex.Split(ddl.SelectedValue, "\|"), txt.Text, Matching.LikeMatch, True, False)
                End If
            Next
            If ddlType.SelectedValue <> "-1" Then
                strWhere &= IIf(strWhere <> "", " AND ", "") & "Type = " & SQLQuotes(ddlType.SelectedValue, DBType.DBStringN)
            End If
            If ddlStatus.SelectedValue <> "-1" Then
                strWhere &= IIf(strWhere <> "", " AND ", "") & "Status = " & SQLQuotes(ddlStatus.SelectedValue, DBType.DBStringN)
            End If

            ' Option 1 starts a fresh search from layer 1; any other option refines the current
            ' layer.
            If CDbl(rblSearchOptions.SelectedValue) = 1 Then
                hCSID.Value = 0
            End If
            ResetSearch()
            hCSID.Value += 1
            ' Layer 1 selects from the whole item master. A later layer inner-joins the previous
            ' one, so it keeps only earlier matches. For example, hCSID 2 becomes 3, and the query
            ' joins rows with SearchID 2.
            Dim Qry As String = ("INSERT INTO tblINVShortlist (LoginID, SKU, SearchID) (SELECT " & GetCurrentLoginID() & ", IM.SKU, " & _
                                 hCSID.Value & " FROM tblINVItemMaster IM " & _
                                IIf(hCSID.Value = 1, "", _
                                "INNER JOIN tblINVShortlist SL ON SL.SKU = IM.SKU AND SL.LoginID = " & GetCurrentLoginID() & _
                                " AND SL.SearchID = " & (hCSID.Value - 1)) & _
                                " WHERE " & strWhere & ")")

            intItemCount = ExecSQLNonQuery(Qry)

            ' With fewer than two hits there is little to refine, so the next search is forced
            ' back to a fresh start.
            If intItemCount < 2 Then
                rblSearchOptions.SelectedValue = 1
            End If
            btnSaveSL.Visible = (intItemCount <> 0)
            btnRemoveSL.Visible = (intItemCount <> 0)
            btnIntersectSL.Visible = (intItemCount <> 0)
            btnUpdateSL.Visible = (intItemCount <> 0)

            ' The panel auto-hides only when there were hits and the auto-hide box is checked.
            SendData(hCSID.Value, (intItemCount > 0) And cbxAHide.Checked)
        Else
            ClientScript.RegisterClientScriptBlock(Me.Page.GetType(), "ErrorSearch", "<script>alert('Please select a search criteria to perform search');</script>")
            ' Still calls SendData so the result frame leaves the wait page its client click
            ' loaded.
            SendData(hCSID.Value, False)
        End If
    End Sub

    Private Sub btnClearSL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClearSL.Click
        ' Clears only the saved shortlist; search layers stay, so the current results remain
        ' viewable.
        ExecSQLNonQuery("DELETE FROM tblINVShortlist WHERE LoginID = " & GetCurrentLoginID() & " AND SearchID = 0")
        GenerateSLCount(True)

        SendData(hCSID.Value, False)
    End Sub

    Private Sub btnViewSL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewSL.Click
        ' CSID -1 shows the saved shortlist.
        SendData(-1, IIf(NZInt(lblSL.Text) = 0, False, cbxAHide.Checked))
        btnUpdateSL.Visible = True
    End Sub

    Private Sub btnSaveSL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveSL.Click
        ' Adds the current layer's SKUs to the saved shortlist, skipping any already there, which
        ' keeps it free of duplicates.
        ExecSQLNonQuery("INSERT INTO tblINVShortlist (LoginID, SKU) (SELECT " & GetCurrentLoginID() & ", SKU FROM tblINVShortlist WHERE (LoginID = " & GetCurrentLoginID() & " AND SearchID = " & Val(hCSID.Value) & _
            ") AND SKU NOT IN (SELECT SKU From tblINVShortlist WHERE LoginID = " & GetCurrentLoginID() & " AND SearchID = 0))")

        GenerateSLCount()
        SendData(hCSID.Value, cbxAHide.Checked)
    End Sub

    Private Sub btnRemoveSL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveSL.Click
        ' Removes from the saved shortlist every SKU found in the current layer.
        ExecSQLNonQuery("DELETE FROM tblINVShortlist WHERE (LoginID = " & GetCurrentLoginID() & " AND SearchID = 0) AND SKU IN (SELECT SKU FROM tblINVShortlist" & _
            " WHERE LoginID = " & GetCurrentLoginID() & " AND SearchID = " & Val(hCSID.Value) & ")")

        GenerateSLCount()
        SendData(hCSID.Value, IIf(NZInt(lblSL.Text) = 0, False, cbxAHide.Checked))
    End Sub

    Private Sub btnIntersectSL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIntersectSL.Click
        ' Keeps in the saved shortlist only the SKUs that are also in the current layer.
        ExecSQLNonQuery("DELETE FROM tblINVShortlist WHERE (LoginID = " & GetCurrentLoginID() & " AND SearchID = 0) AND SKU NOT IN (SELECT SKU From tblINVShortlist" & _
            " WHERE LoginID = " & GetCurrentLoginID() & " AND SearchID = " & Val(hCSID.Value) & ")")

        GenerateSLCount()
        SendData(hCSID.Value, IIf(NZInt(lblSL.Text) = 0, False, cbxAHide.Checked))
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim ReportName As String = String.Empty
        Dim intPrintJobID As Integer
        Dim strRetFile As String
        Dim strErr As String

        ' Re-applies the current show/hide state, which also registers the frame-height script
        ' again while the panel is hidden.
        UpdateDisplay(UCase(btnViewTog.Text) = "SHOW")
        intPrintJobID = BizCubeMain.PrintMain.RequestPrintReport("BarCodeSheet", "", ConnStr, GetCurrentLoginID(), "", "", True, ReportName, False, strErr)

        ' A job ID of 0 or less, or an empty HTML result, leads to an alert with ReportName as it
        ' stands after the print calls. Otherwise the returned HTML is emitted as a startup
        ' script, and the PDF name carries a timestamp and the login ID.
        If intPrintJobID > 0 Then
            strRetFile = BizCubeMain.PrintMain.FetchPrintJobHTML(intPrintJobID, True, 500, 500, ReportName, "Barcode_" & Format(Now, "yyMMddHHmmss") & "_" & GetCurrentLoginID() & ".pdf")
            If Len(strRetFile) > 0 Then
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "print", strRetFile)
            Else
                JSAlert(Me.Page, ReportName)
            End If
        Else
            JSAlert(Me.Page, ReportName)
        End If
    End Sub
End Class
