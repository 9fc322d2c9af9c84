' Reads, creates, updates and deletes sales-list detail rows keyed by sales list ID and SKU. It
' builds SQL text and runs it through the shared data helpers. Rows on the default sales list are
' updated rather than inserted or deleted, and a successful update of such a row also passes its
' unit price on to the item master. The rest supports items: an inventory-admin check, numbering
' the next child SKU, copying an item master row to a child SKU and recording the parent-child
' link, and reading a numeric size. Sales-list routines report failure by appending messages
' ending in "<br>" to the ByRef strError, while the item routines write to the file log.
Option Explicit On

Imports iCtcFinance
Imports iControls
Imports System.Data.SqlClient
Imports IGWebAppSecure.Main
Imports iContact.Main
Imports PeterBlum.PetersDatePackage
Imports BizCube.Main
Imports iInvMgmt.iPickSvcAcces
Imports Mediachase.FileUploader
Imports System.Web
Imports System.IO.Compression
Imports System.Text
Imports ClosedXML
Imports ClosedXML.Excel
Imports ICSharpCode
Imports Telerik.Web.UI
Imports JsonFx.Json


Partial Public Module iInvMgmt

    Public Enum Matching
        LikeMatch = 0
        ExactMatch = 1
    End Enum

    Public Enum MovementType
        Incoming = 1
        Outgoing = -1
    End Enum

    Friend Structure ThumbNailStruct
        Public Height, Width As Integer
    End Structure

