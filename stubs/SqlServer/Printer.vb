' Stand-in for SQL Server's T-SQL dialect: prints ScriptDom statements as MariaDB SQL, variables as parameters.
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Namespace SqlServer
    Friend Class Src
        Public Name As String, Table As String, Cols As Dictionary(Of String, String)
    End Class

    Partial Friend Class Printer
        Private Ex As Exec
        Friend Params As New Dictionary(Of String, Object)
        Friend UserVars As List(Of String)
        Private Scopes As New List(Of List(Of Src))
        Private LastCols As Dictionary(Of String, String)
        Private Inserted As String

        Sub New(e As Exec)
            Ex = e
        End Sub

        Function P(v As Object) As String
            Dim n = "@p" & Params.Count
            Params(n) = If(v, DBNull.Value)
            Return n
        End Function

        Shared Function BQ(s As String) As String
            Return "`" & s.Replace("`", "``") & "`"
        End Function

        Shared Function Lit(s As String) As String
            Return "'" & s.Replace("\", "\\").Replace("'", "''") & "'"
        End Function

        Shared Function Lst(Of T)(l As IEnumerable(Of T), f As Func(Of T, String)) As String
            Return String.Join(", ", l.Select(f))
        End Function

        Shared Function Last(c As ColumnReferenceExpression) As String
            Return c.MultiPartIdentifier.Identifiers.Last().Value
        End Function

        Function TName(o As SchemaObjectName) As String
            ' The schema and database parts of the name are dropped, so dbo.T and x.T reach the
            ' same table here, unlike SQL Server.
            Return BQ(o.BaseIdentifier.Value)
        End Function

        Function Ddl(s As TSqlStatement) As String
            Select Case True
                Case TypeOf s Is CreateTableStatement
                    Dim x = CType(s, CreateTableStatement), n = x.SchemaObjectName.BaseIdentifier.Value
                    Dim parts = x.Definition.ColumnDefinitions.Select(AddressOf ColDef).ToList()
                    For Each c In x.Definition.ColumnDefinitions.Where(Function(z) z.IdentityOptions IsNot Nothing)
                        parts.Add("KEY (" & BQ(c.ColumnIdentifier.Value) & ")")
                    Next
                    ' ScriptDom uses this type for both PRIMARY KEY and UNIQUE constraints. This
                    ' stub turns every one into a primary key, whereas in SQL Server a UNIQUE
                    ' constraint is not the primary key and lets a single NULL through.
                    For Each k In x.Definition.TableConstraints.OfType(Of UniqueConstraintDefinition)
                        parts.Add("PRIMARY KEY (" & Lst(k.Columns, Function(c) BQ(Last(c.Column))) & ")")
                    Next
                    Return "CREATE TABLE " & BQ(n) & " (" & String.Join(", ", parts) & ")"
                Case TypeOf s Is ViewStatementBody
                    Dim x = CType(s, ViewStatementBody)
                    Return "CREATE OR REPLACE VIEW " & TName(x.SchemaObjectName) & " AS " & Query(x.SelectStatement.QueryExpression)
                Case TypeOf s Is CreateTriggerStatement
                    ' A trigger of one statement becomes a row trigger; its "inserted" table is the new row.
                    Dim x = CType(s, CreateTriggerStatement)
                    Inserted = x.TriggerObject.Name.BaseIdentifier.Value
                    ' Only the first listed action is used. SQL Server fires a trigger declared
                    ' FOR INSERT, UPDATE on both actions, but here only the first becomes the
                    ' MariaDB event.
                    Return "CREATE TRIGGER " & TName(x.Name) & " AFTER " & x.TriggerActions(0).TriggerActionType.ToString().ToUpper() & " ON " & TName(x.TriggerObject.Name) & " FOR EACH ROW " & Statement(x.StatementList.Statements.Single())
            End Select
            Throw New NotSupportedException("T-SQL statement not supported: " & s.GetType().Name)
        End Function

        Function ColDef(c As ColumnDefinition) As String
            Dim s = BQ(c.ColumnIdentifier.Value) & " " & MapType(c.DataType, False)
            For Each k In c.Constraints
                If TypeOf k Is NullableConstraintDefinition Then s &= If(CType(k, NullableConstraintDefinition).Nullable, " NULL", " NOT NULL")
                ' A column-level UNIQUE also becomes PRIMARY KEY in this stub, unlike SQL Server.
                If TypeOf k Is UniqueConstraintDefinition Then s &= " PRIMARY KEY"
                If TypeOf k Is DefaultConstraintDefinition Then s &= " DEFAULT (" & Expr(CType(k, DefaultConstraintDefinition).Expression) & ")"
            Next
            If c.DefaultConstraint IsNot Nothing Then s &= " DEFAULT (" & Expr(c.DefaultConstraint.Expression) & ")"
            If c.IdentityOptions IsNot Nothing Then s &= " AUTO_INCREMENT"
            Return s
        End Function

        Shared Function MapType(dt As DataTypeReference, cast As Boolean) As String
            Dim sd = TryCast(dt, SqlDataTypeReference)
            Dim ps = If(sd Is Nothing, New List(Of Literal), sd.Parameters.ToList())
            Dim n = If(ps.Count > 0 AndAlso TypeOf ps(0) Is IntegerLiteral, ps(0).Value, Nothing)
            Select Case Exec.TypeName(dt)
                Case "int", "integer" : Return If(cast, "SIGNED", "INT")
                Case "smallint" : Return If(cast, "SIGNED", "SMALLINT")
                Case "bit" : Return If(cast, "SIGNED", "TINYINT(1)")
                Case "decimal" : Return "DECIMAL(" & If(n, "18") & "," & If(ps.Count > 1, ps(1).Value, "0") & ")"
                Case "money" : Return "DECIMAL(19,4)"
                Case "datetime" : Return "DATETIME"
            End Select
            If cast Then Return "CHAR" & If(n Is Nothing, "", "(" & n & ")")
            Return If(ps.Count > 0 AndAlso n Is Nothing, "LONGTEXT", "VARCHAR(" & If(n, "1") & ")")
        End Function

        Function Statement(s As TSqlStatement) As String
            If TypeOf s Is InsertStatement Then Return Insert(CType(s, InsertStatement).InsertSpecification)
            If TypeOf s Is UpdateStatement Then Return Update(CType(s, UpdateStatement).UpdateSpecification)
            Return Delete(CType(s, DeleteStatement).DeleteSpecification)
        End Function

        Function Insert(x As InsertSpecification) As String
            Dim t = CType(x.Target, NamedTableReference).SchemaObject
            Dim tc = Ex.TableCols(t.BaseIdentifier.Value)
            Dim cols = x.Columns.Select(AddressOf Last).ToList()
            Dim s = "INSERT INTO " & TName(t) & If(cols.Count > 0, " (" & Lst(cols, AddressOf BQ) & ")", "")
            Dim vs = TryCast(x.InsertSource, ValuesInsertSource)
            If vs IsNot Nothing Then
                Return s & " VALUES " & Lst(vs.RowValues, Function(r) "(" & String.Join(", ", r.ColumnValues.Select(Function(v, i) Assign(v, If(i < cols.Count AndAlso tc.ContainsKey(cols(i)), tc(cols(i)), "")))) & ")")
            End If
            Dim q = CType(x.InsertSource, SelectInsertSource).Select
            While TypeOf q Is QueryParenthesisExpression
                q = CType(q, QueryParenthesisExpression).QueryExpression
            End While
            Return s & " " & Query(q)
        End Function

        Function Assign(v As ScalarExpression, t As String) As String
            If t = "b" AndAlso Not TypeOf v Is NullLiteral Then
                If TypeOf v Is StringLiteral Then Return If(Exec.ToBool(CType(v, StringLiteral).Value), "1", "0")
                Return "((" & Expr(v) & ")<>0)"
            End If
            Return Expr(v, If(t = "d", t, Nothing))
        End Function

        Function Target(tgt As NamedTableReference, ByRef from As String) As String
            Dim n = tgt.SchemaObject.BaseIdentifier.Value
            Dim l = Scopes.Last()
            Dim m = If(l.FirstOrDefault(Function(z) String.Equals(z.Name, n, StringComparison.OrdinalIgnoreCase)), l.FirstOrDefault(Function(z) String.Equals(z.Table, n, StringComparison.OrdinalIgnoreCase)))
            If m IsNot Nothing Then Return m.Name
            from = TRef(tgt) & If(from = "", "", ", " & from)
            Return n
        End Function

        Function Update(x As UpdateSpecification) As String
            Scopes.Add(New List(Of Src))
            Dim from = If(x.FromClause Is Nothing, "", Lst(x.FromClause.TableReferences, AddressOf TRef))
            Dim al = Target(CType(x.Target, NamedTableReference), from)
            Dim sets = Lst(x.SetClauses.Cast(Of AssignmentSetClause), Function(c) BQ(al) & "." & BQ(Last(c.Column)) & " = " & Assign(c.NewValue, ColTypeQ(al, Last(c.Column))))
            Dim s = "UPDATE " & from & " SET " & sets & Where(x.WhereClause)
            Scopes.RemoveAt(Scopes.Count - 1)
            Return s
        End Function

        Function Delete(x As DeleteSpecification) As String
            Scopes.Add(New List(Of Src))
            Dim s As String
            If x.FromClause Is Nothing Then
                s = "DELETE FROM " & TRef(x.Target) & Where(x.WhereClause)
            Else
                Dim from = Lst(x.FromClause.TableReferences, AddressOf TRef)
                Dim al = Target(CType(x.Target, NamedTableReference), from)
                s = "DELETE " & BQ(al) & " FROM " & from & Where(x.WhereClause)
            End If
            Scopes.RemoveAt(Scopes.Count - 1)
            Return s
        End Function

        Function Where(w As WhereClause) As String
            Return If(w Is Nothing, "", " WHERE " & Bool(w.SearchCondition))
        End Function

        Function Query(q As QueryExpression) As String
            Dim s As String
            If TypeOf q Is QuerySpecification Then Return Spec(CType(q, QuerySpecification))
            If TypeOf q Is QueryParenthesisExpression Then
                s = "(" & Query(CType(q, QueryParenthesisExpression).QueryExpression) & ")"
            Else
                Dim b = CType(q, BinaryQueryExpression)
                s = Query(b.FirstQueryExpression) & " " & b.BinaryQueryExpressionType.ToString().ToUpper() & If(b.All, " ALL ", " ") & Query(b.SecondQueryExpression)
            End If
            Return s & OrderBy(q.OrderByClause) & Offset(q.OffsetClause)
        End Function

        Function Offset(o As OffsetClause) As String
            If o Is Nothing Then Return ""
            Return " LIMIT " & Num(o.FetchExpression) & " OFFSET " & Num(o.OffsetExpression)
        End Function

        Function Num(e As ScalarExpression) As String
            While TypeOf e Is ParenthesisExpression
                e = CType(e, ParenthesisExpression).Expression
            End While
            Return Convert.ToInt64(Ex.Eval(e)).ToString()
        End Function

        Function Spec(q As QuerySpecification) As String
            Scopes.Add(New List(Of Src))
            Dim from = If(q.FromClause Is Nothing, "", " FROM " & Lst(q.FromClause.TableReferences, AddressOf TRef))
            Dim wh = Where(q.WhereClause)
            If from = "" AndAlso wh <> "" Then from = " FROM DUAL"
            Dim i = 0
            Dim sel = Lst(q.SelectElements, Function(e) SelEl(e, i))
            Dim s = "SELECT " & If(q.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "") & sel & from & wh
            If q.GroupByClause IsNot Nothing Then s &= " GROUP BY " & Lst(q.GroupByClause.GroupingSpecifications, Function(g) Expr(CType(g, ExpressionGroupingSpecification).Expression))
            If q.HavingClause IsNot Nothing Then s &= " HAVING " & Bool(q.HavingClause.SearchCondition)
            s &= OrderBy(q.OrderByClause)
            ' TOP PERCENT and WITH TIES are ignored here; SQL Server honours both. So TOP 10
            ' PERCENT returns at most ten rows.
            If q.TopRowFilter IsNot Nothing Then s &= " LIMIT " & Num(q.TopRowFilter.Expression)
            s &= Offset(q.OffsetClause)
            Dim lc As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each e In q.SelectElements
                Dim ss = TryCast(e, SelectScalarExpression)
                If ss IsNot Nothing Then
                    Dim n = If(ss.ColumnName IsNot Nothing, ss.ColumnName.Value, If(TypeOf ss.Expression Is ColumnReferenceExpression, Last(CType(ss.Expression, ColumnReferenceExpression)), Nothing))
                    If n IsNot Nothing Then lc(n) = Typ(ss.Expression)
                ElseIf TypeOf e Is SelectStarExpression Then
                    For Each sr In Scopes.Last()
                        For Each kv In sr.Cols
                            lc(kv.Key) = kv.Value
                        Next
                    Next
                End If
            Next
            Scopes.RemoveAt(Scopes.Count - 1)
            LastCols = lc
            Return s
        End Function

        Function SelEl(e As SelectElement, ByRef i As Integer) As String
            i += 1
            If TypeOf e Is SelectStarExpression Then Return "*"
            If TypeOf e Is SelectSetVariable Then
                Dim sv = CType(e, SelectSetVariable)
                ' Without UserVars, an assigning SELECT such as SELECT @x = 1 returns its value as
                ' a column here. In SQL Server it returns no result set and only sets the
                ' variable.
                If UserVars IsNot Nothing Then Return "@u_" & sv.Variable.Name.Substring(1).ToLower() & " := (" & Expr(sv.Expression) & ")"
                Return Expr(sv.Expression) & " AS `c" & i & "`"
            End If
            Dim ss = CType(e, SelectScalarExpression)
            Return Expr(ss.Expression) & If(ss.ColumnName Is Nothing, "", " AS " & BQ(ss.ColumnName.Value))
        End Function

        Function OrderBy(o As OrderByClause) As String
            If o Is Nothing Then Return ""
            Return " ORDER BY " & Lst(o.OrderByElements, Function(x) Expr(x.Expression) & If(x.SortOrder = SortOrder.Descending, " DESC", ""))
        End Function

        Function TRef(t As TableReference) As String
            Select Case True
                Case TypeOf t Is NamedTableReference
                    Dim n = CType(t, NamedTableReference), tn = n.SchemaObject.BaseIdentifier.Value
                    Dim al = If(n.Alias Is Nothing, tn, n.Alias.Value)
                    If Inserted IsNot Nothing AndAlso tn.ToLower() = "inserted" Then
                        Scopes.Last().Add(New Src With {.Name = al, .Table = Inserted, .Cols = Ex.TableCols(Inserted)})
                        Return "(SELECT " & Lst(Ex.TableCols(Inserted).Keys, Function(c) "NEW." & BQ(c) & " AS " & BQ(c)) & ") " & BQ(al)
                    End If
                    Scopes.Last().Add(New Src With {.Name = al, .Table = tn, .Cols = Ex.TableCols(tn)})
                    Return TName(n.SchemaObject) & If(n.Alias Is Nothing, "", " " & BQ(al))
                Case TypeOf t Is QueryDerivedTable
                    Dim d = CType(t, QueryDerivedTable)
                    Dim s = "(" & Query(d.QueryExpression) & ") " & BQ(d.Alias.Value)
                    Scopes.Last().Add(New Src With {.Name = d.Alias.Value, .Cols = LastCols})
                    Return s
                Case TypeOf t Is QualifiedJoin
                    Dim j = CType(t, QualifiedJoin)
                    Dim a = TRef(j.FirstTableReference), b = TRef(j.SecondTableReference)
                    If TypeOf j.SecondTableReference Is JoinTableReference Then b = "(" & b & ")"
                    Return a & JoinKw(j.QualifiedJoinType) & b & " ON " & Bool(j.SearchCondition)
                Case TypeOf t Is JoinParenthesisTableReference
                    Return "(" & TRef(CType(t, JoinParenthesisTableReference).Join) & ")"
            End Select
            Throw New NotSupportedException("T-SQL table source not supported: " & t.GetType().Name)
        End Function

        Shared Function JoinKw(k As QualifiedJoinType) As String
            If k = QualifiedJoinType.Inner Then Return " INNER JOIN "
            If k = QualifiedJoinType.LeftOuter Then Return " LEFT JOIN "
            ' RIGHT and FULL OUTER joins throw in this stub, although T-SQL supports them. CROSS
            ' JOIN and CROSS/OUTER APPLY also throw, because TRef handles no other join type.
            Throw New NotSupportedException("T-SQL join not supported: " & k.ToString())
        End Function
    End Class
End Namespace
