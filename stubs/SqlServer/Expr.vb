' Stand-in for SQL Server's T-SQL dialect: expressions and predicates printed as MariaDB SQL.
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Namespace SqlServer
    Partial Friend Class Printer
        ''' <summary>
        ''' Only CONVERT style 112 gets a date format in this stub. Any other style falls through to
        ''' a plain CAST, which ignores the style, whereas SQL Server applies its many date styles
        ''' (for example 101 or 120).
        ''' </summary>
        Private Shared DateFmt As New Dictionary(Of Integer, String) From {{112, "%Y%m%d"}}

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
                    Return Lit(s)
                Case TypeOf e Is IntegerLiteral, TypeOf e Is NumericLiteral
                    Return CType(e, Literal).Value
                Case TypeOf e Is NullLiteral
                    Return "NULL"
                Case TypeOf e Is VariableReference
                    Return Var(CType(e, VariableReference).Name)
                Case TypeOf e Is GlobalVariableExpression
                    Dim n = CType(e, GlobalVariableExpression).Name.ToUpper()
                    If n = "@@ROWCOUNT" Then Return P(Ex.RowCount)
                    ' Only @@ROWCOUNT is handled here. Other SQL Server global variables, such as
                    ' @@ERROR or @@IDENTITY, throw in this stub.
                    Throw New NotSupportedException("T-SQL global variable not supported: " & n)
                Case TypeOf e Is ParenthesisExpression
                    Return "(" & Expr(CType(e, ParenthesisExpression).Expression, ctx) & ")"
                Case TypeOf e Is UnaryExpression
                    Dim u = CType(e, UnaryExpression)
                    Return If(u.UnaryExpressionType = UnaryExpressionType.Negative, "-", "") & Expr(u.Expression)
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
                Case TypeOf e Is SearchedCaseExpression
                    Dim c = CType(e, SearchedCaseExpression)
                    Return "CASE" & String.Concat(c.WhenClauses.Select(Function(w) " WHEN " & Bool(w.WhenExpression) & " THEN " & Expr(w.ThenExpression))) & If(c.ElseExpression Is Nothing, "", " ELSE " & Expr(c.ElseExpression)) & " END"
                Case TypeOf e Is SimpleCaseExpression
                    Dim c = CType(e, SimpleCaseExpression), ti = Printer.Ctx(Typ(c.InputExpression))
                    Return "CASE " & Expr(c.InputExpression) & String.Concat(c.WhenClauses.Select(Function(w) " WHEN " & Expr(w.WhenExpression, ti) & " THEN " & Expr(w.ThenExpression))) & If(c.ElseExpression Is Nothing, "", " ELSE " & Expr(c.ElseExpression)) & " END"
                Case TypeOf e Is CoalesceExpression
                    Return "COALESCE(" & Lst(CType(e, CoalesceExpression).Expressions, Function(z) Expr(z)) & ")"
                Case TypeOf e Is ScalarSubquery
                    Return "(" & Query(CType(e, ScalarSubquery).QueryExpression) & ")"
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
                    Return Expr(a) & " + " & Expr(z)
                Case BinaryExpressionType.Subtract : Return Expr(a) & " - " & Expr(z)
                Case BinaryExpressionType.Multiply : Return Expr(a) & " * " & Expr(z)
                Case BinaryExpressionType.Divide : Return If(ta = "i" AndAlso tz = "i", "(" & Expr(a) & " DIV " & Expr(z) & ")", Expr(a) & " / " & Expr(z))
            End Select
            ' Modulo and the bitwise operators (%, &, |, ^) throw in this stub, while T-SQL
            ' supports them on numeric operands.
            Throw New NotSupportedException("T-SQL operator not supported: " & b.BinaryExpressionType.ToString())
        End Function

        Shared Function Unit(e As ScalarExpression) As String
            Dim n = If(TypeOf e Is ColumnReferenceExpression, Last(CType(e, ColumnReferenceExpression)), CType(e, Literal).Value).ToLower()
            ' DATEADD accepts only the day part here. SQL Server also accepts year, month, week,
            ' hour, minute, second and others.
            If n = "day" OrElse n = "dd" OrElse n = "d" Then Return "DAY"
            Throw New NotSupportedException("T-SQL date part not supported: " & n)
        End Function

        Function Func(f As FunctionCall) As String
            If f.CallTarget IsNot Nothing Then Return P(Ex.CallFunc(f))
            Dim n = f.FunctionName.Value.ToUpper(), a = f.Parameters
            Dim args = Function() Lst(a, Function(z) Expr(z))
            Select Case n
                Case "ISNULL" : Return "IFNULL(" & args() & ")"
                Case "GETDATE" : Return "NOW()"
                Case "LEN" : Return "CHAR_LENGTH(RTRIM(" & Expr(a(0)) & "))"
                Case "SCOPE_IDENTITY" : Return P(Ex.Ident)
                Case "DATEADD" : Return "DATE_ADD(" & Expr(a(2), "d") & ", INTERVAL " & Expr(a(1)) & " " & Unit(a(0)) & ")"
            End Select
            Return n & "(" & If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "") & args() & ")"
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
                If money AndAlso st = 1 Then Return "FORMAT(" & inner & ", 2)"
            End If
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
                        Case BooleanComparisonType.GreaterThanOrEqualTo : op = ">="
                        Case BooleanComparisonType.LessThanOrEqualTo : op = "<="
                        Case BooleanComparisonType.NotEqualToBrackets : op = "<>"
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
                    Return Expr(c.FirstExpression) & If(c.NotDefined, " NOT LIKE ", " LIKE ") & Expr(c.SecondExpression)
                Case TypeOf b Is InPredicate
                    Dim c = CType(b, InPredicate), t = Ctx(Typ(c.Expression))
                    Return Expr(c.Expression) & If(c.NotDefined, " NOT IN (", " IN (") & If(c.Subquery IsNot Nothing, Query(c.Subquery.QueryExpression), Lst(c.Values, Function(z) Expr(z, t))) & ")"
                Case TypeOf b Is ExistsPredicate
                    Return "EXISTS (" & Query(CType(b, ExistsPredicate).Subquery.QueryExpression) & ")"
                Case TypeOf b Is BooleanTernaryExpression
                    Dim c = CType(b, BooleanTernaryExpression), t = Ctx(Typ(c.FirstExpression))
                    Return Expr(c.FirstExpression) & " BETWEEN " & Expr(c.SecondExpression, t) & " AND " & Expr(c.ThirdExpression, t)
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
                Case TypeOf e Is NumericLiteral : Return "n"
                Case TypeOf e Is VariableReference : Return Ex.GetVar(CType(e, VariableReference).Name).T
                Case TypeOf e Is GlobalVariableExpression : Return "i"
                Case TypeOf e Is ColumnReferenceExpression : Return ColType(CType(e, ColumnReferenceExpression))
                Case TypeOf e Is ParenthesisExpression : Return Typ(CType(e, ParenthesisExpression).Expression)
                Case TypeOf e Is UnaryExpression : Return Typ(CType(e, UnaryExpression).Expression)
                Case TypeOf e Is LeftFunctionCall, TypeOf e Is RightFunctionCall : Return "s"
                Case TypeOf e Is CastCall : Return Exec.TypClass(CType(e, CastCall).DataType)
                Case TypeOf e Is ConvertCall : Return Exec.TypClass(CType(e, ConvertCall).DataType)
                Case TypeOf e Is CoalesceExpression : Return First(CType(e, CoalesceExpression).Expressions)
                Case TypeOf e Is SearchedCaseExpression
                    Dim c = CType(e, SearchedCaseExpression)
                    Return First(c.WhenClauses.Select(Function(w) w.ThenExpression).Concat({c.ElseExpression}))
                Case TypeOf e Is SimpleCaseExpression
                    Dim c = CType(e, SimpleCaseExpression)
                    Return First(c.WhenClauses.Select(Function(w) w.ThenExpression).Concat({c.ElseExpression}))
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
                        Case "LEN", "COUNT" : Return "i"
                        Case "SUM", "MAX", "MIN", "ABS" : Return Typ(f.Parameters(0))
                        Case "SCOPE_IDENTITY" : Return "n"
                        Case "GETDATE", "DATEADD" : Return "d"
                        Case "SUBSTRING", "REPLACE" : Return "s"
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