#Region "Sales List Details"

    ''' <summary>
    ''' Finds the one sales-list row that applies to a SKU for a location, a set of contact groups
    ''' and a moment in time. A caller asks for an output by passing a non-Nothing value in that
    ''' ByRef argument. Outputs passed as Nothing stay Nothing.
    ''' </summary>
    Public Sub GetSalesListDetailsBySKU(ByVal SKU As String, Optional ByVal LocationID As String = Nothing, Optional ByVal ContactGroups As String = Nothing, Optional ByVal Delimiter As String = "|", _
        Optional ByVal CurDate As String = Nothing, _
        Optional ByRef SLID As String = Nothing, Optional ByRef UOM As String = Nothing, Optional ByRef UnitPrice As String = Nothing, Optional ByRef DiscountAmt As String = Nothing, Optional ByRef DiscountPct As String = Nothing, Optional ByRef strError As String = Nothing)
        Dim strSQL As String
        Dim strSQLSelFields As String = ""
        Dim objDT As DataTable

        ' SLID is qualified as SL.SLID because both joined tables have an SLID column, so a bare
        ' name would be ambiguous. The Nothing tests on the ByRef outputs further down decide
        ' which outputs are written.
        AddSelField(strSQLSelFields, SLID, "SL.SLID")
        AddSelField(strSQLSelFields, UOM, "UOM")
        AddSelField(strSQLSelFields, UnitPrice, "UnitPrice")
        AddSelField(strSQLSelFields, DiscountAmt, "DiscountAmt")
        AddSelField(strSQLSelFields, DiscountPct, "DiscountPct")
        ' With no date given, the filter uses the current time, so only rows active right now
        ' qualify.
        If CurDate Is Nothing Then CurDate = Format(Now(), "d MMM yyyy HH:mm:ss")
        ' Rows with no location (NULL or 0) always match. A specific LocationID is added only when
        ' it converts to a positive integer, so "0" or "" limits the result to location-free rows.
        strSQL = "SELECT TOP 1 " & strSQLSelFields & _
            " FROM tblINVSalesList SL INNER JOIN tblINVSalesListDetails SLD ON SL.SLID = SLD.SLID " & _
            "WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN) & _
            " AND (ISNULL(LocationID,0) = 0" & IIf(NZInt(LocationID, 0) > 0, " OR LocationID = " & SQLQuotes(LocationID, DBType.DBNumeric), "") & ")" & _
            " AND (LEN(ISNULL(ContactGroup,'')) = 0" & IIf(Len(ContactGroups) = 0, "", " OR " & SQLQuotes(Delimiter & ContactGroups & Delimiter, DBType.DBStringN) & " LIKE " & _
            SQLQuotes("%" & Delimiter, DBType.DBStringN) & " + ContactGroup + " & SQLQuotes(Delimiter & "%", DBType.DBStringN)) & ")" & _
            " AND ActiveFrom <= " & SQLQuotes(CurDate, DBType.DBDateTime) & _
            " AND (ActiveTo IS NULL OR ActiveTo >= " & SQLQuotes(CurDate, DBType.DBDateTime) & ")" & _
            " ORDER BY Priority"
        objDT = Nothing
        ' When no row matches, the outputs keep the values passed in and an error message is
        ' appended. NULL columns come back as "".
        If ExecSQLDR(strSQL, objDT, 240, False, "") > 0 Then
            With objDT.Rows(0)
                If Not (SLID Is Nothing) Then SLID = NZStr(.Item("SLID"), "")
                If Not (UOM Is Nothing) Then UOM = NZStr(.Item("UOM"), "")
                If Not (UnitPrice Is Nothing) Then UnitPrice = NZStr(.Item("UnitPrice"), "")
                If Not (DiscountAmt Is Nothing) Then DiscountAmt = NZStr(.Item("DiscountAmt"), "")
                If Not (DiscountPct Is Nothing) Then DiscountPct = NZStr(.Item("DiscountPct"), "")
            End With
        Else
            strError &= "Error retrieving sales list details record.<br>"
        End If
    End Sub

    ''' <summary>
    ''' Returns the number of rows inserted, so 0 means failure and adds an error naming the SKU and
    ''' SLID.
    ''' </summary>
    Friend Function CreateSalesListDetails(ByVal SLID As Integer, ByVal SKU As String, ByVal UOM As String, ByVal UnitPrice As String, _
    Optional ByVal DiscountAmt As String = Nothing, Optional ByVal DiscountPct As String = Nothing, Optional ByRef strError As String = Nothing) As Integer
        Dim strFieldName As String
        Dim strFieldValue As String
        Dim strSQL As String

        ' Rows on the default list are never inserted here; they are updated in place, and the
        ' update's result is returned.
        If SLID = DefaultSalesListID Then
            CreateSalesListDetails = UpdateSalesListDetails(SLID, SKU, UOM, UnitPrice, DiscountAmt, DiscountPct, strError)
            Exit Function
        End If

        ' This line is only reached when SLID differs from the default list ID, so the logged
        ' comparison always reads False.
        ModuleLog(SLID & " = " & DefaultSalesListID & " = " & (SLID = DefaultSalesListID).ToString, modLogging.SeverityLvl.Info, False, False)

        strFieldName = String.Empty
        strFieldValue = String.Empty
        strSQL = String.Empty

        ' The column list and the value list are built side by side, so each value lines up with
        ' its column.
        AddInsertField(strFieldName, strFieldValue, SLID, "SLID", DBType.DBNumeric)
        AddInsertField(strFieldName, strFieldValue, SKU, "SKU", DBType.DBStringN)
        AddInsertField(strFieldName, strFieldValue, UOM, "UOM", DBType.DBStringN)
        AddInsertField(strFieldName, strFieldValue, UnitPrice, "UnitPrice", DBType.DBNumeric)
        AddInsertField(strFieldName, strFieldValue, DiscountAmt, "DiscountAmt", DBType.DBNumeric)
        AddInsertField(strFieldName, strFieldValue, DiscountPct, "DiscountPct", DBType.DBNumeric)
        strSQL = "INSERT INTO tblINVSalesListDetails (" & strFieldName & ") VALUES(" & strFieldValue & ")"
        CreateSalesListDetails = ExecSQLNonQuery(strSQL, 240, False, "")
        If CreateSalesListDetails = 0 Then
            strError &= "Error creating sales list details. (SKU:" & SKU & ", SLID:" & SLID & ")<br>"
        End If
    End Function

    ''' <summary>
    ''' Locates the row by SLID and OldSKU and returns the number of rows changed. When OldSKU is
    ''' omitted it equals SKU, so the SKU column is left alone. Passing a different OldSKU renames
    ''' the row's SKU.
    ''' </summary>
    Friend Function UpdateSalesListDetails(ByVal SLID As Integer, ByVal SKU As String, Optional ByVal UOM As String = Nothing, Optional ByVal UnitPrice As String = Nothing, Optional ByVal DiscountAmt As String = Nothing, Optional ByVal DiscountPct As String = Nothing, Optional ByRef strError As String = Nothing, Optional ByVal bUpdateItemMaster As Boolean = True, Optional ByVal OldSKU As String = Nothing, Optional ByVal fincenter As String = Nothing) As Integer

        Dim strUpdate As String = String.Empty
        Dim strWhere As String = String.Empty
        Dim strSQL As String

        If OldSKU Is Nothing Then OldSKU = SKU
        ' The comparison is trimmed. For example, OldSKU "A1 " and SKU "A1" count as equal, so no
        ' rename happens, while the WHERE clause still searches for "A1 ".
        If Trim(OldSKU) <> Trim(SKU) Then AddUpdField(strUpdate, SKU, "SKU", DBType.DBStringN, True)
        AddUpdField(strUpdate, UOM, "UOM", DBType.DBStringN, True)
        AddUpdField(strUpdate, UnitPrice, "UnitPrice", DBType.DBNumeric, False)
        AddUpdField(strUpdate, DiscountAmt, "DiscountAmt", DBType.DBNumeric, False)
        AddUpdField(strUpdate, DiscountPct, "DiscountPct", DBType.DBNumeric, False)
        strSQL = "UPDATE tblINVSalesListDetails SET " & strUpdate & _
            " WHERE SLID = " & SQLQuotes(SLID, DBType.DBNumeric) & _
            " AND SKU = " & SQLQuotes(OldSKU, DBType.DBStringN)

        UpdateSalesListDetails = ExecSQLNonQuery(strSQL, 240, False, "")
        If UpdateSalesListDetails = 0 Then
            strError &= "Error updating sales list details. (SKU:" & SKU & ", SLID:" & SLID & ")<br>"
        ElseIf SLID = DefaultSalesListID And bUpdateItemMaster Then
            UpdateItemMaster(fincenter, SKU, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, UnitPrice, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, strError, False, SKU)
        End If

    End Function


    ''' <summary>
    ''' Returns the number of rows removed. On non-default lists, 0 means the SLID and SKU pair was
    ''' not found or the delete failed.
    ''' </summary>
    Friend Function DeleteSalesListDetails(ByVal SLID As Integer, ByVal SKU As String, Optional ByRef strError As String = Nothing) As Integer
        Dim strSQL As String

        ' Default list rows are never deleted. Their price and discounts are set to 0 and the UOM
        ' is kept. Because bUpdateItemMaster defaults to True, the item master price also becomes
        ' 0. This path returns the update's result.
        If SLID = DefaultSalesListID Then
            DeleteSalesListDetails = UpdateSalesListDetails(SLID, SKU, Nothing, 0, 0, 0, strError)
            Exit Function
        End If

        ModuleLog(SLID & " = " & DefaultSalesListID & " = " & (SLID = DefaultSalesListID).ToString, modLogging.SeverityLvl.Info, False, False)

        strSQL = "DELETE FROM tblINVSalesListDetails WHERE SLID = " & SQLQuotes(SLID, DBType.DBNumeric) & _
            " AND SKU = " & SQLQuotes(SKU, DBType.DBStringN)
        DeleteSalesListDetails = ExecSQLNonQuery(strSQL, 240, False, "")
        If DeleteSalesListDetails = 0 Then
            strError &= "Error deleting sales list details. (SKU:" & SKU & ", SLID:" & SLID & ")<br>"
        End If
    End Function

