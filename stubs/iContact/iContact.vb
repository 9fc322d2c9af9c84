' Stand-in for the contact book library (iContact): only the members this application calls.
' Roles come from vwCtcPRoles (RoleID, DisplayName, Address, Suburb, State, PostCode, Country).
Imports iControls

Namespace iContact
    Public Module iContact
        ' Fills Address (argument 17) with the role's postal address, one part a line; the other outputs are
        ' not filled by this stand-in. strError gets the reason when the role cannot be read.
        Public Sub GetRoleDetails(ByVal RoleID As Integer, Optional ByRef Arg2 As String = Nothing, Optional ByRef Arg3 As String = Nothing,
                Optional ByRef Arg4 As String = Nothing, Optional ByRef Arg5 As String = Nothing, Optional ByRef Arg6 As String = Nothing,
                Optional ByRef Arg7 As String = Nothing, Optional ByRef Arg8 As String = Nothing, Optional ByRef Arg9 As String = Nothing,
                Optional ByRef Arg10 As String = Nothing, Optional ByRef Arg11 As String = Nothing, Optional ByRef Arg12 As String = Nothing,
                Optional ByRef Arg13 As String = Nothing, Optional ByRef Arg14 As String = Nothing, Optional ByRef Arg15 As String = Nothing,
                Optional ByRef Arg16 As String = Nothing, Optional ByRef Address As String = Nothing, Optional ByRef Arg18 As String = Nothing,
                Optional ByRef Arg19 As String = Nothing, Optional ByRef Arg20 As String = Nothing, Optional ByRef Arg21 As String = Nothing,
                Optional ByRef Arg22 As String = Nothing, Optional ByRef Arg23 As String = Nothing, Optional ByRef Arg24 As String = Nothing,
                Optional ByRef Arg25 As String = Nothing, Optional ByRef Arg26 As String = Nothing, Optional ByRef Arg27 As String = Nothing,
                Optional ByRef Arg28 As String = Nothing, Optional ByRef Arg29 As String = Nothing, Optional ByRef Arg30 As String = Nothing,
                Optional ByRef Arg31 As String = Nothing, Optional ByRef Arg32 As String = Nothing, Optional ByRef Arg33 As String = Nothing,
                Optional ByRef Arg34 As String = Nothing, Optional ByRef strError As String = Nothing)
            Try
                Dim dt As DataTable = StubDb.GetTable("", "SELECT Address, Suburb, State, PostCode, Country FROM vwCtcPRoles WHERE RoleID = @p0", RoleID)
                If dt.Rows.Count = 0 Then
                    strError &= "Contact role " & RoleID & " not found."
                    Return
                End If
                Dim r As DataRow = dt.Rows(0), Lines As New List(Of String)
                For Each s As String In {r("Address") & "", Trim(r("Suburb") & " " & r("State") & " " & r("PostCode")), r("Country") & ""}
                    If Len(Trim(s)) > 0 Then Lines.Add(Trim(s))
                Next
                Address = String.Join(vbCrLf, Lines)
            Catch ex As Exception
                strError &= ex.Message
            End Try
        End Sub
    End Module

    ' A role picker: a list of the roles in vwCtcPRoles (first row "" = none), posting back on change.
    Public Class iContactPickerACTB
        Inherits WebControl
        Implements INamingContainer

        Private ddl As New DropDownList
        Public Event OnChange(ByVal Sender As Object, ByVal E As EventArgs)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Span)
        End Sub

        Protected Overrides Sub CreateChildControls()
            ddl.ID = "ddl"
            ddl.AutoPostBack = True
            AddHandler ddl.SelectedIndexChanged, Sub(s, e) RaiseEvent OnChange(Me, EventArgs.Empty)
            Controls.Add(ddl)
        End Sub

        Private Sub Fill()
            EnsureChildControls()
            If ddl.Items.Count > 0 Then Return
            ddl.DataTextField = "DisplayName"
            ddl.DataValueField = "RoleID"
            ddl.DataSource = StubDb.GetTable("", "SELECT RoleID, DisplayName FROM vwCtcPRoles ORDER BY DisplayName")
            ddl.DataBind()
            ddl.Items.Insert(0, New ListItem("", "0"))
        End Sub

        Public Property RoleID As Integer
            Get
                Fill()
                Return CInt(Val(ddl.SelectedValue))
            End Get
            Set(ByVal value As Integer)
                Fill()
                ddl.ClearSelection()
                Dim li As ListItem = ddl.Items.FindByValue(CStr(value))
                If li IsNot Nothing Then li.Selected = True
            End Set
        End Property

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            Fill()
            ddl.Enabled = Enabled
            ddl.Width = Width
            MyBase.OnPreRender(e)
        End Sub
    End Class
End Namespace
