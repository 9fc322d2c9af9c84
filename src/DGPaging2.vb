''' <summary>
''' Pages a DataGrid or Repeater: counts the rows of the query built from its parts, fetches one
''' page with ORDER BY ... OFFSET/FETCH, and keeps the page's pager controls (cmbPage, FirstPage,
''' PrevPage, NextPage, LastPage, lblTotalPages, lblResultCount) and pnlPaging in step.
''' </summary>
Public Class DGPaging2
    ''' <summary>
    ''' RegenGridOnly keeps the page selected in cmbPage, while RegenPagingAndGrid and GotoFirstPage
    ''' both go to page 1.
    ''' </summary>
    Public Enum Paging
        RegenPagingAndGrid
        RegenGridOnly
        GotoFirstPage
        GotoPrevPage
        GotoNextPage
        GotoLastPage
    End Enum

    ''' <summary>
    ''' BaseSQL joins these as written, and leaves out strWhere and strGroupBy when they are blank
    ''' after trimming.
    ''' </summary>
    Public strFields As String = "", strFrom As String = "", strWhere As String = "", strGroupBy As String = ""
    ''' <summary>
    ''' strKeyField is the counted column. GetPagingSQL orders by it when strOrderBy is empty, since
    ''' OFFSET/FETCH needs an ORDER BY.
    ''' </summary>
    Public strKeyField As String = "", strOrderBy As String = ""
    Public bDisinctResultCount As Boolean = False

    Private ctlData As Control, intPageSize As Integer, pnlPaging As Panel, lblError As Label

    Public Sub New(dg As DataGrid, pnlPaging As Panel, lblError As Label)
        Me.New(CType(dg, Control), dg.PageSize, pnlPaging, lblError)
    End Sub

    Public Sub New(rpt As Repeater, PageSize As Integer, pnlPaging As Panel, lblError As Label)
        Me.New(CType(rpt, Control), PageSize, pnlPaging, lblError)
    End Sub

    Private Sub New(ctl As Control, PageSize As Integer, pnl As Panel, lbl As Label)
        ' A page size below 1 becomes 1, so the page-count division and the OFFSET arithmetic
        ' never use zero.
        ctlData = ctl : intPageSize = Math.Max(PageSize, 1) : pnlPaging = pnl : lblError = lbl
    End Sub

    Private Function Pager(Of T As Control)(ID As String) As T
        Return CType(ctlData.NamingContainer.FindControl(ID), T)
    End Function

    Private ReadOnly Property BaseSQL As String
        Get
            Return " FROM " & strFrom & If(Trim(strWhere) <> "", " WHERE " & strWhere, "") & If(Trim(strGroupBy) <> "", " GROUP BY " & strGroupBy, "")
        End Get
    End Property

    Public Function GetCountSQL() As String
        ' Counting over a subquery makes GROUP BY count groups rather than rows. With DISTINCT,
        ' repeated key values count once.
        Return "SELECT COUNT(*) FROM (SELECT " & If(bDisinctResultCount, "DISTINCT ", "") & If(strKeyField <> "", strKeyField, "1") & " AS PgKey" & BaseSQL & ") PgCount"
    End Function

    Public Function GetPagingSQL(Optional PageNo As Integer = 1, Optional bAllRows As Boolean = False) As String
        ' Page 3 with page size 20 gives OFFSET 40 ROWS FETCH NEXT 20 ROWS ONLY. bAllRows leaves
        ' that clause off and returns every row.
        Return "SELECT " & strFields & BaseSQL & " ORDER BY " & If(strOrderBy <> "", strOrderBy, strKeyField) &
            If(bAllRows, "", " OFFSET " & (Math.Max(PageNo, 1) - 1) * intPageSize & " ROWS FETCH NEXT " & intPageSize & " ROWS ONLY")
    End Function

    ''' <summary>Runs the query for the page that PagingOpt asks for (or GotoPage when 1 or more) and binds it.</summary>
    Public Sub GenGrid(PagingOpt As Paging, Optional bAllRows As Boolean = False, Optional GotoPage As Integer = -1)
        Dim cmbPage As DropDownList = Pager(Of DropDownList)("cmbPage"), strError As String = ""
        Dim intCount As Integer = NZInt(ExecSQLScalar(GetCountSQL(), 240, False, strError), 0)
        ' 45 rows at 20 per page give Ceiling(2.25) = 3 pages, and no rows still give 1 page.
        Dim intPages As Integer = Math.Max(1, CInt(Math.Ceiling(intCount / intPageSize)))
        Dim intPage As Integer = If(cmbPage IsNot Nothing, NZInt(cmbPage.SelectedValue, 1), 1)
        Select Case PagingOpt
            Case Paging.RegenPagingAndGrid, Paging.GotoFirstPage : intPage = 1
            Case Paging.GotoPrevPage : intPage -= 1
            Case Paging.GotoNextPage : intPage += 1
            Case Paging.GotoLastPage : intPage = intPages
        End Select
        If GotoPage >= 1 Then intPage = GotoPage
        ' Clamps the page to 1..intPages. GotoNextPage on page 3 of 3 gives 4, which is pulled
        ' back to 3, and a page left over from a larger result is pulled down the same way.
        intPage = Math.Min(Math.Max(intPage, 1), intPages)

        Dim dt As DataTable = Nothing
        ' With no rows the page query is skipped and the control binds to Nothing.
        If intCount > 0 Then ExecSQLDR(GetPagingSQL(intPage, bAllRows), dt, 240, False, strError)
        If strError <> "" AndAlso lblError IsNot Nothing Then lblError.Text &= strError
        If TypeOf ctlData Is DataGrid Then CType(ctlData, DataGrid).DataSource = dt Else CType(ctlData, Repeater).DataSource = dt
        ctlData.DataBind()

        If cmbPage IsNot Nothing Then
            cmbPage.Items.Clear()
            ' Rebuilt on each call so its items are exactly 1 to intPages in order, which
            ' PageLinkUpdate relies on.
            For i As Integer = 1 To intPages
                cmbPage.Items.Add(i.ToString)
            Next
            cmbPage.SelectedValue = intPage.ToString
        End If
        Dim lbl As Label = Pager(Of Label)("lblTotalPages")
        If lbl IsNot Nothing Then lbl.Text = intPages.ToString
        lbl = Pager(Of Label)("lblResultCount")
        If lbl IsNot Nothing Then lbl.Text = intCount.ToString
        pnlPaging.Visible = intCount > 0
        ' Showing all rows turns the page links and the page list off.
        PageLinkUpdate(bAllRows)
    End Sub

    ''' <summary>Enables the page links that lead somewhere from the current page; all off when bDisable.</summary>
    Public Sub PageLinkUpdate(bDisable As Boolean)
        Dim cmbPage As DropDownList = Pager(Of DropDownList)("cmbPage")
        Dim intPage As Integer = 1, intPages As Integer = 1
        ' Because cmbPage holds pages 1..n in order, SelectedIndex + 1 is the current page and the
        ' item count is the page total.
        If cmbPage IsNot Nothing Then intPage = cmbPage.SelectedIndex + 1 : intPages = cmbPage.Items.Count : cmbPage.Enabled = Not bDisable
        For Each strID As String In {"FirstPage", "PrevPage", "NextPage", "LastPage"}
            Dim lnk As LinkButton = Pager(Of LinkButton)(strID)
            ' FirstPage and PrevPage need a page before this one, and NextPage and LastPage need
            ' one after it, so on page 1 of 1 all four are off.
            If lnk IsNot Nothing Then lnk.Enabled = Not bDisable AndAlso If(strID.StartsWith("F") OrElse strID.StartsWith("P"), intPage > 1, intPage < intPages)
        Next
    End Sub
End Class
