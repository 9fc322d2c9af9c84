' Reads and writes inventory movement records: one header row per movement in
' tblINVMovementMaster, and its item lines in tblINVMovementDetails. Each SQL statement is built
' as text through the AddSelField, AddInsertField, AddUpdField and SQLQuotes helpers, then run
' through ExecSQLDR or ExecSQLNonQuery. A transfer is stored as a pair of headers, an outgoing "O"
' one at the source and an incoming "I" one at the destination, created first and then pointed at
' each other through MovementIDRef by LinkMovementMaster. Detail lines are paired the same way,
' with the source quantity negated. Results are reported as row counts, and failure messages are
' appended to a caller-supplied strError, which is never cleared here, so one variable can collect
' messages across several calls.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports iCtcFinance
Imports PeterBlum.PetersDatePackage
Imports IGWebAppSecure

Partial Public Module iInvMgmt

#Region "Master controller"

#Region "Movement Master"
#Region "Retrieval"
    ''' <summary>
    ''' Fetches one header by MovementID and hands its columns back through the ByRef arguments. A
    ''' caller asks for a column by passing any non-Nothing value for it; an argument left as
    ''' Nothing is never read back from the row and stays Nothing. If no row is found, nothing is
    ''' assigned and a message ending in "&lt;br&gt;" is appended to strError.
    ''' </summary>
    Friend Sub GetMovementMaster(ByVal MovementID As String, _
        Optional ByRef RecDate As String = Nothing, Optional ByRef LocationID As String = Nothing, _
        Optional ByRef SubLocation As String = Nothing, Optional ByRef Type As String = Nothing, _
        Optional ByRef Status As String = Nothing, Optional ByRef MovementIDRef As String = Nothing, _
        Optional ByRef Ref1 As String = Nothing, Optional ByRef Ref2 As String = Nothing, _
        Optional ByRef Ref3 As String = Nothing, Optional ByRef Ref4 As String = Nothing, _
        Optional ByRef Ref5 As String = Nothing, Optional ByRef Remarks As String = Nothing, _
        Optional ByRef DeliveryRoleID As String = Nothing, Optional ByRef DeliveryAddress As String = Nothing, _
        Optional ByRef AutoPrint As String = Nothing, Optional ByRef strError As String = Nothing)

        Dim dtMovementMaster As DataTable
        Dim strSQLSel, strSQL As String
        strSQL = String.Empty
        strSQLSel = String.Empty

        'Set the parameters fields to be selected
        AddSelField(strSQLSel, RecDate, "RecDate")
        AddSelField(strSQLSel, LocationID, "LocationID")
        AddSelField(strSQLSel, SubLocation, "SubLocation")
        AddSelField(strSQLSel, MovementIDRef, "MovementIDRef")
        AddSelField(strSQLSel, Type, "Type")
        AddSelField(strSQLSel, Status, "Status")
        AddSelField(strSQLSel, Ref1, "Ref1")
        AddSelField(strSQLSel, Ref2, "Ref2")
        AddSelField(strSQLSel, Ref3, "Ref3")
        AddSelField(strSQLSel, Ref4, "Ref4")
        AddSelField(strSQLSel, Ref5, "Ref5")
        AddSelField(strSQLSel, Remarks, "Remarks")
        AddSelField(strSQLSel, DeliveryRoleID, "DeliveryRoleID")
        AddSelField(strSQLSel, DeliveryAddress, "DeliveryAddress")
        AddSelField(strSQLSel, AutoPrint, "AutoPrint")

        ' MovementID is written into the WHERE clause by SQLQuotes as a DBStringN value, and the
        ' select list is whatever the AddSelField calls above built from the requested arguments.
        strSQL = "SELECT " & strSQLSel & " FROM tblINVMovementMaster WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN)

        dtMovementMaster = Nothing
        ' A positive count means at least one row came back; only Rows(0) is read, so the lookup
        ' relies on MovementID matching a single header.
        If ExecSQLDR(strSQL, dtMovementMaster, 240, False, "") > 0 Then
            With dtMovementMaster.Rows(0)
                ' RecDate falls back to Nothing through NZDate when the column is null, so a
                ' requested date can come back as Nothing rather than a string.
                If Not RecDate Is Nothing Then : RecDate = NZDate(.Item("RecDate"), Nothing) : End If
                ' LocationID is a String, so the integer from NZInt is stored as its text; a null
                ' column gives "0". DeliveryRoleID and AutoPrint below behave the same way, while
                ' the text columns fall back to "".
                If Not LocationID Is Nothing Then : LocationID = NZInt(.Item("LocationID"), 0) : End If
                If Not SubLocation Is Nothing Then : SubLocation = NZStr(.Item("SubLocation"), "") : End If
                If Not MovementIDRef Is Nothing Then : MovementIDRef = NZStr(.Item("MovementIDRef"), "") : End If
                If Not Type Is Nothing Then : Type = NZStr(.Item("Type"), "") : End If
                If Not Status Is Nothing Then : Status = NZStr(.Item("Status"), "") : End If
                If Not Ref1 Is Nothing Then : Ref1 = NZStr(.Item("Ref1"), "") : End If
                If Not Ref2 Is Nothing Then : Ref2 = NZStr(.Item("Ref2"), "") : End If
                If Not Ref3 Is Nothing Then : Ref3 = NZStr(.Item("Ref3"), "") : End If
                If Not Ref4 Is Nothing Then : Ref4 = NZStr(.Item("Ref4"), "") : End If
                If Not Ref5 Is Nothing Then : Ref5 = NZStr(.Item("Ref5"), "") : End If
                If Not Remarks Is Nothing Then : Remarks = NZStr(.Item("Remarks"), "") : End If
                If Not DeliveryRoleID Is Nothing Then : DeliveryRoleID = NZInt(.Item("DeliveryRoleID"), 0) : End If
                If Not DeliveryAddress Is Nothing Then : DeliveryAddress = NZStr(.Item("DeliveryAddress"), "") : End If
                If Not AutoPrint Is Nothing Then : AutoPrint = NZInt(.Item("AutoPrint"), 0) : End If
            End With
        Else
            strError &= "Error retrieving movement master record.<br>"
        End If
    End Sub
    'By Reference with MovementID as Output
    Public Sub GetMovementMasterByReference(ByVal Ref1 As String, ByVal Ref2 As String, ByVal Ref3 As String, _
        ByVal Ref4 As String, ByVal Ref5 As String, ByVal Type As MovementType, _
        Optional ByRef MovementID As String = Nothing, Optional ByRef RecDate As String = Nothing, Optional ByRef LocationID As String = Nothing, _
        Optional ByRef SubLocation As String = Nothing, Optional ByRef Status As String = Nothing, _
        Optional ByRef MovementIDRef As String = Nothing, Optional ByRef Remarks As String = Nothing, _
        Optional ByRef DeliveryRoleID As String = Nothing, Optional ByRef DeliveryAddress As String = Nothing, _
        Optional ByRef AutoPrint As String = Nothing, Optional ByRef strError As String = Nothing)

        ' Finds a header of one movement type by any of its document references and returns its
        ' columns through the ByRef arguments, the MovementID among them. A column is read back
        ' only when the caller passes a non-Nothing value for it. Messages go to strError as in
        ' GetMovementMaster.
        Dim dtMovementMaster As DataTable
        Dim strSQLIden, strSQLSel, strSQL As String
        strSQL = String.Empty
        strSQLIden = String.Empty
        strSQLSel = String.Empty

        ' Each non-empty reference adds an OR term. Len of a Nothing string is 0 in VB, so
        ' references passed as Nothing or "" are both ignored.
        If Len(Ref1) > 0 Then strSQLIden &= " OR Ref1 = " & SQLQuotes(Ref1, DBType.DBStringN)
        If Len(Ref2) > 0 Then strSQLIden &= " OR Ref2 = " & SQLQuotes(Ref2, DBType.DBStringN)
        If Len(Ref3) > 0 Then strSQLIden &= " OR Ref3 = " & SQLQuotes(Ref3, DBType.DBStringN)
        If Len(Ref4) > 0 Then strSQLIden &= " OR Ref4 = " & SQLQuotes(Ref4, DBType.DBStringN)
        If Len(Ref5) > 0 Then strSQLIden &= " OR Ref5 = " & SQLQuotes(Ref5, DBType.DBStringN)

        If Len(strSQLIden) > 0 Then
            ' Mid from position 5 drops the leading " OR " (four characters) of the first term.
            ' For example, with Ref1 and Ref3 given, " OR Ref1 = a OR Ref3 = b" becomes "(Ref1 = a
            ' OR Ref3 = b)". The parentheses keep the OR group apart from the AND on Type. Type is
            ' matched on the first letter of the MovementType member's name.
            strSQLIden = "(" & Mid(strSQLIden, 5) & ") AND Type = " & SQLQuotes(Left(System.Enum.GetName(GetType(MovementType), Type), 1), DBType.DBStringN)

            'Set the parameters fields to be selected
            AddSelField(strSQLSel, MovementID, "MovementID")
            AddSelField(strSQLSel, RecDate, "RecDate")
            AddSelField(strSQLSel, LocationID, "LocationID")
            AddSelField(strSQLSel, SubLocation, "SubLocation")
            AddSelField(strSQLSel, MovementIDRef, "MovementIDRef")
            AddSelField(strSQLSel, Type, "Type")
            AddSelField(strSQLSel, Status, "Status")
            AddSelField(strSQLSel, Remarks, "Remarks")
            AddSelField(strSQLSel, DeliveryRoleID, "DeliveryRoleID")
            AddSelField(strSQLSel, DeliveryAddress, "DeliveryAddress")
            AddSelField(strSQLSel, AutoPrint, "AutoPrint")

            strSQL = "SELECT " & strSQLSel & " FROM tblINVMovementMaster WHERE " & strSQLIden

            dtMovementMaster = Nothing
            ' Several headers can share a reference, but only the first returned row is read. The
            ' query has no ORDER BY, so which of several matches comes first is not fixed.
            If ExecSQLDR(strSQL, dtMovementMaster, 240, False, "") > 0 Then
                With dtMovementMaster.Rows(0)
                    If Not MovementID Is Nothing Then : MovementID = NZStr(.Item("MovementID"), "") : End If
                    If Not RecDate Is Nothing Then : RecDate = NZDate(.Item("RecDate"), Nothing) : End If
                    If Not LocationID Is Nothing Then : LocationID = NZInt(.Item("LocationID"), 0) : End If
                    If Not SubLocation Is Nothing Then : SubLocation = NZStr(.Item("SubLocation"), "") : End If
                    If Not MovementIDRef Is Nothing Then : MovementIDRef = NZStr(.Item("MovementIDRef"), "") : End If
                    If Not Status Is Nothing Then : Status = NZStr(.Item("Status"), "") : End If
                    If Not Remarks Is Nothing Then : Remarks = NZStr(.Item("Remarks"), "") : End If
                    If Not DeliveryRoleID Is Nothing Then : DeliveryRoleID = NZInt(.Item("DeliveryRoleID"), 0) : End If
                    If Not DeliveryAddress Is Nothing Then : DeliveryAddress = NZStr(.Item("DeliveryAddress"), "") : End If
                    If Not AutoPrint Is Nothing Then : AutoPrint = NZInt(.Item("AutoPrint"), 0) : End If
                End With
            Else
                strError &= "Error retrieving movement master record.<br>"
            End If
        Else
            ' Without any reference there would be no condition to put after WHERE, so the query
            ' is not run at all.
            strError &= "Please provide at least 1 document reference.<br>"
        End If
    End Sub