#End Region

    '***************************************************'
    'Purpose   :Returns security settings for inventory setup
    'Outputs    :Boolean
    '***************************************************'
    Friend Function IsInventoryAdmin() As Boolean
        ' True only when the "InventorySecSetting" lookup row matching the current login in
        ' Description has LookupKey "ADMIN", in any letter case. An empty or missing result never
        ' equals "ADMIN", so it gives False.
        IsInventoryAdmin = UCase(NZStr(ExecSQLScalar("SELECT LookupKey FROM tblInvLookup WHERE LookupCat = " & _
            SQLQuotes("InventorySecSetting", DBType.DBStringN) & " AND " & GenerateRecipientQueryStringForLoginID(GetCurrentLoginID(), "Description"), 240, False, ""), "")) = "ADMIN"
    End Function

#Region "INVENTORY LOOKUP"

#End Region

#Region "CHILD ITEM"

    ''' <summary>
    ''' Returns "" when no child format is configured. Otherwise the parent SKU replaces the
    ''' SKUFormat placeholder in the child pattern. The characters after the last hyphen set the
    ''' width of the numeric suffix. The next number for that suffix among this parent's
    ''' relationship rows is then formatted using the child pattern. With no hyphen, pos is 0 and
    ''' the whole pattern length is used.
    ''' </summary>
    Friend Function GetNextChildSKU(ByVal ParentSKU As String) As String
        Dim ChildSKU As String = String.Empty
        Dim pos As Integer
        Dim NextNo As String = String.Empty

        pos = 0
        If Len(ChildSKUFormat) = 0 Then Return ""
        ChildSKU = Replace(ChildSKUFormat, SKUFormat, ParentSKU)

        pos = InStrRev(ChildSKU, "-")
        Return Format(modData.GetNextNo("RIGHT(ChildSKU," & (Len(ChildSKU) - pos).ToString & ")", "tblINVItemRelationship", "WHERE ParentSKU = " & SQLQuotes(ParentSKU, DBType.DBStringN), 240), ChildSKU)
    End Function


    ''' <summary>
    ''' Returns silently when the field or SKU is empty, or when the field name is anything other
    ''' than letters, digits and underscores with optional brackets. The name is spliced into the
    ''' SQL as a column, so it cannot be passed as a quoted value. Errors are only logged.
    ''' </summary>
    Friend Sub UpdateItemMasterField(ByVal SKU As String, ByVal FieldName As String, ByVal Value As String)
        Dim strSQL As String = ""
        On Error GoTo error_handler
        If Len(FieldName) = 0 Or Len(SKU) = 0 Then Exit Sub
        If Not System.Text.RegularExpressions.Regex.IsMatch(FieldName, "^\[?[A-Za-z0-9_]+\]?$") Then Exit Sub
        strSQL = "UPDATE tblINVItemMaster SET " & FieldName & " = " & SQLQuotes(Value, DBType.DBStringN) & " WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN)
        FileLog2("iInvMgmt.UpdateUDF.SqlUdf: " & strSQL, 5)
        ExecSQLNonQuery(strSQL, 240, False, "")
        Exit Sub
