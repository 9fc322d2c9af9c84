Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports iControls
Imports System.Web
Imports System
Imports BizCubeMain

Public Class InvMovementRpt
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
        If Not IsPostBack Then
            ddlLocation.ConnectionString = ConnStr
            ddlLocation.Populate(True, "-- Select a location --", "")
        End If
    End Sub

    Private Sub btnGenerate_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnGenerate.Click

        Dim strReportNameOrMsg As String = String.Empty
        Dim jobid As Integer

        jobid = BizCubeMain.PrintMain.RequestPrintReport("InvMovementRpt", ddlLocation.SelectedValue, ConnStr, IGWebAppSecure.Main.GetCurrentLoginID(), "", "", False, strReportNameOrMsg, False, "")
        If jobid > 0 Then
            Dim strPrintURL As String = FetchPrintJobHTML(jobid, False, 500, 500, strReportNameOrMsg, "MyFile.pdf")
            If Len(strPrintURL) > 0 Then
                fmPrintPDF.Attributes("Src") = strPrintURL
            Else
                ClientScript.RegisterStartupScript(Me.Page.GetType, "err", "<script>alert('" & ScriptQuotes(strReportNameOrMsg) & "');</script>")
            End If
        Else
            ClientScript.RegisterStartupScript(Me.Page.GetType, "err", "<script>alert('" & ScriptQuotes(strReportNameOrMsg) & "');</script>")
        End If


    End Sub

End Class
