Imports System.Data.SqlClient

Partial Public Class ImageUpload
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

    ''' <summary>
    ''' Runs before btnUpload_Click on a postback, so clearing lblError here wipes only the previous
    ''' request's message and keeps any error the click sets. If Session("SkinPath") is missing, the
    ''' concatenation treats it as empty and each link starts at "/css/".
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        LitCss2.Text = "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/BizCube.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                    vbTab & vbTab & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/iContact/iContact.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                    vbTab & vbTab & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/PDate.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                    vbTab & vbTab & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/Paging.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                    vbTab & vbTab & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/tables.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                    vbTab & vbTab & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/iInvMgmt/iInvMgmt.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                    vbTab & vbTab & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/TelerikCustom.css"" type=""text/css"" rel=""stylesheet"">"

        lblError.Text = ""
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Dim success As Boolean
        Dim intImageID As Integer

        ' A missing, non-numeric, zero or negative ImgID falls through to the add path, so only a
        ' positive ID replaces an image.
        intImageID = NZInt(Request.QueryString("ImgID"), 0)
        If intImageID > 0 Then
            'replacing old one
            success = OverwriteImage(RadUploadImage, intImageID, Nothing, cbxDefault.Checked, lblError.Text)
        Else
            intImageID = UploadImage(RadUploadImage, Server.UrlDecode(Request.QueryString("SKU")), Nothing, cbxDefault.Checked, False, lblError.Text)
            ' A new upload counts as successful only when it returns a positive image ID.
            success = (intImageID > 0)
        End If
        If success Then
            ' The parent window is refreshed only on success. "2" is sent when the image is marked
            ' default, otherwise "1".
            If cbxDefault.Checked Then RefreshParent(Page, "2", True) Else RefreshParent(Page, "1", True)
        End If
    End Sub
End Class
