' Stand-in for iControls' AdvAutoCompleteTextBox: only the members this application calls.
' A text box, a hidden key field and a hidden post-back button; suggestions come through a client callback
' (ICallbackEventHandler). Client side: ScriptPath defines iACTB; the control emits
'   var <JsID> = new iACTB({tb, hf, pb, css:{none,sel,item,hover}, extra, query});
' query(arg, done) sends arg to GetCallbackResult and calls done(json). arg is the typed text, or "=" + text
' to ask for the key of an exact display match. The answer is {"rows":[{"d":display,"k":key},...]} or {"error":msg}.
Imports System.Text

Namespace iControls
    Public Class AdvAutoCompleteTextBox
        Inherits WebControl
        Implements INamingContainer, ICallbackEventHandler

        Public Enum Matching
            StartsWith
            Contains
        End Enum
        Public Enum Position
            Bottom
        End Enum

        Private txt As New TextBox, hfld As New HiddenField, pbbtn As New Button, CallbackRef As String, CallbackArg As String
        Public Event Change(ByVal Sender As Object, ByVal E As EventArgs)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Span)
        End Sub

        Protected Overrides Sub CreateChildControls()
            txt.ID = "txt"
            txt.Attributes("autocomplete") = "off"
            hfld.ID = "hfld"
            pbbtn.ID = "pb"
            pbbtn.Text = "..."
            pbbtn.CausesValidation = False
            pbbtn.Style("display") = "none"
            AddHandler hfld.ValueChanged, Sub(s, e) RaiseEvent Change(Me, EventArgs.Empty)
            Controls.Add(txt)
            Controls.Add(hfld)
            Controls.Add(pbbtn)
        End Sub

        Private Function VS(ByVal Key As String, ByVal DefaultValue As Object) As Object
            Return If(ViewState(Key), DefaultValue)
        End Function

        Public Property Text As String
            Get
                EnsureChildControls()
                Return txt.Text
            End Get
            Set(ByVal value As String)
                EnsureChildControls()
                txt.Text = value
            End Set
        End Property
        ' The key of the chosen row.
        Public Property KeyField As String
            Get
                EnsureChildControls()
                Return hfld.Value
            End Get
            Set(ByVal value As String)
                EnsureChildControls()
                hfld.Value = value
            End Set
        End Property
        Public Property AutoPostBack As Boolean
            Get
                Return VS("APB", False)
            End Get
            Set(ByVal value As Boolean)
                ViewState("APB") = value
            End Set
        End Property
        Public ReadOnly Property hfld_ClientID As String
            Get
                EnsureChildControls()
                Return hfld.ClientID
            End Get
        End Property
        Public ReadOnly Property Actb_ClientID As String
            Get
                EnsureChildControls()
                Return txt.ClientID
            End Get
        End Property
        Public ReadOnly Property PBbtn_ClientID As String
            Get
                EnsureChildControls()
                Return pbbtn.ClientID
            End Get
        End Property
        ' Name of the client-side object.
        Public ReadOnly Property JsID As String
            Get
                Return "actb_" & ClientID
            End Get
        End Property
        Public Property Match As Matching
            Get
                Return VS("Match", Matching.StartsWith)
            End Get
            Set(ByVal value As Matching)
                ViewState("Match") = value
            End Set
        End Property
        Public Property ResultReturn As Integer
            Get
                Return VS("Max", 10)
            End Get
            Set(ByVal value As Integer)
                ViewState("Max") = value
            End Set
        End Property
        Public Property AdditionalRowPosition As Position
        ' Display expression, FROM text, FROM text for exact-match lookups, key expression, connection string.
        Public Property strDisplay As String
        Public Property strFrom As String
        Public Property strDirectAssignFrom As String
        Public Property strKeyField As String
        Public Property connStr As String
        Public Property NoSelectionCssClass As String
        Public Property ItemSelectedCssClass As String
        Public Property ListItemCssClass As String
        Public Property ListItemHoverCssClass As String
        ' Script run once the page is parsed (it may name elements rendered after the box), and the script file defining iACTB.
        Public Property AppendScript As String
        Public Property ScriptPath As String
        ' HTML of an extra row shown at the bottom of the list; choosing it clicks <JsID>.AddNewBtn.
        Public Property AdditionalRowDisplay As String

        Public Sub RaiseCallbackEvent(ByVal eventArgument As String) Implements ICallbackEventHandler.RaiseCallbackEvent
            CallbackArg = eventArgument
        End Sub

        Public Function GetCallbackResult() As String Implements ICallbackEventHandler.GetCallbackResult
            Dim sb As New StringBuilder("{""rows"":[")
            Try
                Dim a As String = If(CallbackArg, ""), dt As DataTable
                If a.StartsWith("=") Then
                    dt = StubDb.GetTable(connStr, "SELECT TOP 1 " & strDisplay & " AS Display, " & strKeyField & " AS KeyValue FROM " &
                                         If(Len(strDirectAssignFrom) > 0, strDirectAssignFrom, strFrom) & " WHERE " & strDisplay & " = @p0", a.Substring(1))
                Else
                    Dim Pattern As String = System.Text.RegularExpressions.Regex.Replace(a, "[\[%_]", "[$0]") & "%"
                    If Match = Matching.Contains Then Pattern = "%" & Pattern
                    dt = StubDb.GetTable(connStr, "SELECT TOP " & Math.Max(1, ResultReturn) & " " & strDisplay & " AS Display, " & strKeyField &
                                         " AS KeyValue FROM " & strFrom & " WHERE " & strDisplay & " LIKE @p0 ORDER BY 1", Pattern)
                End If
                For Each r As DataRow In dt.Rows
                    sb.Append(IIf(sb.Length > 10, ",", "") & "{""d"":" & JsStr(r(0)) & ",""k"":" & JsStr(r(1)) & "}")
                Next
                Return sb.Append("]}").ToString()
            Catch ex As Exception
                Return "{""error"":" & JsStr(ex.Message) & "}"
            End Try
        End Function

        Private Shared Function JsStr(ByVal v As Object) As String
            Return """" & HttpUtility.JavaScriptStringEncode(If(IsDBNull(v) OrElse v Is Nothing, "", CStr(v))) & """"
        End Function

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If Len(ScriptPath) > 0 Then Page.ClientScript.RegisterClientScriptInclude(GetType(AdvAutoCompleteTextBox), "iACTB", ResolveUrl(ScriptPath))
            CallbackRef = Page.ClientScript.GetCallbackEventReference(Me, "arg", "done", "null", "function(m){done('{""rows"":[]}');}", True)
            ' A key set from code (e.g. a record loaded for editing) shows its display text.
            If Len(txt.Text) = 0 AndAlso Len(hfld.Value) > 0 AndAlso Len(strKeyField) > 0 Then
                Try
                    txt.Text = Convert.ToString(StubDb.Scalar(connStr, "SELECT TOP 1 " & strDisplay & " FROM " & If(Len(strDirectAssignFrom) > 0, strDirectAssignFrom, strFrom) & " WHERE " & strKeyField & " = @p0", hfld.Value))
                Catch ex As Exception
                End Try
            End If
        End Sub

        Protected Overrides Sub RenderContents(ByVal w As HtmlTextWriter)
            txt.Width = Width
            txt.Height = Height
            txt.RenderControl(w)
            hfld.RenderControl(w)
            pbbtn.RenderControl(w)
            w.Write("<script type=""text/javascript"">var " & JsID & "=new iACTB({tb:'" & txt.ClientID & "',hf:'" & hfld.ClientID & "',pb:'" &
                    IIf(AutoPostBack, pbbtn.ClientID, "") & "',css:{none:" & JsStr(NoSelectionCssClass) &
                    ",sel:" & JsStr(ItemSelectedCssClass) & ",item:" & JsStr(ListItemCssClass) & ",hover:" & JsStr(ListItemHoverCssClass) & "},extra:" &
                    JsStr(AdditionalRowDisplay) & ",query:function(arg,done){" & CallbackRef & ";}});" &
                    "document.addEventListener('DOMContentLoaded',function(){" & AppendScript & "});</script>")
        End Sub
    End Class
End Namespace
