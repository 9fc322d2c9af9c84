Imports System.Data.Common
Imports System.Globalization

''' <summary>
''' Data access for the module: runs SQL through the provider that the web.config connection
''' string entry names, and renders values as SQL literals.
''' </summary>
Public Module modData
    Public Enum DBType
        DBStringN
        DBString
        DBNumeric
        DBDate
        DBDateTime
        DBFunction
    End Enum

    Public ConnStr As String = ConfigurationManager.ConnectionStrings("iInvMgmt").ConnectionString
    Public lCmdTimeoutSecs As Integer = 240
    Public EnableLogging As Boolean = False

    Private Function OpenConnection() As DbConnection
        Dim strProvider As String = ConfigurationManager.ConnectionStrings("iInvMgmt").ProviderName
        For Each cs As ConnectionStringSettings In ConfigurationManager.ConnectionStrings
            If cs.ConnectionString = ConnStr AndAlso cs.ProviderName <> "" Then strProvider = cs.ProviderName : Exit For
        Next
        Dim cn As DbConnection = DbProviderFactories.GetFactory(strProvider).CreateConnection()
        cn.ConnectionString = ConnStr
        cn.Open()
        Return cn
    End Function

    Private Function Run(Of T)(strSQL As String, CmdTimeoutSecs As Integer, EnableLogging As Boolean, ByRef strError As String, fn As Func(Of DbCommand, T), ErrValue As T, Optional Params As IList(Of Object) = Nothing) As T
        If EnableLogging Then modLogging.Log("modData", strSQL, SeverityLvl.DebugInfo)
        Try
            Using cn As DbConnection = OpenConnection(), cmd As DbCommand = cn.CreateCommand()
                cmd.CommandText = strSQL
                cmd.CommandTimeout = CmdTimeoutSecs
                For i As Integer = 0 To If(Params Is Nothing, 0, Params.Count) - 1
                    Dim prm As DbParameter = cmd.CreateParameter()
                    prm.ParameterName = "@p" & i
                    prm.Value = Params(i)
                    cmd.Parameters.Add(prm)
                Next
                Return fn(cmd)
            End Using
        Catch ex As Exception
            strError &= ex.Message
            modLogging.Log("modData", ex.Message & " SQL: " & strSQL, SeverityLvl.ErrorNotify)
            Return ErrValue
        End Try
    End Function

    ''' <summary>Fills dt (always a new table) from the first result set; returns its row count, 0 on error. Params are @p0, @p1, ...</summary>
    Public Function ExecSQLDR(strSQL As String, ByRef dt As DataTable, Optional CmdTimeoutSecs As Integer = 240, Optional EnableLogging As Boolean = False, Optional ByRef strError As String = "", Optional Params As IList(Of Object) = Nothing) As Integer
        Dim tbl As New DataTable
        dt = tbl
        Return Run(strSQL, CmdTimeoutSecs, EnableLogging, strError,
            Function(cmd)
                Using rd As DbDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To rd.FieldCount - 1
                        Dim strName As String = rd.GetName(i)
                        If strName = "" OrElse tbl.Columns.Contains(strName) Then strName &= "Column" & (i + 1)
                        tbl.Columns.Add(strName, rd.GetFieldType(i))
                    Next
                    Dim arr(rd.FieldCount - 1) As Object
                    While rd.Read()
                        rd.GetValues(arr)
                        tbl.Rows.Add(arr)
                    End While
                End Using
                Return tbl.Rows.Count
            End Function, 0, Params)
    End Function

    ''' <summary>The first column of the first row; Nothing when there is none or on error. Params are @p0, @p1, ...</summary>
    Public Function ExecSQLScalar(strSQL As String, Optional CmdTimeoutSecs As Integer = 240, Optional EnableLogging As Boolean = False, Optional ByRef strError As String = "", Optional Params As IList(Of Object) = Nothing) As Object
        Return Run(Of Object)(strSQL, CmdTimeoutSecs, EnableLogging, strError, Function(cmd) cmd.ExecuteScalar(), Nothing, Params)
    End Function

    ''' <summary>Returns the rows affected, summed over the batch; 0 on error. Params are @p0, @p1, ...</summary>
    Public Function ExecSQLNonQuery(strSQL As String, Optional CmdTimeoutSecs As Integer = 240, Optional EnableLogging As Boolean = False, Optional ByRef strError As String = "", Optional Params As IList(Of Object) = Nothing) As Integer
        If Trim(strSQL) = "" Then Return 0
        Return Run(strSQL, CmdTimeoutSecs, EnableLogging, strError, Function(cmd) cmd.ExecuteNonQuery(), 0, Params)
    End Function

    ''' <summary>Renders a value as an SQL literal; Nothing, DBNull and empty numbers or dates give NULL.</summary>
    Public Function SQLQuotes(Value As Object, Type As DBType) As String
        If Type = DBType.DBFunction Then Return CStr(Value)
        If Value Is Nothing OrElse IsDBNull(Value) Then Return "NULL"
        Select Case Type
            Case DBType.DBNumeric
                If TypeOf Value Is Boolean Then Return If(CBool(Value), "1", "0")
                If Not IsNumeric(Value) Then Return "NULL"
                Return CDec(Value).ToString(CultureInfo.InvariantCulture)
            Case DBType.DBDate, DBType.DBDateTime
                Dim d As Date
                If TypeOf Value Is Date Then
                    d = CDate(Value)
                ElseIf Not Date.TryParse(CStr(Value), d) AndAlso Not Date.TryParse(CStr(Value), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                    Return "NULL"
                End If
                Return "'" & d.ToString(If(Type = DBType.DBDate, "yyyyMMdd", "yyyy-MM-ddTHH:mm:ss"), CultureInfo.InvariantCulture) & "'"
            Case DBType.DBString
                Return "'" & Replace(CStr(Value), "'", "''") & "'"
            Case Else
                Return "N'" & Replace(CStr(Value), "'", "''") & "'"
        End Select
    End Function

    Public Function NZStr(Value As Object, Optional DefaultValue As String = "") As String
        If Value Is Nothing OrElse IsDBNull(Value) Then Return DefaultValue
        Return CStr(Value)
    End Function

    Public Function NZInt(Value As Object, Optional DefaultValue As Integer = 0) As Integer
        If Value Is Nothing OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return DefaultValue
        Return CInt(Value)
    End Function

    Public Function NZDbl(Value As Object, Optional DefaultValue As Double = 0) As Double
        If Value Is Nothing OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return DefaultValue
        Return CDbl(Value)
    End Function

    Public Function NZDec(Value As Object, Optional DefaultValue As Decimal = 0) As Decimal
        If Value Is Nothing OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return DefaultValue
        Return CDec(Value)
    End Function

    Public Function NZBool(Value As Object, Optional DefaultValue As Boolean = False) As Boolean
        If Value Is Nothing OrElse IsDBNull(Value) Then Return DefaultValue
        Try
            Return CBool(Value)
        Catch
            Return DefaultValue
        End Try
    End Function

    Public Function NZDate(Value As Object, Optional DefaultValue As Date = Nothing) As Date
        If Value Is Nothing OrElse IsDBNull(Value) OrElse Not IsDate(Value) Then Return DefaultValue
        Return CDate(Value)
    End Function

    ''' <summary>Adds a column and its literal to an INSERT's two lists; Nothing, and "" for a text column, are left out (the column takes its default).</summary>
    Public Sub AddInsertField(ByRef strFields As String, ByRef strValues As String, Value As Object, FieldName As String, Type As DBType)
        If Value Is Nothing OrElse ((Type = DBType.DBStringN OrElse Type = DBType.DBString) AndAlso TypeOf Value Is String AndAlso CStr(Value) = "") Then Exit Sub
        strFields &= If(Len(strFields) > 0, ",", "") & FieldName
        strValues &= If(Len(strValues) > 0, ",", "") & SQLQuotes(Value, Type)
    End Sub

    ''' <summary>Adds "Field=literal" to a SET list; Nothing is left out, and "" too unless AllowEmpty.</summary>
    Public Sub AddUpdField(ByRef strUpdate As String, Value As Object, FieldName As String, Type As DBType, AllowEmpty As Boolean)
        If Value Is Nothing OrElse (Not AllowEmpty AndAlso TypeOf Value Is String AndAlso CStr(Value) = "") Then Exit Sub
        strUpdate &= If(Len(strUpdate) > 0, ",", "") & FieldName & "=" & SQLQuotes(Value, Type)
    End Sub

    ''' <summary>Adds a field to a SELECT list when the caller passes a non-Nothing value for it.</summary>
    Public Sub AddSelField(ByRef strFields As String, Value As Object, FieldName As String)
        If Value Is Nothing Then Exit Sub
        strFields &= If(Len(strFields) > 0, ",", "") & FieldName
    End Sub

    ''' <summary>1 + the largest FieldExpr over the rows of TableName that strWhere ("WHERE ...") keeps; 1 when none.</summary>
    Public Function GetNextNo(FieldExpr As String, TableName As String, Optional strWhere As String = "", Optional CmdTimeoutSecs As Integer = 240) As Integer
        Return CInt(Val(NZStr(ExecSQLScalar("SELECT MAX(X) FROM (SELECT " & FieldExpr & " AS X FROM " & TableName & " " & strWhere & ") T", CmdTimeoutSecs)))) + 1
    End Function
End Module
