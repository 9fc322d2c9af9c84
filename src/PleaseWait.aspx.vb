''' <summary>
''' Page with no server-side logic. Init and Load run no work of their own, so nothing is read from
''' the request.
''' </summary>
Public Class PleaseWait
    Inherits System.Web.UI.Page

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        '
        ' CODEGEN: This call is required by the ASP.NET Web Form Designer.
        '
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    '
    'This call is required by the ASP.NET Web Form Designer.
    '
    'Do not modify it using the code editor.
    '
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

End Class
