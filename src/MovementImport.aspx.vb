' Handles a movement-file upload page: each request injects skin stylesheet links, and the import
' button reads the uploaded file's client-side name and shows it with its extension in an info
' label.
Imports System.IO
Imports Telerik.Web.UI

Public Class MovementImport
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included; a missing Session("SkinPath") concatenates as
        ' an empty string, giving root-relative "/css/..." links.
        LitCss.Text = "<LINK href=""" & Session("SkinPath") & "/css/ZenmeRia.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                                 vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/iContact/iContact.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                                 vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/PDate.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                                 vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/Paging.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                                 vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/tables.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & _
                                 vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/iInvMgmt/iInvMgmt.css"" type=""text/css"" rel=""stylesheet"">"

        If Me.Page.IsPostBack = False Then

        End If

    End Sub

    Private Sub ImportMovement(Optional ByRef strerror As String = "")
        Dim strExtension As String
        Dim infilename As String
        infilename = ""
        strExtension = ""

        infilename = Me.McHtmlInputMovement.PostedFile.FileName
        ' FileName is empty when no file was chosen, so nothing is shown then.
        If Len(infilename) > 0 Then
            ' Includes the dot, e.g. "moves.csv" gives ".csv"; a name without a dot gives "".
            strExtension = Path.GetExtension(infilename)
            ' The name comes from the browser, so both parts are HTML-encoded before going into
            ' the label markup.
            lblInfo.Text = "<li>infilename: " & Server.HtmlEncode(infilename) & ">extension: " & Server.HtmlEncode(strExtension) & "</li>"
        End If
    End Sub

    Protected Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        ' VB passes the property through a temporary and writes it back to lblError.Text after the
        ' call.
        ImportMovement(lblError.Text)
    End Sub
End Class
