' Stores and maintains the line items of inventory movements, keeps item master cost figures in
' step with them, generates movement numbers and reads item master records. Detail writes build
' column and value lists with AddInsertField and AddUpdField, run them through ExecSQLNonQuery,
' and then, if Cost is numeric, recompute the SKU's cost fields on tblINVItemMaster. Double-entry
' helpers pair a negated quantity on a source movement with the positive quantity on a destination
' movement. Functions return affected-row counts and append HTML line-break terminated messages to
' a shared ByRef strError, so one string can collect errors from several calls.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports iCtrlPanel.modLogging
Imports iCtrlPanel.modTranslate
Imports iCtrlPanel.modData
Imports iCtrlPanel.modMain
Imports iCtrlPanel.modTranslate.iLabels
Imports iCtrlPanel.modTranslate.iMessages
Imports Telerik.Web.UI
Imports JsonFx.Json
Imports PetersDatePicker

Partial Public Module iInvMgmt

#Region "Movement Master"

    ''' <summary>
    ''' Inserts one detail row. The return value is the insert's row count only, so a failed cost
    ''' update shows up in strError but not in the result.
    ''' </summary>
    Function CreateMovementDetails(ByVal MovementID As String, ByVal SKU As String, ByVal Qty As String, Optional ByVal Remarks As String = Nothing, Optional ByVal Cost As String = Nothing, Optional ByRef strError As String = Nothing) As Integer
        Dim sAllFields As String = String.Empty
        Dim sAllParams As String = String.Empty
        Dim sSQL As String = String.Empty
        Dim intReturnVal As Integer

        '>> Build sql
        AddInsertField(sAllFields, sAllParams, MovementID, "MovementID", DBType.DBStringN)
        AddInsertField(sAllFields, sAllParams, SKU, "SKU", DBType.DBStringN)
        AddInsertField(sAllFields, sAllParams, Qty, "Qty", DBType.DBNumeric)
        AddInsertField(sAllFields, sAllParams, Remarks, "Remarks", DBType.DBStringN)
        AddInsertField(sAllFields, sAllParams, Cost, "Cost", DBType.DBNumeric)
        sSQL = "INSERT INTO tblINVMovementDetails (" & sAllFields & ") VALUES(" & sAllParams & ")"

        '>> Execute sql
        intReturnVal = ExecSQLNonQuery(sSQL)

        '<< Update Item Master cost
        If intReturnVal > 0 Then
            If IsNumeric(Cost) Then
                ' Weighted average cost, where QIH sums this SKU's detail quantities on movements
                ' dated strictly before this movement, so this movement is excluded. Example:
                ' AverageCost 10, QIH 4, Cost 12, Qty 2 gives (10*4 + 12*2) / (4+2) = 64/6, about
                ' 10.67. A zero AverageCost or LowestCost is treated as unset and replaced by
                ' Cost. The aggregate subquery has no GROUP BY, so it yields one row with QIH 0
                ' even when there is no earlier stock.
                sSQL = "UPDATE tblINVItemMaster SET AverageCost = CASE WHEN AverageCost <> 0 THEN (AverageCost * QIH + " & SQLQuotes(Cost, DBType.DBNumeric) & " * " & SQLQuotes(Qty, DBType.DBNumeric) & ") / (QIH + " & SQLQuotes(Qty, DBType.DBNumeric) & ") ELSE " & SQLQuotes(Cost, DBType.DBNumeric) & " END, " & _
                             "LowestCost = CASE WHEN LowestCost <> 0 THEN CASE WHEN LowestCost > " & SQLQuotes(Cost, DBType.DBNumeric) & " THEN " & SQLQuotes(Cost, DBType.DBNumeric) & " ELSE LowestCost END ELSE " & SQLQuotes(Cost, DBType.DBNumeric) & " END, " & _
                             "HighestCost = CASE WHEN HighestCost < " & SQLQuotes(Cost, DBType.DBNumeric) & " THEN " & SQLQuotes(Cost, DBType.DBNumeric) & " ELSE HighestCost END, " & _
                             "LastCost = " & SQLQuotes(Cost, DBType.DBNumeric) & " " & _
                             "FROM (SELECT " & SQLQuotes(SKU, DBType.DBStringN) & " AS SKU, ISNULL(SUM(Qty),0) QIH FROM tblINVMovementMaster MM INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID AND SKU = " & SQLQuotes(SKU, DBType.DBStringN) & " INNER JOIN tblINVMovementMaster MMN ON MMN.RecDate > MM.RecDate AND MMN.MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & ") TQ INNER JOIN tblINVItemMaster IM ON TQ.SKU = IM.SKU"
                ' Zero rows here means the SKU has no item master row, because the join on IM.SKU
                ' matched nothing.
                If ExecSQLNonQuery(sSQL) = 0 Then
                    strError &= "Error updating Item Master record cost.<br>"
                End If
            End If
        Else
            strError &= "Error creating Movement Details record.<br>"
        End If

        Return intReturnVal
    End Function

    ''' <summary>
    ''' Upsert keyed on SKU plus MovementID. An existing row gets Qty, Remarks and Cost overwritten,
    ''' or Qty appended when AppendQty is set. Otherwise a new row is inserted with the same values
    ''' as CreateMovementDetails.
    ''' </summary>
    Friend Function CreateUpdateMovementDetails(ByVal MovementID As String, ByVal SKU As String, ByVal Qty As String, Optional ByVal Remarks As String = Nothing, Optional ByVal Cost As String = Nothing, Optional ByVal AppendQty As Boolean = False, Optional ByRef strError As String = Nothing) As Integer
        Dim sAllFields As String = String.Empty
        Dim sAllParams As String = String.Empty
        Dim sAllUpd As String = String.Empty
        Dim sSQL As String = String.Empty
        Dim intReturnVal As Integer

        '>> Build sql
        AddInsertField(sAllFields, sAllParams, MovementID, "MovementID", DBType.DBStringN)
        AddInsertField(sAllFields, sAllParams, SKU, "SKU", DBType.DBStringN)
        AddInsertField(sAllFields, sAllParams, Qty, "Qty", DBType.DBNumeric)
        AddInsertField(sAllFields, sAllParams, Remarks, "Remarks", DBType.DBStringN)
        AddInsertField(sAllFields, sAllParams, Cost, "Cost", DBType.DBNumeric)
        If AppendQty Then
            ' Appending adds the magnitude of the new Qty while keeping the stored row's sign, and
            ' the sign of the Qty argument is ignored. Example: stored -3 with Qty 2 gives (3 + 2)
            ' * -1 = -5.
            AddUpdField(sAllUpd, "(ABS(Qty) + " & Abs(NZDbl(Qty)) & ") * CASE WHEN Qty < 0 THEN -1 ELSE 1 END", "Qty", DBType.DBFunction, False)
        Else
            AddUpdField(sAllUpd, Qty, "Qty", DBType.DBNumeric, False)
        End If
        AddUpdField(sAllUpd, Remarks, "Remarks", DBType.DBStringN, True)
        AddUpdField(sAllUpd, Cost, "Cost", DBType.DBNumeric, False)
        ' The existence check and the write run as one batch, so the caller does not branch
        ' between INSERT and UPDATE.
        sSQL = "IF EXISTS (SELECT TOP 1 SKU FROM tblINVMovementDetails WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN) & " AND MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & ") UPDATE tblINVMovementDetails SET " & sAllUpd & " WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN) & " AND MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " ELSE INSERT INTO tblINVMovementDetails (" & sAllFields & ") VALUES(" & sAllParams & ")"

        '>> Execute sql
        intReturnVal = ExecSQLNonQuery(sSQL)

        '<< Update Item Master cost
        If intReturnVal > 0 Then
            If IsNumeric(Cost) Then
                ' Same cost recomputation as CreateMovementDetails. It uses the Qty argument, not
                ' the row's quantity after an append.
                sSQL = "UPDATE tblINVItemMaster SET AverageCost = CASE WHEN AverageCost <> 0 THEN (AverageCost * QIH + " & SQLQuotes(Cost, DBType.DBNumeric) & " * " & SQLQuotes(Qty, DBType.DBNumeric) & ") / (QIH + " & SQLQuotes(Qty, DBType.DBNumeric) & ") ELSE " & SQLQuotes(Cost, DBType.DBNumeric) & " END, " & _
                             "LowestCost = CASE WHEN LowestCost <> 0 THEN CASE WHEN LowestCost > " & SQLQuotes(Cost, DBType.DBNumeric) & " THEN " & SQLQuotes(Cost, DBType.DBNumeric) & " ELSE LowestCost END ELSE " & SQLQuotes(Cost, DBType.DBNumeric) & " END, " & _
                             "HighestCost = CASE WHEN HighestCost < " & SQLQuotes(Cost, DBType.DBNumeric) & " THEN " & SQLQuotes(Cost, DBType.DBNumeric) & " ELSE HighestCost END, " & _
                             "LastCost = " & SQLQuotes(Cost, DBType.DBNumeric) & " " & _
                             "FROM (SELECT " & SQLQuotes(SKU, DBType.DBStringN) & " AS SKU, ISNULL(SUM(Qty),0) QIH FROM tblINVMovementMaster MM INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID AND SKU = " & SQLQuotes(SKU, DBType.DBStringN) & " INNER JOIN tblINVMovementMaster MMN ON MMN.RecDate > MM.RecDate AND MMN.MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & ") TQ INNER JOIN tblINVItemMaster IM ON TQ.SKU = IM.SKU"
                If ExecSQLNonQuery(sSQL) = 0 Then
                    strError &= "Error updating Item Master record cost.<br>"
                End If
            End If
        Else
            strError &= "Error creating/updating Movement Details record.<br>"
        End If

        Return intReturnVal
    End Function

    ''' <summary>
    ''' Removes every line of a movement. Deleting zero rows is reported as an error, which includes
    ''' a movement that simply had no lines.
    ''' </summary>
    Function DeleteMovementDetails(ByVal MovementID As String, Optional ByRef strError As String = Nothing) As Integer
        Dim sSQL As String = "DELETE FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN)
        Dim intReturnVal As Integer

        intReturnVal = ExecSQLNonQuery(sSQL)

        If intReturnVal = 0 Then
            strError &= "Error deleting Movement Details records.<br>"
        End If

        Return intReturnVal
    End Function

    ''' <summary>
    ''' Removes one SKU's line from a movement. As in DeleteMovementDetails, zero rows deleted
    ''' counts as an error.
    ''' </summary>
    Friend Function DeleteMovementDetailsBySKU(ByVal MovementID As String, ByVal SKU As String, Optional ByRef strError As String = Nothing) As Integer
        Dim sSQL As String = "DELETE FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " AND SKU = " & SQLQuotes(SKU, DBType.DBStringN)
        Dim intReturnVal As Integer

        intReturnVal = ExecSQLNonQuery(sSQL)

        If intReturnVal = 0 Then
            strError &= "Error deleting Movement Details record.<br>"
        End If

        Return intReturnVal
    End Function

    ''' <summary>
    ''' MIDFormat is a template in which runs of '0' hold the sequence number and "{pf}" marks a
    ''' two-character type prefix; the other characters pass through Format(Now, ...). An empty
    ''' template leaves MovementID untouched.
    ''' </summary>
    Friend Sub GetNextMovementID(ByVal Type As String, ByRef MovementID As String, Optional ByRef MovementIDRef As String = Nothing)
        If Len(MIDFormat) = 0 Then Return
        Dim intNextNo As Integer
        ' LIKE filter for IDs of the current template: each '0' becomes [0-9] and {pf} becomes two
        ' single-character wildcards, matching the two-character prefixes written below.
        Dim strMIDFilter As String = Format(Now, Replace(Replace(MIDFormat, "0", "[0-9]"), "{pf}", "__"))
        Dim intNumSPos As Integer = InStr(MIDFormat, "0")
        Dim intNumEPos As Integer = InStrRev(MIDFormat, "0")
        ' Extracts the digit block from stored IDs as the span between the first and last '0'.
        ' Example: zeros at positions 7 to 10 give RIGHT(LEFT(MovementID,10),4).
        intNextNo = GetNextNo("RIGHT(LEFT(MovementID," & intNumEPos & ")," & (intNumEPos - intNumSPos) + 1 & ")", "tblINVMovementMaster", "WHERE MovementID LIKE " & SQLQuotes(strMIDFilter, DBType.DBStringN))
        Select Case UCase(Type)
            Case "O"
                MovementID = Format(Now, Format(intNextNo, Replace(MIDFormat, "{pf}", "S" & Type)))
            Case "I"
                MovementID = Format(Now, Format(intNextNo, Replace(MIDFormat, "{pf}", "S" & Type)))
            Case "T"
                ' A transfer produces a pair of IDs, prefixed TO and TI, that share the same
                ' number. A type outside O, I, T and A leaves both outputs unchanged.
                MovementID = Format(Now, Format(intNextNo, Replace(MIDFormat, "{pf}", Type & "O")))
                MovementIDRef = Format(Now, Format(intNextNo, Replace(MIDFormat, "{pf}", Type & "I")))
            Case "A"
                MovementID = Format(Now, Format(intNextNo, Replace(MIDFormat, "{pf}", "S" & Type)))
        End Select
    End Sub

    ''' <summary>
    ''' Returns the new movement ID, or an empty string if the master insert affects no rows.
    ''' </summary>
    Function CreateMovementMasterAutoGenID(ByVal RecDate As String, ByVal LocationID As String, ByVal SubLocation As String, ByVal Type As MovementType, ByVal Status As String, Optional ByVal Ref1 As String = Nothing, Optional ByVal Ref2 As String = Nothing, Optional ByVal Ref3 As String = Nothing, Optional ByVal Ref4 As String = Nothing, Optional ByVal Ref5 As String = Nothing, Optional ByVal Remarks As String = Nothing, Optional ByVal DeliveryRoleID As String = Nothing, Optional ByVal DeliveryAddress As String = Nothing, Optional ByVal AutoPrint As String = Nothing, Optional ByVal MoveMethod As String = "", Optional ByRef strError As String = Nothing) As String
        Dim strMovementID As String = String.Empty
        '>> Get next movement no
        Dim strType As String = Left([Enum].GetName(GetType(MovementType), Type), 1)

        ' For a transfer only the outgoing ID is obtained here, because MovementIDRef is not
        ' passed.
        GetNextMovementID(strType, strMovementID)

        If CreateMovementMaster(strMovementID, RecDate, LocationID, SubLocation, strType, Status, Nothing, Ref1, Ref2, Ref3, Ref4, Ref5, Remarks, DeliveryRoleID, DeliveryAddress, AutoPrint, MoveMethod, strError) > 0 Then
            Return strMovementID
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns -1 both for an empty ID and when the lookup throws, so callers cannot tell the two
    ''' cases apart; the exception is logged as urgent.
    ''' </summary>
    Friend Function GetNextLineNo(ByVal _MovementID As String) As Integer
        If Len(_MovementID) = 0 Then Return -1
        Try
            Return GetNextNo("Line_No", "tblINVMovementDetails", "WHERE MovementID = " & SQLQuotes(_MovementID, DBType.DBStringN))
        Catch ex As Exception
            ModuleLog("iInvMgmt->GetNextLineNo->Exception:" & ex.Message, SeverityLvl.ErrorNotifyUrgent)
            Return -1
        End Try
    End Function

    '>> Insert Exchange/Transfer/Adjustment Item (without cost)
    '<< Use double entry approach
    Friend Function CreateUpdateMovementDetailsDoubleEntry(ByVal SrcMovementID As String, ByVal DestMovementID As String, ByVal SKU As String, ByVal Qty As String, Optional ByVal Remarks As String = Nothing, Optional ByVal Cost As String = Nothing, Optional ByRef AppendQty As Boolean = Nothing, Optional ByRef strError As String = Nothing) As Integer
        '>> Insert Movement Details
        Return CreateUpdateMovementDetails(SrcMovementID, SKU, Qty * -1, Remarks, Cost, AppendQty, strError) + _
               CreateUpdateMovementDetails(DestMovementID, SKU, Qty, Remarks, Cost, AppendQty, strError)
    End Function

    ''' <summary>
    ''' Removes the SKU from both sides of a double entry. The result is the combined row count, and
    ''' each failing side adds its own message to strError.
    ''' </summary>
    Friend Function DeleteMovementDetailsDoubleEntry(ByVal SrcMovementID As String, ByVal DestMovementID As String, ByVal SKU As String, Optional ByRef strError As String = Nothing) As Integer
        Return DeleteMovementDetailsBySKU(SrcMovementID, SKU, strError) + _
               DeleteMovementDetailsBySKU(DestMovementID, SKU, strError)
    End Function

    ''' <summary>
    ''' Looks up an item by SKU, or by the column named in Field, and returns its values through the
    ''' ByRef parameters. When no row matches, those parameters keep whatever values they had on
    ''' entry.
    ''' </summary>
    Friend Sub GetItemMasterDetails2(ByVal ItemCode As String, Optional ByVal Field As String = "", Optional ByRef SKU As String = "", Optional ByRef Description As String = "", Optional ByRef Type As String = "", Optional ByRef AverageCost As Double = 0, Optional ByRef LowestCost As Double = 0, Optional ByRef HighestCost As Double = 0, Optional ByRef RRP As Double = 0, Optional ByRef UOM As String = "", Optional ByRef SupplierRoleID As Integer = 0, Optional ByRef SupplierName As String = "", Optional ByRef DefaultImgID As Integer = 0, Optional ByRef Status As String = "", Optional ByRef UDF0 As String = "", Optional ByRef UDF1 As String = "", Optional ByRef UDF2 As String = "", Optional ByRef UDF3 As String = "", Optional ByRef UDF4 As String = "", Optional ByRef UDF5 As String = "", Optional ByRef UDF6 As String = "", Optional ByRef UDF7 As String = "", Optional ByRef UDF8 As String = "", Optional ByRef UDF9 As String = "", Optional ByRef BaseCurrency As String = "", Optional ByRef Message As String = "")
        Dim dtItem As DataTable
        Dim sSQL As String = String.Empty
        dtItem = Nothing

        Try
            ' Field is wrapped in brackets with any ']' doubled, so it is always read as a single
            ' column name. An empty Field falls back to SKU.
            sSQL = "SELECT SKU, [Description], [Type], AverageCost, LowestCost, HighestCost, RRP, UOM, SupplierRoleID, SupplierName, DefaultImgID, [Status], UDF0, UDF1, UDF2, UDF3, UDF4, UDF5, UDF6, UDF7, UDF8, UDF9, BaseCurrency FROM tblINVItemMaster WHERE " & IIf(Len(Field) > 0, "[" & Replace(Field, "]", "]]") & "]", "SKU") & " = " & SQLQuotes(ItemCode, DBType.DBStringN)
            If ExecSQLDR(sSQL, dtItem) > 0 Then
                ' If several rows match a non-unique Field, each row overwrites the outputs, so
                ' the last row returned wins.
                For Each dr As DataRow In dtItem.Rows
                    SKU = NZStr(dr("SKU"), "")
                    Description = NZStr(dr("Description"), "")
                    Type = NZStr(dr("Type"), "")
                    ' Null columns become 0 or an empty string, so callers never receive DBNull.
                    AverageCost = NZDbl(dr("AverageCost"), 0)
                    LowestCost = NZDbl(dr("LowestCost"), 0)
                    HighestCost = NZDbl(dr("HighestCost"), 0)
                    RRP = NZDbl(dr("RRP"), 0)
                    UOM = NZStr(dr("UOM"), "")
                    SupplierRoleID = NZInt(dr("SupplierRoleID"), 0)
                    SupplierName = NZStr(dr("SupplierName"), "")
                    DefaultImgID = NZInt(dr("DefaultImgID"), 0)
                    Status = NZStr(dr("Status"), "")
                    UDF0 = NZStr(dr("UDF0"), "")
                    UDF1 = NZStr(dr("UDF1"), "")
                    UDF2 = NZStr(dr("UDF2"), "")
                    UDF3 = NZStr(dr("UDF3"), "")
                    UDF4 = NZStr(dr("UDF4"), "")
                    UDF5 = NZStr(dr("UDF5"), "")
                    UDF6 = NZStr(dr("UDF6"), "")
                    UDF7 = NZStr(dr("UDF7"), "")
                    UDF8 = NZStr(dr("UDF8"), "")
                    UDF9 = NZStr(dr("UDF9"), "")
                    BaseCurrency = NZStr(dr("BaseCurrency"), "")
                Next
                Return
            End If
            ' Reached only when the query returned no rows, and the SQL is logged for diagnosis.
            FileLog2("iInvMgmt->GetItemMasterDetails2->Sql:" & sSQL, 0)
        Catch ex As Exception
            ' Exceptions are logged rather than rethrown, so the outputs may be partly filled from
            ' a row that failed mid-read.
            FileLog2("iInvMgmt->GetItemMasterDetails2->Exception:" & ex.Message, 0)
            FileLog2("iInvMgmt->GetItemMasterDetails2->Sql:" & sSQL, 0)
        End Try
    End Sub

#End Region

End Module
