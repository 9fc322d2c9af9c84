' Shows the item named by the SKU query-string value in two grids: relationships where it is the
' parent (child grid) and relationships where it is the child (parent grid). Both grids are read
' from tblINVItemRelationship joined to the item master and three lookup categories. Page_Load
' sets up the add popups on every request, but only the first request decides whether Add Child
' shows and fills the grids. Row binding attaches an edit popup keyed on the relationship ID, and
' a delete command removes the relationship and makes the browser reload. PreRender shows the
' "none found" labels only when they hold text.
Imports IGWebAppSecure, iContact, iControls, BizCubeMain, Telerik.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.UI


Public Class RelatedItems
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read again from the query string on each load, because page fields do not survive between
    ''' requests.
    ''' </summary>
    Private SKU As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        WriteCss(LitCss)

        ' Cleared on every request so that only this request's messages are shown.
        lblError.Text = ""
        lblGridInfo.Text = ""
        SKU = Request.QueryString("SKU")

        ' Encoding keeps characters in the SKU such as & or spaces from breaking the popup query
        ' string; for example "A&B" becomes "A%26B".
        Dim sEncodedSKU As String = Server.UrlEncode(SKU)

        ' The add value (chd or rel) tells the popup which kind of relationship to add, and the
        ' appended "; return false" stops the link from posting back after the popup opens.
        lbnAddChild.Attributes.Add("onclick", JSPopupWindowCall("../ItemRelationship/AddRelatedItem.aspx?SKU=" & sEncodedSKU & "&add=chd&mode=new", "AddChild", 600, 350, False, True, False, True) & "; return false")
        lbnAddRelationship.Attributes.Add("onclick", JSPopupWindowCall("../ItemRelationship/AddRelatedItem.aspx?SKU=" & sEncodedSKU & "&add=rel&mode=new", "AddRelationship", 600, 350, False, True, False, True) & "; return false")

        ' The grids are filled only on the first request. After a successful delete, the page is
        ' reloaded by script rather than rebound in the handler.
        If Not Page.IsPostBack Then
            BindControls()
            LoadChildItems()
            LoadParentItems()
        End If

    End Sub

    ''' <summary>
    ''' Shows Add Child only when the item's type appears in a pipe-delimited allow list kept in the
    ''' lookup table.
    ''' </summary>
    Private Sub BindControls()
        Dim iMatchCt As Integer, sSQL As String = String.Empty,
            sType As String = String.Empty,
            sAllowTypes As String = String.Empty,
            aAllowTypes() As String = Nothing,
            sAllowType As String

        iMatchCt = 0

        Try

            ' Of everything this call supplies, only sType is used afterwards, and it is compared
            ' against the allowed types below.
            GetItemMasterDetails(SKU, Nothing, sType, Nothing, Nothing, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, lblError.Text, Nothing)

            'This acts as a filter to the Add Child button for items in preview and publish status.
            'The assumptions are that items in publish status do not get parent relationships.
            sSQL = "SELECT " & _
                    "Description " & _
                    "FROM tblINVLookup " & _
                    "WHERE LookupCat = 'ItemRelCP' AND " & _
                    "LookupKey = 'AllowTypes'"
            ' A blank result skips the loop, so iMatchCt stays 0 and Add Child is hidden.
            sAllowTypes = NZStr(ExecSQLScalar(sSQL, 240, False, ""), "")

            If Trim(sAllowTypes) <> "" Then
                ' For example, "A|K" splits into {"A","K"}, and an sType of "K" gives iMatchCt =
                ' 1. The comparison is exact, with no trimming, so "A| K" would not match "K".
                aAllowTypes = sAllowTypes.Split("|"c)
                For Each sAllowType In aAllowTypes
                    If sType = sAllowType Then
                        iMatchCt += 1
                    End If
                Next
            End If

            ' Any count above zero shows the link; duplicate entries in the list only raise the
            ' count.
            If iMatchCt > 0 Then
                lbnAddChild.Style("display") = "block"
            Else
                lbnAddChild.Style("display") = "none"
            End If

        Catch ex As Exception
            ' The exception is only logged, so Add Child keeps whatever display style it already
            ' had.
            FileLog2("RelatedItems", "BindControls", "ex.Message: " & ex.Message, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Runs after loading and after command events, so each label appears only when a load has put
    ''' "none found" text in it.
    ''' </summary>
    Private Sub RelatedItems_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        If Len(lblChild.Text) = 0 Then
            lblChild.Visible = False
        Else
            lblChild.Visible = True
        End If

        If Len(lblParent.Text) = 0 Then
            lblParent.Visible = False
        Else
            lblParent.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Lists the relationships in which the current SKU is the parent. Each lookup join is limited
    ''' to its own category so that a key shared across categories does not multiply rows. Because
    ''' the joins are inner joins, a relationship whose child item or lookup entries are missing is
    ''' left out.
    ''' </summary>
    Private Sub LoadChildItems()
        Dim dt As Data.DataTable = Nothing,
            sql As String = String.Empty

        Try

            ' Only the SKU comes from the request, and it is embedded through SQLQuotes as an
            ' N-string; everything else in the statement is literal.
            sql = "SELECT " & _
                    "ir.ID as ID, " & _
                    "im.SKU as ChildSKU, " & _
                    "im.Description ItemDesc, " & _
                    "l1.Description ItemType, " & _
                    "im.UOM, " & _
                    "ir.ParentQty, " & _
                    "ir.ChildQty, " & _
                    "l2.Description RelType, " & _
                    "l3.Description AS RelStatus " & _
                    "FROM tblINVItemRelationship ir " & _
                    "INNER JOIN tblINVItemMaster im ON " & _
                    "ir.ChildSKU = im.SKU " & _
                    "INNER JOIN tblINVLookup l1 ON " & _
                    "im.Type = l1.LookupKey " & _
                    "INNER JOIN tblINVLookup l2 ON " & _
                    "ir.Type = l2.LookupKey " & _
                    "INNER JOIN tblINVLookup l3 ON " & _
                    "ir.ActiveBit = l3.LookupKey " & _
                    "WHERE ir.ParentSKU = " & SQLQuotes(SKU, DBType.DBStringN) & " AND " & _
                    "l1.LookupCat = 'ItemType' AND l2.LookupCat = 'ItemRelType' AND l3.LookupCat = 'ItemRelActive'"

            ' A result of zero or less is treated as no rows: the SQL is logged and the empty
            ' message is set, but the grid is still bound to whatever dt holds.
            If ExecSQLDR(sql, dt, 240, False, "") <= 0 Then
                FileLog2("RelatedItems", "LoadChildItems", "sql: " & sql, 0)
                lblChild.Text = "<li>No related child items found</li>"
            End If

            dgChildItems.DataSource = dt
            dgChildItems.DataBind()

        Catch ex As Exception
            FileLog2("RelatedItems", "LoadChildItems", "ex.Message: " & ex.Message, 0)
        End Try

    End Sub

    ''' <summary>
    ''' The same query as LoadChildItems with the roles swapped: it matches ChildSKU to the current
    ''' SKU and joins the item master on ParentSKU.
    ''' </summary>
    Private Sub LoadParentItems()
        Dim dt As Data.DataTable = Nothing,
            sql As String = String.Empty

        Try

            sql = "SELECT " & _
                    "ir.ID, im.SKU as ParentSKU, " & _
                    "im.Description ItemDesc, " & _
                    "l1.Description ItemType, " & _
                    "im.UOM, " & _
                    "ir.ParentQty, " & _
                    "ir.ChildQty, " & _
                    "l2.Description RelType, " & _
                    "l3.Description AS RelStatus " & _
                    "FROM tblINVItemRelationship ir " & _
                    "INNER JOIN tblINVItemMaster im ON " & _
                    "ir.ParentSKU = im.SKU " & _
                    "INNER JOIN tblINVLookup l1 ON " & _
                    "im.Type = l1.LookupKey " & _
                    "INNER JOIN tblINVLookup l2 ON " & _
                    "ir.Type = l2.LookupKey " & _
                    "INNER JOIN tblINVLookup l3 ON " & _
                    "ir.ActiveBit = l3.LookupKey " & _
                    "WHERE ir.ChildSKU = " & SQLQuotes(SKU, DBType.DBStringN) & " AND " & _
                    "l1.LookupCat = 'ItemType' AND l2.LookupCat = 'ItemRelType' AND l3.LookupCat = 'ItemRelActive'"

            If ExecSQLDR(sql, dt, 240, False, "") <= 0 Then
                FileLog2("RelatedItems", "LoadParentItems", "sql: " & sql, 0)
                lblParent.Text = "<li>No related parent items found</li>"
            End If

            dgParentItems.DataSource = dt
            dgParentItems.DataBind()

        Catch ex As Exception
            FileLog2("RelatedItems", "LoadParentItems", "ex.Message: " & ex.Message, 0)
        End Try

    End Sub


    ''' <summary>
    ''' Deletes the relationship whose ID the row's command argument carries, using 0 as the
    ''' default. The reload script assigns window.location, which issues a fresh request that is not
    ''' a postback, so both grids are refilled from the database.
    ''' </summary>
    Private Sub dgChildItems_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgChildItems.ItemCommand
        Dim iResult As Integer,
            iRelID As Integer

        Try

            Select Case e.CommandName
                Case "DeleteCmd"

                    iRelID = NZInt(e.CommandArgument, 0)
                    iResult = iInvMgmt2.DeleteRelationship(iRelID, lblError.Text)

                    If iResult > 0 Then
                        ClientScript.RegisterStartupScript(Me.GetType(), "deleted", "<script type='text/javascript'>window.location = window.location;</script>")
                    Else
                        ' On a result of zero or less, the text DeleteRelationship was given in
                        ' lblError.Text is logged and also stays on the label.
                        FileLog2("RelatedItems", "dgChildItems_ItemCommand", "lblError.Text: " & lblError.Text, 0)
                    End If
            End Select

        Catch ex As Exception
            FileLog2("RelatedItems", "dgChildItems_ItemCommand", ex.Message, 0)
        End Try

    End Sub

    Private Sub dgChildItems_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgChildItems.ItemDataBound
        Dim lbnEdit As LinkButton = Nothing

        Try

            ' Only data rows are handled, because header and footer rows have neither an lbnEdit
            ' control nor a DataItem.
            If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then

                lbnEdit = CType(e.Item.FindControl("lbnEdit"), LinkButton)
                ' The edit popup is addressed by relationship ID in edit mode and does not pass
                ' the SKU.
                lbnEdit.Attributes.Add("onclick", JSPopupWindowCall(CStr("../ItemRelationship/AddRelatedItem.aspx?id=" & e.Item.DataItem("ID") & "&mode=edit"), "edit", 600, 350, False, True, False, True) & "; return false")

            End If

        Catch ex As Exception
            FileLog2("RelatedItems", "dgChildItems_ItemDataBound", ex.Message, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the child grid's delete handling for rows where the current item is the child.
    ''' </summary>
    Private Sub dgParentItems_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgParentItems.ItemCommand
        Dim iResult As Integer,
            iRelID As Integer

        Try

            Select Case e.CommandName
                Case "DeleteCmd"

                    iRelID = NZInt(e.CommandArgument, 0)
                    iResult = iInvMgmt2.DeleteRelationship(iRelID, lblError.Text)

                    If iResult > 0 Then
                        ClientScript.RegisterStartupScript(Me.GetType(), "deleted", "<script type='text/javascript'>window.location = window.location;</script>")
                    Else
                        FileLog2("RelatedItems", "dgParentItems_ItemCommand", "lblError.Text: " & lblError.Text, 0)
                    End If
            End Select

        Catch ex As Exception
            FileLog2("RelatedItems", "dgParentItems_ItemCommand", ex.Message, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the child grid's binding, giving each parent row its own edit popup by relationship
    ''' ID.
    ''' </summary>
    Private Sub dgParentItems_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgParentItems.ItemDataBound
        Dim lbnEdit As LinkButton = Nothing

        Try

            If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then

                lbnEdit = CType(e.Item.FindControl("lbnEdit"), LinkButton)
                lbnEdit.Attributes.Add("onclick", JSPopupWindowCall(CStr("../ItemRelationship/AddRelatedItem.aspx?id=" & e.Item.DataItem("ID") & "&mode=edit"), "edit", 600, 350, False, True, False, True) & "; return false")

            End If

        Catch ex As Exception
            FileLog2("RelatedItems", "dgParentItems_ItemDataBound", ex.Message, 0)
        End Try

    End Sub

End Class
