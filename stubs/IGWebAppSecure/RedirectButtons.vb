' Stand-in for IGWebAppSecure's redirect buttons and TargetPickerTextBox: only the members this application calls.
' With a URL (and, on the image button, Redirect on and AutoPostBack off) a click goes to URL on the client,
' or opens it in a popup of PWidth x PHeight when IsPopup, and does not post back.
Namespace IGWebAppSecure
    Friend Module Redirect
        Function Script(ByVal URL As String, ByVal IsPopup As Boolean, ByVal PWidth As Integer, ByVal PHeight As Integer,
                        ByVal Resizable As Boolean, ByVal Scrollable As Boolean, ByVal Statusbar As Boolean) As String
            If IsPopup Then Return JSPopupWindowCall(URL, "_blank", IIf(PWidth > 0, PWidth, 600), IIf(PHeight > 0, PHeight, 350), False, Resizable, Statusbar, Scrollable) & ";return false;"
            Return "window.location.href='" & URL & "';return false;"
        End Function
    End Module

    Public Class RedirectButton
        Inherits Button
        Public Property URL As String
            Get
                Return CStr(ViewState("URL") & "")
            End Get
            Set(ByVal value As String)
                ViewState("URL") = value
            End Set
        End Property
        Public Property IsPopup As Boolean
        Public Property PWidth As Integer
        Public Property PHeight As Integer
        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            If Len(URL) > 0 Then OnClientClick = Script(URL, IsPopup, PWidth, PHeight, True, True, False)
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

    Public Class RedirectLinkButton
        Inherits LinkButton
        Public Property URL As String
            Get
                Return CStr(ViewState("URL") & "")
            End Get
            Set(ByVal value As String)
                ViewState("URL") = value
            End Set
        End Property
        Public Property IsPopup As Boolean
        Public Property PWidth As Integer
        Public Property PHeight As Integer
        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            If Len(URL) > 0 Then OnClientClick = Script(URL, IsPopup, PWidth, PHeight, True, True, False)
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

    Public Class RedirectImageButton
        Inherits ImageButton
        Public Property URL As String
            Get
                Return CStr(ViewState("URL") & "")
            End Get
            Set(ByVal value As String)
                ViewState("URL") = value
            End Set
        End Property
        Public Property Redirect As Boolean = True
        Public Property AutoPostBack As Boolean
        Public Property IsPopup As Boolean
        Public Property Resizable As Boolean = True
        Public Property Scrollable As Boolean = True
        Public Property Statusbar As Boolean
        Public Property PWidth As Integer
        Public Property PHeight As Integer
        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            If Redirect AndAlso Not AutoPostBack AndAlso Len(URL) > 0 Then OnClientClick = Script(URL, IsPopup, PWidth, PHeight, Resizable, Scrollable, Statusbar)
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

    ' Holds a recipient list (see Main.GenerateRecipientQueryStringForLoginID), e.g. "{Everyone}".
    Public Class TargetPickerTextBox
        Inherits TextBox
    End Class
End Namespace
