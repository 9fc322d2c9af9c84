' Keeps inventory movement lines and sales lists in the database, building each SQL statement as
' text and running it through the shared exec helpers. A movement line is upserted by movement and
' SKU, and a numeric cost updates the item's running cost figures. Active parent/child item
' relationships are then followed recursively, so related SKUs get lines with scaled quantities. A
' sales list is split between a header row in tblINVSalesList and a row in tblINVSalesListFor that
' holds location, contact group, active dates and priority. Create and update run a priority shift
' first so the list can take its place in the ordering. Failures append HTML-broken messages to
' the ByRef strError.
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports iContactClass.iContact
Imports IGWebAppSecure
Imports clsEncryptDecrypt
Imports PeterBlum.PetersDatePackage
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports ClosedXML
Imports ClosedXML.Excel
Imports Telerik.Web.UI
Imports System.Drawing
Imports BizCubeMain
Imports JsonFx


Partial Public Module iInvMgmt

#Region "Collection"

    ''' <summary>
    ''' Returns the row count of the last write it ran: the cost update when Cost is numeric,
    ''' otherwise the line upsert. Results of the recursive calls for related SKUs are ignored.
    ''' Those calls pass only movement, SKU, quantity and parent details, so related lines get no
    ''' Remarks or Cost, no cost update, and replace rather than append their quantity.
    ''' </summary>
    Friend Function CreateUpdateMovementDetails2(ByVal MovementID As String, ByVal SKU As String, ByVal Qty As String,
                                               Optional ByVal ParentLineNo As Integer = 0, Optional ByVal ParentSKU As String = "",
                                               Optional ByVal Depth As Integer = 0, Optional ByVal RefQty As String = "",
                                               Optional ByVal Remarks As String = Nothing, Optional ByVal Cost As String = Nothing, Optional ByVal AppendQty As Boolean = False,
                                               Optional ByRef strError As String = Nothing) As Integer
        ' Any runtime error jumps to ErrHandler, which logs it and returns intStatus as it stood
        ' then. That is 0 if the error came before the first statement ran.
        On Error GoTo ErrHandler
        Dim intStatus As Integer
        Dim strInsertFields, strInsertValues, strUpdFields, strSQL, strChildSKU As String
        Dim dt As DataTable
        strInsertFields = "" : strInsertValues = ""
        strUpdFields = ""
        strSQL = "" : strChildSKU = ""

        dt = Nothing
        AddInsertField(strInsertFields, strInsertValues, MovementID, "MovementID", DBType.DBStringN)
        AddInsertField(strInsertFields, strInsertValues, SKU, "SKU", DBType.DBStringN)
        AddInsertField(strInsertFields, strInsertValues, Qty, "Qty", DBType.DBNumeric)
        AddInsertField(strInsertFields, strInsertValues, Remarks, "Remarks", DBType.DBStringN)
        AddInsertField(strInsertFields, strInsertValues, Cost, "Cost", DBType.DBNumeric)

        If AppendQty Then
            ' Appending adds magnitudes and keeps the stored sign, so the sign of the new Qty is
            ' ignored. Example: stored -3 plus Qty 2 gives (3 + 2) * -1 = -5. This applies only to
            ' the UPDATE branch, since an insert stores Qty as given.
            AddUpdField(strUpdFields, "(ABS(Qty) + " & Math.Abs(NZDbl(Qty, 0)) & ") * CASE WHEN Qty < 0 THEN -1 ELSE 1 END", "Qty", DBType.DBFunction, False)
        Else
            AddUpdField(strUpdFields, Qty, "Qty", DBType.DBNumeric, False)
        End If
        AddUpdField(strUpdFields, Remarks, "Remarks", DBType.DBStringN, True)
        AddUpdField(strUpdFields, Cost, "Cost", DBType.DBNumeric, False)

        AddInsertField(strInsertFields, strInsertValues, ParentLineNo, "ParentLineNo", DBType.DBNumeric)
        AddInsertField(strInsertFields, strInsertValues, ParentSKU, "ParentSKU", DBType.DBStringN)
        AddInsertField(strInsertFields, strInsertValues, Depth, "Depth", DBType.DBNumeric)
        AddInsertField(strInsertFields, strInsertValues, RefQty, "RefQty", DBType.DBNumeric)


        ' Both branches key on SKU and MovementID, so a movement holds at most one line per SKU.
        ' The UPDATE branch never touches ParentLineNo, ParentSKU, Depth or RefQty, so those keep
        ' the values from the first insert.
        strSQL = "IF EXISTS (SELECT TOP 1 SKU FROM tblINVMovementDetails WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN) & " AND MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & ") " &
            "UPDATE tblINVMovementDetails SET " & strUpdFields &
            " WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN) & " AND MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) &
            " ELSE INSERT INTO tblINVMovementDetails (" & strInsertFields & ") VALUES(" & strInsertValues & ")"


        intStatus = ExecSQLNonQuery(strSQL, 240, False, "")
        Dim dr, dr2 As DataRow
        If intStatus > 0 Then
            ' strChildSKU is set only when the upsert reports rows, so a failed upsert returns
            ' early at the length check and no related SKUs are processed.
            strChildSKU = SKU

            'Update average cost
            If IsNumeric(Cost) Then
                ' QIH is the summed Qty of this SKU over movements whose RecDate is earlier than
                ' this movement's. The new cost is weighted in against it. Example: AverageCost
                ' 10, QIH 20, Cost 16, Qty 10 gives (200 + 160) / 30 = 12. A stored AverageCost or
                ' LowestCost of 0 counts as unset and is replaced by Cost outright.
                strSQL = "UPDATE tblINVItemMaster SET AverageCost = CASE WHEN AverageCost <> 0 THEN (AverageCost * QIH + " & SQLQuotes(Cost, DBType.DBNumeric) & " * " & SQLQuotes(Qty, DBType.DBNumeric) & ") / (QIH + " & SQLQuotes(Qty, DBType.DBNumeric) & ") ELSE " & SQLQuotes(Cost, DBType.DBNumeric) & " END, " &
                         "LowestCost = CASE WHEN LowestCost <> 0 THEN CASE WHEN LowestCost > " & SQLQuotes(Cost, DBType.DBNumeric) & " THEN " & SQLQuotes(Cost, DBType.DBNumeric) & " ELSE LowestCost END ELSE " & SQLQuotes(Cost, DBType.DBNumeric) & " END, " &
                         "HighestCost = CASE WHEN HighestCost < " & SQLQuotes(Cost, DBType.DBNumeric) & " THEN " & SQLQuotes(Cost, DBType.DBNumeric) & " ELSE HighestCost END, " &
                         "LastCost = " & SQLQuotes(Cost, DBType.DBNumeric) & " " &
                         "FROM (SELECT " & SQLQuotes(SKU, DBType.DBStringN) & " AS SKU, ISNULL(SUM(Qty),0) QIH FROM tblINVMovementMaster MM " &
                         "INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID AND SKU = " & SQLQuotes(SKU, DBType.DBStringN) & " " &
                         "INNER JOIN tblINVMovementMaster MMN ON MMN.RecDate > MM.RecDate AND MMN.MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " " &
                         ") TQ INNER JOIN tblINVItemMaster IM ON TQ.SKU = IM.SKU"

                intStatus = ExecSQLNonQuery(strSQL, 240, False, "")
                ' intStatus now holds the cost update's count, so the function returns 0 when no
                ' item row matched, even though the movement line was written.
                If intStatus = 0 Then strError &= "Error updating Item Master record cost.<br>"
            End If
        Else
            strError &= "Error creating/updating Movement Details record.<br>"
        End If

        If Len(strChildSKU) = 0 Then
            Return intStatus
        End If

        strSQL = "SELECT ParentSKU, ParentQty, ChildSKU, ChildQty " &
                                              "FROM tblINVItemRelationship " &
                                              "WHERE [Type] = 'PC' AND ActiveBit = 1 AND ParentSKU = " & SQLQuotes(strChildSKU, DBType.DBStringN) & " AND ChildSKU <> " & SQLQuotes(ParentSKU, DBType.DBStringN)
        FileLog2("iInvMgmt.CreateMovementDetails2.SqlPC: " & strSQL, 5)

        Dim strSqlCP As String = "SELECT ParentSKU, ParentQty, ChildSKU, ChildQty " &
                                        "FROM tblINVItemRelationship " &
                                        "WHERE [Type] = 'CP' AND ActiveBit = 1 AND ChildSKU = " & SQLQuotes(strChildSKU, DBType.DBStringN) & " AND ParentSKU <> " & SQLQuotes(ParentSKU, DBType.DBStringN)
        FileLog2("iInvMgmt.CreateMovementDetails2.SqlCP: " & strSqlCP, 5)

        ' The SKU whose line led here (ParentSKU) is left out of both lists, so a pair stored as
        ' both 'PC' and 'CP' does not create each other's lines again.
        ' 'PC' rows list this SKU as a parent. Each child gets Qty scaled by ChildQty / ParentQty.
        ' Example: Qty 4 with ParentQty 2 and ChildQty 6 gives a child line of 12. The parent's
        ' own line number is looked up because its upsert has already run.
        If ExecSQLDR(strSQL, dt, 240, False, "") > 0 Then
            For Each dr In dt.Rows
                ' ParentSKU is passed as this SKU, so the child's own relationship queries skip
                ' it. GetLineNo supplies this SKU's Line_No for the child's ParentLineNo.
                CreateUpdateMovementDetails2(MovementID, NZStr(dr("ChildSKU"), ""), NZDbl(Qty, 0) * (NZDbl(dr("ChildQty"), 0) / NZDbl(dr("ParentQty"), 0)), GetLineNo(NZStr(dr("ParentSKU"), ""), MovementID), NZStr(dr("ParentSKU"), ""))
            Next
        End If

        'get and loop for parent record to update positive-negative
        If ExecSQLDR(strSqlCP, dt, 240, False, "") > 0 Then
            For Each dr2 In dt.Rows
                ' 'CP' rows list this SKU as the child, so the ratio is inverted. Example: Qty 12
                ' with ChildQty 6 and ParentQty 2 gives a parent line of 4. The line number stored
                ' on the parent is this SKU's line.
                CreateUpdateMovementDetails2(MovementID, NZStr(dr2("ParentSKU"), ""), NZDbl(Qty, 0) * (NZDbl(dr2("ParentQty"), 0) / NZDbl(dr2("ChildQty"), 0)), GetLineNo(NZStr(dr2("ChildSKU"), ""), MovementID), NZStr(dr2("ChildSKU"), ""))
            Next
        End If

        Return intStatus