#End Region

#Region "Creation"
    Friend Function CreateMovementMaster(ByVal MovementID As String, ByVal RecDate As String, ByVal LocationID As String, _
        ByVal SubLocation As String, ByVal Type As String, ByVal Status As String, Optional ByVal MovementIDRef As String = Nothing, _
        Optional ByVal Ref1 As String = Nothing, Optional ByVal Ref2 As String = Nothing, Optional ByVal Ref3 As String = Nothing, _
        Optional ByVal Ref4 As String = Nothing, Optional ByVal Ref5 As String = Nothing, Optional ByVal Remarks As String = Nothing, _
        Optional ByVal DeliveryRoleID As String = Nothing, Optional ByVal DeliveryAddress As String = Nothing, _
        Optional ByVal AutoPrint As String = Nothing, Optional ByVal MoveMethod As String = "", _
        Optional ByRef strError As String = Nothing) As Integer
        ' Inserts one header row and returns the row count from ExecSQLNonQuery, normally 1. Each
        ' AddInsertField call adds a column name to strSQLCols and its value to strSQLVals, with
        ' the DBType telling the helper how the value is written into the SQL text. A count of 0
        ' also appends a message to strError.
        Dim rowsAffected As Integer
        Dim strSQLCols, strSQLVals, strSQL As String
        strSQL = String.Empty
        strSQLCols = String.Empty
        strSQLVals = String.Empty

        AddInsertField(strSQLCols, strSQLVals, MovementID, "MovementID", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, RecDate, "RecDate", DBType.DBDateTime)
        AddInsertField(strSQLCols, strSQLVals, LocationID, "LocationID", DBType.DBNumeric)
        AddInsertField(strSQLCols, strSQLVals, SubLocation, "SubLocation", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, Type, "Type", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, Status, "Status", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, MovementIDRef, "MovementIDRef", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, Ref1, "Ref1", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, Ref2, "Ref2", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, Ref3, "Ref3", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, Ref4, "Ref4", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, Ref5, "Ref5", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, Remarks, "Remarks", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, DeliveryRoleID, "DeliveryRoleID", DBType.DBNumeric)
        AddInsertField(strSQLCols, strSQLVals, DeliveryAddress, "DeliveryAddress", DBType.DBStringN)
        AddInsertField(strSQLCols, strSQLVals, AutoPrint, "AutoPrint", DBType.DBNumeric)
        ' CreatedBy always comes from GetCurrentLoginID, the current login, never from a caller
        ' value.
        AddInsertField(strSQLCols, strSQLVals, GetCurrentLoginID(), "CreatedBy", DBType.DBNumeric)
        AddInsertField(strSQLCols, strSQLVals, MoveMethod, "MoveMethod", DBType.DBStringN)

        strSQL = "INSERT INTO tblINVMovementMaster (" & strSQLCols & ") VALUES(" & strSQLVals & ")"
        rowsAffected = ExecSQLNonQuery(strSQL, 240, False, "")

        If rowsAffected = 0 Then strError &= "Error creating Movement Master record.<br>"

        Return rowsAffected
    End Function

