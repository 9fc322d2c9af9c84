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
    End Class
End Namespace
