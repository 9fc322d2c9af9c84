' Stand-in for SQL Server's T-SQL engine: runs the control flow of a batch, sends data statements to MariaDB.
Imports System.Globalization
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports MySqlConnector

Namespace SqlServer
    ''' <summary>
    ''' Statements are walked from the ScriptDom tree, with declarations, SET, IF, blocks, RETURN
    ''' and EXEC run here against Vars, while queries, data changes and DDL are reprinted and sent
    ''' to MariaDB through Cmd, Fetch or Scalar. Unlike SQL Server, where a procedure is a database
    ''' object, CREATE or ALTER of a procedure or function only stores its source text in
    ''' `__tsql_routines`, and CallRoutine reloads, parses and caches that text on each call.
    ''' </summary>
    Friend Class V
        Public Value As Object = DBNull.Value, T As String = "s", NT As Type = GetType(String), Len As Integer = -1
    End Class

    Friend Class ReturnEx
        Inherits Exception
        Public Value As Object
    End Class

    Friend Class Exec
        Friend Shared Inv As CultureInfo = CultureInfo.InvariantCulture
        Private Shared Schema As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
        Private Shared Parsed As New Dictionary(Of String, TSqlStatement)
        Friend Cn As TSqlConnection, Timeout As Integer
        Friend Results As New List(Of RS), Affected As Integer = -1
        Friend Vars As New Dictionary(Of String, V)
        Friend RowCount As Integer, Ident As Object = DBNull.Value
        Private Src As String

        Sub New(c As TSqlConnection, t As Integer)
            Cn = c : Timeout = t
        End Sub

        Shared Function Parse(text As String) As TSqlScript
            Dim errs As IList(Of ParseError) = Nothing
            Dim f = New TSql160Parser(True).Parse(New IO.StringReader(text), errs)
            If errs.Count > 0 Then Throw New Exception(errs(0).Message & " (line " & errs(0).Line & ")")
            Return CType(f, TSqlScript)
        End Function

        Sub Run(text As String)
            If String.IsNullOrWhiteSpace(text) Then Return
            Dim old = Src
            Src = text
            Try
                ' Unlike SQL Server, where a variable lives for one batch, Vars persists across
                ' every GO-separated batch of the text. A RETURN, caught below, also skips all
                ' remaining batches, not just the current one.
                For Each b In Parse(text).Batches
                    For Each s In b.Statements
                        Stmt(s)
                    Next
                Next
            Catch r As ReturnEx
            Finally
                Src = old
            End Try
        End Sub

        Function GetVar(n As String) As V
            Dim v As V = Nothing
            If Not Vars.TryGetValue(n.ToLower(), v) Then Throw New Exception("Must declare the scalar variable """ & n & """.")
            Return v
        End Function

        Shared Function NewVar(dt As DataTypeReference) As V
            Dim v As New V With {.T = TypClass(dt), .NT = NetType(dt)}
            Dim sd = TryCast(dt, SqlDataTypeReference)
            If v.T = "s" AndAlso sd IsNot Nothing AndAlso sd.Parameters.Count > 0 AndAlso TypeOf sd.Parameters(0) Is IntegerLiteral Then v.Len = CInt(sd.Parameters(0).Value)
            If v.T = "s" AndAlso sd IsNot Nothing AndAlso sd.Parameters.Count = 0 Then v.Len = 1
            Return v
        End Function

        Sub Stmt(s As TSqlStatement)
            Select Case True
                Case TypeOf s Is DeclareVariableStatement
                    For Each d In CType(s, DeclareVariableStatement).Declarations
                        Dim v = NewVar(d.DataType)
                        If d.Value IsNot Nothing Then v.Value = Coerce(Eval(d.Value), v)
                        ' Declaring a name already in Vars overwrites it here, whereas SQL Server
                        ' rejects a second DECLARE of the same variable in a batch.
                        Vars(d.VariableName.Value.ToLower()) = v
                    Next
                Case TypeOf s Is SetVariableStatement
                    Dim x = CType(s, SetVariableStatement)
                    Dim v = GetVar(x.Variable.Name)
                    v.Value = Coerce(Eval(x.Expression), v)
                Case TypeOf s Is SelectStatement
                    SelectStmt(CType(s, SelectStatement))
                Case TypeOf s Is InsertStatement, TypeOf s Is UpdateStatement, TypeOf s Is DeleteStatement
                    Dim p As New Printer(Me)
                    Dim sql = p.Statement(s)
                    Using c = Cmd(sql, p.Params)
                        Dim n = c.ExecuteNonQuery()
                        RowCount = n
                        If TypeOf s Is InsertStatement AndAlso c.LastInsertedId > 0 AndAlso n > 0 Then Ident = CDec(c.LastInsertedId)
                        Affected = Math.Max(Affected, 0) + n
                    End Using
                Case TypeOf s Is IfStatement
                    Dim x = CType(s, IfStatement)
                    If Cond(x.Predicate) Then
                        Stmt(x.ThenStatement)
                    ElseIf x.ElseStatement IsNot Nothing Then
                        Stmt(x.ElseStatement)
                    End If
                Case TypeOf s Is BeginEndBlockStatement
                    For Each t In CType(s, BeginEndBlockStatement).StatementList.Statements
                        Stmt(t)
                    Next
                Case TypeOf s Is ReturnStatement
                    Dim x = CType(s, ReturnStatement)
                    Throw New ReturnEx With {.Value = If(x.Expression Is Nothing, CObj(0), Eval(x.Expression))}
                Case TypeOf s Is ExecuteStatement
                    ExecStmt(CType(s, ExecuteStatement).ExecuteSpecification)
                Case TypeOf s Is ProcedureStatementBody, TypeOf s Is FunctionStatementBody
                    Dim n = If(TypeOf s Is ProcedureStatementBody, CType(s, ProcedureStatementBody).ProcedureReference.Name, CType(s, FunctionStatementBody).Name).BaseIdentifier.Value
                    Raw("CREATE TABLE IF NOT EXISTS `__tsql_routines` (name VARCHAR(128) PRIMARY KEY, body LONGTEXT)")
                    ' REPLACE INTO overwrites a routine of the same name, so CREATE over an
                    ' existing procedure or function succeeds here, where SQL Server raises an
                    ' error.
                    Using c = Cmd("REPLACE INTO `__tsql_routines` VALUES (@n, @b)", New Dictionary(Of String, Object) From {{"@n", n.ToLower()}, {"@b", Src.Substring(s.StartOffset, s.FragmentLength)}})
                        c.ExecuteNonQuery()
                    End Using
                Case Else
                    Dim p As New Printer(Me)
                    Raw(p.Ddl(s), p.Params)
                    SyncLock Schema
                        Schema.Clear()
                    End SyncLock
            End Select
        End Sub

        Sub SelectStmt(s As SelectStatement)
            Dim q = TryCast(s.QueryExpression, QuerySpecification)
            If q IsNot Nothing AndAlso q.SelectElements.Any(Function(x) TypeOf x Is SelectSetVariable) Then AssignSelect(q) : Return
            If q IsNot Nothing AndAlso q.FromClause Is Nothing AndAlso q.WhereClause Is Nothing AndAlso q.SelectElements.All(Function(x) TypeOf x Is SelectScalarExpression AndAlso IsLocal(CType(x, SelectScalarExpression).Expression)) Then
                Dim r As New RS, els = q.SelectElements.Cast(Of SelectScalarExpression).ToList()
                r.Names = els.Select(Function(x) If(x.ColumnName Is Nothing, "", x.ColumnName.Value)).ToArray()
                Dim vals = els.Select(Function(x) LocalValue(x.Expression)).ToList()
                r.Types = vals.Select(Function(x) x.NT).ToArray()
                r.Rows.Add(vals.Select(Function(x) x.Value).ToArray())
                Results.Add(r) : RowCount = 1
                Return
            End If
            Dim p As New Printer(Me)
            Dim l = Fetch(p.Query(s.QueryExpression), p.Params)
            RowCount = l(0).Rows.Count
            Results.Add(l(0))
        End Sub

        Shared Function IsLocal(e As ScalarExpression) As Boolean
            Dim f = TryCast(e, FunctionCall)
            Return TypeOf e Is VariableReference OrElse (f IsNot Nothing AndAlso (f.CallTarget IsNot Nothing OrElse f.FunctionName.Value.ToUpper() = "SCOPE_IDENTITY"))
        End Function

        Function LocalValue(e As ScalarExpression) As V
            If TypeOf e Is VariableReference Then Return GetVar(CType(e, VariableReference).Name)
            Dim f = CType(e, FunctionCall)
            If f.CallTarget Is Nothing Then Return New V With {.Value = Ident, .NT = GetType(Decimal)}
            Dim v = NewVar(RetType(f.FunctionName.Value))
            v.Value = CallFunc(f)
            Return v
        End Function

        Sub AssignSelect(q As QuerySpecification)
            Dim sets = q.SelectElements.Cast(Of SelectSetVariable).ToList()
            Dim names = sets.Select(Function(x) x.Variable.Name.ToLower()).ToList()
            Dim refs As New VarRefs
            For Each x In sets
                x.Expression.Accept(refs)
            Next
            Dim p As New Printer(Me)
            Dim pre = "", post = ""
            If refs.Names.Intersect(names).Any() Then
                p.UserVars = names
                pre = "SET " & String.Join(", ", names.Select(Function(n, i) "@u_" & n.Substring(1) & " = " & p.P(GetVar(n).Value))) & "; "
                post = "; SELECT " & String.Join(", ", names.Select(Function(n) "@u_" & n.Substring(1)))
            End If
            Dim l = Fetch(pre & p.Query(q) & post, p.Params)
            RowCount = l(0).Rows.Count
            Dim last = If(post <> "", l.Last().Rows(0), If(RowCount > 0, l(0).Rows(RowCount - 1), Nothing))
            If last Is Nothing Then Return
            For i = 0 To names.Count - 1
                Dim v = GetVar(names(i))
                v.Value = Coerce(last(i), v)
            Next
        End Sub

        Sub ExecStmt(sp As ExecuteSpecification)
            Dim pr = CType(sp.ExecutableEntity, ExecutableProcedureReference)
            CallRoutine(pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value, pr.Parameters.Select(Function(a) Tuple.Create(If(a.Variable Is Nothing, Nothing, a.Variable.Name.ToLower()), a.ParameterValue, a.IsOutput)).ToList())
        End Sub

        Function CallFunc(f As FunctionCall) As Object
            Return CallRoutine(f.FunctionName.Value, f.Parameters.Select(Function(a) Tuple.Create(CStr(Nothing), a, False)).ToList())
        End Function

        Function LoadRoutine(n As String) As TSqlStatement
            Dim txt As Object = Nothing
            Try
                txt = Scalar("SELECT body FROM `__tsql_routines` WHERE name = @n", New Dictionary(Of String, Object) From {{"@n", n.ToLower()}})
            Catch ex As MySqlException
            End Try
            If txt Is Nothing OrElse txt Is DBNull.Value Then Throw New Exception("Could not find stored procedure '" & n & "'.")
            SyncLock Parsed
                Dim s As TSqlStatement = Nothing
                If Not Parsed.TryGetValue(CStr(txt), s) Then
                    s = Parse(CStr(txt)).Batches(0).Statements(0)
                    Parsed(CStr(txt)) = s
                End If
                Return s
            End SyncLock
        End Function

        Function RetType(n As String) As DataTypeReference
            Dim f = TryCast(LoadRoutine(n), FunctionStatementBody)
            Dim r = If(f Is Nothing, Nothing, TryCast(f.ReturnType, ScalarFunctionReturnType))
            Return If(r Is Nothing, Nothing, r.DataType)
        End Function

        Function CallRoutine(n As String, args As List(Of Tuple(Of String, ScalarExpression, Boolean))) As Object
            Dim def = LoadRoutine(n)
            Dim pars As IList(Of ProcedureParameter), body As StatementList, rt As DataTypeReference = Nothing
            If TypeOf def Is ProcedureStatementBody Then
                pars = CType(def, ProcedureStatementBody).Parameters : body = CType(def, ProcedureStatementBody).StatementList
            Else
                Dim fb = CType(def, FunctionStatementBody)
                pars = fb.Parameters : body = fb.StatementList : rt = RetType(n)
            End If
            Dim nv As New Dictionary(Of String, V), outs As New List(Of Tuple(Of String, String))
            For i = 0 To pars.Count - 1
                Dim pp = pars(i), pn = pp.VariableName.Value.ToLower()
                Dim v = NewVar(pp.DataType)
                Dim a = If(i < args.Count AndAlso args(i).Item1 Is Nothing, args(i), args.FirstOrDefault(Function(z) z.Item1 = pn))
                ' A parameter with neither an argument nor a default stays NULL here, whereas SQL
                ' Server refuses the call because the parameter was not supplied.
                If a IsNot Nothing Then
                    v.Value = Coerce(Eval(a.Item2), v)
                    If a.Item3 AndAlso TypeOf a.Item2 Is VariableReference Then outs.Add(Tuple.Create(pn, CType(a.Item2, VariableReference).Name.ToLower()))
                ElseIf pp.Value IsNot Nothing Then
                    v.Value = Coerce(Eval(pp.Value), v)
                End If
                nv(pn) = v
            Next
            Dim sv = Vars, si = Ident, ss = Src
            Vars = nv : Ident = DBNull.Value
            Dim ret As Object = If(rt Is Nothing, CObj(0), DBNull.Value)
            Try
                For Each s In body.Statements
                    Stmt(s)
                Next
            Catch r As ReturnEx
                ret = r.Value
            Finally
                Vars = sv : Ident = si : Src = ss
            End Try
            For Each o In outs
                GetVar(o.Item2).Value = Coerce(nv(o.Item1).Value, GetVar(o.Item2))
            Next
            If rt IsNot Nothing Then Return Coerce(ret, NewVar(rt))
            Return ret
        End Function

        Function Eval(e As ScalarExpression) As Object
            If TypeOf e Is VariableReference Then Return GetVar(CType(e, VariableReference).Name).Value
            If TypeOf e Is StringLiteral Then Return CType(e, StringLiteral).Value
            If TypeOf e Is NullLiteral Then Return DBNull.Value
            If TypeOf e Is IntegerLiteral Then
                Dim l = Long.Parse(CType(e, IntegerLiteral).Value, Inv)
                Return If(l > Integer.MaxValue, CObj(l), CObj(CInt(l)))
            End If
            If IsLocal(e) Then Return LocalValue(e).Value
            Dim p As New Printer(Me)
            Return If(Scalar("SELECT " & p.Expr(e), p.Params), DBNull.Value)
        End Function

        Function Cond(b As BooleanExpression) As Boolean
            Dim p As New Printer(Me)
            Return Convert.ToInt32(Scalar("SELECT CASE WHEN " & p.Bool(b) & " THEN 1 ELSE 0 END", p.Params)) = 1
        End Function

        Function Cmd(sql As String, ps As Dictionary(Of String, Object)) As MySqlCommand
            Dim c As New MySqlCommand(sql, Cn.Cn) With {.CommandTimeout = Timeout}
            If ps IsNot Nothing Then
                For Each kv In ps
                    c.Parameters.AddWithValue(kv.Key, kv.Value)
                Next
            End If
            Return c
        End Function

        Sub Raw(sql As String, Optional ps As Dictionary(Of String, Object) = Nothing)
            Using c = Cmd(sql, ps)
                c.ExecuteNonQuery()
            End Using
        End Sub

        Function Scalar(sql As String, ps As Dictionary(Of String, Object)) As Object
            Dim l = Fetch(sql, ps)
            Return If(l.Count = 0 OrElse l(0).Rows.Count = 0, Nothing, l(0).Rows(0)(0))
        End Function

        Function Fetch(sql As String, ps As Dictionary(Of String, Object)) As List(Of RS)
            Dim l As New List(Of RS)
            Using c = Cmd(sql, ps), r = c.ExecuteReader()
                Do
                    If r.FieldCount > 0 Then
                        Dim s As New RS With {.Names = New String(r.FieldCount - 1) {}, .Types = New Type(r.FieldCount - 1) {}}
                        For i = 0 To r.FieldCount - 1
                            s.Names(i) = r.GetName(i)
                            s.Types(i) = r.GetFieldType(i)
                            If s.Types(i) Is GetType(Byte()) AndAlso r.GetDataTypeName(i).Contains("CHAR") Then s.Types(i) = GetType(String)
                        Next
                        While r.Read()
                            Dim a(r.FieldCount - 1) As Object
                            r.GetValues(a)
                            For i = 0 To a.Length - 1
                                If s.Types(i) Is GetType(String) AndAlso TypeOf a(i) Is Byte() Then a(i) = Text.Encoding.UTF8.GetString(CType(a(i), Byte()))
                            Next
                            s.Rows.Add(a)
                        End While
                        l.Add(s)
                    End If
                Loop While r.NextResult()
            End Using
            Return l
        End Function

        Function TableCols(t As String) As Dictionary(Of String, String)
            Dim db = Cn.Cn.Database.ToLower()
            SyncLock Schema
                Dim m As Dictionary(Of String, Dictionary(Of String, String)) = Nothing
                If Not Schema.TryGetValue(db, m) Then
                    m = New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
                    For Each r In Fetch("SELECT table_name, column_name, data_type, column_type FROM information_schema.columns WHERE table_schema = DATABASE()", Nothing)(0).Rows
                        Dim tn = CStr(r(0)), d As Dictionary(Of String, String) = Nothing
                        If Not m.TryGetValue(tn, d) Then d = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) : m(tn) = d
                        Dim dt = CStr(r(2)).ToLower()
                        d(CStr(r(1))) = If(CStr(r(3)).ToLower() = "tinyint(1)", "b", If(dt.EndsWith("int"), "i", If(dt = "decimal" OrElse dt = "double" OrElse dt = "float", "n", If(dt.StartsWith("date") OrElse dt = "timestamp" OrElse dt = "time", "d", "s"))))
                    Next
                    Schema(db) = m
                End If
                Dim c As Dictionary(Of String, String) = Nothing
                Return If(m.TryGetValue(t, c), c, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase))
            End SyncLock
        End Function

        Shared Function TypeName(dt As DataTypeReference) As String
            Dim sd = TryCast(dt, SqlDataTypeReference)
            If sd IsNot Nothing Then Return sd.SqlDataTypeOption.ToString().ToLower()
            If dt Is Nothing Then Return ""
            Return CType(dt, UserDataTypeReference).Name.BaseIdentifier.Value.ToLower()
        End Function

        ''' <summary>
        ''' Types such as numeric, float, real, bigint, tinyint, smallmoney, date, datetime2 and
        ''' time fall to the string class "s" here, and to String in NetType, unlike SQL Server,
        ''' which keeps them as numeric or date types.
        ''' </summary>
        Shared Function TypClass(dt As DataTypeReference) As String
            Select Case TypeName(dt)
                Case "int", "integer", "smallint" : Return "i"
                Case "decimal", "money" : Return "n"
                Case "bit" : Return "b"
                Case "datetime" : Return "d"
                Case "" : Return ""
            End Select
            Return "s"
        End Function

        Shared Function TypClass(t As Type) As String
            If t Is GetType(Integer) OrElse t Is GetType(Long) OrElse t Is GetType(Short) OrElse t Is GetType(Byte) Then Return "i"
            If t Is GetType(Decimal) OrElse t Is GetType(Double) OrElse t Is GetType(Single) Then Return "n"
            If t Is GetType(Boolean) Then Return "b"
            If t Is GetType(DateTime) Then Return "d"
            Return "s"
        End Function

        Shared Function NetType(dt As DataTypeReference) As Type
            Select Case TypeName(dt)
                Case "int", "integer" : Return GetType(Integer)
                Case "smallint" : Return GetType(Short)
                Case "decimal", "money" : Return GetType(Decimal)
                Case "bit" : Return GetType(Boolean)
                Case "datetime" : Return GetType(DateTime)
            End Select
            Return GetType(String)
        End Function

        Shared Function ParseDate(s As String) As Object
            Dim d As DateTime
            s = s.Trim()
            If s = "" Then Return New DateTime(1900, 1, 1)
            If DateTime.TryParseExact(s, {"yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF"}, Inv, DateTimeStyles.None, d) OrElse DateTime.TryParse(s, Inv, DateTimeStyles.None, d) OrElse DateTime.TryParse(s, CultureInfo.GetCultureInfo("en-GB"), DateTimeStyles.None, d) Then Return d
            Return Nothing
        End Function

        Shared Function ToBool(s As String) As Boolean
            s = s.Trim().ToLower()
            If s = "true" Then Return True
            If s = "false" OrElse s = "" Then Return False
            Return Decimal.Parse(s, NumberStyles.Any, Inv) <> 0
        End Function

        Shared Function Coerce(o As Object, v As V) As Object
            If v.T = "" Then Return If(o, DBNull.Value)
            Return Coerce(o, v.NT, v.Len)
        End Function

        Shared Function Coerce(o As Object, t As Type, len As Integer) As Object
            If o Is Nothing OrElse o Is DBNull.Value Then Return DBNull.Value
            If TypeOf o Is Byte() AndAlso t IsNot GetType(Byte()) Then o = Text.Encoding.UTF8.GetString(CType(o, Byte()))
            Try
                If t Is GetType(String) Then
                    Dim s As String
                    If TypeOf o Is Boolean Then
                        s = If(CBool(o), "1", "0")
                    ElseIf TypeOf o Is DateTime Then
                        ' A date converted to a string comes out as "yyyy-MM-dd HH:mm:ss" here,
                        ' whereas SQL Server's default datetime-to-varchar conversion gives a
                        ' month-name style with AM/PM.
                        s = CDate(o).ToString("yyyy-MM-dd HH:mm:ss", Inv)
                    ElseIf TypeOf o Is IFormattable Then
                        s = CType(o, IFormattable).ToString(Nothing, Inv)
                    Else
                        s = o.ToString()
                    End If
                    Return If(len > 0 AndAlso s.Length > len, s.Substring(0, len), s)
                End If
                If TypeOf o Is String Then
                    Dim s = CStr(o).Trim()
                    If t Is GetType(DateTime) Then
                        Dim d = ParseDate(s)
                        If d Is Nothing Then Throw New FormatException
                        Return d
                    End If
                    If t Is GetType(Boolean) Then Return ToBool(s)
                    If s = "" Then s = "0"
                    o = Decimal.Parse(s.Replace("$", ""), NumberStyles.Any, Inv)
                End If
                If t Is GetType(Boolean) Then Return Convert.ToDouble(o) <> 0
                If TypeOf o Is Boolean Then o = If(CBool(o), 1, 0)
                If t Is GetType(DateTime) Then Return If(TypeOf o Is DateTime, o, New DateTime(1900, 1, 1).AddDays(Convert.ToDouble(o)))
                If (t Is GetType(Integer) OrElse t Is GetType(Long) OrElse t Is GetType(Short) OrElse t Is GetType(Byte)) AndAlso (TypeOf o Is Decimal OrElse TypeOf o Is Double) Then o = Math.Truncate(Convert.ToDecimal(o))
                Return Convert.ChangeType(o, t, Inv)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                ' The message names the .NET type, such as Int32, where SQL Server's message says
                ' "varchar value" and names the SQL type, such as int.
                Throw New Exception("Conversion failed when converting the value '" & o.ToString() & "' to data type " & t.Name & ".")
            End Try
        End Function
    End Class

    Friend Class VarRefs
        Inherits TSqlFragmentVisitor
        Public Names As New List(Of String)
        Public Overrides Sub ExplicitVisit(node As VariableReference)
            Names.Add(node.Name.ToLower())
        End Sub
    End Class
End Namespace
