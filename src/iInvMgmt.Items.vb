' Module-level helpers for inventory items: logging, building SQL condition text, summing stock
' from movement records, filling item-type lists, generating SKUs, and reading and inserting item
' master rows. Every query is built as SQL text, with values passed through SQLQuotes, AddSelField
' or AddInsertField, and run through ExecSQLDR, ExecSQLScalar or ExecSQLNonQuery. Several methods
' report failure by appending an HTML-terminated message to a ByRef strError string rather than by
' raising. Behaviour depends on shared settings used here: DebugLevel, LogDir, SKUFormat, ConnStr
' and DefaultSalesListID. PreCreateItemMaster returns the braced GUID it stored as the SKU, and
' UpdateGUID_SKU takes a GUID string and returns the SKU produced by a stored procedure.
Imports System.IO
Imports ClosedXML
Imports ICSharpCode.SharpZipLib
Imports iControls
Imports IGWebAppSecure
Imports System.Web.UI.WebControls

Partial Public Module iInvMgmt

    ''' <summary>
    ''' Exchanges two dates through their ByRef arguments; any runtime error is written to the
    ''' module log instead of being raised to the caller.
    ''' </summary>
    Friend Sub SwapDt(ByRef A As Date, ByRef B As Date)
        On Error GoTo ErrHandler
        Dim temp As Date = A
        A = B
        B = temp
        Exit Sub

