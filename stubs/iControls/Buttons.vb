' Stand-in for iControls' buttons (single-click, confirmation) and SkinResource: only the members this application calls.
Namespace iControls
    ' Disabled after the first click (once client validation passes), so a form is not posted twice.
    Public Class SingleClickButton
        Inherits Button
        Public Sub New()
            UseSubmitBehavior = False
        End Sub
        Friend Shared Function OnceScript(ByVal b As Button) As String
            Return "if(typeof(Page_ClientValidate)=='function'&&" & IIf(b.CausesValidation, "!Page_ClientValidate('" & b.ValidationGroup & "')", "false") & ")return false;this.disabled=true;"
        End Function
        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            OnClientClick = OnceScript(Me)
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

    ' Asks ConfirmText in a client confirm box before posting.
    Public Class ConfirmationButton
        Inherits Button
        Public Property ConfirmText As String = "Are you sure?"
        Friend Shared Function ConfirmScript(ByVal Text As String) As String
            Return "if(!confirm('" & Replace(Replace(Text, "\", "\\"), "'", "\'") & "'))return false;"
        End Function
        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            OnClientClick = ConfirmScript(ConfirmText)
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

    Public Class SingleClickConfirmationButton
        Inherits Button
        Public Property ConfirmText As String = "Are you sure?"
        Public Sub New()
            UseSubmitBehavior = False
        End Sub
        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            OnClientClick = ConfirmationButton.ConfirmScript(ConfirmText) & SingleClickButton.OnceScript(Me)
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

    ' Skin resources are served by the page's CSS links here; this control renders nothing.
    Public Class SkinResource
        Inherits Control
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class
End Namespace
