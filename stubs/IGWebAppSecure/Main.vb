' Stand-in for the portal's sign-in and security library (IGWebAppSecure.Main): only the members this application calls.
Imports System.Configuration

Namespace IGWebAppSecure
    Public Module Main
        ' The signed-in login: web.config appSettings "LoginID" (0 when missing).
        Public Function GetCurrentLoginID() As Integer
            Dim v As Integer
            Integer.TryParse(ConfigurationManager.AppSettings("LoginID"), v)
            Return v
        End Function

        ' An SQL condition true where FieldName holds a recipient list that reaches LoginID: "|"-separated login IDs,
        ' role names (tblSecLoginRoles) or {Everyone}, e.g. "{Everyone}" or "1|InvAdmin".
        Public Function GenerateRecipientQueryStringForLoginID(ByVal LoginID As Integer, ByVal FieldName As String) As String
            Dim f As String = "'|'+ISNULL(" & FieldName & ",'')+'|'"
            Return "(" & f & " LIKE '%|{Everyone}|%' OR " & f & " LIKE '%|" & LoginID & "|%' OR EXISTS (SELECT 1 FROM tblSecLoginRoles SR WHERE SR.LoginID = " & LoginID & " AND " & f & " LIKE '%|'+SR.RoleName+'|%'))"
        End Function

        ' Script that opens URL in window WindowName. URL is put inside single quotes as given, so it may hold
        ' script splices ('+expr+'). Width/Height 0 give no size (e.g. "_top" navigates the whole window).
        Public Function JSPopupWindowCall(ByVal URL As String, ByVal WindowName As String, ByVal Width As Integer, ByVal Height As Integer,
                                          ByVal Toolbar As Boolean, ByVal Resizable As Boolean, ByVal Statusbar As Boolean, ByVal Scrollbars As Boolean) As String
            Dim f As String = IIf(Width > 0, "width=" & Width & ",", "") & IIf(Height > 0, "height=" & Height & ",", "") &
                "toolbar=" & YN(Toolbar) & ",resizable=" & YN(Resizable) & ",status=" & YN(Statusbar) & ",scrollbars=" & YN(Scrollbars)
            Return "window.open('" & URL & "','" & WindowName & "','" & f & "')"
        End Function

        Private Function YN(ByVal b As Boolean) As String
            Return IIf(b, "yes", "no")
        End Function
    End Module
End Namespace
