' Runs the inventory module's initialisation on every request and reports the result as plain
' text: "OK" on success, otherwise "Err:" followed by the message that iInvMgmt.InitModule put in
' tErr.
Imports System.Web
Imports System.Web.Services

Public Class InitModule
    Implements System.Web.IHttpHandler

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim tErr As String = ""
        context.Response.ContentType = "text/plain"
        If iInvMgmt.InitModule(tErr) Then
            context.Response.Write("OK")
        Else
            context.Response.Write("Err:" & tErr)
        End If
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
