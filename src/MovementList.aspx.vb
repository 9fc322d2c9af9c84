Imports System.Globalization

''' <summary>
''' Lists stock movements in a paged grid, filtered by ID, record date range, type and status.
''' Page_Load sets the date formats and, on the first request, fills both drop-downs and loads the
''' grid. Every later reload goes through LoadData, which rebuilds the WHERE clause, the filter
''' summary and the export link's query string from the current inputs each time. The pager buttons,
''' page combo and generate button differ only in the paging option they pass.
''' </summary>
Public Class MovementList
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
        lblError.Text = ""

        ' Date formats are set on every request, postbacks included, before LoadData reads the
        ' date boxes.
        txtMinDate.xDateTimeFormatInfo = DTFI
        txtMaxDate.xDateTimeFormatInfo = DTFI
        'Putting user code to initialize the page here
        If Not IsPostBack Then
            ddlType.ConnectionString = ConnStr
            ddlType.Populate(True, "Any", "")

            ddlStatus.ConnectionString = ConnStr
            ddlStatus.Populate(True, "Any", "")
            LoadData()
        Else
            ' On a postback nothing reloads unless this hidden field holds a value; it is emptied
            ' first so the next postback does not reload again.
            If hRefresh.Value <> "" Then
                hRefresh.Value = ""
                LoadData()
            End If
        End If
    End Sub

    Private Sub LoadData(Optional ByVal PagingOpt As DGPaging2.Paging = DGPaging2.Paging.RegenPagingAndGrid)
        ' The summary row is hidden and emptied, then rebuilt from the current inputs, so filters
        ' from an earlier call never carry over.
        trFilters.Style.Add("display", "none")
        lblFilters.Text = ""

        Dim dtg As DGPaging2
        ' Each active filter adds the same condition three ways: text for the summary label, an '
        ' AND ...' clause for the grid query, and a '&name=value' pair for the export link.
        Dim strWhere As String = String.Empty
        Dim strParams As String = String.Empty

        If Trim(txtMoveID.Text) <> "" Then
            lblFilters.Text &= " ID: " & Trim(txtMoveID.Text)
            strWhere &= " AND MM.MovementID " & GetMatchCond(Trim(txtMoveID.Text))
            strParams &= "&MoveID=" & Server.UrlEncode(Trim(txtMoveID.Text))
        End If
        If Not txtMinDate.xIsEmpty Or Not txtMaxDate.xIsEmpty Then
            If Not txtMinDate.xIsEmpty And Not txtMaxDate.xIsEmpty Then
                ' Dates entered in reverse order are swapped so BETWEEN gets the lower bound
                ' first; e.g. 10 Mar to 1 Mar becomes between 1 Mar and 10 Mar.
                If txtMinDate.xDate > txtMaxDate.xDate Then
                    SwapDt(txtMinDate.xDate, txtMaxDate.xDate)
                End If
                lblFilters.Text &= " Date: between " & Format(txtMinDate.xDate, "d MMM yyyy") & " and " & Format(txtMaxDate.xDate, "d MMM yyyy")
                strWhere &= " AND MM.RecDate BETWEEN " & SQLQuotes(txtMinDate.xDate, DBType.DBDate) & " AND " & SQLQuotes(txtMaxDate.xDate, DBType.DBDate)
                strParams &= "&MinDate=" & Server.UrlEncode(Format(txtMinDate.xDate, "d MMM yyyy")) & "&MaxDate=" & Server.UrlEncode(Format(txtMaxDate.xDate, "d MMM yyyy"))
            ElseIf Not txtMinDate.xIsEmpty Then
                lblFilters.Text &= " Date: greater than or equals to " & Format(txtMinDate.xDate, "d MMM yyyy")
                strWhere &= " AND MM.RecDate >= " & SQLQuotes(txtMinDate.xDate, DBType.DBDate)
                strParams &= "&MinDate=" & Server.UrlEncode(Format(txtMinDate.xDate, "d MMM yyyy"))
            Else
                lblFilters.Text &= " Date: less than or equals to " & Format(txtMaxDate.xDate, "d MMM yyyy")
                strWhere &= " AND MM.RecDate <= " & SQLQuotes(txtMaxDate.xDate, DBType.DBDate)
                strParams &= "&MaxDate=" & Server.UrlEncode(Format(txtMaxDate.xDate, "d MMM yyyy"))
            End If
        End If
        If ddlType.SelectedValue <> "" Then
            lblFilters.Text &= " Type: " & ddlType.SelectedItem.Text
            strWhere &= " AND MM.Type = " & SQLQuotes(ddlType.SelectedValue, DBType.DBStringN)
            strParams &= "&Type=" & Server.UrlEncode(ddlType.SelectedValue)
        End If
        If ddlStatus.SelectedValue <> "" Then
            lblFilters.Text &= " Status: " & ddlStatus.SelectedItem.Text
            strWhere &= " AND MM.Status = " & SQLQuotes(ddlStatus.SelectedValue, DBType.DBStringN)
            strParams &= "&Status=" & Server.UrlEncode(ddlStatus.SelectedValue)
        End If

        ' Every clause starts with the five characters ' AND ', so cutting them turns ' AND
        ' MM.Type = ...' into 'MM.Type = ...'; with no filters the string stays empty.
        If Len(strWhere) > 5 Then strWhere = Mid(strWhere, 6)

        ' Only the first '&' becomes '?', so '&MoveID=5&Type=O' yields
        ' 'MLDownload.aspx?MoveID=5&Type=O'; with no filters the link has no query string.
        rlbExport.URL = "MLDownload.aspx" & Replace(strParams, "&", "?", 1, 1)

        dtg = New DGPaging2(dgMovementMaster, pnlPaging, lblError)
        ' For type 'O' the movement's own location is Src, for 'I' it is Dest; the other end is
        ' the referenced movement's location or, failing that, the delivery role's name. A
        ' referenced movement also gets 'Transfer ' before its type.
        dtg.strFields = "MM.MovementID, MM.RecDate, CASE WHEN MM.Type='O' THEN CL.Name ELSE ISNULL(RL.Name,PR.DisplayName) END AS Src, CASE WHEN MM.Type='I' THEN CL.Name ELSE ISNULL(RL.Name,PR.DisplayName) END AS Dest, CASE WHEN MM.MovementIDRef IS NOT NULL THEN 'Transfer ' ELSE '' END + MVT.Description AS Type, MVS.Description AS Status,MM.Ref1"
        ' The referenced movement and its location form one left outer join, so movements with no
        ' reference or no delivery role still appear.
        dtg.strFrom = "tblINVMovementMaster MM INNER JOIN tblINVLookup MVT ON MM.Type = MVT.LookupKey AND MVT.LookupCat = 'MovementType' INNER JOIN tblINVLookup MVS ON MM.Status = MVS.LookupKey AND MVS.LookupCat = 'MovementStatus' INNER JOIN tblINVLocations CL ON MM.LocationID = CL.LocationID LEFT OUTER JOIN (tblINVMovementMaster RMM INNER JOIN tblINVLocations RL ON RMM.LocationID = RL.LocationID) ON MM.MovementIDRef=RMM.MovementID LEFT OUTER JOIN vwCtcPRoles PR ON MM.DeliveryRoleID = PR.RoleID"
        dtg.strWhere = strWhere
        dtg.strKeyField = "MM.MovementID"
        ' Newest records first, with the ID breaking ties on the same date.
        dtg.strOrderBy = "MM.RecDate DESC, MM.MovementID DESC"
        dtg.GenGrid(PagingOpt, False, -1)

        HighlightRowOnHover(Page, dgMovementMaster)

        ' The grid and its panel follow the paging panel's visibility as it stands after GenGrid.
        dgMovementMaster.Visible = pnlPaging.Visible
        pnMovementMaster.Visible = pnlPaging.Visible
    End Sub

    ''' <summary>
    ''' Each pager handler only picks a paging option; the filters are rebuilt from the current
    ''' inputs every time.
    ''' </summary>
    Private Sub FirstPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstPage.Click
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
    Private Sub cmbPage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPage.SelectedIndexChanged
        LoadData(DGPaging2.Paging.RegenGridOnly)
    End Sub

    ''' <summary>
    ''' Uses the default option, so applying new filters regenerates both the paging and the grid.
    ''' </summary>
    Private Sub btnGenerate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGenerate.Click
        LoadData()
    End Sub

End Class