#End Region

#Region "Updation"
    Public Function UpdateMovementMaster(ByVal MovementID As String, Optional ByVal RecDate As String = Nothing, _
        Optional ByVal LocationID As String = Nothing, Optional ByVal SubLocation As String = Nothing, _
        Optional ByVal Type As String = Nothing, Optional ByVal Status As String = Nothing, _
        Optional ByVal MovementIDRef As String = Nothing, Optional ByVal Ref1 As String = Nothing, _
        Optional ByVal Ref2 As String = Nothing, Optional ByVal Ref3 As String = Nothing, _
        Optional ByVal Ref4 As String = Nothing, Optional ByVal Ref5 As String = Nothing, _
        Optional ByVal Remarks As String = Nothing, Optional ByVal DeliveryRoleID As String = Nothing, _
        Optional ByVal DeliveryAddress As String = Nothing, Optional ByVal AutoPrint As String = Nothing, _
        Optional ByVal MoveMethod As String = "", Optional ByRef strError As String = Nothing) As Integer

        ' Updates the header with the given MovementID, using the SET list that the AddUpdField
        ' calls build from the supplied arguments. Returns the number of rows updated, which is 0
        ' when no header has that MovementID.
        Dim rowsAffected As Integer
        Dim strSQLUpd, strSQL As String
        strSQL = String.Empty
        strSQLUpd = String.Empty

        AddUpdField(strSQLUpd, RecDate, "RecDate", DBType.DBDateTime, False)
        AddUpdField(strSQLUpd, LocationID, "LocationID", DBType.DBNumeric, False)
        AddUpdField(strSQLUpd, SubLocation, "SubLocation", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, Type, "Type", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, Status, "Status", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, MovementIDRef, "MovementIDRef", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, Ref1, "Ref1", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, Ref2, "Ref2", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, Ref3, "Ref3", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, Ref4, "Ref4", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, Ref5, "Ref5", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, Remarks, "Remarks", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, DeliveryRoleID, "DeliveryRoleID", DBType.DBNumeric, False)
        AddUpdField(strSQLUpd, DeliveryAddress, "DeliveryAddress", DBType.DBStringN, True)
        AddUpdField(strSQLUpd, AutoPrint, "AutoPrint", DBType.DBNumeric, False)
        ' ModifiedBy and ModifiedDate are written on every call, whatever the caller passed. The
        ' date is given as the text GETDATE() with DBType.DBFunction, so the database server's
        ' clock supplies it.
        AddUpdField(strSQLUpd, GetCurrentLoginID(), "ModifiedBy", DBType.DBNumeric, False)
        AddUpdField(strSQLUpd, "GETDATE()", "ModifiedDate", DBType.DBFunction, False)
        AddUpdField(strSQLUpd, MoveMethod, "MoveMethod", DBType.DBStringN, False)

        strSQL = "UPDATE tblINVMovementMaster SET " & strSQLUpd & " WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN)
        rowsAffected = ExecSQLNonQuery(strSQL, 240, False, "")

        If rowsAffected = 0 Then
            ' The full statement is written to the log before the message is appended, so the
            ' MovementID and SET list that matched nothing can be seen afterwards.
            FileLog2("iInvMgmt->UpdateMovementMaster->strSQL:" & strSQL, 0)
            strError &= "Error updating Movement Master record.<br>"
        End If

        Return rowsAffected
    End Function

    'Double entry
    Friend Function CreateMovementMasterDoubleEntry(ByVal SrcMovementID As String, ByVal DestMovementID As String, _
        ByVal RecDate As String, ByVal SrcLocationID As String, _
        ByVal SrcSubLocation As String, ByVal DestLocationID As String, ByVal DestSubLocation As String, _
        ByVal Status As String, Optional ByRef Ref1 As String = Nothing, Optional ByRef Ref2 As String = Nothing, _
        Optional ByRef Ref3 As String = Nothing, Optional ByRef Ref4 As String = Nothing, _
        Optional ByRef Ref5 As String = Nothing, Optional ByVal Remarks As String = Nothing, _
        Optional ByVal MoveMethod As String = "", Optional ByRef strError As String = Nothing) As Integer

        ' Creates the outgoing header (type "O") at the source location and the incoming header
        ' (type "I") at the destination, both with the same date, status, references, remarks and
        ' move method, and then links them. rowsAffected keeps its default of 0 unless both
        ' inserts report rows. The result is therefore the link's row count, which is 2 when the
        ' pair is fully linked.
        Dim rowsAffected As Integer

        ' VB's And, unlike AndAlso, evaluates both sides, so the destination insert is attempted
        ' even when the source insert returned 0. The link is made only when both inserts returned
        ' rows.
        If (CreateMovementMaster(SrcMovementID, RecDate, SrcLocationID, SrcSubLocation, "O", Status, Ref1:=Ref1, Ref2:=Ref2, Ref3:=Ref3, Ref4:=Ref4, Ref5:=Ref5, Remarks:=Remarks, MoveMethod:=MoveMethod, strError:=strError) > 0) And _
            (CreateMovementMaster(DestMovementID, RecDate, DestLocationID, DestSubLocation, "I", Status, Ref1:=Ref1, Ref2:=Ref2, Ref3:=Ref3, Ref4:=Ref4, Ref5:=Ref5, Remarks:=Remarks, MoveMethod:=MoveMethod, strError:=strError) > 0) Then
            rowsAffected = LinkMovementMaster(SrcMovementID, DestMovementID, strError:=strError)
        End If

        Return rowsAffected
    End Function
    '22 Jun 2016: Added field MoveMethod
    Friend Function UpdateMovementMasterDoubleEntry(ByVal SrcMovementID As String, ByVal DestMovementID As String, _
        Optional ByVal RecDate As String = Nothing, Optional ByVal SrcLocationID As String = Nothing, _
        Optional ByVal SrcSubLocation As String = Nothing, Optional ByVal DestLocationID As String = Nothing, _
        Optional ByVal DestSubLocation As String = Nothing, Optional ByVal Status As String = Nothing, _
        Optional ByRef Ref1 As String = Nothing, Optional ByRef Ref2 As String = Nothing, _
        Optional ByRef Ref3 As String = Nothing, Optional ByRef Ref4 As String = Nothing, _
        Optional ByRef Ref5 As String = Nothing, Optional ByVal Remarks As String = Nothing, _
        Optional ByVal MoveMethod As String = "", Optional ByRef strError As String = Nothing) As Integer

        ' Applies the same date, status, references, remarks and move method to both headers, each
        ' with its own location and sub-location. The result is the sum of the two counts: 2 means
        ' each header updated one row, and 1 means one MovementID matched nothing. Each miss also
        ' logs and appends its own message through UpdateMovementMaster.
        Dim rowsAffected As Integer

        rowsAffected = UpdateMovementMaster(SrcMovementID, RecDate, SrcLocationID, _
            SrcSubLocation, Status:=Status, Ref1:=Ref1, Ref2:=Ref2, Ref3:=Ref3, Ref4:=Ref4, Ref5:=Ref5, _
            Remarks:=Remarks, MoveMethod:=MoveMethod, strError:=strError) + _
            UpdateMovementMaster(DestMovementID, RecDate, DestLocationID, _
            DestSubLocation, Status:=Status, Ref1:=Ref1, Ref2:=Ref2, Ref3:=Ref3, Ref4:=Ref4, Ref5:=Ref5, _
            Remarks:=Remarks, MoveMethod:=MoveMethod, strError:=strError)

        Return rowsAffected
    End Function

    'Function to link the movement master records (by inserting the MovementID into the MovementIDRef for both parent and child)
    Friend Function LinkMovementMaster(ByVal SrcMovementID As String, ByVal DestMovementID As String, _
        Optional ByRef strError As String = Nothing) As Integer
        ' Both UPDATE statements go into a single batch separated by a semicolon, each header's
        ' MovementIDRef getting the other header's MovementID. The check expects a total of 2, one
        ' row for each statement. Any other total appends a message, but the count is still
        ' returned to the caller.
        Dim strSQLUpdSrc, strSQLUpdDest, strSQL As String, rowsAffected As Integer
        strSQL = String.Empty
        strSQLUpdSrc = String.Empty
        strSQLUpdDest = String.Empty

        ' The source header points to the destination, and the next line makes the destination
        ' point back to the source, so either side of a transfer can find its partner.
        AddUpdField(strSQLUpdSrc, DestMovementID, "MovementIDRef", DBType.DBStringN, True)
        AddUpdField(strSQLUpdDest, SrcMovementID, "MovementIDRef", DBType.DBStringN, True)
        strSQL = "UPDATE tblINVMovementMaster SET " & strSQLUpdSrc & " WHERE MovementID = " & SQLQuotes(SrcMovementID, DBType.DBStringN) & _
            ";UPDATE tblINVMovementMaster SET " & strSQLUpdDest & " WHERE MovementID = " & SQLQuotes(DestMovementID, DBType.DBStringN)
        rowsAffected = ExecSQLNonQuery(strSQL, 240, False, "")

        If rowsAffected <> 2 Then strError &= "Error linking Movement Master records.<br>"

        Return rowsAffected
    End Function