ErrHandler:
        FileLog2("iInvMgmt.CreateUpdateMovementDetails2: " & Err.Number & "|" & Err.Description, 5)
        Return intStatus
    End Function

    ''' <summary>
    ''' Returns 0 when the movement has no line for the SKU, because NZInt maps the empty scalar
    ''' result to 0.
    ''' </summary>
    Friend Function GetLineNo(ByVal SKU As String, ByVal MovementID As String) As Integer

        Dim strSQL As String = ""
        strSQL = "SELECT Line_No FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " AND SKU = " & SQLQuotes(SKU, DBType.DBStringN)

        FileLog2("iInvMgmt.GetLineNo.SqlLineNo: " & strSQL, 5)

        Return NZInt(ExecSQLScalar(strSQL, 240, False, ""), 0)
    End Function

#End Region


#Region "Sales List Master"

    ''' <summary>
    ''' Only the ByRef arguments passed as non-Nothing are selected and filled, so a caller passes
    ''' "" to request a field.
    ''' </summary>
    Friend Sub GetSalesListMaster(ByVal SLID As Integer,
                                  Optional ByRef Description As String = Nothing, Optional ByRef Type As String = Nothing, Optional ByRef LocationID As String = Nothing,
                                  Optional ByRef ContactGroup As String = Nothing, Optional ByRef ActiveFrom As String = Nothing,
                                  Optional ByRef ActiveTo As String = Nothing, Optional ByRef Priority As String = Nothing,
                                  Optional ByRef Target As String = Nothing, Optional ByRef strError As String = Nothing)
        ' The inner join means a list with no tblINVSalesListFor row returns nothing and is
        ' reported as a retrieval error. When several rows match, only the first is read.
        Dim DtSLM As DataTable
        Dim strSLFields As String = String.Empty
        Dim strSql As String = String.Empty

        AddSelField(strSLFields, Description, "Description")
        AddSelField(strSLFields, Type, "Type")
        AddSelField(strSLFields, LocationID, "LocationID")
        AddSelField(strSLFields, ContactGroup, "ForTagName")
        AddSelField(strSLFields, ActiveFrom, "ActiveFrom")
        AddSelField(strSLFields, ActiveTo, "ActiveTo")
        AddSelField(strSLFields, Priority, "Priority")
        AddSelField(strSLFields, Target, "Target")
        strSql = "SELECT " & strSLFields & " " &
                 "FROM [tblINVSalesList] SL " &
                 "INNER JOIN [tblINVSalesListFor] SF ON SL.[SLID]=SF.[SLID] " &
                 "WHERE SL.[SLID]=" & SQLQuotes(SLID, DBType.DBNumeric)

        DtSLM = Nothing

        If ExecSQLDR(strSql, DtSLM, 240, False, "") > 0 Then
            Dim dr As DataRow = DtSLM.Rows(0)

            If Description IsNot Nothing Then Description = NZStr(dr.Item("Description"), "")
            If Type IsNot Nothing Then Type = NZStr(dr.Item("Type"), "")
            ' LocationID and Priority are read as integers, and ActiveFrom and ActiveTo as dates
            ' defaulting to DateTime.MinValue. All of them are written back into String
            ' parameters, so the caller receives their text form.
            If LocationID IsNot Nothing Then LocationID = NZInt(dr.Item("LocationID"), 0)
            If ContactGroup IsNot Nothing Then ContactGroup = NZStr(dr.Item("ForTagName"), "")
            If ActiveFrom IsNot Nothing Then ActiveFrom = NZDate(dr.Item("ActiveFrom"), DateTime.MinValue)
            If ActiveTo IsNot Nothing Then ActiveTo = NZDate(dr.Item("ActiveTo"), DateTime.MinValue)
            If Priority IsNot Nothing Then Priority = NZInt(dr.Item("Priority"), 0)
            If Target IsNot Nothing Then Target = NZStr(dr.Item("Target"), "")

            dr = Nothing
        Else
            strError &= "Error retrieving sales list record.<br>"
        End If
    End Sub

    ''' <summary>
    ''' Returns the new SLID, or 0 when the header insert fails or the priority shift throws. A
    ''' detail-row failure still returns the SLID and only adds to strError, so callers must check
    ''' strError as well.
    ''' </summary>
    Friend Function CreateSalesListMaster(ByVal Description As String, ByVal Type As String,
                                          Optional ByVal LocationID As String = Nothing, Optional ByVal ContactGroup As String = Nothing, Optional ByVal ActiveFrom As String = Nothing,
                                          Optional ByVal ActiveTo As String = Nothing, Optional ByVal Priority As String = Nothing,
                                          Optional ByVal Target As String = Nothing, Optional ByRef strError As String = Nothing) As Integer
        Dim strInsertFields, strInsertValues As String
        Dim intStatus, intSLID As Integer
        Dim strSqlHdr, strSqlDtl As String
        Dim strInsertFieldsDtl, strInsertValuesDtl As String

        strInsertFields = String.Empty : strInsertValues = String.Empty
        strSqlHdr = String.Empty : strSqlDtl = String.Empty
        strInsertFieldsDtl = String.Empty : strInsertValuesDtl = String.Empty

        'insert tblInvSaleslist Fields
        If ShiftPriorityDown(IIf(IsNumeric(Priority), Priority, 0), Nothing, strError) < 0 Then
            ' With no SLID, ShiftPriorityDown bumps every list at or above the new priority by
            ' one, opening the slot. Example: priority 2 with existing 1, 2, 3 leaves 1, 3, 4.
            ' Without an SLID the shift returns -1 only on an exception, so zero matching rows
            ' does not stop the insert.
            Exit Function
        End If
        AddInsertField(strInsertFields, strInsertValues, Description, "Description", DBType.DBStringN)
        AddInsertField(strInsertFields, strInsertValues, Type, "Type", DBType.DBStringN)
        AddInsertField(strInsertFields, strInsertValues, Target, "Target", DBType.DBStringN)

        ' SCOPE_IDENTITY runs in the same batch as the insert, so it returns the SLID generated by
        ' this insert.
        strSqlHdr = "INSERT INTO tblINVSalesList (" & strInsertFields & ") VALUES(" & strInsertValues & ");SELECT SCOPE_IDENTITY()"
        intSLID = NZInt(ExecSQLScalar(strSqlHdr, 240, False, ""), 0)
        If intSLID = 0 Then
            strError &= "Error creating sales list record.<br>"
        Else


            'prepare tblInvSalesListFor FieldnValues
            AddInsertField(strInsertFieldsDtl, strInsertValuesDtl, LocationID, "LocationID", DBType.DBNumeric)
            AddInsertField(strInsertFieldsDtl, strInsertValuesDtl, ContactGroup, "ForTagName", DBType.DBStringN)
            ' ActiveFrom falls back to the current time when it is not a date. Priority falls back
            ' to 0, the same value given to the shift above, so the row lands in the slot that was
            ' opened.
            AddInsertField(strInsertFieldsDtl, strInsertValuesDtl, IIf(IsDate(ActiveFrom), ActiveFrom, Now), "ActiveFrom", DBType.DBDateTime)
            AddInsertField(strInsertFieldsDtl, strInsertValuesDtl, ActiveTo, "ActiveTo", DBType.DBDateTime)
            AddInsertField(strInsertFieldsDtl, strInsertValuesDtl, IIf(IsNumeric(Priority), Priority, 0), "Priority", DBType.DBNumeric)
            strSqlDtl = "INSERT INTO tblINVSalesListFor (SLID," & strInsertFieldsDtl & ") VALUES(" & SQLQuotes(intSLID, DBType.DBStringN) & "," & strInsertValuesDtl & ");"
            intStatus = ExecSQLNonQuery(strSqlDtl, 240, False, "")
            If intStatus = 0 Then
                strError &= "Error creating sales list record.<br>"
            End If
        End If
        Return intSLID
    End Function

    ''' <summary>
    ''' Returns the combined row count of the two table updates, or 0 on any failure, a non-numeric
    ''' Priority, or a shift that reports no rows. Changing other fields therefore still needs a
    ''' numeric Priority to be passed.
    ''' </summary>
    Friend Function UpdateSalesListMaster(ByVal SLID As String, Optional ByVal Description As String = Nothing, Optional ByVal Type As String = Nothing,
                                          Optional ByVal LocationID As String = Nothing, Optional ByVal ContactGroup As String = Nothing, Optional ByVal ActiveFrom As String = Nothing,
                                          Optional ByVal ActiveTo As String = Nothing, Optional ByVal Priority As String = Nothing,
                                          Optional ByVal Target As String = Nothing, Optional ByRef strError As String = Nothing) As Integer
        Dim strSqlHdr, strSqlDtl As String

        strSqlHdr = String.Empty : strSqlDtl = String.Empty
        Dim strUpdFieldsHdr As String = String.Empty
        Dim strUpdFieldsDtl As String = String.Empty
        Dim retVal As Integer = 0

        Try
            ' Nothing is updated unless Priority is numeric and the shift reports rows. Otherwise
            ' the function returns 0. Each shift writes the list's new priority, so only the one for
            ' the direction of the move runs: moving a list from 5 to 2 shifts 2, 3, 4 down to 3, 4, 5;
            ' moving it from 0 to 2 shifts 1, 2 up to 0, 1. The list then takes the new place.
            Dim OldPriority As Integer = NZInt(ExecSQLScalar("SELECT Priority FROM tblINVSalesListFor WHERE SLID = @p0", 240, False, strError, {NZInt(SLID, 0)}), 0)
            ' When the new priority equals the stored one, ShiftPriorityDown runs. Its first
            ' UPDATE matches nothing, because it needs Priority >= p and < p at once. Its second
            ' UPDATE rewrites the list's own row, so the count is 1 and the update goes ahead.
            If IsNumeric(Priority) AndAlso If(NZInt(Priority, 0) > OldPriority, ShiftPriorityUp(Priority, SLID, strError), ShiftPriorityDown(Priority, SLID, strError)) > 0 Then
                'update tblSalesList Fields
                AddUpdField(strUpdFieldsHdr, Description, "Description", DBType.DBStringN, True)
                AddUpdField(strUpdFieldsHdr, Type, "Type", DBType.DBStringN, True)
                AddUpdField(strUpdFieldsHdr, Target, "Target", DBType.DBStringN, True)
                strSqlHdr = "UPDATE [tblINVSalesList] " &
                            "SET " & strUpdFieldsHdr & " " &
                            "WHERE [SLID]=" & NZInt(SLID, 0)
                ' The header is updated before the detail row. Each statement targets a single
                ' SLID, so each normally adds 1 to retVal.
                retVal += NZInt(ExecSQLNonQuery(strSqlHdr, 240, False, ""), 0)

                'end of update tblSalesList Fields

                'update tblSalesListFor Fields
                AddUpdField(strUpdFieldsDtl, LocationID, "LocationID", DBType.DBNumeric, False)
                AddUpdField(strUpdFieldsDtl, ContactGroup, "ForTagName", DBType.DBStringN, True)
                AddUpdField(strUpdFieldsDtl, ActiveFrom, "ActiveFrom", DBType.DBDateTime, False)
                AddUpdField(strUpdFieldsDtl, ActiveTo, "ActiveTo", DBType.DBDateTime, False)
                strSqlDtl = "UPDATE [tblINVSalesListFor] " &
                            "SET " & strUpdFieldsDtl & " " &
                            "WHERE [SLID]=" & NZInt(SLID, 0)
                retVal += NZInt(ExecSQLNonQuery(strSqlDtl, 240, False, ""), 0)


                'end of update tblSalesListFor Fields

                If retVal < 2 Then
                    ' Anything under 2 means at least one of the two tables had no matching row.
                    ' Both SQL texts are logged and 0 is returned, but the priority shift and any
                    ' update that did apply remain in place.
                    strError &= "Error updating sales list record.<br>"
                    FileLog2("iInvMgmt->UpdateSalesListMaster()->strSQL:" & strSqlHdr & vbNewLine & "strSQL2:" & strSqlDtl, 0)
                    Return 0
                Else
                    Return retVal
                End If
            End If
        Catch ex As Exception
            FileLog2("iInvMgmt->UpdateSalesListMaster()->ex.Message:" & ex.Message, 0)
            FileLog2("iInvMgmt->UpdateSalesListMaster()->strSQL:" & strSqlHdr & vbNewLine & "strSQL2:" & strSqlDtl, 0)
            Return 0
        End Try

        ' Reached when Priority is not numeric or the shift returned 0 or -1. In either case
        ' neither table has been updated.
        Return 0
    End Function

    ''' <summary>
    ''' Without a numeric SLID, this only adds 1 to every priority at or above NewPriority, as used
    ''' before a create. With one, it moves lists from NewPriority up to just below the list's
    ''' current priority, then sets the list to NewPriority. Example: a list at 5 moved to 2 shifts
    ''' 2, 3, 4 to 3, 4, 5. It returns the count ExecSQLNonQuery reports, or -1 on an exception. A
    ''' count of 0 also gives -1 whenever an SLID is passed at all.
    ''' </summary>
    Friend Function ShiftPriorityDown(ByVal NewPriority As String, Optional ByVal SLID As String = Nothing, Optional ByRef strError As String = Nothing) As Integer

        Dim strSQL As String = String.Empty
        Try
            'Shift existing Priorities by 1 accordingly
            strSQL = "UPDATE [tblINVSalesListFor] " &
                        "SET [Priority]=[Priority]+1 " &
                        "WHERE [Priority]>=" & NZInt(NewPriority, 0) &
                        IIf(IsNumeric(SLID), " AND [Priority]<(SELECT TOP(1) Priority FROM [tblINVSalesListFor] WHERE [SLID]=" & NZInt(SLID, 0) & ");" &
                                             "UPDATE [tblINVSalesListFor] " &
                                             "SET [Priority]=" & NZInt(NewPriority, 0) & " " &
                                             "WHERE [SLID]=" & NZInt(SLID, 0), "")

            ' Both statements of the moving case go in one batch. The subquery reads the list's
            ' priority before the second statement overwrites it.
            Dim intStatus As Integer = ExecSQLNonQuery(strSQL, 240, False, "")
            If intStatus = 0 And SLID IsNot Nothing Then
                strError = strError & "Error shifting sales list prioirity.<br>"
                FileLog2("iInvMgmt->ShiftPriorityDown()->strSQL:" & strSQL, 0)
                Return -1
            Else
                Return intStatus
            End If

        Catch ex As Exception
            FileLog2("iInvMgmt->ShiftPriorityDown()->ex.Message:" & ex.Message, 0)
            FileLog2("iInvMgmt->ShiftPriorityDown()->strSQL:" & strSQL, 0)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Mirrors ShiftPriorityDown for a list moving to a larger number. Lists above its current
    ''' priority and up to NewPriority drop by one, then the list takes NewPriority. Example: a list
    ''' at 1 moved to 3 turns 2, 3 into 1, 2. Without a numeric SLID, it subtracts 1 from every
    ''' priority at or below NewPriority.
    ''' </summary>
    Friend Function ShiftPriorityUp(ByVal NewPriority As String, Optional ByVal SLID As String = Nothing, Optional ByRef strError As String = Nothing) As Integer

        Dim strSQL As String = String.Empty
        Try
            'Shift existing Priorities by 1 accordingly
            strSQL = "UPDATE [tblINVSalesListFor] " &
                        "SET [Priority]=[Priority]-1 " &
                        "WHERE [Priority]<=" & NZInt(NewPriority, 0) &
                        IIf(IsNumeric(SLID), " AND [Priority]>(SELECT TOP(1) Priority FROM [tblINVSalesListFor] WHERE [SLID]=" & NZInt(SLID, 0) & ");" &
                                             "UPDATE [tblINVSalesListFor] " &
                                             "SET [Priority]=" & NZInt(NewPriority, 0) & " " &
                                             "WHERE [SLID]=" & NZInt(SLID, 0), "")

            Dim intStatus As Integer = ExecSQLNonQuery(strSQL, 240, False, "")
            ' As in the downward shift, 0 rows counts as an error only when an SLID was given.
            ' This covers an SLID that does not exist, since the second UPDATE then matches
            ' nothing.
            If intStatus = 0 And SLID IsNot Nothing Then
                strError = strError & "Error shifting sales list prioirity.<br>"
                FileLog2("iInvMgmt->ShiftPriorityDown()->strSQL:" & strSQL, 0)
                Return -1
            Else
                Return intStatus
            End If

        Catch ex As Exception
            FileLog2("iInvMgmt->ShiftPriorityDown()->ex.Message:" & ex.Message, 0)
            FileLog2("iInvMgmt->ShiftPriorityDown()->strSQL:" & strSQL, 0)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Deletes only the header row, and only when the Target condition built for the current login
    ''' matches it. A list outside that condition or an unknown SLID affects 0 rows and is reported
    ''' as an error. No priority shift runs here, so the other lists keep their numbers.
    ''' </summary>
    Friend Function DeleteSalesListMaster(ByVal SLID As Integer, Optional ByRef strError As String = Nothing) As Integer
        Dim strSql As String
        Dim intStatus As Integer

        strSql = "DELETE FROM tblINVSalesList " &
                    "WHERE SLID = " & SQLQuotes(SLID, DBType.DBNumeric) & " " &
                        "AND " & IGWebAppSecure.Main.GenerateRecipientQueryStringForLoginID(IGWebAppSecure.Main.GetCurrentLoginID(), "Target")
        intStatus = ExecSQLNonQuery(strSql, 240, False, "")
        If intStatus = 0 Then
            strError &= "Error deleting sales list.<br>"
        End If
        Return intStatus
    End Function

#End Region

End Module
