' Stand-in for Mediachase's McHtmlInputFile upload control: only the members this application calls
' (an HtmlInputFile; PostedFile.FileName and PostedFile.SaveAs come from the base class).
Namespace Mediachase.FileUploader.Web.UI
    Public Class McHtmlInputFile
        Inherits HtmlControls.HtmlInputFile
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If Page IsNot Nothing AndAlso Page.Form IsNot Nothing Then Page.Form.Enctype = "multipart/form-data"
        End Sub
    End Class
End Namespace
