' Handles a web form for creating or editing a sales list master record. On first load it fills
' the three dropdowns and sets default values. If the query string carries a numeric SLID, it
' keeps that ID in ViewState and loads the record into the controls. Saving validates the input,
' fills in blank defaults and formats the dates. It then updates the record when ViewState holds
' an SLID, or creates one and stores the new ID.
Imports PeterBlum.PetersDatePackage.DateTextBox
Imports System.Web.UI

Public Class SalesListEntry
    Inherits System.Web.UI.Page

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        '
        ' Required by the Web Form Designer.
        ' 
        InitializeComponent()
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared on every request so that the success check after saving only sees messages from
        ' this postback.
        lblError.Text = ""

        ' Set on postbacks too, before the date controls are read during save.
        txtFrom.xDateTimeFormatInfo = DTFI
        txtTo.xDateTimeFormatInfo = DTFI

        If Not IsPostBack Then

            ' A new list starts from today; LoadData replaces this only when the stored From date
            ' is valid.
            txtFrom.xDate = Now

            'populate the drop down list(s)
            PopulateDropDownLists()

            txtTarget.Text = DefaultSalesListTarget

            ' A missing or non-numeric SLID leaves ViewState empty, so saving creates a new
            ' record.
            If IsNumeric(Request.QueryString("SLID")) Then
                ViewState("SLID") = NZInt(Request.QueryString("SLID"), 0)
                'load the existing data
                LoadData()
            End If
        End If
    End Sub
    Private Sub PopulateDropDownLists()
        ddlType.ConnectionString = ConnStr
        ddlType.Populate(True, "--Select a type--", "")
        ddlLocation.ConnectionString = ConnStr
        ddlLocation.Populate(True, "--Any Location--", "")
        ddlTags.ConnectionString = ConnStr
        ddlTags.Populate(True, "--Any Contact Group--", "")
    End Sub
    Private Sub LoadData()
        Dim strType As String, strLocation As String, strTagID As String
        Dim dtFrom As String, dtTo As String


        ' The locals start empty so that unset dates fail IsDate below and leave the date controls
        ' unchanged.
        strType = ""
        strLocation = ""
        strTagID = ""
        dtFrom = ""
        dtTo = ""

        GetSalesListMaster(ViewState("SLID"), txtDesc.Text, strType, strLocation, strTagID, dtFrom, dtTo, txtPriority.Text, txtTarget.Text, lblError.Text)

        AssignDDLValue(strType, ddlType, , , -1, True)
        AssignDDLValue(strLocation, ddlLocation, , , -1, True)
        AssignDDLValue(strTagID, ddlTags, , , -1, True)


        If IsDate(dtFrom) Then
            txtFrom.xDate = CDate(dtFrom)
        End If
        If IsDate(dtTo) Then
            txtTo.xDate = CDate(dtTo)
        End If

    End Sub
    ''' <summary>
    ''' Starts from the page validators' result, then adds its own checks; each failure appends a
    ''' message, so every problem shows at once.
    ''' </summary>
    Private Function DataOk() As Boolean
        Page.Validate()
        DataOk = Page.IsValid

        If Trim(txtDesc.Text) = "" Then
            lblError.Text &= "Description is required.<br>"
            DataOk = False
        End If

        If ddlType.SelectedValue = "" Then
            lblError.Text &= "Type is required.<br>"
            DataOk = False
        End If

        ' A blank priority is allowed here because saving turns it into 0.
        If Trim(txtPriority.Text) <> "" Then
            If Not IsNumeric(Trim(txtPriority.Text)) Then
                lblError.Text &= "Priority only allows numbers.<br>"
                DataOk = False
            End If
        End If
    End Function


    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click

        If DataOk() Then
            Dim dtFrom As String = String.Empty
            Dim dtTO As String = String.Empty
            Dim SLID As Integer

            If Trim(txtTarget.Text) = "" Then
                txtTarget.Text = DefaultSalesListTarget
            End If

            If Trim(txtPriority.Text) = "" Then
                txtPriority.Text = 0
            End If


            If Not txtFrom.xIsEmpty Then
                ' Dates go out as text such as "5 Mar 2024"; an empty control sends an empty
                ' string.
                dtFrom = Format(txtFrom.xDate, "d MMM yyyy")
            End If

            If Not txtTo.xIsEmpty Then
                dtTO = Format(txtTo.xDate, "d MMM yyyy")
            End If

            ' After a create, the returned ID is stored so that a second save updates the same
            ' record instead of inserting another.
            If IsNumeric(ViewState("SLID")) Then

                UpdateSalesListMaster(ViewState("SLID"), Trim(txtDesc.Text), ddlType.SelectedValue, ddlLocation.SelectedValue, ddlTags.SelectedValue, dtFrom, dtTO, Trim(txtPriority.Text), Trim(txtTarget.Text), lblError.Text)

            Else
                SLID = CreateSalesListMaster(Trim(txtDesc.Text), ddlType.SelectedValue, ddlLocation.SelectedValue, ddlTags.SelectedValue, dtFrom, dtTO, Trim(txtPriority.Text), Trim(txtTarget.Text), lblError.Text)
                ViewState("SLID") = SLID
            End If

            ' Runs only when neither validation nor the data call left error text.
            If lblError.Text = "" Then
                JSAlert(Page, "Sales List saved successfully.")
                RefreshParent(Page, "1")
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script type='text/javascript'>self.close();</script>")
                LoadData()
            End If
        End If
    End Sub
End Class
