' Code-behind for a page that lists sales lists in a paged grid, filtered by description, type,
' location, contact group and an active date range. Page_Load fills the drop-downs once and then
' loads the grid. Every later reload goes through LoadData, with an option saying how to page.
' LoadData rebuilds the SQL WHERE text, the on-screen filter summary and the export link's query
' string from the current control values each time. The grid's row commands change a row's
' priority and then rebind the current page.
Imports System
Imports System.Web.mail
Imports System.Drawing
Imports System.math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports PeterBlum.PetersDatePackage
Imports iControls.iDropDownList
Public Class SalesLists
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared at the start of every request, so an error shows only on the request that set
        ' it.
        lblError.Text = ""
        'Set Date Format for all datetextboxes
        Me.txtMinDate.xDateTimeFormatInfo = DTFI
        ' The date format is set on every request, before LoadData reads any date values on this
        ' or a later event.
        Me.txtMaxDate.xDateTimeFormatInfo = DTFI
        If Not IsPostBack Then
            PopulateDropDownLists()
            LoadData(DGPaging2.Paging.RegenPagingAndGrid)
        Else 'IsPostBack
            ' A non-empty hidden refresh value asks for a reload. Clearing it first stops later
            ' postbacks from reloading again.
            If hRefresh.Value <> "" Then
                hRefresh.Value = ""
                LoadData(DGPaging2.Paging.RegenPagingAndGrid)
            End If
        End If
    End Sub

    Private Sub PopulateDropDownLists()
        ddlType.ConnectionString = ConnStr
        ' The "Any" entry is given an empty value. LoadData skips any filter whose selected value
        ' is empty.
        ddlType.Populate(True, "Any", "")
        ddlTags.ConnectionString = ConnStr
        ddlTags.Populate(True, "Any", "")
        ddlLocation.ConnectionString = ConnStr
        ddlLocation.Populate(True, "Any", "")
    End Sub

    ''' <summary>
    ''' Filters are read from the controls on every call. Paging buttons therefore also apply any
    ''' filter edits made since Generate was last pressed.
    ''' </summary>
    Private Sub LoadData(Optional ByVal PagingOpt As DGPaging2.Paging = DGPaging2.Paging.RegenPagingAndGrid)
        Dim strWhere As String = String.Empty
        Dim strParam As String = String.Empty
        Dim paging As DGPaging2 = Nothing
        Try
            ' The filter row is hidden and the summary reset before this request's criteria are
            ' appended.
            trFilters.Style.Add("display", "none")
            lblFilters.Text = ""
            'build search criteria
            If Trim(txtDesc.Text) <> "" Then
                lblFilters.Text &= " Description: " & Trim(txtDesc.Text)
                ' Each criterion starts with " AND ". The leading one is removed below once all
                ' filters are added.
                strWhere &= " AND SL.[Description] " + GetMatchCond(Trim(txtDesc.Text))
                strParam &= "&Description=" & Server.UrlEncode(Trim(txtDesc.Text))
            End If
            If ddlType.SelectedValue <> "" Then
                lblFilters.Text &= " Type: " & ddlType.SelectedItem.Text
                strWhere &= " AND SL.[Type]=" & SQLQuotes(ddlType.SelectedValue, DBType.DBStringN)
                strParam &= "&Type=" & Server.UrlEncode(ddlType.SelectedValue)
            End If
            If ddlLocation.SelectedValue <> "" Then
                lblFilters.Text &= " Location: " & ddlLocation.SelectedItem.Text
                strWhere &= " AND SF.[LocationID]=" & SQLQuotes(ddlLocation.SelectedValue, DBType.DBStringN)
                strParam &= "&Location=" & Server.UrlEncode(ddlLocation.SelectedValue)
            End If
            If ddlTags.SelectedValue <> "" Then
                lblFilters.Text &= " Contact Group: " & ddlTags.SelectedItem.Text
                strWhere &= " AND SF.[ForTagname]=" & SQLQuotes(ddlTags.SelectedValue, DBType.DBStringN)
                strParam &= "&ContactGroup=" & Server.UrlEncode(ddlTags.SelectedValue)
            End If
            If (Not Me.txtMinDate.xIsEmpty) Or (Not Me.txtMaxDate.xIsEmpty) Then
                If (Not Me.txtMinDate.xIsEmpty) And (Not Me.txtMaxDate.xIsEmpty) Then 'both min and max date are entered
                    ' Reversed dates are swapped before use, so the summary, SQL and export link
                    ' all see min <= max.
                    If Me.txtMinDate.xDate > Me.txtMaxDate.xDate Then
                        'swap the dates
                        SwapDt(Me.txtMinDate.xDate, Me.txtMaxDate.xDate)
                    End If
                    lblFilters.Text &= " Active: between " & Format(Me.txtMinDate.xDate, "d MMM yyyy") & " and " & Format(Me.txtMaxDate.xDate, "d MMM yyyy")
                    ' Both dates match lists active over the whole range. A null ActiveTo counts
                    ' as the current date, and ActiveTo is moved one day later. For example, min 1
                    ' Mar and max 10 Mar keep a list active from 28 Feb to 10 Mar, since 11 Mar >=
                    ' 10 Mar.
                    strWhere &= " AND SF.[ActiveFrom]<=" & SQLQuotes(Me.txtMinDate.xDate, DBType.DBDate) & _
                                " AND ISNULL(DATEADD(d,1,SF.[ActiveTo]),GETDATE())>=" & SQLQuotes(Me.txtMaxDate.xDate, DBType.DBDate)
                    strParam &= "&MinDate=" & Server.UrlEncode(Format(Me.txtMinDate.xDate, "d MMM yyyy")) & "&MaxDate=" & Server.UrlEncode(Format(Me.txtMaxDate.xDate, "d MMM yyyy"))
                ElseIf Not Me.txtMinDate.xIsEmpty Then				' only min date is entered
                    lblFilters.Text &= " Active: later than or equals to " & Format(Me.txtMinDate.xDate, "d MMM yyyy")
                    ' With only a minimum, this keeps lists whose start is on or after that date.
                    strWhere &= " AND SF.[ActiveFrom]>=" & SQLQuotes(Me.txtMinDate.xDate, DBType.DBDate)
                    strParam &= "&MinDate=" & Server.UrlEncode(Format(Me.txtMinDate.xDate, "d MMM yyyy"))
                Else  		' only max date is entered
                    lblFilters.Text &= " Active: earlier than or equals to " & Format(Me.txtMaxDate.xDate, "d MMM yyyy")
                    ' With only a maximum, this keeps lists whose end, or the current date when
                    ' there is none, is on or before that date.
                    strWhere &= " AND ISNULL(SF.[ActiveTo],GETDATE())<=" & SQLQuotes(Me.txtMaxDate.xDate, DBType.DBDate)
                    strParam &= "&MaxDate=" & Server.UrlEncode(Format(Me.txtMaxDate.xDate, "d MMM yyyy"))
                End If
            End If
            ' Removes the first five characters, " AND ". For example, " AND SL.[Type]='X' AND
            ' SF.[LocationID]='Y'" becomes "SL.[Type]='X' AND SF.[LocationID]='Y'". An empty
            ' string stays empty.
            If Len(strWhere) > 5 Then strWhere = Mid(strWhere, 6)
            ' Only the first "&" is turned into "?". For example, "&Type=X&Location=Y" gives
            ' "SLDownload.aspx?Type=X&Location=Y". With no filters the link has no query string.
            rlbExport.URL = "SLDownload.aspx" & Replace(strParam, "&", "?", 1, 1)
            ' A new pager is built on each call. Its WHERE, fields, FROM, key and order must all
            ' be set before GenGrid runs.
            paging = New DGPaging2(dgSalesLists, pnlPaging, lblError)
            paging.strWhere = strWhere
            paging.strFields = "SL.[SLID],SL.[Description],SLT.[Description] AS [Type],IL.[Name] AS [Location],SF.[ForTagName],SF.[ActiveFrom], SF.[ActiveTo],SF.[Priority]"
            paging.strFrom = "[tblINVSalesList] SL INNER JOIN [tblINVLookup] SLT ON SL.[Type] = SLT.[LookupKey] AND SLT.[LookupCat]='SalesListType' " & _
                                "INNER JOIN [tblINVSalesListFor] SF ON SL.[SLID]=SF.[SLID] " & _
                                "LEFT OUTER JOIN [tblINVLocations] IL ON SF.[LocationID]=IL.[LocationID]"
            paging.strKeyField = "SL.SLID"
            paging.strOrderBy = "SF.Priority"
            paging.GenGrid(PagingOpt, False, -1)
            HighlightRowOnHover(Me.Page, dgSalesLists) 'Call this function to allow the datagrid rows to be highlighted as the mouse moves over it.
            ' The grid and outer panel copy the paging panel's visibility after GenGrid, so all
            ' three show or hide together.
            dgSalesLists.Visible = Me.pnlPaging.Visible
            Me.pnSalesLists.Visible = Me.pnlPaging.Visible
        Catch ex As Exception
            ' paging is still Nothing if the failure came before it was built. The "?." operator
            ' then gives Nothing and only the prefix is logged. Errors are logged and not
            ' rethrown.
            FileLog2("SalesList->LoadData()->paging.GetPagingSQL:" & paging?.GetPagingSQL, 0)
            FileLog2("SalesList->LoadData()->ex.Message:" & ex.Message, 0)
        End Try
    End Sub

