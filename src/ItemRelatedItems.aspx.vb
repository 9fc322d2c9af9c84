' Shows and edits the relationships between the item named by the SKU query string and other
' items. On the first request it fills two lookup dropdowns and loads every relationship row where
' that SKU is the parent or the child into a Telerik grid. It caches the rows in ViewState so that
' NeedDataSource can rebind them on postbacks. Adding a relation runs DataOk, then checks for an
' opposite-direction relation, inserts and reloads. The Remove command deletes by ID and reloads.
' Handlers add messages as list items to lblError, which Page_Load clears first on each request.
Imports System.Web
Imports System.Text.RegularExpressions

Public Class ItemRelatedItems
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilds the stylesheet links from the session's skin path on every request, postbacks
    ''' included, and empties lblError so only messages from this request's handlers appear.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        LitCss.Text = "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/BizCube.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab
        LitCss.Text = LitCss.Text & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/iContact/iContact.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab
        LitCss.Text = LitCss.Text & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/PDate.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab
        LitCss.Text = LitCss.Text & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/Paging.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab
        LitCss.Text = LitCss.Text & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/tables.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab
        LitCss.Text = LitCss.Text & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/iInvMgmt/iInvMgmt.css"" type=""text/css"" rel=""stylesheet"">"

        lblError.Text = ""
        lblError.Visible = True

        ' The lookups and grid load only on the first request; afterwards the dropdown selections
        ' and the cached grid rows come back through view state.
        If Not Page.IsPostBack() Then
            BindControls()
            LoadRelatedItems()
        End If
    End Sub

    ''' <summary>
    ''' Queries the relationship view for rows where the query-string SKU is on either side and logs
    ''' the SQL at level 5. It keeps the table in ViewState and binds the grid. On any runtime
    ''' error, control jumps to the handler, which logs the error number and description.
    ''' </summary>
    Private Sub LoadRelatedItems()
        On Error GoTo ErrorHandler

        Dim SqlRel As String = ""
        Dim dt As DataTable = Nothing
        SqlRel = "SELECT RelID, ParentSKU, ParentDesc, ParentQty, PUOM, ChildSKU, ChildDesc, ChildQty, CUOM, Type, Status FROM vwINVItemRelationship WHERE ParentSKu = " & _
        modData.SQLQuotes(Request.QueryString("SKU"), modData.DBType.DBStringN) & " OR ChildSKU = " & _
        modData.SQLQuotes(Request.QueryString("SKU"), modData.DBType.DBStringN)

        iInvMgmt.FileLog2("ItemRelatedItems.SqlRel: " & SqlRel, 5)

        modData.ExecSQLDR(SqlRel, dt)

        ' Caching the table here lets NeedDataSource give the grid its data on later postbacks
        ' without running the query again.
        ViewState("RelatedItems") = dt

        If Not ViewState("RelatedItems") Is Nothing Then
            dgRelatedItems.DataSource = ViewState("RelatedItems")
        End If

        dgRelatedItems.DataBind()

        Exit Sub