#End Region

#End Region

#Region "Movement Details"
#Region "Retrieval"
    Public Sub GetMovementDetails(ByVal MovementID As String, ByRef dt As DataTable, Optional ByVal strError As String = "")
        Dim strSQL As String, rowsAffected As Integer
        ' Qty is returned as its absolute value for display, while ActualQty keeps the stored
        ' sign. For example, a source line stored as -5 shows Qty 5 and ActualQty -5. The inner
        ' join on SKU leaves out any detail line whose SKU has no row in tblINVItemMaster. The
        ' rows are loaded into the caller's dt through ExecSQLDR.
        strSQL = "SELECT MD.SKU, MD.Line_No, Description, ABS(Qty) AS Qty, Qty AS ActualQty, UOM, Remarks " & _
            "FROM tblINVMovementDetails MD INNER JOIN tblINVItemMaster IM ON MD.SKU = IM.SKU " & _
            "WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN)
        rowsAffected = ExecSQLDR(strSQL, dt, 240, False, "")
        If rowsAffected = 0 Then strError &= "<li>Error retrieving movement details records.</li>"
    End Sub
#End Region

#Region "Creation"
    'Double entries
    Friend Function CreateMovementDetailsDoubleEntry(ByVal SrcMovementID As String, ByVal DestMovementID As String, _
        ByVal SKU As String, ByVal Qty As String, Optional ByVal Remarks As String = Nothing, _
        Optional ByVal Cost As String = Nothing, Optional ByRef strError As String = Nothing) As Integer

        ' The source line holds the quantity negated and the destination line holds it as given.
        ' For example, Qty "5" gives -5 at the source and 5 at the destination. CDbl raises an
        ' error when Qty is not numeric. The rows of both sides are returned, so 2 means both
        ' lines were written.
        CreateMovementDetailsDoubleEntry = CreateMovementDetails(SrcMovementID, SKU, CDbl(Qty) * -1, Remarks, Cost, strError)
        ' The destination line is written even when the source call returned 0, since nothing
        ' checks the first count. In that case only one side of the pair exists, and the total of
        ' 1 is the only sign of it.
        CreateMovementDetailsDoubleEntry += CreateMovementDetails(DestMovementID, SKU, Qty, Remarks, Cost, strError)
    End Function

#End Region

#End Region
#End Region

End Module
