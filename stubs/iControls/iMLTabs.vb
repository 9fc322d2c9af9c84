' Stand-in for iControls' iMLTabs tab strip: only the members this application calls.
' Each enabled tab is a link whose target is the frame rendered under the strip (<ClientID>_frame); the
' selected tab's URL is loaded first. Classes: iMLTab, iMLTabSel (selected), iMLTabDis (disabled), plus the row's Css.
Namespace iControls
    Public Class iMLTabs
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub
        ' Query text added to every tab URL.
        Public Property AdditionalQueryString As String
            Get
                Return CStr(ViewState("AQS"))
            End Get
            Set(ByVal value As String)
                ViewState("AQS") = value
            End Set
        End Property
        ' Client script run first on a tab click (this = the link; returning false keeps the current tab).
        Public Property AdditionalJScript As String
            Get
                Return CStr(ViewState("AJS"))
            End Get
            Set(ByVal value As String)
                ViewState("AJS") = value
            End Set
        End Property

        ' Rows: TabName, TabKey, URL, Disabled, Css, Js. The tab whose TabKey is SelectedKey is selected,
        ' else the first enabled tab.
        Public Overloads Sub DataBind(ByVal dt As DataTable, ByVal SelectedKey As String)
            ViewState("Tabs") = dt
            ViewState("Key") = SelectedKey
            MyBase.DataBind()
        End Sub

        Private Shared Function Attr(ByVal s As Object) As String
            Return HttpUtility.HtmlAttributeEncode(If(IsDBNull(s) OrElse s Is Nothing, "", CStr(s)))
        End Function

        Protected Overrides Sub RenderContents(ByVal w As HtmlTextWriter)
            Dim dt As DataTable = ViewState("Tabs"), Frame As String = ClientID & "_frame", Sel As Integer = -1, i As Integer
            If dt Is Nothing Then Return
            Dim Off = Function(r As DataRow) Not IsDBNull(r("Disabled")) AndAlso CBool(r("Disabled"))
            For i = 0 To dt.Rows.Count - 1
                If Off(dt.Rows(i)) Then Continue For
                If Sel < 0 Then Sel = i
                If CStr(dt.Rows(i)("TabKey") & "") = CStr(ViewState("Key") & "") Then Sel = i : Exit For
            Next
            w.Write("<script type=""text/javascript"">function iMLTabSel(a){var l=a.parentNode.getElementsByTagName('a');for(var i=0;i<l.length;i++)l[i].className=l[i].className.replace(/\biMLTabSel\b/,'iMLTab');a.className=a.className.replace(/\biMLTab\b/,'iMLTabSel');return true;}</script>")
            w.Write("<div class=""iMLTabStrip"">")
            Dim SrcUrl As String = "about:blank"
            For i = 0 To dt.Rows.Count - 1
                Dim r As DataRow = dt.Rows(i), Url As String = ResolveUrl(CStr(r("URL") & ""))
                If Len(AdditionalQueryString) > 0 Then Url &= IIf(Url.Contains("?"), "&", "?") & AdditionalQueryString
                Dim Css As String = Trim(CStr(r("Css") & ""))
                If Off(r) Then
                    w.Write("<span class=""iMLTabDis " & Attr(Css) & """>" & HttpUtility.HtmlEncode(r("TabName") & "") & "</span>")
                Else
                    If i = Sel Then SrcUrl = Url
                    w.Write("<a id=""" & ClientID & "_t" & i & """ class=""" & IIf(i = Sel, "iMLTabSel ", "iMLTab ") & Attr(Css) & """ href=""" & Attr(Url) & """ target=""" & Frame &
                            """ onclick=""" & Attr(AdditionalJScript & ";" & r("Js") & ";return iMLTabSel(this);") & """>" & HttpUtility.HtmlEncode(r("TabName") & "") & "</a>")
                End If
            Next
            w.Write("</div><iframe id=""" & Frame & """ name=""" & Frame & """ src=""" & Attr(SrcUrl) & """ frameborder=""0"" style=""width:100%;height:" &
                    IIf(Height.IsEmpty, "600px", Height.ToString()) & """></iframe>")
        End Sub
    End Class
End Namespace