ErrorHandler:
        iInvMgmt.FileLog2("ItemRelatedItems.LoadRelatedItems: " & Err.Number & "|" & Err.Description)
    End Sub

    ''' <summary>
    ''' For the Remove command, the argument is read as the relationship ID, with NZInt giving 0
    ''' when it is missing or not numeric. A zero affected-row count adds a message. The grid
    ''' reloads in both cases so it reflects the table.
    ''' </summary>
    Private Sub dgRelatedItems_ItemCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles dgRelatedItems.ItemCommand
        Dim sErr As String = ""
        Dim sqlrem As String = ""
        If e.CommandName = "Remove" Then
            sqlrem = "DELETE FROM tblINVItemRelationship WHERE ID = " & modData.NZInt(e.CommandArgument, 0)
            If modData.ExecSQLNonQuery(sqlrem, 240, False, sErr) = 0 Then
                lblError.Text &= "<li>Unable to remove relationship for selected row!</li>"
            End If
            LoadRelatedItems()

        End If
    End Sub

    ''' <summary>
    ''' On each item bind, walks all items of the master table. It shades the parent or child row
    ''' whose SKU cell text, trimmed, equals the query-string SKU, so the current item's side of
    ''' each relation stands out. Items without those cells or rows are skipped.
    ''' </summary>
    Private Sub dgRelatedItems_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles dgRelatedItems.ItemDataBound
        Dim tdPSKU As System.Web.UI.HtmlControls.HtmlTableCell = Nothing
        Dim tdCSKU As System.Web.UI.HtmlControls.HtmlTableCell = Nothing
        Dim trP As System.Web.UI.HtmlControls.HtmlTableRow = Nothing
        Dim trC As System.Web.UI.HtmlControls.HtmlTableRow = Nothing

        Dim gdi As Telerik.Web.UI.GridDataItem

        For Each gdi In dgRelatedItems.MasterTableView.Items
            tdPSKU = CType(gdi.FindControl("tdParentSKU"), System.Web.UI.HtmlControls.HtmlTableCell)
            If Not tdPSKU Is Nothing Then
                If modData.NZStr(tdPSKU.InnerText, "").Trim = Request.QueryString("SKU") Then
                    trP = CType(gdi.FindControl("trParent"), System.Web.UI.HtmlControls.HtmlTableRow)
                    If Not trP Is Nothing Then
                        trP.Style.Add("background-color", "#FDFCDC")
                    End If
                End If
            End If

            tdCSKU = CType(gdi.FindControl("tdChildSKU"), System.Web.UI.HtmlControls.HtmlTableCell)
            If Not tdCSKU Is Nothing Then
                If modData.NZStr(tdCSKU.InnerText, "").Trim = Request.QueryString("SKU") Then
                    trC = CType(gdi.FindControl("trChild"), System.Web.UI.HtmlControls.HtmlTableRow)
                    If Not trC Is Nothing Then
                        trC.Style.Add("background-color", "#FDFCDC")
                    End If
                End If
            End If
        Next gdi
    End Sub

    ''' <summary>
    ''' Supplies the cached table whenever the grid asks for data; if nothing is cached, the data
    ''' source is left unset.
    ''' </summary>
    Private Sub dgRelatedItems_NeedDataSource(source As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles dgRelatedItems.NeedDataSource
        If Not ViewState("RelatedItems") Is Nothing Then

            dgRelatedItems.DataSource = ViewState("RelatedItems")
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when a row was inserted, and -1 after a validation failure, an existing opposite
    ''' relation, an insert that affected no rows, or a runtime error.
    ''' </summary>
    Private Function AddItem() As Integer
        On Error GoTo ErrorHandler

        Dim sqlnew As String = ""
        Dim sql As String = ""
        Dim dblParentQty As Double = 0
        Dim dblChildQty As Double = 0

        If Not DataOk() Then
            Return -1
        Else

            ' Keeps only digits, minus signs and periods before parsing, so "1,250 ea" becomes
            ' "1250"; NZDbl is given 0 as its fallback.
            dblParentQty = modData.NZDbl(Regex.Replace(txtParentQty.Text, "[^-.0-9]", ""), 0)
            dblChildQty = modData.NZDbl(Regex.Replace(txtChildQty.Text, "[^-.0-9]", ""), 0)

            ' Looks for a relation of the same type in the opposite direction, with the selected
            ' item as parent and the current SKU as child. If one exists, adding this row would
            ' make each item the other's parent, so the add is refused.
            sql = "SELECT ID FROM tblINVItemRelationship WHERE ParentSKU = " & modData.SQLQuotes(iactbRelatedItem.SKU, modData.DBType.DBStringN) & " AND ChildSKU = " & _
            modData.SQLQuotes(Request.QueryString("SKU"), modData.DBType.DBStringN) & " AND Type = " & modData.SQLQuotes(iddlRelType.SelectedItem.Value, modData.DBType.DBStringN)
            If modData.NZInt(modData.ExecSQLScalar(sql), 0) > 0 Then
                lblError.Text &= "<li>Possible circular reference error!</li>"
                Return -1
            End If

            ' The current SKU is stored as parent and the selected item as child. The active value
            ' goes through CBool and is then quoted as a string.
            sqlnew = "INSERT INTO tblINVItemRelationship(ParentSKU, ParentQty, ChildSKU, ChildQty, Type, ActiveBit) VALUES(" & _
            modData.SQLQuotes(Request.QueryString("SKU"), modData.DBType.DBStringN) & ", " & dblParentQty & ", " & modData.SQLQuotes(iactbRelatedItem.SKU, modData.DBType.DBStringN) & _
            ", " & dblChildQty & ", " & modData.SQLQuotes(iddlRelType.SelectedItem.Value, modData.DBType.DBStringN) & ", " & _
            modData.SQLQuotes(CBool(iddlIsActive.SelectedItem.Value), modData.DBType.DBStringN) & ")"

            If modData.ExecSQLNonQuery(sqlnew, 240, False, "") > 0 Then
                Return 0
            Else
                lblError.Text = lblError.Text + "<li>Unable to create relationship!</li>"
                Return -1
            End If
        End If
        Exit Function

ErrorHandler:
        iInvMgmt.FileLog2("ItemRelatedItems.AddItem: " & Err.Number & "|" & Err.Description)
        Return -1
    End Function

    ''' <summary>
    ''' Reloads the grid only when AddItem returns 0.
    ''' </summary>
    Protected Sub sbtnAdd_Click(sender As Object, e As EventArgs) Handles sbtnAdd.Click
        If AddItem() = 0 Then
            LoadRelatedItems()
        End If
    End Sub

    ''' <summary>
    ''' Tests in order: related SKU set, parent qty entered, child qty entered, parent qty nonzero,
    ''' child qty nonzero. It stops at the first failure, so each call adds at most one message.
    ''' Returns True only when every test passes. On a failure the function ends without a Return
    ''' and so yields Boolean's default, False.
    ''' </summary>
    Private Function DataOk() As Boolean
        Dim iCount As Integer = 0
        Dim dblParentQty As Double = 0
        Dim dblChildQty As Double = 0

        If iactbRelatedItem.SKU = "" Then
            lblError.Text = lblError.Text & "<li>Item SKU field is required!</li>"
            iCount = iCount + 1
        ElseIf txtParentQty.Text = "" Then
            lblError.Text = lblError.Text & "<li>Parent Qty field is required!</li>"
            iCount = iCount + 1
        Else
            dblParentQty = modData.NZDbl(Regex.Replace(txtParentQty.Text, "[^-.0-9]", ""), 0)
            If txtChildQty.Text = "" Then
                lblError.Text = lblError.Text & "<li>Child Qty field is required!</li>"
                iCount = iCount + 1
            Else
                dblChildQty = modData.NZDbl(Regex.Replace(txtChildQty.Text, "[^-.0-9]", ""), 0)
                ' Zero covers both a typed zero and text that NZDbl parses to its fallback 0, such
                ' as "abc", which stripping reduces to an empty string.
                If dblParentQty = 0 Then
                    lblError.Text = lblError.Text & "<li>Invalid Parent Qty value!</li>"
                    iCount = iCount + 1
                ElseIf dblChildQty = 0 Then
                    lblError.Text = lblError.Text & "<li>Invalid Child Qty value!</li>"
                    iCount = iCount + 1
                ElseIf iCount = 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Fills both dropdowns from tblINVLookup by category, in DispOrder order, using LookupKey as
    ''' the value and Description as the text. It then selects the status entry whose text is
    ''' "Active".
    ''' </summary>
    Private Sub BindControls()
        iddlIsActive.ConnectionString = modData.ConnStr
        iddlIsActive.SQLString = "SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'ItemRelActive' ORDER BY DispOrder ASC"
        iddlIsActive.DataValueField = "LookupKey"
        iddlIsActive.DataTextField = "Description"
        iddlIsActive.Populate(False, "", "")

        iddlIsActive.SelectedValue = iddlIsActive.Items.FindByText("Active").Value

        iddlRelType.ConnectionString = modData.ConnStr
        iddlRelType.SQLString = "SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'ItemRelType' ORDER BY DispOrder ASC"
        iddlRelType.DataValueField = "LookupKey"
        iddlRelType.DataTextField = "Description"
        iddlRelType.Populate(False, "", "")
    End Sub
End Class