error_handler:
        FileLog2("iInvMgmt.UpdateUDF: " & Err.Number & "|" & Err.Description, 0)

    End Sub

    ''' <summary>
    ''' Copies the item master row of OldSku into a new row under NewSku, keeping the listed
    ''' descriptive and UDF columns. The cost and price columns are not copied. CreatedBy is the
    ''' current login, or 0 when that is not numeric. Returns True only when a row is inserted.
    ''' Empty input, a missing OldSku row or an error returns False.
    ''' </summary>
    Friend Function CreateChildItem(ByVal OldSku As String, ByVal NewSku As String) As Boolean
        On Error GoTo error_handler
        If Len(OldSku) = 0 Or Len(NewSku) = 0 Then Exit Function
        Dim SqlCopy As String = ""
        SqlCopy = "INSERT INTO tblINVItemMaster(SKU, Description, [Type], UOM, SupplierRoleID, SupplierName, DefaultImgID, Status, UDF0, UDF1, UDF2, UDF3, UDF4, UDF5, UDF6, UDF7, UDF8, UDF9, CreatedBy, CreatedDate) " & _
        "SELECT " & SQLQuotes(NewSku, DBType.DBStringN) & ", Description, [Type], UOM, SupplierRoleID, SupplierName, DefaultImgID, Status, UDF0, UDF1, UDF2, UDF3, UDF4, UDF5, UDF6, UDF7, UDF8, UDF9, " & _
            NZInt(IGWebAppSecure.Main.GetCurrentLoginID(), 0) & ", GETDATE() FROM tblINVItemMaster WHERE SKU = " & SQLQuotes(OldSku, DBType.DBStringN)
        FileLog2("iInvMgmt.CreateChildItem.SQLCopy: " & SqlCopy, 5)
        If NZInt(ExecSQLNonQuery(SqlCopy, 240, False, ""), 0) <= 0 Then Return False
        Return True

