' Renders an inventory item picker: an autocomplete textbox that suggests items from a database
' view, plus two image buttons that open ItemViewer.htm in a popup, one to add a new item and one
' to view the selected one. Most public properties pass straight through to the child controls,
' while TableName, CookieID and ShowID are kept in view state. OnInit builds the query source and
' display expression and fills in default images and popup sizes. OnPreRender sets the button URLs
' and the extra "add new item" row, and Render links the buttons to the client script object. The
' textbox's Change event is re-raised as OnChange.
Imports System.Configuration
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports iControls

<ToolboxData("<{0}:iInvMgmtItemPickerACTB runat=server></{0}:iInvMgmtItemPickerACTB>"), DefaultProperty("SKU")> _
Public Class iInvMgmtItemPickerACTB
    Inherits System.Web.UI.WebControls.WebControl
    Implements System.Web.UI.INamingContainer

    ''' <summary>
    ''' Declared WithEvents, but its Change event is wired with AddHandler in CreateChildControls.
    ''' The suggestions, the selected key and the client script object all come from this child.
    ''' </summary>
    Private WithEvents actb As New AdvAutoCompleteTextBox
    Private imgAdd As New IGWebAppSecure.RedirectImageButton
    Private imgView As New IGWebAppSecure.RedirectImageButton
    ''' <summary>
    ''' Read from the BizSense connection string when the control is constructed and handed to the
    ''' textbox in OnInit. A missing entry makes ConnectionStrings return Nothing, so construction
    ''' fails.
    ''' </summary>
    Dim connStr As String = ConfigurationManager.ConnectionStrings("BizSense").ConnectionString

    <Bindable(True), Category("Behavior")> _
    Public Property AutoPostBack() As Boolean
        Get
            ' As in the other pass-through properties, EnsureChildControls runs first so the child
            ' has its ID and is in Controls before it is read or written.
            EnsureChildControls()
            Return actb.AutoPostBack
        End Get
        Set(ByVal Value As Boolean)
            EnsureChildControls()
            actb.AutoPostBack = Value
        End Set
    End Property

    <Bindable(False), Category("Data")> _
    Public Property Text() As String
        Get
            EnsureChildControls()
            Return actb.Text
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            actb.Text = Value
        End Set
    End Property

    <Bindable(False), Category("Data")> _
    Public Property SKU() As String
        Get
            EnsureChildControls()
            ' The selected item's SKU is the textbox's key field, and Render uses it to show or
            ' hide the view button.
            Return actb.KeyField
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            actb.KeyField = Value
        End Set
    End Property

    <Bindable(True), Category("Misc")> _
    Public Property CookieID() As String
        Get
            On Error Resume Next
            EnsureChildControls()
            ' Falls back to the control's own ID when no cookie ID was set or it is empty, so the
            ' popup query string still carries a cid value.
            If ViewState("CID") Is Nothing Then Return ID
            If ViewState("CID") = "" Then Return ID
            Return ViewState("CID")
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            EnsureChildControls()
            ViewState("CID") = Value
        End Set
    End Property

    <Bindable(False), Category("Appearance")> _
    Public ReadOnly Property HiddenFieldClientID() As String
        Get
            EnsureChildControls()
            Return actb.hfld_ClientID
        End Get
    End Property

    <Bindable(True), Category("Behavior")> _
    Public Property ShowID() As Boolean
        Get
            On Error Resume Next
            ' Kept in view state. When it is true, OnInit appends the SKU to the display
            ' expression and the popup query string sends shid=1.
            Return ViewState("ShowID")
            Return True
        End Get
        Set(ByVal Value As Boolean)
            ViewState("ShowID") = Value
        End Set
    End Property

    <Bindable(False), Category("Appearance")> _
    Public ReadOnly Property TextboxClientID() As String
        Get
            EnsureChildControls()
            Return actb.Actb_ClientID
        End Get
    End Property

    <Bindable(True), Category("Behavior")> _
    Public Property Visible() As Boolean
        Get
            ' Shadows the base Visible: hiding sets CSS display to none instead of dropping the
            ' control from the output, so the textbox, the buttons and their script are still
            ' rendered to the page.
            Return IIf(Style("Display") = "none", False, True)
        End Get
        Set(ByVal Value As Boolean)
            Style("Display") = IIf(Value, "", "none")
        End Set
    End Property

    <Bindable(True), Category("Appearance")> _
    Public Property PickerAddVisible() As Boolean
        Get
            EnsureChildControls()
            Return imgAdd.Visible
        End Get
        Set(ByVal Value As Boolean)
            EnsureChildControls()
            imgAdd.Visible = Value
        End Set
    End Property

    <Bindable(True), Category("Appearance")> _
    Public Property PickerViewVisible() As Boolean
        Get
            EnsureChildControls()
            Return imgView.Visible
        End Get
        Set(ByVal Value As Boolean)
            EnsureChildControls()
            imgView.Visible = Value
        End Set
    End Property

    <Bindable(False), Category("Appearance")> _
    Public Property PickerAddPHeight() As Integer
        Get
            EnsureChildControls()
            Return imgAdd.PHeight
        End Get
        Set(ByVal Value As Integer)
            EnsureChildControls()
            imgAdd.PHeight = Value
        End Set
    End Property

    <Bindable(False), Category("Appearance")> _
    Public Property PickerAddPWidth() As Integer
        Get
            EnsureChildControls()
            Return imgAdd.PWidth
        End Get
        Set(ByVal Value As Integer)
            EnsureChildControls()
            imgAdd.PWidth = Value
        End Set
    End Property

    <Bindable(False), Category("Appearance")> _
    Public Property PickerViewPHeight() As Integer
        Get
            EnsureChildControls()
            Return imgView.PHeight
        End Get
        Set(ByVal Value As Integer)
            EnsureChildControls()
            imgView.PHeight = Value
        End Set
    End Property

    <Bindable(False), Category("Appearance")> _
    Public Property PickerViewPWidth() As Integer
        Get
            EnsureChildControls()
            Return imgView.PWidth
        End Get
        Set(ByVal Value As Integer)
            EnsureChildControls()
            imgView.PWidth = Value
        End Set
    End Property

    <Bindable(False), Category("DataBase")> _
    Public Property Match() As iControls.AdvAutoCompleteTextBox.Matching
        Get
            EnsureChildControls()
            Return actb.Match
        End Get
        Set(ByVal Value As iControls.AdvAutoCompleteTextBox.Matching)
            EnsureChildControls()
            actb.Match = Value
        End Set
    End Property

    <Bindable(False), Description("Define the number of results returned. Default is 10"), Category("DataBase")> _
    Public Property ResultReturn() As Integer
        Get
            EnsureChildControls()
            Return actb.ResultReturn
        End Get
        Set(ByVal Value As Integer)
            EnsureChildControls()
            actb.ResultReturn = Value
        End Set
    End Property

    <Bindable(False), Category("DataBase"), Description("Define the field for the display to draw from.")> _
    Public Property DisplayField As String
        Get
            EnsureChildControls()
            Return actb.strDisplay
        End Get
        Set(value As String)
            EnsureChildControls()
            actb.strDisplay = value
        End Set
    End Property

    <Bindable(False), Category("DataBase"), Description("Define the view/table for the display to draw from.")> _
    Public Property TableName As String
        Get
            EnsureChildControls()
            ' Kept in view state rather than on the textbox, because OnInit reads it to build the
            ' FROM clauses. An empty value means the item master view.
            Return ViewState("tblName")
        End Get
        Set(value As String)
            EnsureChildControls()
            ViewState("tblName") = value
        End Set
    End Property

    <Bindable(False), Category("Appearance")> _
    Public Property NoSelectionCssClass() As String
        Get
            EnsureChildControls()
            Return actb.NoSelectionCssClass
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            actb.NoSelectionCssClass = Value
        End Set
    End Property

    <Bindable(False), Category("Appearance")> _
    Public Property ItemSelectedCssClass() As String
        Get
            EnsureChildControls()
            Return actb.ItemSelectedCssClass
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            actb.ItemSelectedCssClass = Value
        End Set
    End Property

    <Bindable(False), Category("Appearance")> _
    Public Property ListItemCssClass() As String
        Get
            EnsureChildControls()
            Return actb.ListItemCssClass
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            actb.ListItemCssClass = Value
        End Set
    End Property

    <Bindable(False), Category("Appearance")> _
    Public Property ListItemHoverCssClass() As String
        Get
            EnsureChildControls()
            Return actb.ListItemHoverCssClass
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            actb.ListItemHoverCssClass = Value
        End Set
    End Property

    Public Overrides Property Width() As Unit
        Get
            EnsureChildControls()
            ' Width and height are applied to the textbox, not to the outer element.
            Return actb.Width
        End Get
        Set(ByVal Value As Unit)
            EnsureChildControls()
            actb.Width = Value
        End Set
    End Property

    Public Overrides Property Height() As Unit
        Get
            EnsureChildControls()
            Return actb.Height
        End Get
        Set(ByVal Value As Unit)
            EnsureChildControls()
            actb.Height = Value
        End Set
    End Property

    Private Sub actb_Change(ByVal Sender As Object, ByVal E As EventArgs)
        ' Re-raises the textbox's change as this control's OnChange, with the picker as sender and
        ' empty event args in place of the original ones.
        Change(EventArgs.Empty)
    End Sub

    Public Event OnChange(ByVal Sender As Object, ByVal E As EventArgs)

    Protected Sub Change(ByVal e As EventArgs)
        RaiseEvent OnChange(Me, e)
    End Sub

    Protected Overrides Sub CreateChildControls()
        ' Short fixed IDs give predictable client IDs under this naming container, and Render and
        ' the popup query string rely on them.
        actb.ID = "actb"
        AddHandler actb.Change, AddressOf actb_Change
        Controls.Add(actb)

        imgAdd.ID = "imgadd"
        imgAdd.Redirect = True
        imgAdd.AutoPostBack = False
        imgAdd.IsPopup = True
        imgAdd.Resizable = True
        imgAdd.Scrollable = True
        imgAdd.Statusbar = True
        ' The add button starts hidden by CSS. Unlike the view button, Render never changes this.
        imgAdd.Style.Add("display", "none")
        ' Neither button triggers page validation when clicked.
        imgAdd.CausesValidation = False
        Controls.Add(imgAdd)

        imgView.ID = "imgview"
        imgView.Redirect = True
        imgView.AutoPostBack = False
        imgView.IsPopup = True
        imgView.Resizable = True
        imgView.Scrollable = True
        imgView.Statusbar = True
        imgView.CausesValidation = False
        Controls.Add(imgView)
    End Sub

    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
        On Error Resume Next
        EnsureChildControls()

        ' Gives the client-side object named by JsID references to both button elements as
        ' AddNewBtn and ViewBtn. This needs the buttons' final client IDs, so it is done at render
        ' time.
        actb.AppendScript = actb.JsID & ".AddNewBtn = document.getElementById('" & imgAdd.ClientID & "');" & actb.JsID & ".ViewBtn = document.getElementById('" & imgView.ClientID & "');"
        ' The view button shows only when an SKU is selected. For example, SKU "A100" gives
        ' display "" while an empty SKU gives "none".
        imgView.Style("display") = IIf(SKU <> "", "", "none")
        MyBase.Render(output)
    End Sub

    Private Function PopUpQueryString() As String
        EnsureChildControls()

        ' The result is spliced into a single-quoted JavaScript literal: the Desc part closes the
        ' quote, appends the escaped textbox value at click time and reopens the quote. For
        ' example, with AutoPostBack on, ShowID off and no cookie ID, a control with ID picker1
        ' yields tid=<tb>&hid=<hf>&PB=y:<pb>&shid=0&cid=picker1&Desc='+escape(<tb>.value)+'.
        Return "tid=" & TextboxClientID & _
                            "&hid=" & HiddenFieldClientID & IIf(AutoPostBack, "&PB=y:" & actb.PBbtn_ClientID, "") & _
                            "&shid=" & IIf(ShowID, 1, 0) & _
                            "&cid=" & CookieID & _
                            "&Desc='+escape(" & actb.Actb_ClientID & ".value)+'"
    End Function

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        EnsureChildControls()

        actb.ScriptPath = "~/Scripts/iInvMgmtACTB.js"
        actb.connStr = connStr

        ' Without a TableName, suggestions come from the item master view, shown as ItemDesc unless
        ' DisplayField is set. A custom TableName needs DisplayField, or an exception is thrown.
        If Len(actb.strDisplay) = 0 And Len(TableName) = 0 Then
            actb.strDisplay = "ItemDesc"
            actb.strFrom = "vwINVItemMaster IM"
            actb.strDirectAssignFrom = "vwINVItemMaster IM"
        Else
            ' A custom source without a display field is rejected here during init, before any
            ' query is built.
            If Len(actb.strDisplay) = 0 Then Throw New Exception("DisplayField is required as it is currently drawing data from custom view/table.")
            ' The alias IM is added to the table so the key field IM.SKU and the display expression
            ' still resolve.
            actb.strDirectAssignFrom = If(Len(TableName) > 0, TableName, "vwINVItemMaster") + " IM"
            actb.strFrom = If(Len(TableName) > 0, TableName, "vwINVItemMaster") + " IM"
        End If

        ' The key is the SKU from the IM alias, whichever table is used.
        actb.strKeyField = "IM.SKU"
        If ShowID Then
            ' Appends the SKU in parentheses to the SQL display expression. ItemDesc becomes
            ' ItemDesc+' ('+IM.SKU+')', so an item shows as Widget (A100).
            actb.strDisplay &= "+' ('+IM.SKU+')'"
        End If

        imgAdd.CausesValidation = False
        ' With no HTTP context, the default skin path is used; otherwise the image comes from the
        ' SkinPath session value. In both cases this applies only when no ImageUrl was already
        ' set.
        If Web.HttpContext.Current Is Nothing Then
            If Len(imgAdd.ImageUrl) = 0 Then imgAdd.ImageUrl = "~/styles/default/images/add+.gif"
        Else
            If Len(imgAdd.ImageUrl) = 0 Then imgAdd.ImageUrl = ResolveUrl(Web.HttpContext.Current.Session("SkinPath") & "/images/add+.gif")
        End If
        ' A zero size means unset, so each popup defaults to 350 high by 600 wide.
        If PickerAddPHeight = 0 Then PickerAddPHeight = 350
        If PickerAddPWidth = 0 Then PickerAddPWidth = 600

        If Web.HttpContext.Current Is Nothing Then
            If Len(imgView.ImageUrl) = 0 Then imgView.ImageUrl = "~/styles/default/images/find.gif"
        Else
            If Len(imgView.ImageUrl) = 0 Then imgView.ImageUrl = ResolveUrl(Web.HttpContext.Current.Session("SkinPath") & "/images/find.gif")
        End If
        If PickerViewPHeight = 0 Then PickerViewPHeight = 350
        If PickerViewPWidth = 0 Then PickerViewPWidth = 600
    End Sub

    Private Sub SetActbAdditionalRow()
        ' When the add button is visible, the suggestion list gets an extra "add new item" row at
        ' its bottom; otherwise the row text is cleared.
        If PickerAddVisible Then
            actb.AdditionalRowDisplay = "<hr>add new item"
            actb.AdditionalRowPosition = AdvAutoCompleteTextBox.Position.Bottom
        Else
            actb.AdditionalRowDisplay = ""
        End If
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        EnsureChildControls()
        ' The add popup receives the client IDs of this picker's textbox and hidden field, along
        ' with the current text, through PopUpQueryString.
        imgAdd.URL = ResolveUrl("~/iInvMgmt/Inventory/ItemViewer.htm") & "?" & PopUpQueryString
        ' The view URL reads the current key from the client object's GetValue at click time, so
        ' it follows selections made after the page was rendered.
        imgView.URL = ResolveUrl("~/iInvMgmt/Inventory/ItemViewer.htm?SKU='+escape(" & actb.JsID & ".GetValue())+'")
        ' Done in PreRender so it reflects PickerAddVisible as set during page events.
        SetActbAdditionalRow()
    End Sub
End Class
