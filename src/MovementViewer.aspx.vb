''' <summary>
''' Builds the tab strip for a stock movement from the tab rows stored under the 'Movement'
''' category. On the first request LoadTabs reads the rows, disables all but the first when no
''' MoveID is given, and passes this page's query string on to the tabs. It also attaches a script
''' that offers to save unsaved changes before switching tabs.
''' </summary>
Public Class MovementViewer
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            LoadTabs()
        End If
    End Sub

    Private Sub LoadTabs()

        Dim strSQL As String = "SELECT TabName, TabKey, URL, Disabled, Css, Js FROM tblInvTabs WHERE Category = 'Movement' ORDER BY DispOrder, TabName"
        Dim dt As DataTable = New DataTable

        ExecSQLDR(strSQL, dt, 240, False, "")

        ' The loop starts at index 1, so without a MoveID only the first row stays enabled; with
        ' three tabs, rows 1 and 2 are disabled.
        If Request.QueryString("MoveID") = "" Then
            For i = 1 To dt.Rows.Count - 1
                dt.Rows(i).Item("Disabled") = True
            Next
        End If

        ' Everything after the first '?' of the raw URL is forwarded, so each tab gets the same
        ' query values as this page.
        Dim intPos As Integer = InStr(Request.RawUrl, "?")
        If intPos > 0 Then
            pnTabs.AdditionalQueryString = Mid(Request.RawUrl, intPos + 1)
        End If
        ' If the target frame shows hHaveChanged = 1 and has a btnSave, the user is asked to save.
        ' On yes, hScript gets code that clicks this tab again through the opener or parent, Save
        ' is clicked, and returning false stops the switch.
        pnTabs.AdditionalJScript = "if (window.frames[this.target] != null) {" & _
                                    "if (window.frames[this.target].document.getElementById('hHaveChanged') != null) {" & _
                                    "if (window.frames[this.target].document.getElementById('hHaveChanged').value == 1 && " & _
                                    "window.frames[this.target].document.getElementById('btnSave') != null) {" & _
                                    "if (confirm('Changes have been made.\nDo you wish to save?')) {" & _
                                    "if (window.frames[this.target].document.getElementById('hScript') != null) {" & _
                                    "window.frames[this.target].document.getElementById('hScript').value = 'if (window.opener != null)" & _
                                    " {window.opener.document.getElementById(\''+this.id+'\').click();} else if (parent != null)" & _
                                    " {parent.document.getElementById(\''+this.id+'\').click();}';}" & _
                                    "window.frames[this.target].document.getElementById('btnSave').click();" & _
                                    "return false;}}}}"

        pnTabs.DataBind(dt, Request.QueryString("Key"))
    End Sub
End Class