error_handler:
        FileLog2("iInvMgmt.CreateChildItem: " & Err.Number & "|" & Err.Description, 0)
    End Function

    ''' <summary>
    ''' Inserts one parent-child link and returns True only when a row is written. Empty SKUs or an
    ''' error return False. CInt turns ActiveBit True into -1 and False into 0 in the SQL text.
    ''' </summary>
    Friend Function CreateItemRelationship(ByVal ParentSKU As String, ByVal ChildSKU As String, Optional ByVal Type As String = "", Optional ByVal ParentQty As Double = 0, Optional ByVal ChildQty As Double = 0, Optional ByVal ActiveBit As Boolean = True) As Boolean
        On Error GoTo error_handler
        If Len(ParentSKU) = 0 Or Len(ChildSKU) = 0 Then Exit Function
        Dim SqlCopy As String = ""
        SqlCopy = "INSERT INTO tblINVItemRelationship(ParentSKU, ChildSKU, Type, ParentQty, ChildQty, ActiveBit) VALUES(" & SQLQuotes(ParentSKU, DBType.DBStringN) & ", " & SQLQuotes(ChildSKU, DBType.DBStringN) & _
                    ", " & SQLQuotes(Type, DBType.DBStringN) & ", " & SQLQuotes(ParentQty, DBType.DBNumeric) & ", " & SQLQuotes(ChildQty, DBType.DBNumeric) & ", " & CInt(ActiveBit) & ")"
        FileLog2("iInvMgmt.CreateItemRelationship.SQLCopy: " & SqlCopy, 5)
        If NZInt(ExecSQLNonQuery(SqlCopy, 240, False, ""), 0) <= 0 Then Return False
        Return True

error_handler:
        FileLog2("iInvMgmt.CreateItemRelationship: " & Err.Number & "|" & Err.Description, 0)

    End Function

    ''' <summary>
    ''' Takes the Size column of the SKU's item master row and strips "ml" and then "l" before
    ''' converting to an integer. For example, "750ml" becomes 750 and "2l" becomes 2. Removing "ml"
    ''' first keeps "750ml" from ending up as "750m".
    ''' </summary>
    Friend Function GetSize(ByVal SKU As String) As Integer
        Try
            Dim sql, res As String
            sql = "SELECT TOP(1) SKU,Description,Type,AverageCost,LowestCost,HighestCost,LastCost,RRP,UOM,SupplierRoleID,SupplierName,DefaultImgID,Status,BaseCurrency,CreatedBy,CreatedDate,ModifiedBy,ModifiedDate," & SqlSelectUdf & " FROM tblINVItemMaster WHERE SKU=" & modData.SQLQuotes(SKU, modData.DBType.DBStringN)
            Dim objDT As DataTable = Nothing
            res = String.Empty
            If modData.ExecSQLDR(sql, objDT, 240, False, "") > 0 Then
                With objDT.Rows(0)
                    res = modData.NZStr(.Item("Size"), "")
                    res = Replace(res, "ml", "")
                    res = Replace(res, "l", "")
                End With
            End If
            ' A missing row or non-numeric text makes CInt throw. The exception is logged, and the
            ' function then returns Integer's default of 0.
            Return CInt(res)
        Catch ex As Exception
            FileLog2("iInvMgmt> GetSize> ex.Message> " & ex.Message, 0)
        End Try
    End Function

#End Region


End Module
