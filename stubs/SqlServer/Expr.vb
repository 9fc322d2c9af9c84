' Stand-in for SQL Server's T-SQL dialect: expressions and predicates printed as MariaDB SQL.
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Namespace SqlServer
    Partial Friend Class Printer
        Private Shared DateFmt As New Dictionary(Of Integer, String) From {{0, "%b %e %Y %l:%i%p"}, {100, "%b %e %Y %l:%i%p"}, {1, "%m/%d/%y"}, {101, "%m/%d/%Y"}, {3, "%d/%m/%y"}, {103, "%d/%m/%Y"}, {104, "%d.%m.%Y"}, {105, "%d-%m-%Y"}, {106, "%d %b %Y"}, {107, "%b %d, %Y"}, {108, "%H:%i:%s"}, {111, "%Y/%m/%d"}, {112, "%Y%m%d"}, {120, "%Y-%m-%d %H:%i:%s"}, {121, "%Y-%m-%d %H:%i:%s.%f"}, {23, "%Y-%m-%d"}, {126, "%Y-%m-%dT%H:%i:%s"}}

        Function Var(n As String) As String
            n = n.ToLower()
            If UserVars IsNot Nothing AndAlso UserVars.Contains(n) Then Return "@u_" & n.Substring(1)
            Dim v = Ex.GetVar(n)
            Dim k = "@v_" & n.Substring(1)
            Params(k) = v.Value
            Return k
        End Function

        Function DateLit(s As String) As String
            Dim d = Exec.ParseDate(s)
            Return If(d Is Nothing, Lit(s), "'" & CDate(d).ToString("yyyy-MM-dd HH:mm:ss") & "'")
        End Function

        Function Expr(e As ScalarExpression, Optional ctx As String = Nothing) As String
            Select Case True
                Case TypeOf e Is ColumnReferenceExpression
                    Dim c = CType(e, ColumnReferenceExpression)
                    If c.ColumnType = ColumnType.Wildcard Then Return "*"
                    Dim ids = c.MultiPartIdentifier.Identifiers
                    Return String.Join(".", ids.Skip(Math.Max(0, ids.Count - 2)).Select(Function(z) BQ(z.Value)))
                Case TypeOf e Is StringLiteral
                    Dim s = CType(e, StringLiteral).Value
                    If ctx = "d" Then Return DateLit(s)
                    If ctx = "b" AndAlso (s.ToLower() = "true" OrElse s.ToLower() = "false") Then Return If(Exec.ToBool(s), "1", "0")
                    Return Lit(s)
                Case TypeOf e Is MoneyLiteral
                    Return CType(e, Literal).Value.TrimStart("$"c)
                Case TypeOf e Is IntegerLiteral, TypeOf e Is NumericLiteral, TypeOf e Is RealLiteral
                    Return CType(e, Literal).Value
                Case TypeOf e Is NullLiteral
                    Return "NULL"
                Case TypeOf e Is VariableReference
                    Return Var(CType(e, VariableReference).Name)
                Case TypeOf e Is GlobalVariableExpression
                    Select Case CType(e, GlobalVariableExpression).Name.ToUpper()
                        Case "@@ROWCOUNT" : Return P(Ex.RowCount)
                        Case "@@IDENTITY" : Return P(Ex.Ident)
                    End Select
                    Return "0"
                Case TypeOf e Is ParenthesisExpression
                    Return "(" & Expr(CType(e, ParenthesisExpression).Expression, ctx) & ")"
                Case TypeOf e Is UnaryExpression
                    Dim u = CType(e, UnaryExpression)
                    Return If(u.UnaryExpressionType = UnaryExpressionType.Negative, "-", If(u.UnaryExpressionType = UnaryExpressionType.BitwiseNot, "~", "")) & Expr(u.Expression)
                Case TypeOf e Is BinaryExpression
                    Return Bin(CType(e, BinaryExpression))
                Case TypeOf e Is FunctionCall
                    Return Func(CType(e, FunctionCall))
                Case TypeOf e Is LeftFunctionCall
                    Return "LEFT(" & Lst(CType(e, LeftFunctionCall).Parameters, Function(z) Expr(z)) & ")"
                Case TypeOf e Is RightFunctionCall
                    Return "RIGHT(" & Lst(CType(e, RightFunctionCall).Parameters, Function(z) Expr(z)) & ")"
                Case TypeOf e Is CastCall
                    Return Conv(CType(e, CastCall).Parameter, CType(e, CastCall).DataType, Nothing)
                Case TypeOf e Is ConvertCall
                    Dim c = CType(e, ConvertCall)
                    Return Conv(c.Parameter, c.DataType, c.Style)
                Case TypeOf e Is TryCastCall
                    Return Conv(CType(e, TryCastCall).Parameter, CType(e, TryCastCall).DataType, Nothing)
                Case TypeOf e Is TryConvertCall
                    Dim c = CType(e, TryConvertCall)
                    Return Conv(c.Parameter, c.DataType, c.Style)
                Case TypeOf e Is SearchedCaseExpression
                    Dim c = CType(e, SearchedCaseExpression)
                    Return "CASE" & String.Concat(c.WhenClauses.Select(Function(w) " WHEN " & Bool(w.WhenExpression) & " THEN " & Expr(w.ThenExpression))) & If(c.ElseExpression Is Nothing, "", " ELSE " & Expr(c.ElseExpression)) & " END"
                Case TypeOf e Is SimpleCaseExpression
                    Dim c = CType(e, SimpleCaseExpression), ti = Printer.Ctx(Typ(c.InputExpression))
                    Return "CASE " & Expr(c.InputExpression) & String.Concat(c.WhenClauses.Select(Function(w) " WHEN " & Expr(w.WhenExpression, ti) & " THEN " & Expr(w.ThenExpression))) & If(c.ElseExpression Is Nothing, "", " ELSE " & Expr(c.ElseExpression)) & " END"
                Case TypeOf e Is CoalesceExpression
                    Return "COALESCE(" & Lst(CType(e, CoalesceExpression).Expressions, Function(z) Expr(z)) & ")"
                Case TypeOf e Is NullIfExpression
                    Dim c = CType(e, NullIfExpression)
                    Return "NULLIF(" & Expr(c.FirstExpression) & ", " & Expr(c.SecondExpression) & ")"
                Case TypeOf e Is IIfCall
                    Dim c = CType(e, IIfCall)
                    Return "IF(" & Bool(c.Predicate) & ", " & Expr(c.ThenExpression) & ", " & Expr(c.ElseExpression) & ")"
                Case TypeOf e Is ScalarSubquery
                    Return "(" & Query(CType(e, ScalarSubquery).QueryExpression) & ")"
                Case TypeOf e Is ParameterlessCall
                    Return If(CType(e, ParameterlessCall).ParameterlessCallType = ParameterlessCallType.CurrentTimestamp, "NOW()", "'dbo'")
            End Select
            Throw New NotSupportedException("T-SQL expression not supported: " & e.GetType().Name)
        End Function

        Shared Function Ctx(t As String) As String
            Return If(t = "d" OrElse t = "b", t, Nothing)
        End Function

        Shared Function IsConcat(a As String, b As String) As Boolean
            Return (a = "s" AndAlso (b = "s" OrElse b = "")) OrElse (b = "s" AndAlso a = "")
        End Function

        Function Bin(b As BinaryExpression) As String
            Dim a = b.FirstExpression, z = b.SecondExpression, ta = Typ(a), tz = Typ(z)
            Select Case b.BinaryExpressionType
                Case BinaryExpressionType.Add
                    If IsConcat(ta, tz) Then Return "CONCAT(" & Expr(a) & ", " & Expr(z) & ")"
                    If ta = "d" AndAlso tz <> "d" Then Return "(" & Expr(a) & " + INTERVAL " & Expr(z) & " DAY)"
                    Return Expr(a) & " + " & Expr(z)
                Case BinaryExpressionType.Subtract : Return Expr(a) & " - " & Expr(z)
                Case BinaryExpressionType.Multiply : Return Expr(a) & " * " & Expr(z)
                Case BinaryExpressionType.Divide : Return If(ta = "i" AndAlso tz = "i", "(" & Expr(a) & " DIV " & Expr(z) & ")", Expr(a) & " / " & Expr(z))
                Case BinaryExpressionType.Modulo : Return Expr(a) & " % " & Expr(z)
                Case BinaryExpressionType.BitwiseAnd : Return Expr(a) & " & " & Expr(z)
                Case BinaryExpressionType.BitwiseOr : Return Expr(a) & " | " & Expr(z)
            End Select
            Return Expr(a) & " ^ " & Expr(z)
        End Function

        Shared Function Unit(e As ScalarExpression) As String
            Dim n = If(TypeOf e Is ColumnReferenceExpression, Last(CType(e, ColumnReferenceExpression)), CType(e, Literal).Value).ToLower()
            Select Case n
                Case "year", "yy", "yyyy" : Return "YEAR"
                Case "quarter", "qq", "q" : Return "QUARTER"
                Case "month", "mm", "m" : Return "MONTH"
                Case "week", "wk", "ww" : Return "WEEK"
                Case "hour", "hh" : Return "HOUR"
                Case "minute", "mi", "n" : Return "MINUTE"
                Case "second", "ss", "s" : Return "SECOND"
            End Select
            Return "DAY"
        End Function

        Function Func(f As FunctionCall) As String
            If f.CallTarget IsNot Nothing Then Return P(Ex.CallFunc(f))
            Dim n = f.FunctionName.Value.ToUpper(), a = f.Parameters
            Dim args = Function() Lst(a, Function(z) Expr(z))
            Select Case n
                Case "ISNULL" : Return "IFNULL(" & args() & ")"
                Case "GETDATE", "SYSDATETIME" : Return "NOW()"
                Case "GETUTCDATE", "SYSUTCDATETIME" : Return "UTC_TIMESTAMP()"
                Case "LEN" : Return "CHAR_LENGTH(RTRIM(" & Expr(a(0)) & "))"
                Case "DATALENGTH" : Return "LENGTH(" & Expr(a(0)) & ")"
                Case "CHARINDEX" : Return "LOCATE(" & args() & ")"
                Case "REPLICATE" : Return "REPEAT(" & args() & ")"
                Case "SCOPE_IDENTITY" : Return P(Ex.Ident)
                Case "NEWID" : Return "UUID()"
                Case "COUNT_BIG" : n = "COUNT"
                Case "OBJECT_ID" : Return P(Ex.ObjectId(Ex.Eval(a(0))))
                Case "DATEADD" : Return "DATE_ADD(" & Expr(a(2), "d") & ", INTERVAL " & Expr(a(1)) & " " & Unit(a(0)) & ")"
                Case "DATEPART" : Return "EXTRACT(" & Unit(a(0)) & " FROM " & Expr(a(1), "d") & ")"
                Case "YEAR", "MONTH", "DAY" : Return n & "(" & Expr(a(0), "d") & ")"
                Case "ISNUMERIC" : Return "(" & Expr(a(0)) & " REGEXP '^ *[-+]?[0-9]*[.]?[0-9]+ *$')"
                Case "ROUND" : If a.Count = 3 Then Return "IF(" & Expr(a(2)) & " = 0, ROUND(" & Expr(a(0)) & ", " & Expr(a(1)) & "), TRUNCATE(" & Expr(a(0)) & ", " & Expr(a(1)) & "))"
                Case "DATEDIFF"
                    Dim u = Unit(a(0)), x0 = Expr(a(1), "d"), x1 = Expr(a(2), "d")
                    If u = "DAY" Then Return "DATEDIFF(" & x1 & ", " & x0 & ")"
                    If u = "YEAR" Then Return "(YEAR(" & x1 & ") - YEAR(" & x0 & "))"
                    If u = "MONTH" Then Return "PERIOD_DIFF(DATE_FORMAT(" & x1 & ", '%Y%m'), DATE_FORMAT(" & x0 & ", '%Y%m'))"
                    Return "TIMESTAMPDIFF(" & u & ", " & x0 & ", " & x1 & ")"
            End Select
            Dim s = n & "(" & If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "") & args() & ")"
            If f.OverClause IsNot Nothing Then
                Dim o = f.OverClause
                s &= " OVER (" & If(o.Partitions.Count > 0, "PARTITION BY " & Lst(o.Partitions, Function(z) Expr(z)), "") & OrderBy(o.OrderByClause) & ")"
            End If
            Return s
        End Function

        Function Conv(x As ScalarExpression, dt As DataTypeReference, style As ScalarExpression) As String
            Dim t = Exec.TypClass(dt), tx = Typ(x), inner = Expr(x, If(t = "d", "d", Nothing))
            Dim st = If(style Is Nothing, 0, Convert.ToInt32(Ex.Eval(style)))
            If t = "s" Then
                Dim m = x
                While TypeOf m Is ParenthesisExpression
                    m = CType(m, ParenthesisExpression).Expression
                End While
                Dim money = (TypeOf m Is ConvertCall OrElse TypeOf m Is CastCall) AndAlso Exec.TypeName(If(TypeOf m Is ConvertCall, CType(m, ConvertCall).DataType, CType(m, CastCall).DataType)).EndsWith("money")
                If tx = "d" AndAlso DateFmt.ContainsKey(st) Then Return "DATE_FORMAT(" & inner & ", '" & DateFmt(st) & "')"
                If money Then Return If(st = 1, "FORMAT(" & inner & ", 2)", "CAST(ROUND(" & inner & ", 2) AS DECIMAL(19,2))")
            End If
            If t = "i" AndAlso tx = "n" Then inner = "TRUNCATE(" & inner & ", 0)"
            If t = "b" Then Return "(" & inner & " <> 0)"
            Return "CAST(" & inner & " AS " & MapType(dt, True) & ")"
        End Function

        Function Bool(b As BooleanExpression) As String
            Select Case True
                Case TypeOf b Is BooleanComparisonExpression
                    Dim c = CType(b, BooleanComparisonExpression), a = c.FirstExpression, z = c.SecondExpression
                    Dim op = "="
                    Select Case c.ComparisonType
                        Case BooleanComparisonType.GreaterThan : op = ">"
                        Case BooleanComparisonType.LessThan : op = "<"
                        Case BooleanComparisonType.GreaterThanOrEqualTo, BooleanComparisonType.NotLessThan : op = ">="
                        Case BooleanComparisonType.LessThanOrEqualTo, BooleanComparisonType.NotGreaterThan : op = "<="
                        Case BooleanComparisonType.NotEqualToBrackets, BooleanComparisonType.NotEqualToExclamation : op = "<>"
                    End Select
                    Return Expr(a, Ctx(Typ(z))) & " " & op & " " & Expr(z, Ctx(Typ(a)))
                Case TypeOf b Is BooleanBinaryExpression
                    Dim c = CType(b, BooleanBinaryExpression)
                    Return Bool(c.FirstExpression) & If(c.BinaryExpressionType = BooleanBinaryExpressionType.And, " AND ", " OR ") & Bool(c.SecondExpression)
                Case TypeOf b Is BooleanNotExpression
                    Return "NOT " & Bool(CType(b, BooleanNotExpression).Expression)
                Case TypeOf b Is BooleanParenthesisExpression
                    Return "(" & Bool(CType(b, BooleanParenthesisExpression).Expression) & ")"
                Case TypeOf b Is BooleanIsNullExpression
                    Dim c = CType(b, BooleanIsNullExpression)
                    Return Expr(c.Expression) & If(c.IsNot, " IS NOT NULL", " IS NULL")
                Case TypeOf b Is LikePredicate
                    Dim c = CType(b, LikePredicate)
                    Dim pv As Object = Nothing
                    If TypeOf c.SecondExpression Is StringLiteral Then pv = CType(c.SecondExpression, StringLiteral).Value
                    If TypeOf c.SecondExpression Is VariableReference Then pv = Ex.GetVar(CType(c.SecondExpression, VariableReference).Name).Value
                    If TypeOf pv Is String AndAlso CStr(pv).Contains("[") Then Return Expr(c.FirstExpression) & If(c.NotDefined, " NOT", "") & " REGEXP " & P(LikeRx(CStr(pv)))
                    Return Expr(c.FirstExpression) & If(c.NotDefined, " NOT LIKE ", " LIKE ") & Expr(c.SecondExpression) & If(c.EscapeExpression Is Nothing, "", " ESCAPE " & Expr(c.EscapeExpression))
                Case TypeOf b Is InPredicate
                    Dim c = CType(b, InPredicate), t = Ctx(Typ(c.Expression))
                    Return Expr(c.Expression) & If(c.NotDefined, " NOT IN (", " IN (") & If(c.Subquery IsNot Nothing, Query(c.Subquery.QueryExpression), Lst(c.Values, Function(z) Expr(z, t))) & ")"
                Case TypeOf b Is ExistsPredicate
                    Return "EXISTS (" & Query(CType(b, ExistsPredicate).Subquery.QueryExpression) & ")"
                Case TypeOf b Is BooleanTernaryExpression
                    Dim c = CType(b, BooleanTernaryExpression), t = Ctx(Typ(c.FirstExpression))
                    Return Expr(c.FirstExpression) & If(c.TernaryExpressionType = BooleanTernaryExpressionType.NotBetween, " NOT BETWEEN ", " BETWEEN ") & Expr(c.SecondExpression, t) & " AND " & Expr(c.ThirdExpression, t)
            End Select
            Throw New NotSupportedException("T-SQL predicate not supported: " & b.GetType().Name)
        End Function

        Shared Function LikeRx(p As String) As String
            Dim sb As New Text.StringBuilder("(?s)^"), i = 0
            While i < p.Length
                Dim ch = p(i), j = If(ch = "["c, p.IndexOf("]"c, i + 1), -1)
                If ch = "%"c Then
                    sb.Append(".*")
                ElseIf ch = "_"c Then
                    sb.Append(".")
                ElseIf j > i Then
                    sb.Append("[" & p.Substring(i + 1, j - i - 1).Replace("\", "\\") & "]") : i = j
                ElseIf Char.IsLetterOrDigit(ch) OrElse ch = " "c Then
                    sb.Append(ch)
                Else
                    sb.Append("\" & ch)
                End If
                i += 1
            End While
            Return sb.Append("$").ToString()
        End Function

        Function ColType(c As ColumnReferenceExpression) As String
            Dim ids = c.MultiPartIdentifier.Identifiers
            Return ColTypeQ(If(ids.Count > 1, ids(ids.Count - 2).Value, Nothing), ids.Last().Value)
        End Function

        Function ColTypeQ(qual As String, col As String) As String
            For i = Scopes.Count - 1 To 0 Step -1
                For Each s In Scopes(i)
                    If qual IsNot Nothing AndAlso Not String.Equals(s.Name, qual, StringComparison.OrdinalIgnoreCase) AndAlso Not String.Equals(s.Table, qual, StringComparison.OrdinalIgnoreCase) Then Continue For
                    If s.Cols IsNot Nothing AndAlso s.Cols.ContainsKey(col) Then Return s.Cols(col)
                Next
            Next
            Return ""
        End Function

        Function Typ(e As ScalarExpression) As String
            Select Case True
                Case TypeOf e Is StringLiteral : Return "s"
                Case TypeOf e Is IntegerLiteral : Return "i"
                Case TypeOf e Is NumericLiteral, TypeOf e Is RealLiteral, TypeOf e Is MoneyLiteral : Return "n"
                Case TypeOf e Is VariableReference : Return Ex.GetVar(CType(e, VariableReference).Name).T
                Case TypeOf e Is GlobalVariableExpression : Return "i"
                Case TypeOf e Is ColumnReferenceExpression : Return ColType(CType(e, ColumnReferenceExpression))
                Case TypeOf e Is ParenthesisExpression : Return Typ(CType(e, ParenthesisExpression).Expression)
                Case TypeOf e Is UnaryExpression : Return Typ(CType(e, UnaryExpression).Expression)
                Case TypeOf e Is LeftFunctionCall, TypeOf e Is RightFunctionCall : Return "s"
                Case TypeOf e Is CastCall : Return Exec.TypClass(CType(e, CastCall).DataType)
                Case TypeOf e Is ConvertCall : Return Exec.TypClass(CType(e, ConvertCall).DataType)
                Case TypeOf e Is ParameterlessCall : Return "d"
                Case TypeOf e Is CoalesceExpression : Return First(CType(e, CoalesceExpression).Expressions)
                Case TypeOf e Is SearchedCaseExpression
                    Dim c = CType(e, SearchedCaseExpression)
                    Return First(c.WhenClauses.Select(Function(w) w.ThenExpression).Concat({c.ElseExpression}))
                Case TypeOf e Is SimpleCaseExpression
                    Dim c = CType(e, SimpleCaseExpression)
                    Return First(c.WhenClauses.Select(Function(w) w.ThenExpression).Concat({c.ElseExpression}))
                Case TypeOf e Is IIfCall : Return First({CType(e, IIfCall).ThenExpression, CType(e, IIfCall).ElseExpression})
                Case TypeOf e Is BinaryExpression
                    Dim b = CType(e, BinaryExpression), ta = Typ(b.FirstExpression), tz = Typ(b.SecondExpression)
                    If b.BinaryExpressionType = BinaryExpressionType.Add AndAlso IsConcat(ta, tz) Then Return "s"
                    If ta = "d" Then Return "d"
                    If ta = "n" OrElse tz = "n" Then Return "n"
                    If ta = "i" OrElse tz = "i" OrElse ta = "b" OrElse tz = "b" Then Return "i"
                    Return ""
                Case TypeOf e Is FunctionCall
                    Dim f = CType(e, FunctionCall)
                    If f.CallTarget IsNot Nothing Then Return Exec.TypClass(Ex.RetType(f.FunctionName.Value))
                    Select Case f.FunctionName.Value.ToUpper()
                        Case "ISNULL" : Return First(f.Parameters)
                        Case "LEN", "CHARINDEX", "DATEDIFF", "DATEPART", "YEAR", "MONTH", "DAY", "COUNT", "COUNT_BIG", "DATALENGTH", "ROW_NUMBER" : Return "i"
                        Case "SUM", "MAX", "MIN", "ABS", "ROUND", "FLOOR", "CEILING" : Return Typ(f.Parameters(0))
                        Case "AVG", "SCOPE_IDENTITY", "POWER", "SQRT" : Return "n"
                        Case "GETDATE", "DATEADD", "SYSDATETIME", "GETUTCDATE" : Return "d"
                        Case "SUBSTRING", "REPLACE", "UPPER", "LOWER", "LTRIM", "RTRIM", "REPLICATE", "REVERSE", "STR", "CHAR", "NCHAR", "SPACE", "STUFF", "FORMAT", "CONCAT", "NEWID", "TRIM" : Return "s"
                    End Select
            End Select
            Return ""
        End Function

        Function First(l As IEnumerable(Of ScalarExpression)) As String
            For Each e In l
                If e IsNot Nothing Then
                    Dim t = Typ(e)
                    If t <> "" Then Return t
                End If
            Next
            Return ""
        End Function
    End Class
End Namespace