ErrHandler:
        ModuleLog("ErNo/Msg: " & Err.Number & "/" & Err.Description)
    End Sub

    ''' <summary>
    ''' Turns user match text into the operator-and-value part of a WHERE condition. The first
    ''' character picks the operator, and for &gt; or &lt; the second character is checked for the
    ''' two-character forms. For example "&gt;=5" becomes "&gt;=" plus the quoted "5", "&lt;&gt;x"
    ''' becomes "&lt;&gt;" plus the quoted "x", and "abc" becomes a LIKE on "%abc%".
    ''' </summary>
    Friend Function GetMatchCond(strMatch As String) As String
        ' Match the first char, if it matched one of the >=<,
        ' then put together the condition without a space in between
        ' else use LIKE
        Select Case Left(strMatch, 1)
            Case "="
                Return Left(strMatch, 1) & " " & SQLQuotes(Trim(Mid(strMatch, 2)), DBType.DBStringN)
            Case ">"
                Select Case Mid(strMatch, 2, 1)
                    Case "="    '>={char}
                        Return Left(strMatch, 2) & " " & SQLQuotes(Trim(Mid(strMatch, 3)), DBType.DBStringN)
                    Case Else
                        Return Left(strMatch, 1) & " " & SQLQuotes(Trim(Mid(strMatch, 2)), DBType.DBStringN)
                End Select
            Case "<"
                Select Case Mid(strMatch, 2, 1)
                    Case "="    '<={char}
                        Return Left(strMatch, 2) & " " & SQLQuotes(Trim(Mid(strMatch, 3)), DBType.DBStringN)
                    Case ">"    '<>{char}
                        Return Left(strMatch, 2) & " " & SQLQuotes(Trim(Mid(strMatch, 3)), DBType.DBStringN)
                    Case Else
                        Return Left(strMatch, 1) & " " & SQLQuotes(Trim(Mid(strMatch, 2)), DBType.DBStringN)
                End Select
            ' Anything not starting with =, > or < ends up here, including text with a leading
            ' space such as " >5" and the empty string.
            Case Else
                ' The text is not trimmed, so spaces stay in the pattern; an empty input gives
                ' "%%", which matches every non-null value.
                Return "LIKE " & SQLQuotes("%" & strMatch & "%", DBType.DBStringN)
        End Select
    End Function

    ''' <summary>
    ''' Forwards to the shared Log routine under the "iInv" source tag, so messages from this module
    ''' share one log. The default severity is ErrorNotify.
    ''' </summary>
    Friend Sub ModuleLog(strData As String, Optional NotifySeverityLevel As SeverityLvl = SeverityLvl.ErrorNotify, Optional ForceLogToTxtFile As Boolean = False, Optional ForceDoNotLogToDB As Boolean = False)
        ' write all logging info to a common file
        Log("iInv", strData, NotifySeverityLevel, ForceLogToTxtFile, ForceDoNotLogToDB)
    End Sub
    ''' <summary>
    ''' Writes a DataTable to the log as tab-separated text: one header line of column names, then
    ''' one line per row, with null cells written as empty text.
    ''' </summary>
    Friend Sub LogTbl(dt As DataTable, Optional _DebugLevel As Integer = 0)
        ' Returning before the string is built means the concatenation cost is only paid when the
        ' module DebugLevel is at least the requested level.
        If DebugLevel < _DebugLevel Then Exit Sub

        Dim strData As String = ControlChars.NewLine
        Dim dc As DataColumn

        For Each dc In dt.Columns
            strData &= ControlChars.Tab & dc.ColumnName
        Next
        Dim dr As DataRow
        For Each dr In dt.Rows
            strData &= ControlChars.NewLine
            For Each dc In dt.Columns
                strData &= ControlChars.Tab & NZStr(dr(dc.ColumnName), "")
            Next
        Next
        ModuleLog(strData, _DebugLevel)
    End Sub

    ''' <summary>
    ''' Appends one timestamped line to a daily file named from LogDir and today's date as yyyyMMdd.
    ''' The line is written only when the given level is at or below DebugLevel, so level-0 messages
    ''' are written whenever DebugLevel is zero or more. File errors are ignored, and the writer is
    ''' opened and closed on each call.
    ''' </summary>
    Friend Function FileLog2(strData As String, Optional LogIfUnderOrEqualDebugLvl As Integer = 0) As Boolean
        ' write all logging info to a file
        On Error Resume Next
        If LogIfUnderOrEqualDebugLvl <= DebugLevel Then
            Dim strFile As String = LogDir & "\iInvMgmtLog_" & Format(Today, "yyyyMMdd") & ".txt"
            Dim tw As TextWriter
            tw = System.IO.File.AppendText(strFile)
            tw.Write(Now & " -> " & strData & ControlChars.NewLine)
            tw.Close()
        End If
    End Function

    ''' <summary>
    ''' Same file and level rule as the overload above, but the line is prefixed with the provider
    ''' and method names, joined by " -&gt; ".
    ''' </summary>
    Friend Function FileLog2(Provider As String, Method As String, strData As String, Optional LogIfUnderOrEqualDebugLvl As Integer = 0) As Boolean
        ' write all logging info to a file
        On Error Resume Next
        If LogIfUnderOrEqualDebugLvl <= DebugLevel Then
            Dim strFile As String = LogDir & "\iInvMgmtLog_" & Format(Today, "yyyyMMdd") & ".txt"
            Dim tw As TextWriter
            tw = System.IO.File.AppendText(strFile)
            tw.Write(Now & " -> " & Provider & " -> " & Method & " -> " & strData & ControlChars.NewLine)
            tw.Close()
        End If
    End Function

    ''' <summary>
    ''' Sums Qty over the movement detail rows for one SKU, skipping movements with status 'X' and,
    ''' unless bCountPending is set, status 'P'. A LocationID of zero or less counts every location.
    ''' A SKU with no matching rows gives a NULL sum, which NZDbl turns into 0. Example: rows of 10
    ''' and 5 where the 5 belongs to a 'P' movement give 10, or 15 with bCountPending.
    ''' </summary>
    Public Function GetQuantityBySKU(SKU As String, Optional LocationID As Integer = 0, Optional bCountPending As Boolean = False) As Double
        Return NZDbl(ExecSQLScalar(
                     "SELECT SUM(Qty) FROM tblINVMovementDetails MD INNER JOIN tblINVMovementMaster MM ON MD.MovementID = MM.MovementID WHERE Status <> 'X'" & IIf(bCountPending, "", " AND Status <> 'P'") &
                     IIf(LocationID > 0, " AND LocationID = " & LocationID, "") &
                     " AND MD.SKU = " & SQLQuotes(SKU, DBType.DBStringN)), 0)
    End Function

    ''' <summary>
    ''' Fills dt with the SKU and description of items of one type and returns the row count from
    ''' ExecSQLDR. A type with no items and a failed query both return zero and append the same
    ''' error text.
    ''' </summary>
    Public Function GetSKUByType(TypeKey As String, ByRef dt As DataTable, Optional ByRef strError As String = Nothing) As Integer
        If dt Is Nothing Then dt = New DataTable
        Dim strSQL = "SELECT SKU, Description FROM tblINVItemMaster WHERE Type = " & SQLQuotes(TypeKey, DBType.DBStringN)
        GetSKUByType = ExecSQLDR(strSQL, dt)
        If GetSKUByType = 0 Then
            strError &= "Error retriving SKUs by type.<br>"
        End If
    End Function

    ''' <summary>
    ''' Loads the ItemType lookup rows in DispOrder order and returns True only when at least one
    ''' row came back.
    ''' </summary>
    Public Function GetItemTypes(ByRef dt As DataTable) As Boolean
        Dim strSQL As String = "SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'ItemType' ORDER BY DispOrder"

        If dt Is Nothing Then dt = New DataTable
        GetItemTypes = ExecSQLDR(strSQL, dt) > 0
    End Function

    ''' <summary>
    ''' Binds the item types to a standard DropDownList. When the lookup returns no rows, the list
    ''' is left untouched and no extra row is added.
    ''' </summary>
    Public Function GetItemTypes(ByRef ddl As DropDownList, Optional AddRow As Boolean = False, Optional RowDescription As String = "", Optional RowKey As String = "") As Boolean
        Dim dt As New DataTable

        GetItemTypes = iInvMgmt.GetItemTypes(dt)
        If GetItemTypes Then
            ddl.DataTextField = "Description"
            ddl.DataValueField = "LookupKey"
            ddl.DataSource = dt
            ddl.DataBind()
            If AddRow Then
                ' The extra row is inserted after DataBind, so binding does not wipe it, and at
                ' index 0 so it appears first.
                ddl.Items.Insert(0, New ListItem(RowDescription, RowKey))
            End If
        End If
    End Function
    ''' <summary>
    ''' For iDropDownList the control runs the query itself, so this overload only sets the
    ''' connection string, SQL and field names and returns the result of Populate.
    ''' </summary>
    Public Function GetItemTypes(ByRef ddl As iDropDownList, Optional AddRow As Boolean = False, Optional RowDescription As String = "", Optional RowKey As String = "") As Boolean
        ddl.ConnectionString = ConnStr
        ddl.SQLString = "SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'ItemType' ORDER BY DispOrder"
        ddl.DataTextField = "Description"
        ddl.DataValueField = "LookupKey"
        GetItemTypes = ddl.Populate(AddRow, RowDescription, RowKey)
    End Function

    ''' <summary>
    ''' Returns item master rows of one type together with the stock quantity per SKU. The quantity
    ''' is summed from movements that are neither 'X' nor 'P', and limited to one location when
    ''' LocationID is above zero.
    ''' </summary>
    Public Function GetItemsByTypes(ByRef dt As DataTable, Type As String, Optional ShowZeroQty As Boolean = False, Optional LocationID As Integer = 0) As Integer
        ' Create the query statement
        Dim strSQL = "SELECT IM.SKU, Description, Type, AverageCost, LowestCost, HighestCost, LastCost, RRP, UOM, " &
                     " SupplierRoleID, SupplierName, Status, ISNULL(Qty,0) AS Qty FROM tblINVItemMaster IM " &
                     IIf(ShowZeroQty, "LEFT OUTER", "INNER") & " JOIN " &
                     "(SELECT SKU, SUM(Qty) AS Qty FROM tblINVMovementMaster MM INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID" &
                     " WHERE Status <> 'X' AND Status <> 'P'" & IIf(LocationID > 0, " AND LocationID = " & LocationID, "") & " GROUP BY SKU) IQ" &
                     " ON IM.SKU = IQ.SKU" &
                     " WHERE Type = " & SQLQuotes(Type, DBType.DBStringN)

        If dt Is Nothing Then dt = New DataTable
        ' Returns the row count from ExecSQLDR.
        Return ExecSQLDR(strSQL, dt)
    End Function

    Friend Function GetNextSKU(ByVal Prefix As String) As String
        ' Returns next sku number based on formatting defined in SKUFormat.
        ' Empty string is returned if SKUFormat is not yet defined.
        '   1st occurance of "{pf}" in SKUFormat is replaced by Prefix and called LocalPrefix;
        '   After formating the result of the dataformat, everything after the last "-" is stripped out, leaving LocalPrefix.
        ' This is to generate a simple criteria for the database to find all MAX SKUs having this prefix
        '   assuming sorting the db column is most efficient using alphabetical search.
        ' Every format must have a "-" after the prefix. This is important for SKU format to be {pf}-{yyyy}-{MM}-00000
        ' will fail if a prefix is defined like pf-1
        If Len(SKUFormat) = 0 Then Return ""

        ' Example: if the formatted text is AB-00000, the last dash is at position 3. The query
        ' then asks GetNextNo about RIGHT(SKU,5) for SKUs LIKE 'AB-%', and the number returned is
        ' formatted with AB-00000 as its pattern, so its digits fill the zero placeholders.
        Dim LocalPrefix As String = Format(Now, Replace(SKUFormat, "{pf}", Prefix))
        ' If the formatted text has no dash, InStrRev gives 0. The LIKE prefix then becomes empty
        ' and matches every SKU, and RIGHT takes the whole length.
        Dim ilastDash As Integer = InStrRev(LocalPrefix, "-")
        Return Format(GetNextNo("RIGHT(SKU," & Len(LocalPrefix) - ilastDash & ")", "tblINVItemMaster", "WHERE SKU LIKE " & SQLQuotes(Left(LocalPrefix, ilastDash) & "%", DBType.DBStringN)), LocalPrefix)
    End Function

    ''' <summary>
    ''' Leaves SKU generation to the database function fnINV_GetNextSKU with the prefix and date. A
    ''' NULL result or any exception gives an empty string, and exceptions are also logged at level
    ''' 0.
    ''' </summary>
    Friend Function GetNextSKU(ByVal Prefix As String, ByVal ThisDate As Date) As String
        Dim strSQL As String = String.Empty
        Try
            strSQL = "SELECT dbo.fnINV_GetNextSKU(" & SQLQuotes(Prefix, DBType.DBStringN) & _
                ", " & SQLQuotes(ThisDate, DBType.DBDateTime) & _
            ")"
            Return NZStr(ExecSQLScalar(strSQL), "")
        Catch ex As Exception
            FileLog2("iInvMgmt", "GetNextSKU from Stored Procedure", "ex.Message> " & ex.Message, 0)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Runs a batch that declares an output variable, executes spINV_UpdateGUID_SKU with the GUID,
    ''' and then selects the variable. The SKU therefore comes back as the scalar result. Any
    ''' exception is logged together with the SQL, and an empty string is returned.
    ''' </summary>
    Friend Function UpdateGUID_SKU(_GUID As String) As String
        Dim strSQL As String = String.Empty

        Try
            strSQL = "DECLARE @SKU NVARCHAR(50);" & _
                "EXECUTE [spINV_UpdateGUID_SKU] " & SQLQuotes(_GUID, DBType.DBStringN) & _
                ",@OUTSKU=@SKU OUTPUT;" & _
                "SELECT @SKU;"
            ' The full SQL is logged only when DebugLevel is 8 or higher.
            FileLog2("iInvMgmt>UpdateGUID_SKU()>strSQL:" & strSQL, 8)
            Return NZStr(ExecSQLScalar(strSQL), "")
        Catch ex As Exception
            FileLog2("iInvMgmt>UpdateGUID_SKU()>ex.Message:" & ex.Message & vbNewLine & "strSQL:" & strSQL, 0)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads one item master row into ByRef outputs. An output is assigned only when the caller
    ''' passed a non-Nothing variable for it. BaseCur defaults to "" rather than Nothing, so it is
    ''' assigned even when omitted. Costs come back as currency text in the current culture.
    ''' SupplierRoleID and DefaultImgID are read as integers and stored as strings.
    ''' </summary>
    Public Sub GetItemMasterDetails(SKU As String, Optional ByRef Description As String = Nothing, Optional ByRef Type As String = Nothing, _
                                    Optional ByRef AverageCost As String = Nothing, Optional ByRef LowestCost As String = Nothing, Optional ByRef HighestCost As String = Nothing, _
                                    Optional ByRef LastCost As String = Nothing, Optional ByRef RRP As String = Nothing, _
                                    Optional ByRef BaseCur As String = "", Optional ByRef UOM As String = Nothing, Optional ByRef Status As String = Nothing, _
                                    Optional ByRef SupplierRoleID As String = Nothing, Optional ByRef SupplierName As String = Nothing, Optional ByRef DefaultImgID As String = Nothing, _
                                    Optional ByRef strError As String = Nothing, Optional ByRef FinCenter As String = Nothing)
        Dim dt As DataTable
        Dim flds As String = ""
        Dim strSQL As String = ""
        AddSelField(flds, FinCenter, "FinCenter")
        AddSelField(flds, Description, "Description")
        AddSelField(flds, Type, "Type")
        AddSelField(flds, AverageCost, "AverageCost")
        AddSelField(flds, LowestCost, "LowestCost")
        AddSelField(flds, HighestCost, "HighestCost")
        AddSelField(flds, LastCost, "LastCost")
        AddSelField(flds, RRP, "RRP")
        AddSelField(flds, UOM, "UOM")
        AddSelField(flds, Status, "Status")
        AddSelField(flds, SupplierRoleID, "SupplierRoleID")
        AddSelField(flds, SupplierName, "SupplierName")
        AddSelField(flds, DefaultImgID, "DefaultImgID")
        AddSelField(flds, BaseCur, "BaseCurrency")

        strSQL = "SELECT " & flds &
            " FROM tblINVItemMaster WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN)

        ModuleLog("load item:" & strSQL, SeverityLvl.DebugInfo)
        dt = Nothing
        If ExecSQLDR(strSQL, dt) > 0 Then
            ' Only the first returned row is read.
            With dt.Rows(0)
                If FinCenter IsNot Nothing Then FinCenter = NZStr(.Item("FinCenter"))
                If Description IsNot Nothing Then Description = NZStr(.Item("Description"))
                If Type IsNot Nothing Then Type = NZStr(.Item("Type"))
                If AverageCost IsNot Nothing Then AverageCost = Format(NZDbl(.Item("AverageCost")), "C")
                If LowestCost IsNot Nothing Then LowestCost = Format(NZDbl(.Item("LowestCost")), "C")
                If HighestCost IsNot Nothing Then HighestCost = Format(NZDbl(.Item("HighestCost")), "C")
                If LastCost IsNot Nothing Then LastCost = Format(NZDbl(.Item("LastCost")), "C")
                If RRP IsNot Nothing Then RRP = Format(NZDbl(.Item("RRP")), "C")
                If UOM IsNot Nothing Then UOM = NZStr(.Item("UOM"))
                If Status IsNot Nothing Then Status = NZStr(.Item("Status"))
                If SupplierRoleID IsNot Nothing Then SupplierRoleID = NZInt(.Item("SupplierRoleID"))
                If SupplierName IsNot Nothing Then SupplierName = NZStr(.Item("SupplierName"))
                If DefaultImgID IsNot Nothing Then DefaultImgID = NZInt(.Item("DefaultImgID"))
                If BaseCur IsNot Nothing Then BaseCur = NZStr(.Item("BaseCurrency"))
            End With
        Else
            ' Both a missing SKU and a failed query end here with the same message.
            strError &= "Error retrieving item master record.<br>"
        End If
    End Sub

    ''' <summary>
    ''' Inserts a placeholder item whose SKU is a new GUID in braced "B" form. It returns that GUID
    ''' text on success and an empty string when no row was inserted or an exception occurred.
    ''' Unlike CreateItemMaster, it does not set BaseCurrency and does not touch a sales list.
    ''' DefaultImageID defaults to "-1".
    ''' </summary>
    Friend Function PreCreateItemMaster(FinCenter As String, Description As String, ItemType As String, _
                   AverageCost As String, LowestCost As String, HighestCost As String, LastCost As String, _
                   RRP As String, UOM As String, ItemStatus As String, _
                   SupplierRoleID As String, SupplierName As String, Optional DefaultImageID As String = "-1", _
                   Optional ByRef StrError As String = "") As String
        Dim NewGUID As Guid = Guid.NewGuid()
        Dim strFields = String.Empty
        Dim strValues As String = String.Empty
        Dim strSQL As String = String.Empty

        Try
            If Len(NewGUID.ToString("B")) > 0 Then
                AddInsertField(strFields, strValues, NewGUID.ToString("B"), "SKU", DBType.DBStringN)
                AddInsertField(strFields, strValues, FinCenter, "FinCenter", DBType.DBStringN)
                AddInsertField(strFields, strValues, Description, "Description", DBType.DBStringN)
                AddInsertField(strFields, strValues, ItemType, "Type", DBType.DBStringN)
                AddInsertField(strFields, strValues, AverageCost, "AverageCost", DBType.DBNumeric)
                AddInsertField(strFields, strValues, LowestCost, "LowestCost", DBType.DBNumeric)
                AddInsertField(strFields, strValues, HighestCost, "HighestCost", DBType.DBNumeric)
                AddInsertField(strFields, strValues, LastCost, "LastCost", DBType.DBNumeric)
                AddInsertField(strFields, strValues, RRP, "RRP", DBType.DBNumeric)
                AddInsertField(strFields, strValues, UOM, "UOM", DBType.DBStringN)
                AddInsertField(strFields, strValues, SupplierRoleID, "SupplierRoleID", DBType.DBNumeric)
                AddInsertField(strFields, strValues, SupplierName, "SupplierName", DBType.DBStringN)
                AddInsertField(strFields, strValues, DefaultImageID, "DefaultImgID", DBType.DBNumeric)
                AddInsertField(strFields, strValues, ItemStatus, "Status", DBType.DBStringN)
                ' CreatedBy records the current login ID from GetCurrentLoginID.
                AddInsertField(strFields, strValues, GetCurrentLoginID, "CreatedBy", DBType.DBNumeric)
                strSQL = "INSERT INTO tblINVItemMaster (" & strFields & ") VALUES(" & strValues & ")"
                ' Success is judged only by the affected row count being above zero.
                If ExecSQLNonQuery(strSQL) > 0 Then
                    Return NewGUID.ToString("B")
                Else
                    Return ""
                End If
            Else
                Return ""
            End If

        Catch ex As Exception
            FileLog2("iInvMgmt>PreCreateItemMaster()>ex.Message:" & ex.Message, 0)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Inserts an item master row with a caller-supplied SKU and returns the affected row count. On
    ''' success, and when DefaultSalesListID is above zero, it also adds the SKU to that sales list
    ''' using the same UOM and RRP.
    ''' </summary>
    Friend Function CreateItemMaster(FinCenter As String, SKU As String, Description As String, Type As String, _
                                        AverageCost As String, LowestCost As String, HighestCost As String, LastCost As String, _
                                        RRP As String, BaseCur As String, UOM As String, Status As String, _
                                         SupplierRoleID As String, SupplierName As String, _
                                            Optional DefaultImgID As String = Nothing, Optional ByRef strError As String = Nothing) As Integer
        Dim strFields = ""
        Dim strValues As String = ""
        Dim strSQL As String = ""
        AddInsertField(strFields, strValues, FinCenter, "FinCenter", DBType.DBStringN)
        AddInsertField(strFields, strValues, SKU, "SKU", DBType.DBStringN)
        AddInsertField(strFields, strValues, Description, "Description", DBType.DBStringN)
        AddInsertField(strFields, strValues, Type, "Type", DBType.DBStringN)
        AddInsertField(strFields, strValues, AverageCost, "AverageCost", DBType.DBNumeric)
        AddInsertField(strFields, strValues, LowestCost, "LowestCost", DBType.DBNumeric)
        AddInsertField(strFields, strValues, HighestCost, "HighestCost", DBType.DBNumeric)
        AddInsertField(strFields, strValues, LastCost, "LastCost", DBType.DBNumeric)
        AddInsertField(strFields, strValues, RRP, "RRP", DBType.DBNumeric)
        AddInsertField(strFields, strValues, UOM, "UOM", DBType.DBStringN)
        AddInsertField(strFields, strValues, SupplierRoleID, "SupplierRoleID", DBType.DBNumeric)
        AddInsertField(strFields, strValues, SupplierName, "SupplierName", DBType.DBStringN)
        AddInsertField(strFields, strValues, DefaultImgID, "DefaultImgID", DBType.DBNumeric)
        AddInsertField(strFields, strValues, Status, "Status", DBType.DBStringN)
        AddInsertField(strFields, strValues, BaseCur, "BaseCurrency", DBType.DBStringN)
        AddInsertField(strFields, strValues, GetCurrentLoginID, "CreatedBy", DBType.DBNumeric)

        strSQL = "INSERT INTO tblINVItemMaster (" & strFields & _
                ") VALUES(" & strValues & _
            ")"
        ModuleLog("create new item:" & strSQL, SeverityLvl.DebugInfo)
        CreateItemMaster = ExecSQLNonQuery(strSQL)

        ' A zero count appends the error text and skips the sales list step, so a failed insert
        ' never creates a sales list detail.
        If CreateItemMaster = 0 Then
            strError &= "Error creating Item Master record.<br>"
        ElseIf DefaultSalesListID > 0 Then
            CreateSalesListDetails(DefaultSalesListID, SKU, UOM, RRP, Nothing, Nothing, strError)
        End If
    End Function

End Module
