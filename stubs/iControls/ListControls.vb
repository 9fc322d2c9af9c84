' Stand-in for iControls' data-bound iDropDownList and iRadioButtonList: only the members this application calls.
Namespace iControls
    Friend Module ListFill
        ' Runs SQL and binds it; without DataValueField/DataTextField the first column is the value and the
        ' second (or the first) the text. AddRow puts (RowDescription, RowKey) first.
        Function Populate(ByVal lc As ListControl, ByVal ConnStr As String, ByVal Sql As String, ByVal AddRow As Boolean, ByVal RowDescription As String, ByVal RowKey As String) As Boolean
            Try
                Dim dt As DataTable = StubDb.GetTable(ConnStr, Sql)
                If Len(lc.DataValueField) = 0 Then lc.DataValueField = dt.Columns(0).ColumnName
                If Len(lc.DataTextField) = 0 Then lc.DataTextField = dt.Columns(Math.Min(1, dt.Columns.Count - 1)).ColumnName
                lc.DataSource = dt
                lc.DataBind()
                If AddRow Then lc.Items.Insert(0, New ListItem(RowDescription, RowKey))
                Return True
            Catch ex As Exception
                Diagnostics.Trace.WriteLine("iControls.Populate: " & ex.Message)
                Return False
            End Try
        End Function
    End Module

    Public Class iDropDownList
        Inherits DropDownList
        Public Property ConnectionString As String
            Get
                Return CStr(ViewState("CS"))
            End Get
            Set(ByVal value As String)
                ViewState("CS") = value
            End Set
        End Property
        Public Property SQLString As String
            Get
                Return CStr(ViewState("SQL"))
            End Get
            Set(ByVal value As String)
                ViewState("SQL") = value
            End Set
        End Property
        Public Function Populate(Optional ByVal AddRow As Boolean = False, Optional ByVal RowDescription As String = "", Optional ByVal RowKey As String = "") As Boolean
            Return ListFill.Populate(Me, ConnectionString, SQLString, AddRow, RowDescription, RowKey)
        End Function
        ' Rendered with the disabled attribute when not Enabled (Mono only adds a CSS class).
        Public Overrides ReadOnly Property SupportsDisabledAttribute As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    Public Class iRadioButtonList
        Inherits RadioButtonList
        Public Property ConnectionString As String
            Get
                Return CStr(ViewState("CS"))
            End Get
            Set(ByVal value As String)
                ViewState("CS") = value
            End Set
        End Property
        Public Property SQLString As String
            Get
                Return CStr(ViewState("SQL"))
            End Get
            Set(ByVal value As String)
                ViewState("SQL") = value
            End Set
        End Property
        Public Function Populate(Optional ByVal AddRow As Boolean = False, Optional ByVal RowDescription As String = "", Optional ByVal RowKey As String = "") As Boolean
            Return ListFill.Populate(Me, ConnectionString, SQLString, AddRow, RowDescription, RowKey)
        End Function
        ' Items with Enabled = False are rendered disabled (Mono's RadioButtonList ignores ListItem.Enabled).
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim sw As New IO.StringWriter, s As String
            MyBase.Render(New HtmlTextWriter(sw))
            s = sw.ToString()
            For i As Integer = 0 To Items.Count - 1
                If Not Items(i).Enabled Then s = s.Replace("<input id=""" & ClientID & "_" & i & """", "<input disabled=""disabled"" id=""" & ClientID & "_" & i & """")
            Next
            writer.Write(s)
        End Sub
    End Class
End Namespace
