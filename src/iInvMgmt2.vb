' Data-access helpers for inventory movements: movement headers, movement lines, item parent/child
' relationships, plus a writer for the page's stylesheet links. Each routine builds SQL text with
' values quoted by modData.SQLQuotes and runs it through modData's execute helpers. Adding,
' updating, deleting and renumbering lines is left to spINV_* stored procedures. The double-entry
' wrappers apply one change to a source and a destination movement, negating the quantity on the
' source side. Failures come back as HTML "<li>" fragments in ByRef strings and are logged with
' FileLog2, while most functions return 1 for success and 0 for failure.
Imports System.Web
Imports Telerik.Web.UI
Imports Microsoft.VisualBasic.FileIO

Module iInvMgmt2

    ''' <summary>
    ''' Values are signs, 1 or -1, the same convention the double-entry methods below use for
    ''' quantities, where the source movement gets the negated quantity.
    ''' </summary>
    Public Enum Direction
        Incoming = 1
        Outgoing = -1
    End Enum

    Public Enum Position
        First = 0
        Last = 1
    End Enum

    ''' <summary>
    ''' Like AddRemoveRelated, the values are 1 and 0, which is what Convert.ToInt32 gives for the
    ''' Boolean flags passed to the stored procedures below.
    ''' </summary>
    Public Enum RelatedItems
        AddItems = 1
        DoNotAddItems = 0
    End Enum

    Public Enum AddRemoveRelated
        AddRemove = 1
        DontAddRemove = 0
    End Enum

    ''' <summary>
    ''' Does nothing when Lit is Nothing, so pages without the literal can still call it.
    ''' </summary>
    Friend Sub WriteCss(ByVal Lit As System.Web.UI.WebControls.Literal)
        If Not Lit Is Nothing Then
            ' Every link is rooted at the skin path held in Session("SkinPath"). The sheets are
            ' written in a fixed order, and under the CSS cascade later sheets win over earlier
            ' ones for rules of equal specificity, so reordering can change the page's look.
            Lit.Text = "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/BizCube.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab _
                & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/iContact/iContact.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab _
                & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/PDate.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab _
                & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/Paging.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab _
                & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/tables.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab _
                & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/iInvMgmt/iInvMgmt.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab _
                & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/TelerikCustom.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab _
                & "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/Tabs.css"" type=""text/css"" rel=""stylesheet"">"
        End If
    End Sub

    ''' <summary>
    ''' Sets the Status column of one movement header and returns what ExecSQLNonQuery returns. On
    ''' failure it also sets Message and logs the SQL.
    ''' </summary>
    Friend Function UpdateMovementMasterStatus(ByVal MovementID As String, ByVal Status As String, Optional ByRef Message As String = "") As Integer
        Dim sql As String = "UPDATE tblINVMovementMaster " & _
            "SET Status = " & modData.SQLQuotes(Status, modData.DBType.DBStringN) & " " & _
            "WHERE MovementID = " & modData.SQLQuotes(MovementID, modData.DBType.DBStringN)

        Dim result As Integer = modData.ExecSQLNonQuery(sql)

        ' False converts to 0 in this comparison, so the branch runs when the update returns 0.
        If result = False Then
            Message = "<li>Error updating 'Movement Status', please contact Software Support.</li>"
            Call FileLog2("iInvMgmt2", "UpdateMovementMasterStatus", "Sql:" & sql)
        End If

        Return result
    End Function
    ''' <summary>
    ''' Both header updates run in turn, whatever the first one returns, and the result is the sum
    ''' of the two. Both calls write the same Message text, so one failure or two leave the same
    ''' message.
    ''' </summary>
    Friend Function UpdateMovementMasterStatusDoubleEntry(ByVal SrcMovementID As String, ByVal DestMovementID As String, ByVal Status As String, Optional ByRef Message As String = "") As Integer
        Return UpdateMovementMasterStatus(SrcMovementID, Status, Message) + UpdateMovementMasterStatus(DestMovementID, Status, Message)
    End Function

    ''' <summary>
    ''' Fills dt with every line of the movement, joined to the item master for Description and UOM.
    ''' Exceptions are logged and swallowed, so dt may come back as Nothing or unfilled.
    ''' </summary>
    Public Sub GetMovementDetails2(ByVal MovementID As String, Optional ByRef dt As DataTable = Nothing, Optional ByRef strError As String = "")
        Try
            ' Qty keeps its sign (negative for outgoing lines) while ActlQty is its absolute value
            ' for display. GetMovementDetailsWithRelationship uses these two names the other way
            ' round.
            Dim sql As String = "SELECT md.MovementID, md.Line_No, md.SKU, md.ParentLineNo, md.ParentSKU, md.Depth, md.Qty AS Qty, ABS(md.Qty) AS ActlQty, md.RefQty, md.Remarks, md.Cost, im.Description, im.UOM " & _
                                "FROM tblINVMovementDetails md INNER JOIN tblINVItemMaster im ON md.SKU = im.SKU " & _
                                "WHERE MovementID = " & modData.SQLQuotes(MovementID, modData.DBType.DBStringN)

            modData.ExecSQLDR(sql, dt)
        Catch ex As Exception
            Call FileLog2("iInvMgmt2", "GetMovementDetails2", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Looks up one line by movement, line number and SKU, and returns its Qty, ParentLineNo and
    ''' ParentSKU as strings. When no row matches, the ByRef outputs keep the values the caller
    ''' passed in.
    ''' </summary>
    Public Sub GetMovementDetails2(ByVal MovementID As String, ByVal LineNo As Integer, ByVal SKU As String, Optional ByRef Qty As String = "", Optional ByRef ParentLineNo As String = "", Optional ByRef ParentSKU As String = "", Optional ByRef strError As String = "")
        Try
            Dim dt As DataTable = Nothing

            Dim sql As String = "SELECT MovementID, Line_No, SKU, ParentLineNo, ParentSKU, Depth, Qty, RefQty, Remarks, Cost " & _
                "FROM tblINVMovementDetails " & _
                "WHERE MovementID = " & modData.SQLQuotes(MovementID, modData.DBType.DBStringN) & " " & _
                "AND Line_No = " & modData.SQLQuotes(LineNo, modData.DBType.DBNumeric) & " " & _
                "AND SKU = " & modData.SQLQuotes(SKU, modData.DBType.DBStringN)

            ' If more than one row matched, each pass overwrites the outputs, so the last row read
            ' wins.
            If (modData.ExecSQLDR(sql, dt) > 0) Then
                For Each dr As DataRow In dt.Rows
                    Qty = modData.NZStr(dr("Qty"), "")
                    ParentLineNo = modData.NZStr(dr("ParentLineNo"), "")
                    ParentSKU = modData.NZStr(dr("ParentSKU"), "")
                Next
            End If
        Catch ex As Exception
            Call FileLog2("iInvMgmt2", "GetMovementDetails2", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike GetMovementDetails2, a query that returns no rows is reported through strError, so a
    ''' movement with no lines also produces the error text.
    ''' </summary>
    Public Sub GetMovementDetailsWithRelationship(ByVal MovementID As String, ByRef dt As DataTable, Optional ByRef strError As String = "")
        Dim strSQL As String = ""

        ' Here Qty is the absolute value and ActualQty keeps the sign, the reverse of the aliases
        ' in GetMovementDetails2.
        strSQL = "SELECT md.SKU, im.Description, md.Line_No, md.ParentLineNo, md.ParentSKU, md.Depth, ABS(md.Qty) AS Qty, md.Qty AS ActualQty, md.Remarks, im.UOM " & _
            " FROM tblINVMovementDetails md INNER JOIN tblINVItemMaster im ON md.SKU = im.SKU" & _
            " WHERE md.MovementID = " & modData.SQLQuotes(MovementID, modData.DBType.DBStringN)

        Call FileLog2("iInvMgmt.GetMovementDetails2.SQL: " & strSQL, 5)
        If modData.ExecSQLDR(strSQL, dt) = 0 Then strError &= "<li>Error retrieving movement details record.</li>"
    End Sub
    ''' <summary>
    ''' Totals one item's quantities within a movement. ItemCode is matched against the column named
    ''' by Field, or against SKU when Field is empty. The results are returned per SKU through the
    ''' ByRef outputs.
    ''' </summary>
    Friend Sub GetMovementDetailsByItemCode(ByVal MovementID As String, ByVal ItemCode As String, Optional ByVal Field As String = "", Optional ByRef SKU As String = "", Optional ByRef Description As String = "", Optional ByRef Quantity As Double = 0, Optional ByRef RefQuantity As Double = 0, Optional ByRef Message As String = "")
        Dim sql As String = String.Empty
        Dim dt As DataTable = Nothing
        Try
            ' Field is wrapped in square brackets with any "]" doubled, so it is sent as a quoted
            ' SQL Server identifier. Quantities are summed as absolute values: lines of -3 and 2
            ' for one SKU give Quantity 5. ISNULL turns a total over NULL quantities into 0.
            sql = "SELECT md.SKU, im.[Description], ISNULL(SUM(ABS(md.Qty)), 0) Qty, ISNULL(SUM(ABS(md.RefQty)), 0) RefQty" & _
                " FROM tblINVMovementDetails md INNER JOIN tblINVItemMaster im ON md.SKU = im.SKU" & _
                " WHERE md.MovementID = " & modData.SQLQuotes(MovementID, modData.DBType.DBStringN) & _
                " AND md." & IIf(Len(Field) > 0, "[" & Replace(Field, "]", "]]") & "]", "SKU") & " = " & modData.SQLQuotes(ItemCode, modData.DBType.DBStringN) & _
                " GROUP BY md.SKU, im.[Description]"

            ' Rows are grouped by SKU. If Field matches several SKUs, the loop leaves the outputs
            ' holding the last group read.
            If modData.ExecSQLDR(sql, dt) > 0 Then
                For Each dr As DataRow In dt.Rows
                    SKU = modData.NZStr(dr("SKU"), "")
                    Description = modData.NZStr(dr("Description"), "")
                    Quantity = modData.NZDbl(dr("Qty"), 0)
                    RefQuantity = modData.NZDbl(dr("RefQty"), 0)
                Next
            Else
                Call FileLog2("iInvMgmt->GetMovementDetails3->Sql:" & sql, 0)
            End If
        Catch ex As Exception
            Call FileLog2("iInvMgmt->GetMovementDetails3->Exception:" & ex.Message, 0)
            Call FileLog2("iInvMgmt->GetMovementDetails3->Sql:" & sql, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a line through spINV_AddSKU and returns the new line number, or 0 when nothing was
    ''' added or an exception was caught. When the line brings stock in with a positive cost, it
    ''' also updates the item master's cost figures.
    ''' </summary>
    Public Function CreateMovementDetails2(ByVal MovementID As String, ByVal SKU As String, ByVal Qty As String, ByVal AddRemoveRelItems As Boolean, Optional ByVal Depth As Integer = 0, Optional ByVal Remarks As String = "", Optional ByVal Cost As String = "", Optional ByRef StrError As String = "") As Integer
        Dim sqlAddSKU As String = String.Empty
        Dim sqlUpdateCost As String = String.Empty
        Dim intLineNo As Integer = 0
        Try
            ' The procedure's output line number is read back by the trailing SELECT, so
            ' ExecSQLScalar sees it as a single value. The Boolean flag is sent as 1 or 0.
            sqlAddSKU = "DECLARE @Line_No SMALLINT; " & _
                        "EXECUTE spINV_AddSKU " & _
                        modData.SQLQuotes(MovementID, modData.DBType.DBStringN) & ", " & _
                        modData.SQLQuotes(SKU, modData.DBType.DBStringN) & ", " & _
                        modData.SQLQuotes(Qty, modData.DBType.DBNumeric) & ", " & _
                        modData.SQLQuotes("", modData.DBType.DBStringN) & ", " & _
                        modData.SQLQuotes(0, modData.DBType.DBNumeric) & ", " & _
                        modData.SQLQuotes(Convert.ToInt32(AddRemoveRelItems), modData.DBType.DBNumeric) & ", " & _
                        modData.SQLQuotes(Depth, modData.DBType.DBNumeric) & ", " & _
                        modData.SQLQuotes(Remarks, modData.DBType.DBStringN) & ", @Out_LineNo = @Line_No OUTPUT; " & _
                        "SELECT @Line_No"

            ' NZInt maps a NULL or missing scalar to 0, and 0 sends control to the logging branch
            ' below.
            intLineNo = modData.NZInt(modData.ExecSQLScalar(sqlAddSKU), 0)

            'Update item cost
            If intLineNo > 0 Then
                ' The cost update runs only when a line was added, Cost is a number greater than zero
                ' and the line brings stock in. A blank, zero or negative cost, or an outgoing line,
                ' leaves the item costs unchanged.
                If IsNumeric(Cost) And modData.NZDbl(Cost, 0) > 0 And modData.NZDbl(Qty, 0) > 0 Then
                    ' QIH is the summed Qty of this SKU over movements whose RecDate is earlier
                    ' than the current movement's RecDate. An aggregate with no GROUP BY still
                    ' returns one row, so with no earlier movements QIH is 0 and the item row is
                    ' still updated. AverageCost becomes a quantity-weighted mean, or the new cost
                    ' when it was 0: AverageCost 10, QIH 5, Cost 16, Qty 5 gives (50 + 80) / 10 =
                    ' 13. LowestCost and HighestCost keep the min and max (a zero LowestCost is
                    ' replaced by the cost), and LastCost is always overwritten.
                    sqlUpdateCost = "UPDATE tblINVItemMaster " & _
                        "SET AverageCost = CASE WHEN AverageCost <> 0 THEN (AverageCost * QIH + " & modData.SQLQuotes(Cost, modData.DBType.DBNumeric) & " * " & modData.SQLQuotes(Qty, modData.DBType.DBNumeric) & ") / (QIH + " & modData.SQLQuotes(Qty, modData.DBType.DBNumeric) & ") ELSE " & modData.SQLQuotes(Cost, modData.DBType.DBNumeric) & " END, " & _
                        "LowestCost = CASE WHEN LowestCost <> 0 THEN CASE WHEN LowestCost > " & modData.SQLQuotes(Cost, modData.DBType.DBNumeric) & " THEN " & modData.SQLQuotes(Cost, modData.DBType.DBNumeric) & " ELSE LowestCost END ELSE " & modData.SQLQuotes(Cost, modData.DBType.DBNumeric) & " END, " & _
                        "HighestCost = CASE WHEN HighestCost < " & modData.SQLQuotes(Cost, modData.DBType.DBNumeric) & " THEN " & modData.SQLQuotes(Cost, modData.DBType.DBNumeric) & " ELSE HighestCost END, " & _
                        "LastCost = " & modData.SQLQuotes(Cost, modData.DBType.DBNumeric) & " " & _
                        "FROM " & _
                        "( " & _
                            "SELECT " & modData.SQLQuotes(SKU, modData.DBType.DBStringN) & " AS SKU, ISNULL(SUM(Qty),0) QIH " & _
                            "FROM tblINVMovementMaster MM " & _
                                "INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID AND SKU = " & modData.SQLQuotes(SKU, modData.DBType.DBStringN) & " " & _
                                "INNER JOIN tblINVMovementMaster MMN ON MMN.RecDate > MM.RecDate AND MMN.MovementID = " & modData.SQLQuotes(MovementID, modData.DBType.DBStringN) & " " & _
                        ") TQ INNER JOIN tblINVItemMaster IM ON TQ.SKU = IM.SKU"


                    ' A failed cost update only appends to StrError. The new line stays in place
                    ' and its number is still returned.
                    If modData.ExecSQLNonQuery(sqlUpdateCost) > 0 Then
                    Else
                        StrError &= "<li>Error updating Item Master record cost.</li>"
                        Call FileLog2("iInvMgmt", "CreateMovementDetailsWithLineNo", "No rows inserted into tblINVItemMaster, strSQL:" & sqlUpdateCost)
                    End If
                End If
                ' Returning here skips the shared Return 0 below, which covers the no-line and
                ' exception paths.
                Return intLineNo
            Else
                Call FileLog2("iInvMgmt2", "CreateMovementDetails2", "sqlAddSKU: " & sqlAddSKU)
            End If
        Catch ex As Exception
            Call FileLog2("iInvMgmt2", "CreateMovementDetails2", ex.Message)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Checks stock availability first, and runs spINV_UpdateSKU only when the check succeeds.
    ''' Returns 1 after the update, or 0 when the stock check fails or an exception is caught. When
    ''' the check fails, strError holds the message returned by the procedure.
    ''' </summary>
    Friend Function UpdateMovementDetails2(ByVal MovementID As String, ByVal LineNo As Integer, ByVal SKU As String, ByVal Qty As String, ByVal AppendQty As Boolean, ByVal AddRemoveRelItems As Boolean, Optional ByVal Depth As Integer = 0, Optional ByVal Remarks As String = "", Optional ByVal Cost As String = "", Optional ByRef strError As String = "") As Integer
        Dim sql As String = String.Empty
        Dim result As Integer = 0
        Try
            Dim dt As New DataTable

            ' spINV_IsAvailableStock reports through two OUTPUT parameters, and the final SELECT
            ' turns them into a one-row result so they can be read from dt.
            sql = "DECLARE @Success bit,@ReturnMsg nvarchar(150); " & _
                "EXEC dbo.spINV_IsAvailableStock " & _
                modData.SQLQuotes(MovementID, modData.DBType.DBStringN) & "," & _
                modData.SQLQuotes(SKU, modData.DBType.DBStringN) & "," & _
                modData.SQLQuotes(Qty, modData.DBType.DBNumeric) & "," & _
                "@Success OUTPUT,@ReturnMsg OUTPUT; SELECT @Success AS Success,@ReturnMsg AS ReturnMsg;"

            modData.ExecSQLDR(sql, dt)

            ' A NULL Success is treated as False, so the update is skipped and ReturnMsg is shown
            ' instead.
            If modData.NZBool(dt.Rows(0)("Success"), False) Then
                ' AppendQty and AddRemoveRelItems are sent as 1 or 0. Depth is not among the
                ' procedure's arguments.
                sql = "DECLARE @LineNo SMALLINT; " & _
                    "EXECUTE spINV_UpdateSKU " & _
                    modData.SQLQuotes(MovementID, modData.DBType.DBStringN) & ", " & _
                    modData.SQLQuotes(LineNo, modData.DBType.DBNumeric) & ", " & _
                    modData.SQLQuotes(SKU, modData.DBType.DBStringN) & ", " & _
                    modData.SQLQuotes(Qty, modData.DBType.DBNumeric) & ", " & _
                    modData.SQLQuotes(Convert.ToInt32(AppendQty), modData.DBType.DBNumeric) & ", " & _
                    modData.SQLQuotes(Convert.ToInt32(AddRemoveRelItems), modData.DBType.DBNumeric) & ", " & _
                    modData.SQLQuotes(Remarks, modData.DBType.DBStringN) & ", " & _
                    modData.SQLQuotes(Cost, modData.DBType.DBStringN) & ", @outLineNo = @LineNo OUTPUT; " & _
                    "SELECT @LineNo;"

                result = modData.NZInt(modData.ExecSQLScalar(sql), 0)

                ' The scalar stored in result is not checked: reaching this line counts as
                ' success.
                Return 1
            Else
                ' On the Else path nothing is returned explicitly, so the function ends with the
                ' Integer default of 0.
                strError = "<li> " & dt.Rows(0)("ReturnMsg") & " </li>"
            End If
        Catch ex As Exception
            strError = "<li>Error updating movement details</li>"
            Call FileLog2("iInvMgmt", "UpdateMovementDetails2", ex.Message)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Parameter order differs from UpdateMovementDetails2: AddRemoveRelItems comes before
    ''' AppendQty here, and the call below swaps them back. Keep both in step when changing either
    ''' signature. Any positive result becomes 1.
    ''' </summary>
    Friend Function CreateUpdateMovementDetails2(ByVal MovementID As String, ByVal LineNo As Integer, ByVal SKU As String, ByVal Qty As String, ByVal AddRemoveRelItems As Boolean, ByVal AppendQty As Boolean, Optional ByVal Depth As Integer = 0, Optional ByVal Remarks As String = "", Optional ByVal Cost As String = "", Optional ByRef strError As String = "") As Integer
        Try
            ' Depth is passed along, but UpdateMovementDetails2 does not send it to the stored
            ' procedure.
            If UpdateMovementDetails2(MovementID, LineNo, SKU, Qty, AppendQty, AddRemoveRelItems, Depth, Remarks, Cost, strError) > 0 Then
                Return 1
            Else
                Return 0
            End If
        Catch ex As Exception
            Call FileLog2("iInvMgmt2", "CreateUpdateMovementDetails2", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Removes every line of the movement.
    ''' </summary>
    Public Function DeleteMovementDetails2(ByVal MovementID As String, Optional ByRef strError As String = "") As Integer
        Dim strSQL As String = ""
        Try
            strSQL = "DELETE FROM tblINVMovementDetails WHERE MovementID = " & modData.SQLQuotes(MovementID, modData.DBType.DBStringN)
            ' The returned count is ignored, so deleting from a movement with no lines still
            ' returns 1. Only an exception gives 0.
            modData.ExecSQLNonQuery(strSQL)
            Return 1
        Catch ex As Exception
            strError = "<li>Error deleting movement details</li>"
            Call FileLog2("iInvMgmt2", "DeleteMovementDetails2", ex.Message)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Deletes one line through spINV_DeleteSKU, with DeleteRelated passed as a number, then
    ''' renumbers the movement's remaining lines.
    ''' </summary>
    Public Function DeleteMovementDetails2(ByVal MovementID As String, ByVal LineNo As Integer, ByVal SKU As String, ByVal DeleteRelated As Integer, Optional ByRef strError As String = "") As Integer
        Dim strSQL As String = ""
        Try
            strSQL = "EXECUTE spINV_DeleteSKU " & modData.SQLQuotes(MovementID, modData.DBType.DBStringN) & ", " & modData.SQLQuotes(LineNo, modData.DBType.DBNumeric) & ", " & modData.SQLQuotes(SKU, modData.DBType.DBStringN) & ", " & modData.SQLQuotes(DeleteRelated, modData.DBType.DBNumeric)

            modData.ExecSQLNonQuery(strSQL)
            ' Renumbering runs only after the delete statement returned without an exception, and
            ' 0 is passed as its line number.
            RecalculateLineNumbers(MovementID, 0)
            Return 1
        Catch ex As Exception
            strError = "<li>Error deleting movement details</li>"
            Call FileLog2("iInvMgmt2", "DeleteMovementDetails2", ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Adds the same SKU to both movements, with the quantity negated on the source. For example,
    ''' Qty "5" gives -5 on the source and 5 on the destination. Because the source quantity is
    ''' negative, the cost update in CreateMovementDetails2 runs only for the destination. A
    ''' non-numeric Qty makes CDbl throw, which is caught and returns 0.
    ''' </summary>
    Friend Function CreateMovementDetailsDoubleEntry2(ByVal SrcMovementID As String, ByVal DestMovementID As String, ByVal SKU As String, ByVal Qty As String, ByVal AddRemoveRelItems As Boolean, Optional ByVal Depth As Integer = 0, Optional ByVal Remarks As String = "", Optional ByVal Cost As String = "", Optional ByRef strError As String = "") As Integer
        Dim intRowsAffected As Integer = 0
        Try
            ' The destination call below runs even when this source call fails, so one side can be
            ' added without the other.
            If CreateMovementDetails2(SrcMovementID, SKU, CDbl(Qty) * -1, AddRemoveRelItems, Depth, Remarks, Cost, strError) > 0 Then
                intRowsAffected += 1
            End If
            If CreateMovementDetails2(DestMovementID, SKU, Qty, AddRemoveRelItems, Depth, Remarks, Cost, strError) > 0 Then
                intRowsAffected += 1
            End If

            ' Success needs both inserts. Otherwise the gathered strError text is logged and 0 is
            ' returned.
            If intRowsAffected = 2 Then
                Return 1
            Else
                Call FileLog2("iInvMgmt2", "CreateMovementDetailsDoubleEntry2", strError)
                Return 0
            End If
        Catch ex As Exception
            Call FileLog2("iInvMgmt2", "CreateMovementDetailsDoubleEntry2", ex.Message)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Updates the same line number on both movements, negating Qty on the source. It returns 1
    ''' only when both updates succeed.
    ''' </summary>
    Public Function CreateUpdateMovementDetailsDoubleEntry2(ByVal SrcMovementID As String, ByVal DestMovementID As String, ByVal LineNo As Integer, ByVal SKU As String, ByVal Qty As String, ByVal AddRemoveRelItems As Boolean, ByVal AppendQty As Boolean, Optional ByVal Depth As Integer = 0, Optional ByVal Remarks As String = "", Optional ByVal Cost As String = "", Optional ByRef strError As String = "") As Integer
        Dim intRowsAffected As Integer = 0
        Try
            If CreateUpdateMovementDetails2(SrcMovementID, LineNo, SKU, CDbl(Qty) * -1, AddRemoveRelItems, AppendQty, Depth, Remarks, Cost, strError) > 0 Then
                intRowsAffected += 1
            End If
            ' AndAlso short-circuits, so the destination is updated only after the source update
            ' succeeded. A failed stock check on the source leaves both movements untouched.
            If intRowsAffected = 1 AndAlso CreateUpdateMovementDetails2(DestMovementID, LineNo, SKU, Qty, AddRemoveRelItems, AppendQty, Depth, Remarks, Cost, strError) > 0 Then
                intRowsAffected += 1
            End If

            If intRowsAffected = 2 Then
                Return 1
            Else
                Call FileLog2("iInvMgmt2", "CreateUpdateMovementDetailsDoubleEntry2", strError)
                Return 0
            End If
        Catch ex As Exception
            Call FileLog2("iInvMgmt2", "CreateUpdateMovementDetailsDoubleEntry2", ex.Message)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Deletes the matching line from both movements and renumbers each one, through
    ''' DeleteMovementDetails2.
    ''' </summary>
    Public Function DeleteMovementDetailsDoubleEntry2(ByVal SrcMovementID As String, ByVal DestMovementID As String, ByVal LineNo As Integer, ByVal SKU As String, ByVal DeleteRelated As Integer, Optional ByRef strError As String = "") As Integer
        Try
            DeleteMovementDetails2(SrcMovementID, LineNo, SKU, DeleteRelated, strError)
            DeleteMovementDetails2(DestMovementID, LineNo, SKU, DeleteRelated, strError)

            ' The inner results are not checked, and the inner calls catch their own exceptions.
            ' Their failures show up only in strError, while this function still returns 1.
            Return 1
        Catch ex As Exception
            strError = "<li>Error deleting movement details double entry</li>"
            Call FileLog2("iInvMgmt2", "DeleteMovementDetailsDoubleEntry2", ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Runs spINV_ReCalculateLineNo for the movement and returns 1, or 0 with strError set when an
    ''' exception is raised. How LineNo is used is left to the procedure.
    ''' </summary>
    Public Function RecalculateLineNumbers(ByVal MovementID As String, ByVal LineNo As Integer, Optional ByRef strError As String = "") As Integer
        Dim strSQL As String = ""
        Try
            strSQL = "EXECUTE spINV_ReCalculateLineNo " & modData.SQLQuotes(MovementID, modData.DBType.DBStringN) & ", " & modData.SQLQuotes(LineNo, modData.DBType.DBNumeric)
            modData.ExecSQLNonQuery(strSQL)
            Return 1
        Catch ex As Exception
            strError = "<li>Error re-calculating line numbers</li>"
            Call FileLog2("iInvMgmt2", "RecalculateLineNumbers", ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reads one relationship row by ID into the ByRef outputs. RelTypeID and ActiveBit return the
    ''' raw stored codes, while RelType and RelStatus return their descriptions. When no row
    ''' matches, strError is set and the outputs keep the caller's values.
    ''' </summary>
    Friend Sub GetRelationshipDetails(ByVal RelID As Integer, Optional ByRef ParentSKU As String = "", Optional ByRef ParentQty As Double = 0, Optional ByRef ChildSKU As String = "", Optional ByRef ChildQty As Double = 0, Optional ByRef RelType As String = "", Optional ByRef RelTypeID As String = "", Optional ByRef RelStatus As String = "", Optional ByRef ActiveBit As Boolean = False, Optional ByRef strError As String = "")
        Dim sql As String = String.Empty
        Dim dt As DataTable = Nothing
        Try
            ' Each correlated subquery looks up a description in tblINVLookup, under category
            ' 'ItemRelType' for Type and 'ItemRelActive' for ActiveBit. A code with no lookup row
            ' gives NULL, which NZStr turns into an empty string.
            sql = "SELECT ParentSKU, ParentQty, ChildSKU, ChildQty, Type, (SELECT Description FROM tblINVLookup WHERE LookupCat = 'ItemRelType' AND LookupKey = Type) RelType, ActiveBit, " & _
                "(SELECT Description FROM tblINVLookup WHERE LookupCat = 'ItemRelActive' AND LookupKey = ActiveBit) RelStatus " & _
                "FROM tblINVItemRelationship " & _
                "WHERE ID = " & modData.SQLQuotes(RelID, modData.DBType.DBNumeric)

            ' With several rows for one ID, the last row read fills the outputs.
            If modData.ExecSQLDR(sql, dt) > 0 Then
                For Each dr As DataRow In dt.Rows
                    ParentSKU = modData.NZStr(dr("ParentSKU"), "")
                    ParentQty = modData.NZDbl(dr("ParentQty"), 0)
                    ChildSKU = modData.NZStr(dr("ChildSKU"), "")
                    ChildQty = modData.NZDbl(dr("ChildQty"), 0)
                    RelType = modData.NZStr(dr("RelType"), "")
                    RelTypeID = modData.NZStr(dr("Type"), "")
                    RelStatus = modData.NZStr(dr("RelStatus"), "")
                    ActiveBit = modData.NZBool(dr("ActiveBit"), False)
                Next
            Else
                strError = "<li>No relationship records found</li>"
                Call FileLog2("iInvMgmt2", "GetRelationshipDetails", "Sql: " & sql)
            End If
        Catch ex As Exception
            strError = "<li>No relationship records found</li>"
            Call FileLog2("iInvMgmt2", "GetRelationshipDetails", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Edits an existing relationship. For "PC" the child SKU is replaced, and for "CP" the parent
    ''' SKU is replaced. Both quantities and the active flag are set in either case.
    ''' </summary>
    Friend Function UpdateRelatedItems(ByVal RelID As Integer, ByVal RelType As String, ByVal RelStatus As Integer, Optional ByVal ChildSKU As String = "", Optional ByVal ParentSKU As String = "", Optional ByVal ChildQty As Double = 0, Optional ByVal ParentQty As Double = 0, Optional ByRef strError As String = "") As Integer
        Dim sql As String = String.Empty
        Try
            ' A RelType other than "PC" or "CP", or a failed guard inside a case, falls through to
            ' the end with no Return. The function then gives the Integer default of 0 and leaves
            ' strError unchanged.
            Select Case RelType
                Case "PC"
                    ' The SKU must be non-empty and both quantities above zero. VB's And evaluates
                    ' all three tests.
                    If Len(ChildSKU) > 0 And ChildQty > 0 And ParentQty > 0 Then
                        sql = "UPDATE tblINVItemRelationship " & _
                            "SET ChildSKU = " & modData.SQLQuotes(ChildSKU, modData.DBType.DBStringN) & ", ChildQty = " & modData.SQLQuotes(ChildQty, modData.DBType.DBNumeric) & ", ParentQty = " & modData.SQLQuotes(ParentQty, modData.DBType.DBNumeric) & ", " & _
                            "ActiveBit = " & modData.SQLQuotes(RelStatus, modData.DBType.DBNumeric) & " " & _
                            "WHERE ID = " & modData.SQLQuotes(RelID, modData.DBType.DBNumeric)

                        If modData.ExecSQLNonQuery(sql) > 0 Then
                            Return 1
                        Else
                            strError = "<li>Error updating child item.</li>"
                            Call FileLog2("IINVRelationship", "UpdateRelatedItems", "sql: " & sql)
                            Return 0
                        End If
                    End If

                ' Mirrors "PC", but replaces ParentSKU and sets its own error text.
                Case "CP"
                    If Len(ParentSKU) > 0 And ChildQty > 0 And ParentQty > 0 Then
                        sql = "UPDATE tblINVItemRelationship " & _
                            "SET ParentSKU = " & modData.SQLQuotes(ParentSKU, modData.DBType.DBStringN) & ", ChildQty = " & modData.SQLQuotes(ChildQty, modData.DBType.DBNumeric) & ", ParentQty = " & modData.SQLQuotes(ParentQty, modData.DBType.DBNumeric) & ", " & _
                            "ActiveBit = " & modData.SQLQuotes(RelStatus, modData.DBType.DBNumeric) & " " & _
                            "WHERE ID = " & modData.SQLQuotes(RelID, modData.DBType.DBNumeric)

                        If modData.ExecSQLNonQuery(sql) > 0 Then
                            Return 1
                        Else
                            strError = "<li>Error updating parent item.</li>"
                            Call FileLog2("IINVRelationship", "UpdateRelatedItems", "sql: " & sql)
                            Return 0
                        End If
                    End If

            End Select

        Catch ex As Exception
            strError = "<li>Error updating child item.</li>"
            Call FileLog2("IINVRelationship", "UpdateRelatedItems", ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Inserts a relationship between two SKUs. Under "PC", SKU1 and Qty1 are the parent; under
    ''' "CP", they are the child. Either way the stored row's ParentSKU and ChildSKU are oriented
    ''' parent to child, and Type records which way it was entered. Returns 1 on insert, and 0 on a
    ''' duplicate, a failed insert or an exception. With a failed guard or an unknown RelType it
    ''' also returns 0, with strError untouched.
    ''' </summary>
    Friend Function AddRelationship(ByVal SKU1 As String, ByVal SKU2 As String, ByVal Qty1 As Double, ByVal Qty2 As Double, ByVal RelType As String, ByVal RelStatus As Integer, Optional ByRef strError As String = "") As Integer
        Dim sql As String = String.Empty, sqlExists As String = String.Empty
        Try
            ' The duplicate check matches only the same parent and child orientation, across both
            ' types. A row with the two SKUs in swapped roles does not block the insert.
            Select Case RelType
                Case "PC"
                    If Len(SKU1) > 0 And Len(SKU2) > 0 And Qty1 > 0 And Qty2 > 0 Then
                        sqlExists = "SELECT 1 FROM tblINVItemRelationship WHERE ParentSKU = " & modData.SQLQuotes(SKU1, modData.DBType.DBStringN) & _
                            " AND ChildSKU = " & modData.SQLQuotes(SKU2, modData.DBType.DBStringN) & _
                            " AND [Type] IN ('PC', 'CP')"

                        'Check for existing in/active relationship: <SKU1> has an existing relationship in the same direction
                        If modData.NZInt(modData.ExecSQLScalar(sqlExists), 0) > 0 Then
                            strError = "<li>There is an existing relationship for the selected SKUs</li>"
                            Return 0
                        End If

                        ' For "PC" the values go straight across: ParentSKU = SKU1, ChildSKU =
                        ' SKU2, ParentQty = Qty1, ChildQty = Qty2.
                        sql = "INSERT INTO tblINVItemRelationship(ParentSKU, ChildSKU, ParentQty, ChildQty, [Type], ActiveBit) " & _
                            "VALUES(" & _
                            modData.SQLQuotes(SKU1, modData.DBType.DBStringN) & ", " & _
                            modData.SQLQuotes(SKU2, modData.DBType.DBStringN) & ", " & _
                            modData.SQLQuotes(Qty1, modData.DBType.DBNumeric) & ", " & _
                            modData.SQLQuotes(Qty2, modData.DBType.DBNumeric) & ", " & _
                            modData.SQLQuotes(RelType, modData.DBType.DBStringN) & ", " & _
                            modData.SQLQuotes(RelStatus, modData.DBType.DBNumeric) & ")"

                        If modData.ExecSQLNonQuery(sql) > 0 Then
                            Return 1
                        Else
                            strError = "<li>Error adding new relationship</li>"
                            Call FileLog2("iInvMgmt2", "AddRelationship", "sql: " & sql)
                            Return 0
                        End If
                    End If

                Case "CP"
                    If Len(SKU1) > 0 And Len(SKU2) > 0 And Qty1 > 0 And Qty2 > 0 Then
                        sqlExists = "SELECT 1 FROM tblINVItemRelationship WHERE ParentSKU = " & modData.SQLQuotes(SKU2, modData.DBType.DBStringN) & _
                            " AND ChildSKU = " & modData.SQLQuotes(SKU1, modData.DBType.DBStringN) & _
                            " AND [Type] IN ('PC', 'CP')"

                        'Check for existing in/active relationship: <SKU2> is already stored as the parent of <SKU1>, as the row below would be
                        If modData.NZInt(modData.ExecSQLScalar(sqlExists), 0) > 0 Then
                            strError = "<li>There is an existing relationship for the selected SKUs</li>"
                            Return 0
                        End If

                        ' For "CP" the pairs are swapped: with SKU1 = A and SKU2 = B, the row
                        ' stores ParentSKU B, ChildSKU A, ParentQty Qty2 and ChildQty Qty1.
                        sql = "INSERT INTO tblINVItemRelationship(ParentSKU, ChildSKU, ParentQty, ChildQty, [Type], ActiveBit) " & _
                            "VALUES(" & _
                            modData.SQLQuotes(SKU2, modData.DBType.DBStringN) & ", " & _
                            modData.SQLQuotes(SKU1, modData.DBType.DBStringN) & ", " & _
                            modData.SQLQuotes(Qty2, modData.DBType.DBNumeric) & ", " & _
                            modData.SQLQuotes(Qty1, modData.DBType.DBNumeric) & ", " & _
                            modData.SQLQuotes(RelType, modData.DBType.DBStringN) & ", " & _
                            modData.SQLQuotes(RelStatus, modData.DBType.DBNumeric) & ")"

                        If modData.ExecSQLNonQuery(sql) > 0 Then
                            Return 1
                        Else
                            strError = "<li>Error adding new relationship</li>"
                            Call FileLog2("iInvMgmt2", "AddRelationship", "sql: " & sql)
                            Return 0
                        End If

                    End If

            End Select

        Catch ex As Exception
            strError = "<li>Error adding related items</li>"
            Call FileLog2("iInvMgmt2", "AddRelationship", "ex: " & ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Deletes one relationship by ID.
    ''' </summary>
    Friend Function DeleteRelationship(ByVal RelID As Integer, Optional ByRef strError As String = "") As Integer
        Dim sql As String = String.Empty
        Try
            sql = "DELETE FROM tblINVItemRelationship " & _
                "WHERE ID = " & modData.SQLQuotes(RelID, modData.DBType.DBNumeric)

            ' An ID that matches no row affects 0 rows and is reported as an error, the same as a
            ' failed delete.
            If modData.ExecSQLNonQuery(sql) > 0 Then
                Return 1
            Else
                strError = "<li>Error deleting related items</li>"
                Call FileLog2("iInvMgmt2", "DeleteRelationship", "sql: " & sql)
                Return 0
            End If
        Catch ex As Exception
            strError = "<li>Error deleting related items</li>"
            Call FileLog2("iInvMgmt2", "DeleteRelationship", "ex: " & ex.Message)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Reports whether the SKU appears as a parent or a child in any "PC" or "CP" relationship,
    ''' active or not. Returns 1 if it does, 0 if not, and -1 when an exception is caught.
    ''' </summary>
    Friend Function HasExistingRelationship(ByVal SKU As String, Optional ByRef strError As String = "") As Integer
        Dim strSQL As String = String.Empty

        Try
            ' The two EXISTS tests cover both roles in one round trip, and the IF always selects
            ' exactly one value.
            strSQL = "IF EXISTS (SELECT 1 FROM tblINVItemRelationship WHERE ParentSKU = " & modData.SQLQuotes(SKU, modData.DBType.DBStringN) & " AND [Type] IN ('PC', 'CP')) " & _
                     "OR EXISTS (SELECT 1 FROM tblINVItemRelationship WHERE ChildSKU = " & modData.SQLQuotes(SKU, modData.DBType.DBStringN) & " AND [Type] IN ('PC', 'CP')) " & _
                     "SELECT 1 ELSE SELECT 0"

            ' Because -1 is nonzero, a caller that treats any nonzero result as "has a
            ' relationship" will read an error as a yes. Compare against 1 explicitly.
            Return modData.NZInt(modData.ExecSQLScalar(strSQL), 0)

        Catch ex As Exception
            strError = "<li>Error checking existing relationship</li>"
            Call FileLog2("iInvMgmt2", "HasExistingRelationship", "ex.Message: " & ex.Message)
            Return -1
        End Try
    End Function

End Module
