Option Strict Off
Public Class DeleteDocument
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
        'Put user code to initialize the page here
        lblError.Text = ""

        If Not IsPostBack Then
            If Request.QueryString("DocID") <> "" Then
                LoadData()
            End If
        Else
            If hRefresh.Value <> "" Then
                If hRefresh.Value = "2" Then RefreshParent(Me.Page)
                hRefresh.Value = ""
                LoadData()
            End If
        End If
    End Sub

    Private Sub LoadData()
        Dim strSQL As String
        Dim sError As String
        Dim dt As DataTable

        'Download name
        strSQL = "SELECT DocID, DocName, FileName" & _
                 " FROM tblComDocument" & _
                 " WHERE DocID = " & SQLQuotes(Request.QueryString("DocID"), DBType.DBNumeric)
        dt = Nothing
        If ExecSQLDR(strSQL, dt, lCmdTimeoutSecs, EnableLogging, sError) > 0 Then
            dgFiles.DataSource = dt
            dgFiles.DataBind()
            dgFiles.Visible = True
        Else
            dgFiles.Visible = False
            lblError.Text = "No document record found."
        End If
    End Sub

    Private Sub DeleteDocAttach(ByVal lCurrRecID As Integer, ByVal sFileName As String, ByVal iType As Integer)

        If modDocument.DeleteDocument(Request.QueryString("DocID"), sFileName, Me.lblError.Text) Then
            LoadData()
            RefreshParent(Me.Page)
            RefreshHeader()
        End If
    End Sub

    Private Sub dgFiles_ItemCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgFiles.ItemCommand
        If e.CommandName = "DELETE" Then DeleteDocAttach(Request.QueryString("DocID"), Me.dgFiles.DataKeys.Item(e.Item.ItemIndex), 0)
    End Sub
End Class
