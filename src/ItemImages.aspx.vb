Option Strict Off
Imports System.Web.UI.WebControls
''' <summary>
''' Page that lists the images stored for one SKU, lets the user delete an image or mark one as the
''' default, and refreshes the parent page when the default changes.
''' </summary>
Public Class ItemImages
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
        ' The error label is cleared on every request, so a message appears only for the current
        ' action.
        lblError.Text = ""

        If Not IsPostBack Then
            If Request.QueryString("SKU") <> "" Then
                ' The SKU is URL-encoded onto the new-image link's URL, and this happens only on
                ' the first request.
                rlbNewImg.URL &= "?SKU=" & Server.UrlEncode(Request.QueryString("SKU"))
                LoadData()
            End If
        Else
            ' A non-empty hidden field triggers a reload on postback, and the value "2" also
            ' refreshes the parent. The field is cleared so that later postbacks do not repeat the
            ' reload.
            If hRefresh.Value <> "" Then
                If hRefresh.Value = "2" Then RefreshParent(Me.Page, "1", False)
                hRefresh.Value = ""
                LoadData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The LEFT JOIN matches an image to the item only where it is that item's default, so ISNULL
    ''' gives DefaultImgID 0 for every other image.
    ''' </summary>
    Private Sub LoadData()
        Dim strSQL As String
        Dim sError As String = ""
        Dim dt As DataTable

        'Data
        strSQL = "SELECT ImgID, ISNULL(DefaultImgID,0) AS DefaultImgID, II.Description, FileName" _
                 & " FROM tblInvItemImages II" _
                 & " LEFT OUTER JOIN tblInvItemMaster IM ON II.ImgID = IM.DefaultImgID" _
                 & " WHERE II.SKU = " & SQLQuotes(Server.UrlDecode(Request.QueryString("SKU")), DBType.DBStringN)
        dt = Nothing
        If ExecSQLDR(strSQL, dt, 240, False, sError) > 0 Then
            dgImages.DataSource = dt
            dgImages.DataBind()
            dgImages.Visible = True
        Else
            dgImages.Visible = False
            ' When no rows come back, the database error is shown if there is one; otherwise a
            ' "not found" message is shown.
            lblError.Text = IIf(Len(sError) > 0, sError, "No image record found.")
        End If
    End Sub

    ''' <summary>
    ''' The checkbox handler is attached as each data row is created, so it is wired again whenever
    ''' the grid rebuilds its rows on postback.
    ''' </summary>
    Private Sub dgImages_ItemCreated(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgImages.ItemCreated
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim cbx As CheckBox = CType(e.Item.FindControl("cbxDefault"), CheckBox)
            AddHandler cbx.CheckedChanged, AddressOf cbx_CheckedChanged
        End If
    End Sub

    Private Sub dgImages_ItemCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgImages.ItemCommand
        Dim sCommand As String = UCase(e.CommandName)
        Select Case sCommand
            Case "DELETE"
                Dim cbx As CheckBox = CType(e.Item.FindControl("cbxDefault"), CheckBox)
                If DeleteImage(CInt(e.CommandArgument), Me.lblError.Text) Then
                    LoadData()
                    ' The parent is refreshed only when the deleted row's checkbox was checked,
                    ' that is, when it was the default image.
                    If cbx.Checked Then RefreshParent(Me.Page, "1", False)
                End If
        End Select
    End Sub

    Private Sub cbx_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim cbx As CheckBox = CType(sender, CheckBox)
        ' The cast assumes the checkbox's parent's parent is the grid row, so placing the checkbox
        ' inside another container would break it.
        Dim dgItem As DataGridItem = CType(cbx.Parent.Parent, DataGridItem)
        ' The row's data key is the image ID that is passed to SetDefaultImg.
        Dim iImgID As Integer = CInt(dgImages.DataKeys(dgItem.ItemIndex))

        SetDefaultImg(iImgID, Me.lblError.Text)
        LoadData()
        RefreshParent(Me.Page, "1", False)
    End Sub
End Class
