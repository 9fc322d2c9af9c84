''' <summary>
''' Creates a location, or edits the one whose ID arrives in the LocID query string. Page_Load fills
''' the type list and, when an ID is given, LoadData copies the stored details into the form.
''' btnSave_Click checks the form with DataOk, then creates or updates depending on whether txtID
''' holds a positive number.
''' </summary>
Public Class LocationEntry
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents vsThisPage As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents txtName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlType As iControls.iDropDownList
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents txtID As System.Web.UI.WebControls.TextBox
    Protected WithEvents trID As System.Web.UI.HtmlControls.HtmlTableRow

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            ddlType.ConnectionString = ConnStr
            ddlType.Populate(True, "--Select a type--", "")

            ' Two items means the placeholder plus a single real type, so that type is
            ' preselected.
            If ddlType.Items.Count = 2 Then
                ddlType.SelectedIndex = 1
            End If

            ' An ID in the query string puts the page in edit mode by showing the ID row and
            ' loading the record; without one the form starts empty for a new location.
            If Request.QueryString("LocID") <> "" Then
                txtID.Text = Request.QueryString("LocID")
                trID.Visible = True

                LoadData()
            End If
        End If
    End Sub

    Private Sub LoadData()
        Dim strType As String = ""
        ' txtID must hold an integer here because CInt converts it directly. The stored type is
        ' then selected in ddlType through AssignDDLValue.
        GetLocationDetails(CInt(txtID.Text), strType, txtName.Text, txtAddress.Text)
        AssignDDLValue(strType, ddlType, False, "", -1, True)
    End Sub

    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        If DataOk() Then
            ' An ID that NZInt reads as zero or less means create. The returned ID is written
            ' back, so saving the same form again updates instead of creating a second location.
            If NZInt(txtID.Text, 0) <= 0 Then
                txtID.Text = CStr(CreateLocation(ddlType.SelectedValue, txtName.Text, txtAddress.Text, lblError.Text))
                ' Only a positive returned ID counts as success; otherwise the ID row stays hidden
                ' and no alert is shown.
                If NZInt(txtID.Text, 0) > 0 Then
                    trID.Visible = True
                    JSAlert(Me.Page, "Location saved successfully")
                End If
            Else
                ' The update counts as successful only when it returns more than zero.
                If UpdateLocation(CInt(txtID.Text), ddlType.SelectedValue, txtName.Text, txtAddress.Text, lblError.Text) > 0 Then
                    JSAlert(Me.Page, "Location saved syccesfully")
                End If
            End If
        End If
    End Sub

    Private Function DataOk() As Boolean
        DataOk = True

        ' The first check replaces the label text and the second appends to it, so both messages
        ' show when both fields are missing.
        If Trim(txtName.Text) = "" Then
            DataOk = False
            lblError.Text = "Location name is required.<br>"
        End If

        If ddlType.SelectedValue = "" Then
            DataOk = False
            lblError.Text &= "Location type is required.<br>"
        End If
    End Function
End Class
