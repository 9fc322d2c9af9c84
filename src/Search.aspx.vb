''' <summary>
''' Frame host page. Each frame's address comes from the tp or bp query value, and every other query
''' value is passed on to both frames.
''' </summary>
Public Class Search
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        '
        ' CODEGEN: This call is required by the ASP.NET Web Form Designer.
        '
        InitializeComponent()
    End Sub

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
        ' The addresses are built only on the first request, so a postback does not append the
        ' parameters a second time.
        If IsPostBack = True Then Exit Sub
        Dim tp As String
        Dim bp As String

        Dim strKey As String

        ' Only local addresses are taken from the request. Otherwise the existing src attribute is
        ' kept.
        If Request.QueryString("tp") <> "" AndAlso IsLocalUrl(Request.QueryString("tp")) Then
            frmTop.Attributes("src") = Request.QueryString("tp")
        End If


        If Request.QueryString("bp") <> "" AndAlso IsLocalUrl(Request.QueryString("bp")) Then
            frmBottom.Attributes("src") = Request.QueryString("bp")
        End If

        ' These are read before anything is appended, so each frame is told the other's bare
        ' address.
        tp = frmTop.Attributes("src")
        bp = frmBottom.Attributes("src")

        'Interrogate each frame
        frmTop.Attributes("src") += "&bp=" + Server.UrlEncode(bp)

        frmBottom.Attributes("src") += "&tp=" + Server.UrlEncode(tp)

        'For next variables only
        For Each strKey In Request.QueryString.Keys
            Select Case strKey
                Case "bp"
                    'do nothing
                Case "tp"
                    'do nothing
                Case Else
                    frmTop.Attributes("src") += "&" & strKey & "=" _
                                + Server.UrlEncode(Request.QueryString.Item(strKey))
                    frmBottom.Attributes("src") += "&" & strKey & "=" _
                        + Server.UrlEncode(Request.QueryString.Item(strKey))
            End Select
        Next strKey

        ' Every parameter was added with a leading "&", so the first one becomes "?" unless the
        ' address has its own query. For example, "Top.aspx&bp=B.aspx&x=1" becomes
        ' "Top.aspx?bp=B.aspx&x=1".
        If InStr(frmTop.Attributes("src"), "?") = 0 Then frmTop.Attributes("src") = Replace(frmTop.Attributes("src"), "&", "?", 1, 1)
        If InStr(frmBottom.Attributes("src"), "?") = 0 Then frmBottom.Attributes("src") = Replace(frmBottom.Attributes("src"), "&", "?", 1, 1)
    End Sub

    Private Shared Function IsLocalUrl(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        For Each c As Char In url
            If Char.IsControl(c) Then Return False
        Next
        Dim value As String = url.TrimStart()
        ' Leading "//" or "\\" is rejected, and TrimStart stops leading spaces from hiding it.
        If value.Length > 1 AndAlso (value(0) = "/"c OrElse value(0) = "\"c) _
            AndAlso (value(1) = "/"c OrElse value(1) = "\"c) Then Return False
        Dim colon As Integer = value.IndexOf(":"c)
        If colon < 0 Then Return True
        Dim delimiter As Integer = value.IndexOfAny(New Char() {"/"c, "\"c, "?"c, "#"c})
        ' A colon is allowed only after a "/", "\", "?" or "#". "A.aspx?t=1:2" passes, but
        ' "http:x" fails.
        Return delimiter >= 0 AndAlso delimiter < colon
    End Function

End Class
