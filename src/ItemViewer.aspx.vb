' Loads the item master page's tabs from tblInvTabs on first load and shows the HTML-encoded SKU
' in the header. Without a SKU, every tab but the first is disabled, and the page's query string
' and a save-prompt script go to the tab control before it binds.
Imports System.Web.UI

Public Class ItemViewer
    Inherits System.Web.UI.Page

    Protected WithEvents pnTabs As Global.iControls.iMLTabs
    Protected WithEvents lblHeader As Global.System.Web.UI.WebControls.Label

    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        InitializeComponent()
    End Sub

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Tabs are loaded and bound only on the initial request, not on postback.
        If IsPostBack = False Then
            LoadTabs()
            If Len(Request.QueryString("SKU")) > 0 Then
                lblHeader.Text = "Item: " & Server.HtmlEncode(Request.QueryString("SKU"))
            End If
        End If
    End Sub

    Private Sub LoadTabs()
        Dim sSQL As String, iCount As Integer, iQM As Integer
        Dim dt As DataTable

        sSQL = "SELECT TabName, TabKey, URL, Disabled, Css, Js FROM tblInvTabs WHERE Category = 'ItemMaster' ORDER BY DispOrder, TabName"
        dt = New DataTable
        modData.ExecSQLDR(sSQL, dt, 240, False, "")

        'If we're not editing an existing item, every tab after the first should be disabled
        If Request.QueryString("SKU") = "" Then
            ' Starts at index 1 so the first tab stays enabled; with three rows, rows 1 and 2 are
            ' disabled, and with zero or one row nothing changes.
            For iCount = 1 To dt.Rows.Count - 1
                dt.Rows(iCount)("Disabled") = True
            Next
        End If

        'Set the AdditionalQueryString property to any parameters beyond the first
        iQM = InStr(Request.RawUrl, "?")
        ' InStr is 1-based: for "/ItemViewer.aspx?SKU=A1", iQM is 17 and Mid returns "SKU=A1".
        If iQM > 0 Then pnTabs.AdditionalQueryString = Mid(Request.RawUrl, iQM + 1)
        ' When the target frame's hHaveChanged is 1 and it has a btnSave, a confirmed prompt
        ' stores a script in hScript to re-click this tab afterwards, clicks save and cancels the
        ' tab switch.
        pnTabs.AdditionalJScript = "if (window.frames[this.target] != null) {" &
                "if (window.frames[this.target].document.getElementById('hHaveChanged') != null) {" &
                "if (window.frames[this.target].document.getElementById('hHaveChanged').value == 1 && window.frames[this.target].document.getElementById('btnSave') != null) {" &
                "if (confirm('Changes have been made.\nDo you wish to save?')) {" &
                "if (window.frames[this.target].document.getElementById('hScript') != null) {" &
                "window.frames[this.target].document.getElementById('hScript').value = 'if (window.opener != null) {window.opener.document.getElementById(\''+this.id+'\').click();} else if (parent != null) {parent.document.getElementById(\''+this.id+'\').click();}';}" &
                "window.frames[this.target].document.getElementById('btnSave').click();return false;}}}}"
        pnTabs.DataBind(dt, Request.QueryString("Key"))
    End Sub

End Class
