Imports System.Web.UI.WebControls

''' <summary>
''' Lets a user add or edit one row of tblInvLookup, holding a description and display order under a
''' category and key taken from the query string. On the first request only, Page_Load sets the
''' heading, keeps the URL-encoded Cat value in view state and resolves a category caption, then
''' LoadData decides whether the key is typed, shown read-only or generated, and fills in existing
''' values. On postback, btnSave_Click reads that view-state category and the key label, and sends
''' the row to UpdateSetting when a Key is in the query string, or to InsertSetting after a
''' duplicate check.
''' </summary>
Public Class EditiInvMgmtSetting
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        If Not IsPostBack Then
            ' A non-empty Key query value means edit mode, giving "Edit Setting"; otherwise the
            ' heading is "Add Setting".
            lblLabel.Text = IIf(Len(Request.QueryString("Key")) > 0, "Edit ", "Add ") & "Setting"

            ' The encoded form is what every later query uses as LookupCat, so a Cat of "a b" is
            ' stored and matched as "a+b".
            If Len(Request.QueryString("Cat")) Then
                'dealing with encrypted string
                ViewState("Category") = System.Web.HttpUtility.UrlEncode(Request.QueryString("Cat"))
                lblCategory.Text = NZStr(ExecSQLScalar("SELECT Description FROM tblInvLookup WHERE LookupCat = " & _
                                                       "'LookupEdit' AND LookupKey = " & SQLQuotes(ViewState("Category"), DBType.DBStringN), 240, False, ""), "")
                'If category name is blank show module name
                If Len(lblCategory.Text) = 0 Then
                    ' This fallback drops the LookupCat filter and matches any row whose LookupKey
                    ' equals the category.
                    lblCategory.Text = "Module Details: " & NZStr(ExecSQLScalar("SELECT Description FROM tblInvLookup WHERE LookupKey = " & _
                                                                   SQLQuotes(ViewState("Category"), DBType.DBStringN), 240, False, ""), "")
                End If
            End If
            ' LoadData runs only on the first request, so the save handler relies on the key label
            ' keeping its text across the postback.
            LoadData()
        End If
    End Sub

    Private Sub LoadData()
        Dim strSQL As String = String.Empty
        Dim dtLook As DataTable = Nothing

        ' With no Key, the key is typed and required; with a Key, it is shown read-only in the
        ' label, which the save handler later uses.
        txtKey.Visible = (Len(Request.QueryString("Key")) = 0)
        rfvKey.Enabled = txtKey.Visible
        lblKey.Visible = Not txtKey.Visible
        If Not txtKey.Visible Then
            lblKey.Text = Request.QueryString("Key")
        End If

        'set display order and key defaults

        Select Case NZInt(Request.QueryString("DO"), 0)
            Case 1
                ' In add mode the label is still empty here, so the display-order panel always
                ' shows for DO=1 adds.
                If lblKey.Text <> "LookupEdit" And lblKey.Text <> "ModName" Then
                    pnDispOrder.Visible = True
                    rvDispOrder.Enabled = True
                End If
            ' DO=4 hides the key box and fills the label from GetNextNo over the integer-cast keys
            ' of this category, and it shows the display-order panel.
            Case 4
                txtKey.Visible = False
                lblKey.Visible = Not txtKey.Visible
                rfvKey.Enabled = txtKey.Visible
                pnDispOrder.Visible = Not txtKey.Visible
                lblKey.Text = GetNextNo("CAST(LookupKey AS INT)", "tblInvLookup", "WHERE LookupCat = " & _
                                        SQLQuotes(ViewState("Category"), DBType.DBStringN), 240)
        End Select

        ' Existing values load only in edit mode; if no row matches, both boxes stay blank.
        If Len(Request.QueryString("Key")) Then
            strSQL = "SELECT Description,DispOrder FROM tblInvLookup WHERE LookupCat = " & _
                                SQLQuotes(ViewState("Category"), DBType.DBStringN) & " AND LookupKey = " & _
                                SQLQuotes(lblKey.Text, DBType.DBStringN)

            ' A positive return is taken to mean dtLook has rows, and only the first row is read.
            If ExecSQLDR(strSQL, dtLook, 240, False, "") > 0 Then

                With dtLook.Rows(0)
                    txtDesc.Text = NZStr(.Item(0), "")
                    txtDispOrder.Text = NZInt(.Item(1), 0)
                End With

            End If
        End If


    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        ' Blank or non-numeric input falls back to 0.
        Dim DispOrder As Integer = NZInt(txtDispOrder.Text, 0)
        Dim retVal As Integer

        'check existing record
        If Len(Request.QueryString("Key")) > 0 Then
            retVal = UpdateSetting(ViewState("Category"), lblKey.Text, Trim(txtDesc.Text), DispOrder)
        Else
            ' The check uses the typed key box even when DO=4 inserts the generated label key; any
            ' result other than 1 is treated as an existing key in this category.
            If GetNextNo("COUNT(LookupKey)", "tblInvLookup", "WHERE LookupKey = " & _
                         SQLQuotes(txtKey.Text, DBType.DBStringN) & " AND LookupCat = " & _
                         SQLQuotes(ViewState("Category"), DBType.DBStringN), 240) = 1 Then
                If NZInt(Request.QueryString("DO"), 0) = 4 Then
                    retVal = InsertSetting(ViewState("Category"), lblKey.Text, Trim(txtDesc.Text), DispOrder)
                Else
                    retVal = InsertSetting(ViewState("Category"), Trim(txtKey.Text), Trim(txtDesc.Text), DispOrder)
                End If
            Else
                JSAlert(Me.Page, "Setting with same Key and Category already exists!")
                Exit Sub
            End If
        End If

        ' The Integer result counts as True when non-zero, so with a zero result no message is
        ' shown and the parent is not refreshed.
        If retVal Then
            JSAlert(Me.Page, "Setting Saved Successfully")
            RefreshParent(Me.Page, "1", True)
        End If

    End Sub

    ''' <summary>
    ''' Only Description and DispOrder change; category and key select the row and are never
    ''' rewritten.
    ''' </summary>
    Private Function UpdateSetting(ByVal Cat As String, ByVal Key As String, ByVal Description As String, ByVal DispOrder As Integer) As Integer
        Dim strUpdate = String.Empty
        Dim strSql = String.Empty

        AddUpdField(strUpdate, Description, "Description", DBType.DBStringN, True)
        AddUpdField(strUpdate, DispOrder, "DispOrder", DBType.DBNumeric, False)
        'handle updates
        strSql = "UPDATE tblInvLookup SET " _
                    & strUpdate _
                    & " WHERE LookupCat = " _
                    & SQLQuotes(Cat, DBType.DBStringN) _
                    & " AND LookupKey = " _
                    & SQLQuotes(Key, DBType.DBStringN)

        Return ExecSQLNonQuery(strSql, 240, False, "")
    End Function

    ''' <summary>
    ''' Column names and values are added to two parallel lists in the same order, so the INSERT
    ''' pairs each column with its value.
    ''' </summary>
    Private Function InsertSetting(ByVal Cat As String, ByVal Key As String, ByVal Description As String, ByVal DispOrder As Integer) As Integer
        Dim strFields As String = String.Empty
        Dim strValues As String = String.Empty
        Dim strSql As String = String.Empty

        AddInsertField(strFields, strValues, Cat, "LookupCat", DBType.DBStringN)
        AddInsertField(strFields, strValues, Key, "LookupKey", DBType.DBStringN)
        AddInsertField(strFields, strValues, Description, "Description", DBType.DBStringN)
        AddInsertField(strFields, strValues, DispOrder, "DispOrder", DBType.DBNumeric)

        strSql = "INSERT INTO tblInvLookup" _
            & " (" & strFields & ") VALUES(" _
            & strValues & ")"

        Return ExecSQLNonQuery(strSql, 240, False, "")

    End Function

End Class
