Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Page
Imports iContact

''' <summary>
''' Creates and edits stock movement records on a web form whose fields change with the movement
''' type. On the first request, Page_Load fills the dropdowns and decides the mode from the MoveID
''' query value: with an ID it reads the record through LoadData and locks the ID, and without one
''' it prepares a blank form for a new entry. SetDisplayRows shows only the rows that fit the chosen
''' type, and EnableControls locks editing once a record's status is no longer "P", unless the user
''' is an inventory admin. btnUpdate_Click reads the ID field's ReadOnly flag to choose between
''' updating and creating. Each save goes through single-entry or double-entry data calls, and
''' success is judged only by lblError staying empty.
''' </summary>
Public Class MoveMain
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "
    'Required by the Web Form Designer
    Private designerPlaceholderDeclaration As Object
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The date format and the error label are reset on every request, so a blank lblError
        ' later means that only this request's calls reported no error.
        txtDate.xDateTimeFormatInfo = DTFI
        lblError.Text = ""

        If Not IsPostBack Then
            ddlLocation.ConnectionString = ConnStr
            ddlLocation.Populate(True, "--Select a location--", "")
            ' With exactly two items, that is the placeholder plus one real choice, the single
            ' real option is preselected; the same rule is applied to the other dropdowns.
            If ddlLocation.Items.Count = 2 Then ddlLocation.SelectedIndex = 1

            ddlType.ConnectionString = ConnStr
            ddlType.Populate()
            If ddlType.Items.Count = 2 Then ddlType.SelectedIndex = 1

            ddlDestLocation.ConnectionString = ConnStr
            ddlDestLocation.Populate(True, "--Select a location--", "")
            If ddlDestLocation.Items.Count = 2 Then ddlDestLocation.SelectedIndex = 1

            ' A new record may only take statuses with DispOrder 0, while an existing record can
            ' show every MovementStatus value.
            ddlStatus.SQLString = "SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'MovementStatus'" & IIf(Request.QueryString("MoveID") <> "", "", " AND DispOrder = 0") & " ORDER BY DispOrder"
            ddlStatus.ConnectionString = ConnStr
            ddlStatus.Populate()

            If Request.QueryString("MoveID") <> "" Then
                txtMoveID.Text = Server.UrlDecode(Request.QueryString("MoveID"))
                txtMoveID.ReadOnly = True

                btnUpdate.Text = "Update"
                ' In edit mode the type row is hidden, so an existing record's type cannot be
                ' changed from this form.
                trType.Style.Add("display", "none")
                LoadData()
            Else
                If ddlStatus.Items.Count = 2 Then ddlStatus.SelectedIndex = 1
                btnUpdate.Text = "Save"
                txtDate.xDate = Now()
                trType.Style.Add("display", "table-row")
                SetDisplayRows()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the master record into the form; the local strings are passed to GetMovementMaster and
    ''' then read back, so the call is expected to fill them.
    ''' </summary>
    Private Sub LoadData()
        Dim sSrcLocation As String = ""
        Dim sDestLocation As String = ""
        Dim sMoveType As String = ""
        Dim sStatus As String = ""
        Dim sRoleID As String = ""
        Dim sDate As String = ""

        GetMovementMaster(txtMoveID.Text, sDate, sSrcLocation, txtSubLocation.Text, sMoveType, sStatus, litMoveIDRef.Text, txtRefID.Text, txtOrderNo.Text, Nothing, Nothing, Nothing, txtRemarks.Text, sRoleID, txtAddress.Text, Nothing, lblError.Text)

        txtDate.xDate = NZDate(sDate)
        AssignDDLValue(sSrcLocation, ddlLocation, , , , True)
        AssignDDLValue(sStatus, ddlStatus, , , , True)
        txtRoleID.RoleID = NZInt(sRoleID)

        ' An outward record that carries a reference ID is shown as an inter-campus transfer, and
        ' its destination location and sub-location are read from the referenced record.
        If litMoveIDRef.Text <> "" And sMoveType = "O" Then
            AssignDDLValue("T", ddlType, , , , True)
            GetMovementMaster(litMoveIDRef.Text, Nothing, sDestLocation, txtDestSubLocation.Text, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, lblError.Text)
            AssignDDLValue(sDestLocation, ddlDestLocation, , , , True)
        Else
            AssignDDLValue(sMoveType, ddlType, , , , True)
        End If

        SetDisplayRows()
        ' Fields stay editable only while the status is "P" or the user is an inventory admin;
        ' otherwise the save button is hidden as well.
        EnableControls(ddlStatus.SelectedValue = "P" Or IsInventoryAdmin())
    End Sub

    ''' <summary>
    ''' Neither the type dropdown nor the ID field is changed here, because their state is set by
    ''' Page_Load.
    ''' </summary>
    Private Sub EnableControls(ByVal bEnable As Boolean)
        txtOrderNo.ReadOnly = Not bEnable
        txtSubLocation.ReadOnly = Not bEnable
        txtDestSubLocation.ReadOnly = Not bEnable
        txtRefID.ReadOnly = Not bEnable
        txtRemarks.ReadOnly = Not bEnable
        txtAddress.ReadOnly = Not bEnable
        txtRoleID.Enabled = bEnable
        txtDate.ReadOnly = Not bEnable
        ddlLocation.Enabled = bEnable
        ddlDestLocation.Enabled = bEnable
        ddlStatus.Enabled = bEnable
        btnUpdate.Visible = bEnable
    End Sub

    ''' <summary>
    ''' Every optional row is hidden first and then shown again per type, so switching types never
    ''' leaves rows from the previous type; an unmatched type shows only the source row labelled
    ''' "Location:".
    ''' </summary>
    Private Sub SetDisplayRows()
        trDest.Visible = False
        trRef.Visible = False
        trOrder.Visible = False
        trRcpt.Visible = False
        trAdd.Visible = False

        lblSrc.Text = "Location:"

        Select Case UCase(ddlType.SelectedValue)
            Case "O" 'Outward Movement
                trRef.Visible = True
                trOrder.Visible = True
                trRcpt.Visible = True
                trAdd.Visible = True
            Case "T" 'Inter Campus Movement
                trDest.Visible = True
                lblSrc.Text = "Source:"
                trRef.Visible = True
                trOrder.Visible = True
            Case "I" 'Inward Movement
                trRef.Visible = True
                trOrder.Visible = True
            Case "A" 'Adjustment
                trRef.Visible = True
                trOrder.Visible = True
        End Select
    End Sub

    Private Sub ddlType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlType.SelectedIndexChanged
        SetDisplayRows()
    End Sub

    Private Sub txtRoleID_OnChange(ByVal Sender As Object, ByVal E As EventArgs) Handles txtRoleID.OnChange
        ' Fills the address box from the selected role's details, then moves the browser focus to
        ' it.
        GetRoleDetails(txtRoleID.RoleID, , , , , , , , , , , , , , , , txtAddress.Text, , , , , , , , , , , , , , , , , , lblError.Text)
        ClientScript.RegisterStartupScript(Me.Page.GetType, "focusaddress", "<script>document.getElementById('txtAddress').focus();</script>")
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        On Error Resume Next
        If Not DataOK() Then Return

        ' The ID field is read-only only after an existing record was loaded in Page_Load, and
        ' that flag is carried across postbacks in view state, so it marks edit mode.
        If txtMoveID.ReadOnly Then
            Select Case UCase(ddlType.SelectedValue)
                Case "T"
                    UpdateMovementMasterDoubleEntry(txtMoveID.Text, litMoveIDRef.Text, Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, txtSubLocation.Text, ddlDestLocation.SelectedValue, txtDestSubLocation.Text, ddlStatus.SelectedValue, txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, ddlType.SelectedValue, lblError.Text)
                Case "I"
                    If litMoveIDRef.Text <> "" Then
                        ' An inward record with a reference is the receiving half of a transfer,
                        ' so the reference ID goes first and the chosen location fills the
                        ' destination slot, with no source given.
                        UpdateMovementMasterDoubleEntry(litMoveIDRef.Text, txtMoveID.Text, Format(txtDate.xDate, "d MMM yyyy"), Nothing, Nothing, ddlLocation.SelectedValue, txtDestSubLocation.Text, ddlStatus.SelectedValue, txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, ddlType.SelectedValue, lblError.Text)
                    Else
                        UpdateMovementMaster(txtMoveID.Text, Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, txtSubLocation.Text, ddlType.SelectedValue, ddlStatus.SelectedValue, , txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, txtRoleID.RoleID, txtAddress.Text, , ddlType.SelectedValue, lblError.Text)
                    End If
                Case "O"
                    UpdateMovementMaster(txtMoveID.Text, Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, txtSubLocation.Text, ddlType.SelectedValue, ddlStatus.SelectedValue, , txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, txtRoleID.RoleID, txtAddress.Text, , ddlType.SelectedValue, lblError.Text)
                Case "A"
                    If litMoveIDRef.Text <> "" Then
                        UpdateMovementMasterDoubleEntry(litMoveIDRef.Text, txtMoveID.Text, Format(txtDate.xDate, "d MMM yyyy"), Nothing, Nothing, ddlLocation.SelectedValue, txtDestSubLocation.Text, ddlStatus.SelectedValue, txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, ddlType.SelectedValue, lblError.Text)
                    Else
                        UpdateMovementMaster(txtMoveID.Text, Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, txtSubLocation.Text, ddlType.SelectedValue, ddlStatus.SelectedValue, , txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, txtRoleID.RoleID, txtAddress.Text, , ddlType.SelectedValue, lblError.Text)
                    End If
            End Select

            ' Success is confirmed only when no call wrote an error message.
            If lblError.Text = "" Then
                JSAlert(Page, "Movement record updated successfully.")
                RefreshParent(Page)
            End If
        Else
            If Trim(txtMoveID.Text) = "" Then
                ' A blank ID is replaced by the next generated ID, and the reference ID is filled
                ' by the same call.
                GetNextMovementID(ddlType.SelectedValue, txtMoveID.Text, litMoveIDRef.Text)
            Else
                Dim sCurMovID As String = String.Empty
                Dim sCurMovIDRef As String = String.Empty
                ' The generated next ID is fetched only for comparison, to tell whether the user
                ' typed their own ID.
                GetNextMovementID(ddlType.SelectedValue, sCurMovID, sCurMovIDRef)

                If txtMoveID.Text <> sCurMovID Then
                    ' Suffixes are added to a user-typed ID unless it already has one, for example
                    ' "ABC" with type "T" becomes "ABC-TO" with reference "ABC-TI", and with type
                    ' "O" it becomes "ABC-SO", while "ABC-SO" typed for type "O" is left as it is.
                    If Right(txtMoveID.Text, 3) <> "-S" & ddlType.SelectedValue And Right(txtMoveID.Text, 3) <> "-TO" Then
                        Select Case ddlType.SelectedValue
                            Case "T"
                                litMoveIDRef.Text = txtMoveID.Text & "-TI"
                                txtMoveID.Text = txtMoveID.Text & "-TO"
                            Case Else
                                txtMoveID.Text = txtMoveID.Text & "-S" & ddlType.SelectedValue
                        End Select
                    End If
                End If
            End If

            Select Case UCase(ddlType.SelectedValue)
                Case "O"
                    CreateMovementMaster(txtMoveID.Text, Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, txtSubLocation.Text, ddlType.SelectedValue, ddlStatus.SelectedValue, , txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, txtRoleID.RoleID, txtAddress.Text, , ddlType.SelectedValue, lblError.Text)
                Case "I"
                    CreateMovementMaster(txtMoveID.Text, Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, txtSubLocation.Text, ddlType.SelectedValue, ddlStatus.SelectedValue, , txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, , , , ddlType.SelectedValue, lblError.Text)
                Case "T"
                    ' A transfer is stored as a linked pair, the outgoing ID plus its reference,
                    ' covering source and destination together.
                    CreateMovementMasterDoubleEntry(txtMoveID.Text, litMoveIDRef.Text, txtDate.xDate, ddlLocation.SelectedValue, txtSubLocation.Text, ddlDestLocation.SelectedValue, txtDestSubLocation.Text, ddlStatus.SelectedValue, txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, ddlType.SelectedValue, lblError.Text)
                Case "A"
                    CreateMovementMaster(txtMoveID.Text, Format(txtDate.xDate, "d MMM yyyy"), ddlLocation.SelectedValue, txtSubLocation.Text, ddlType.SelectedValue, ddlStatus.SelectedValue, , txtRefID.Text, txtOrderNo.Text, , , , txtRemarks.Text, , , , ddlType.SelectedValue, lblError.Text)
            End Select
            If lblError.Text = "" Then
                JSAlert(Page, "Movement record saved successfully.")
                ' After a save, the new record opens in the movement viewer in the top window,
                ' with the ID URL-encoded in the query string.
                ClientScript.RegisterClientScriptBlock(Me.Page.GetType, "movementredirect", "<script>" & IGWebAppSecure.Main.JSPopupWindowCall("MovementViewer.htm?MoveID=" & Server.UrlEncode(txtMoveID.Text) & "&Key=2", "_top", 0, 0, False, False, False, True) & "</script>")
                RefreshParent(Page)
            End If
        End If
    End Sub

    Private Function DataOK() As Boolean
        Return True
    End Function
End Class