#Region "Paging"
    Private Sub FirstPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstPage.Click
        ' Each paging control maps to one paging option and goes through LoadData.
        LoadData(DGPaging2.Paging.GotoFirstPage)
    End Sub
    Private Sub PrevPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrevPage.Click
        LoadData(DGPaging2.Paging.GotoPrevPage)
    End Sub
    Private Sub NextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextPage.Click
        LoadData(DGPaging2.Paging.GotoNextPage)
    End Sub
    Private Sub LastPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LastPage.Click
        LoadData(DGPaging2.Paging.GotoLastPage)
    End Sub
    Private Sub cmbPage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPage.SelectedIndexChanged
        ' Picking a page number only regenerates the grid and leaves the paging controls as they
        ' are.
        LoadData(DGPaging2.Paging.RegenGridOnly)
    End Sub
#End Region

    Private Sub btnGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerate.Click
        ' Generate rebuilds both the paging controls and the grid, using the filters as entered.
        LoadData(DGPaging2.Paging.RegenPagingAndGrid)	' Rebind Data to the DataGrid
    End Sub

    Private Sub dgSalesLists_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgSalesLists.ItemCommand
        ' The command name is upper-cased, so matching ignores case. Other commands fall through
        ' to the rebind alone.
        Dim strCmd As String = UCase(e.CommandName)
        If strCmd = "SHIFTDOWN" Then
            ' CommandArgument carries the row's priority and the DataKey its SLID. ShiftDown lowers
            ' the priority number by one (the row moves up the list); ShiftUp raises it by one.
            Dim strSLID As String = CStr(dgSalesLists.DataKeys(e.Item.ItemIndex))
            ' A missing or non-numeric argument counts as priority 0, so ShiftDown then gets -1.
            ShiftPriorityDown(NZInt(e.CommandArgument, 0) - 1, strSLID, Nothing)
        ElseIf strCmd = "SHIFTUP" Then
            Dim strSLID As String = CStr(dgSalesLists.DataKeys(e.Item.ItemIndex))
            ShiftPriorityUp(NZInt(e.CommandArgument, 0) + 1, strSLID, Nothing)
        End If
        ' Rebinds only the grid, so the user stays on the current page and sees the new order.
        LoadData(DGPaging2.Paging.RegenGridOnly)	' Rebind Data to the DataGrid
    End Sub

End Class
