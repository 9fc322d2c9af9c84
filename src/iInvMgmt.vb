' Holds the inventory module's shared settings and the page and SQL helpers that use them.
' InitModule and the private InitApp both read the AppSettings and ThumbNailSizes rows of
' tblINVLookup into the same module fields. InitModule also builds SqlSelectUdf. InitApp also
' fills the AppSettings hashtable and LogDir, and skips all loading when the connection string is
' empty. Until one of them runs, the field initialisers below stay in effect. The remaining
' helpers emit client script blocks, build WHERE fragments, select list values by tolerant
' matching, escape text and swap values.
Imports System.Web.UI, System.Web.UI.WebControls
Imports System.Configuration, System.IO, System.Data, System.Data.SqlClient, System.Text.RegularExpressions
Imports iControls, PeterBlum.PetersDatePackage, ClosedXML.Excel, JsonFx.Json
Imports iContact.iContactComm, iContact.iContactMain
Imports ICSharpCode.SharpZipLib.Zip, System.Web
Imports iContact

Partial Public Module iInvMgmt
    Public ImgDir As String = "C:\Log"
    Private DebugLevel As Integer = 0
    ''' <summary>
    ''' Built once when the module is first used; see GetDTFI for the resulting pattern.
    ''' </summary>
    Friend DTFI As System.Globalization.DateTimeFormatInfo = GetDTFI()
    Friend NoImageFile As String = "NoImage.gif"
    Friend NoImageFileExt As String = ".gif"
    ''' <summary>
    ''' Matched against an extension that still has its leading dot, such as ".jpeg" or ".tif".
    ''' </summary>
    Friend ImageExtRegex As String = "^\.(bmp|jpe?g|gif|png|tiff?)$"
    Friend DefaultSalesListTarget As String = "{Everyone}"
    Friend DefaultSalesListID As Integer = 0
    ''' <summary>
    ''' Comma list of "column AS [name]" pairs, built by InitModule; it stays empty when InitApp is
    ''' used alone.
    ''' </summary>
    Friend SqlSelectUdf As String = ""
    ''' <summary>
    ''' Integer thumbnail index mapped to a ThumbNailStruct with Height and Width, rebuilt from
    ''' scratch on every load.
    ''' </summary>
    Friend ThumbnailHT As Hashtable
    ''' <summary>
    ''' Every AppSettings row by upper-cased key, including keys that no field below uses; only
    ''' InitApp fills it.
    ''' </summary>
    Public AppSettings As Hashtable
    Private SKUFormat As String
    Private MIDFormat As String
    Private ChildSKUFormat As String
    Private LineNoFormat As String
    ''' <summary>
    ''' Returns True once all three loads finish. Any exception appends its message to strError, is
    ''' logged and returns False, so fields already assigned keep their new values.
    ''' </summary>
    Public Function InitModule(Optional ByRef strError As String = "") As Boolean
        Try
            '---------------------------------------------------------------------------
            ' LOAD APPLICATION SETTINGS.
            '---------------------------------------------------------------------------
            InitModule = False
            Dim dt As DataTable = Nothing
            Dim drw As DataRow
            ' Rows are read only when the call reports more than zero, so an empty category leaves
            ' every default untouched.
            If ExecSQLDR("SELECT LookupKey,Description FROM tblINVLookup WHERE LookupCat='AppSettings'", dt, 240, False, "") > 0 Then
                For Each drw In dt.Rows
                    ' Keys are upper-cased before matching, so stored keys may use any case;
                    ' unknown keys are ignored and a repeated key keeps its last row.
                    Select Case UCase(NZStr(drw.Item("LookupKey"), ""))
                        Case "DEBUGLEVEL" : DebugLevel = NZInt(drw.Item("Description"), 0)
                        Case "SKUFORMAT" : SKUFormat = NZStr(drw.Item("Description"), "")
                        Case "MIDFORMAT" : MIDFormat = NZStr(drw.Item("Description"), "")
                        Case "IMGDIR" : ImgDir = NZStr(drw.Item("Description"), "")
                        Case "NOIMAGEFILE" : NoImageFile = NZStr(drw.Item("Description"), "")
                        Case "NOIMAGEFILEEXT" : NoImageFileExt = NZStr(drw.Item("Description"), "")
                        Case "IMAGEEXTREGEX" : ImageExtRegex = NZStr(drw.Item("Description"), "")
                        Case "DEFAULTSALESLISTTARGET" : DefaultSalesListTarget = NZStr(drw.Item("Description"), "")
                        Case "DEFAULTSALESLISTID" : DefaultSalesListID = NZInt(drw.Item("Description"), 0)
                        Case "CHILDSKUFORMAT" : ChildSKUFormat = NZStr(drw.Item("Description"), "")
                        Case "LINENOFORMAT" : LineNoFormat = NZStr(drw.Item("Description"), "")
                    End Select
                Next
            End If

            '---------------------------------------------------------------------------
            ' LOAD THUMBNAIL SIZES.
            '---------------------------------------------------------------------------
            Dim intIdx As Integer, strSQL As String, tblThumbs As DataTable = Nothing, thumb As ThumbNailStruct
            ' IndexKey is the key minus its first letter, so "H2" and "W2" both give 2, and
            ' sorting by key within an index puts H before W. A key whose tail is not numeric
            ' makes the CAST fail, and the whole load returns False.
            strSQL = "SELECT LookupKey, Description, CAST(SUBSTRING(LookupKey,2,LEN(LookupKey)-1) AS INTEGER) AS IndexKey FROM tblINVLookup WHERE LookupCat = 'ThumbNailSizes' ORDER BY IndexKey, LookupKey"
            If ThumbnailHT IsNot Nothing Then ThumbnailHT = Nothing
            ThumbnailHT = New Hashtable
            ExecSQLDR(strSQL, tblThumbs, 240, False, "")
            For Each drw In tblThumbs.Rows
                intIdx = NZInt(drw.Item("IndexKey"), 0)
                ' The entry is fetched, changed and stored back, so the H and W rows of one index
                ' merge: H2=60 then W2=80 leave entry 2 with Height 60 and Width 80.
                thumb = If(ThumbnailHT.Contains(intIdx), CType(ThumbnailHT.Item(intIdx), ThumbNailStruct), New ThumbNailStruct)
                ' Only the first letter counts; a row starting with any other letter still creates
                ' the index entry, with no size set by that row.
                Select Case UCase(Left(drw.Item("LookupKey"), 1))
                    Case "H" : thumb.Height = NZInt(drw.Item("Description"), 0)
                    Case "W" : thumb.Width = NZInt(drw.Item("Description"), 0)
                End Select
                ThumbnailHT.Item(intIdx) = thumb
                thumb = Nothing
            Next

            '---------------------------------------------------------------------------
            ' LOAD UDF MAPPING FOR SQL SELECT.
            '---------------------------------------------------------------------------
            Dim strSqlSelectUdf As String = "DECLARE @FieldsList NVARCHAR(MAX); SELECT @FieldsList=COALESCE(@FieldsList+',','')+RefFieldID+' AS '+'['+FieldNameMask+']' FROM tblINVFieldMap WHERE GetUDFList=1; SELECT @FieldsList"
            SqlSelectUdf = NZStr(modData.ExecSQLScalar(strSqlSelectUdf, 240, False, ""), "")

            '---------------------------------------------------------------------------
            ' FINALLY...
            '---------------------------------------------------------------------------
            Return True

        Catch ex As Exception
            strError &= ex.Message
            FileLog2("iInvMgmt> InitModule> strError> " & strError, 0)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reloads all settings with the current ConnStr and returns that string; On Error Resume Next
    ''' hides any failure from the caller.
    ''' </summary>
    Public Function InitApp() As String
        On Error Resume Next
        InitApp = ConnStr
        Call InitApp(ConnStr)
    End Function
    ''' <summary>
    ''' Replaces the shared connection string before reloading, so later data calls also use the new
    ''' one.
    ''' </summary>
    Public Sub ReInitApp(ByVal _ConnStr As String)
        ConnStr = _ConnStr
        Call InitApp(_ConnStr)
    End Sub
    ''' <summary>
    ''' Does nothing for an empty connection string. Each run replaces AppSettings and ThumbnailHT
    ''' with new hashtables, so entries from earlier loads are discarded.
    ''' </summary>
    Private Sub InitApp(ByVal _ConnStr As String)
        FileLog2("iInvMgmt->InitINV", 0)
        If Len(_ConnStr) > 0 Then
            Dim strSQL As String
            '---------------------------------------------------------------------------
            ' LOAD APPSETTINGS.
            '---------------------------------------------------------------------------
            strSQL = "SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat='AppSettings'"
            Dim tblSettings As New DataTable
            ExecSQLDR(strSQL, tblSettings, 240, False, "")
            Dim drwSettings As DataRow
            AppSettings = New Hashtable
            For Each drwSettings In tblSettings.Rows
                ' Stored before the Select Case, so keys without a matching field stay readable
                ' through AppSettings.
                AppSettings(UCase(NZStr(drwSettings.Item("LookupKey"), ""))) = NZStr(drwSettings.Item("Description"), "")
                Select Case UCase(NZStr(drwSettings.Item("LookupKey"), ""))
                    Case "LOGDIR" : LogDir = NZStr(drwSettings.Item("Description"), "")
                    Case "DEBUGLEVEL" : DebugLevel = NZInt(drwSettings.Item("Description"), 0)
                    Case "SKUFORMAT" : SKUFormat = NZStr(drwSettings.Item("Description"), "")
                    Case "MIDFORMAT" : MIDFormat = NZStr(drwSettings.Item("Description"), "")
                    Case "IMGDIR" : ImgDir = NZStr(drwSettings.Item("Description"), "")
                    Case "NOIMAGEFILE" : NoImageFile = NZStr(drwSettings.Item("Description"), "")
                    Case "NOIMAGEFILEEXT" : NoImageFileExt = NZStr(drwSettings.Item("Description"), "")
                    Case "IMAGEEXTREGEX" : ImageExtRegex = NZStr(drwSettings.Item("Description"), "")
                    Case "DEFAULTSALESLISTTARGET" : DefaultSalesListTarget = NZStr(drwSettings.Item("Description"), "")
                    Case "DEFAULTSALESLISTID" : DefaultSalesListID = NZInt(drwSettings.Item("Description"), 0)
                    Case "CHILDSKUFORMAT" : ChildSKUFormat = NZStr(drwSettings.Item("Description"), "")
                    Case "LINENOFORMAT" : LineNoFormat = NZStr(drwSettings.Item("Description"), "")
                End Select
            Next
            ModuleLog(CStr(DefaultSalesListID), SeverityLvl.Low, False, False)

            '---------------------------------------------------------------------------
            ' LOAD THUMBNAIL SIZES.
            '---------------------------------------------------------------------------
            Dim intIdx As Integer, tblThumbs As DataTable = Nothing, thumb As ThumbNailStruct
            ' Same index derivation and H/W merge as in InitModule: "H3" and "W3" fill one entry
            ' 3.
            strSQL = "SELECT LookupKey, Description, CAST(SUBSTRING(LookupKey,2,LEN(LookupKey)-1) AS INTEGER) AS IndexKey FROM tblINVLookup WHERE LookupCat = 'ThumbNailSizes' ORDER BY IndexKey, LookupKey"
            If ThumbnailHT IsNot Nothing Then ThumbnailHT = Nothing
            ThumbnailHT = New Hashtable
            ExecSQLDR(strSQL, tblThumbs, 240, False, "")
            For Each Row As DataRow In tblThumbs.Rows
                intIdx = NZInt(Row("IndexKey"), 0)
                thumb = If(ThumbnailHT.Contains(intIdx), CType(ThumbnailHT.Item(intIdx), ThumbNailStruct), New ThumbNailStruct)
                Select Case UCase(Left(Row("LookupKey"), 1))
                    Case "H" : thumb.Height = NZInt(Row("Description"), 0)
                    Case "W" : thumb.Width = NZInt(Row("Description"), 0)
                End Select
                ThumbnailHT.Item(intIdx) = thumb
                thumb = Nothing
            Next
        End If
    End Sub
    ''' <summary>
    ''' Keeps a per-session sequence number, so each alert in a request gets its own script key and
    ''' none is dropped as a duplicate.
    ''' </summary>
    Friend Sub JSAlert(ByVal pg As Page, strMsg As String)
        Dim ScriptID As String = CStr(pg.Session("InvScriptID"))
        ' CStr of a missing session value gives an empty string, so the first alert of a session
        ' starts at suffix 000.
        If ScriptID = "" Then
            ScriptID = "LID" & IGWebAppSecure.Main.GetCurrentLoginID() & "-000"
        Else
            ' Keeps the prefix and counts the last three characters on, so "LID42-007" becomes
            ' "LID42-008".
            ScriptID = Left(ScriptID, Len(ScriptID) - 3) & Format(NZInt(Right(ScriptID, 3), 0) + 1, "000")
        End If
        ' Each alert is registered under its own ID, so every alert of a request is emitted.
        pg.ClientScript.RegisterClientScriptBlock(GetType(String), ScriptID, "<script>alert('" & ScriptQuotes(strMsg) & "')</script>")
        pg.Session("InvScriptID") = ScriptID
    End Sub
    ''' <summary>
    ''' The script runs only when an opener window is still open and holds an hRefresh element. It
    ''' writes Value there, submits the opener's first form and, when CloseME is set, closes the top
    ''' window. The fixed key "refreshparent" lets only the first call per request register its
    ''' script.
    ''' </summary>
    Friend Sub RefreshParent(ByVal Pg As Page, Optional Value As String = "1", Optional CloseME As Boolean = True)
        Pg.ClientScript.RegisterClientScriptBlock(Pg.GetType,
                                                  "refreshparent",
                                                  "<script>" & _
                                                        "if (top.window.opener && !top.window.opener.closed) {" & _
                                                            "if (top.window.opener.document.getElementById('hRefresh') != null) {" & _
                                                                "top.window.opener.document.getElementById('hRefresh').value = '" & ScriptQuotes(Value) & "'" & _
                                                            ";" & _
                                                            "top.window.opener.document.forms[0].submit();" & _
                                                            "" & IIf(CloseME, "top.close();", "") & _
                                                        "" & _
                                                        "}" & _
                                                    "}</script>")
    End Sub
    ''' <summary>
    ''' Adds hover handlers to every row of dg, when given, and registers the highlight function
    ''' once per page. The function appends " hgh " to the row's class on mouse-over and strips it
    ''' on mouse-out.
    ''' </summary>
    Friend Sub HighlightRowOnHover(ByVal pg As Page, Optional dg As DataGrid = Nothing)
        If dg IsNot Nothing Then
            For Each itmRow As DataGridItem In dg.Items
                itmRow.Attributes.Add("onMouseOver", "highlight(this, 1)")
                itmRow.Attributes.Add("onMouseOut", "highlight(this, 0)")
            Next
        End If
        If Not pg.ClientScript.IsClientScriptBlockRegistered("hiLiteDgRow") Then
            pg.ClientScript.RegisterClientScriptBlock(pg.GetType, "hiLiteDgRow", "<script>function highlight(elrw, flag) { elrw.className = (flag == 1) ? elrw.className + ' hgh ' : elrw.className.replace(' hgh ','') } </script>")
        End If
    End Sub
    ''' <summary>
    ''' Date format with spaces as separators and pattern "d MM yyyy": day without a leading zero,
    ''' two-digit month, four-digit year.
    ''' </summary>
    Friend Function GetDTFI() As System.Globalization.DateTimeFormatInfo
        On Error Resume Next
        GetDTFI = New System.Globalization.DateTimeFormatInfo
        With GetDTFI
            .DateSeparator = " "
            .ShortDatePattern = "d MM yyyy"
        End With
    End Function
    ''' <summary>
    ''' Returns a parenthesised condition over every column in strArr, or an empty string when
    ''' strArr is empty.
    ''' </summary>
    Friend Function GetStrWhere(ByVal strArr As String(),
                                ByVal strMatch As String,
                                Optional ByVal CondMatch As iInvMgmt.Matching = iInvMgmt.Matching.LikeMatch,
                                Optional ByVal AddWildCard As Boolean = True,
                                Optional ByVal ReverseMatching As Boolean = False) As String
        Dim strResult As String = "", strCond As String = String.Empty, strOper As String = "=", strArgs As String = String.Empty
        ' A search text of exactly two double-quote characters matches rows where every column is
        ' NULL or empty; those tests are joined with AND.
        If strMatch = """""" Then
            'NULL/EMPTY SEARCH ONLY
            For intCnt = 0 To strArr.Length - 1
                strCond &= " AND ISNULL(" & strArr(intCnt) & ",N'') = N''"
            Next
            ' Mid from position 6 strips the leading " AND ".
            If Len(strCond) > 5 Then strResult = "(" & Mid(strCond, 6) & ")"
        Else
            ' A leading "=", ">" or "<" sets the operator, and the rest, trimmed, is the value: "=
            ' abc" gives operator "=" with "abc".
            Select Case Left(strMatch, 1)
                Case "="
                    '----------------------------------------------------------------------------
                    ' EXACT MATCH.
                    '----------------------------------------------------------------------------
                    strOper = "="
                    strArgs = Trim(Mid(strMatch, 2))

                Case ">", "<"
                    ' A second character "=" makes a two-character operator: ">= 10" gives ">="
                    ' with "10", and "<5" gives "<" with "5".
                    Select Case Mid(strMatch, 2, 1)
                        Case "="
                            strOper = Left(strMatch, 2)
                            strArgs = Trim(Mid(strMatch, 3))
                        Case Else
                            strOper = Left(strMatch, 1)
                            strArgs = Trim(Mid(strMatch, 2))
                    End Select

                Case Else
                    ' Otherwise LikeMatch wraps the text in % when AddWildCard is set, so "ab"
                    ' becomes "%ab%". Any other mode compares the raw text with "=".
                    If CondMatch = iInvMgmt.Matching.LikeMatch Then
                        '----------------------------------------------------------------------------
                        ' LIKE MATCH.
                        '----------------------------------------------------------------------------
                        strOper = "LIKE"
                        strArgs = If(AddWildCard, "%" & strMatch & "%", strMatch)
                    Else
                        strArgs = strMatch
                    End If
            End Select
            For intCnt = 0 To strArr.Length - 1
                ' Column tests are joined with OR. ReverseMatching also tests whether the search
                ' text contains the column's value; an empty column is replaced by a literal so it
                ' does not reduce to '%%' and match everything.
                strCond &= " OR " & strArr(intCnt) & " " & strOper & " " & SQLQuotes(strArgs, DBType.DBStringN) & IIf(ReverseMatching, " OR " & SQLQuotes(strMatch, DBType.DBStringN) & " " & strOper & " '%'+CASE WHEN LEN(" & strArr(intCnt) & ") > 0 THEN CAST(" & strArr(intCnt) & " AS NVARCHAR) ELSE '«»' END+'%'", "")
            Next
            ' Mid from position 5 strips the leading " OR ".
            If Len(strCond) > 4 Then strResult = "(" & Mid(strCond, 5) & ")"
        End If
        Return strResult
    End Function
    ''' <summary>
    ''' A direct SelectedValue assignment throws when no item has that exact value, and the error
    ''' jumps to the handler. If nothing matches there either and AddIfNotPresent is off, the
    ''' selection is left unchanged without any error.
    ''' </summary>
    Friend Sub AssignDDLValue(ByVal Value As Object, ByRef DDL As WebControls.ListControl, Optional ByVal AddIfNotPresent As Boolean = False, Optional ByVal Text As String = "", Optional ByVal Index As Integer = -1, Optional ByVal IgnoreCase As Boolean = True)
        On Error GoTo ErrorHandler
        DDL.SelectedValue = NZStr(Value, "")
        Exit Sub

ErrorHandler:
        If IgnoreCase Then
            '----------------------------------------------------------------------------
            ' CHECK IF VALUE EXISTS IGNORING CASE.
            '----------------------------------------------------------------------------
            For Each lstItem As ListItem In DDL.Items
                ' A case-insensitive scan selects the list's own spelling of the value, so "abc"
                ' selects an item stored as "ABC".
                If UCase(lstItem.Value) = UCase(NZStr(Value, "")) Then
                    DDL.SelectedValue = lstItem.Value
                    Exit Sub
                End If
            Next
        End If
        If AddIfNotPresent Then
            '----------------------------------------------------------------------------
            ' ADD VALUE IF NOT PRESENT.
            '----------------------------------------------------------------------------
            Index = Math.Max(Math.Min(Index, DDL.Items.Count), 0)
            ' Text defaults to the value itself when none is given.
            DDL.Items.Insert(Index, New ListItem(IIf(Len(Text) > 0, Text, NZStr(Value, "")), NZStr(Value, "")))
            DDL.SelectedIndex = Index
        End If
    End Sub
    ''' <summary>
    ''' Same flow as the ListControl overload. The value is turned into a string first, so Nothing
    ''' is handled as an empty string in both the direct assignment and the scan.
    ''' </summary>
    Friend Sub AssignDDLValue(ByVal Value As Object, ByRef DDL As iControls.iDropDownList, Optional ByVal AddIfNotPresent As Boolean = False, Optional ByVal Text As String = "", Optional ByVal Index As Integer = -1, Optional ByVal IgnoreCase As Boolean = True)
        On Error GoTo ErrorHandler
        Value = modData.NZStr(Value, "")
        DDL.SelectedValue = Value
        Exit Sub

ErrorHandler:
        If IgnoreCase Then
            '----------------------------------------------------------------------------
            ' CHECK IF VALUE EXISTS IGNORING CASE.
            '----------------------------------------------------------------------------
            For Each lstItem As ListItem In DDL.Items
                If UCase(lstItem.Value) = UCase(Value) Then
                    DDL.SelectedValue = lstItem.Value
                    Exit Sub
                End If
            Next
        End If
        If AddIfNotPresent Then
            '----------------------------------------------------------------------------
            ' ADD VALUE IF NOT PRESENT.
            '----------------------------------------------------------------------------
            Index = Math.Max(Math.Min(Index, DDL.Items.Count), 0)
            DDL.Items.Insert(Index, New ListItem(IIf(Len(Text) > 0, Text, NZStr(Value, "")), NZStr(Value, "")))
            DDL.SelectedIndex = Index
        End If
    End Sub
    ''' <summary>
    ''' The caller owns the counter and passes it on each pass. With the default of 10, the tenth
    ''' call appends the message, resets the counter to 0 and returns True; earlier calls return
    ''' False.
    ''' </summary>
    Friend Function IsInfiniteLoop(ByRef iCounter As Integer, Optional ByRef strError As String = Nothing, Optional ByVal iTries As Integer = 10) As Boolean
        '---------------------------------------------------------------------------
        ' CHECKS FOR INFINITE LOOPING.
        '---------------------------------------------------------------------------
        iCounter += 1
        If iCounter >= iTries Then
            strError &= "Infinite loop detected. Please contact the programmer immediately!<br>"
            iCounter = 0
            Return True
        End If
    End Function
    Friend Function ScriptQuotes(ByVal value As String) As String
        ' Backslashes are escaped first; if quotes went first, the backslash added before each
        ' quote would be doubled again. For example, It's becomes It\'s.
        ScriptQuotes = Replace(Replace(value, "\", "\\"), "'", "\'")
    End Function
    Friend Function ReplaceWordSpecialChar(ByVal strText As String) As String
        ' Maps character codes 145 through 150 to a plain single quote, double quote, "o" or
        ' hyphen. Chr interprets these codes through the current ANSI code page.
        ReplaceWordSpecialChar = Replace(Replace(Replace(Replace(Replace(Replace(strText, Chr(145), "'"), Chr(146), "'"), Chr(147), """"), Chr(148), """"), Chr(149), "o"), Chr(150), "-")
    End Function
    ''' <summary>
    ''' Swaps only when both values have the same runtime type; different types leave both
    ''' untouched. Nothing in either argument makes GetType fail, and that error is logged instead
    ''' of raised.
    ''' </summary>
    Friend Sub Swap(ByRef A As Object, ByRef B As Object)
        On Error GoTo ErrorHandler
        If A.GetType Is B.GetType Then
            Dim tmp As Object = A
            A = B
            B = tmp
        End If
        Exit Sub

ErrorHandler:
        ModuleLog("ErNo/Msg: " & CStr(Err.Number) & "/" & Err.Description, SeverityLvl.Medium, False, False)
    End Sub
    ''' <summary>
    ''' Unlike Swap, strings are exchanged without a type check, including when either one is
    ''' Nothing.
    ''' </summary>
    Friend Sub SwapStr(ByRef A As String, ByRef B As String)
        On Error GoTo ErrorHandler
        Dim tmp As String = A
        A = B
        B = tmp
        Exit Sub

ErrorHandler:
        ModuleLog("ErNo/Msg: " & CStr(Err.Number) & "/" & Err.Description, SeverityLvl.Medium, False, False)
    End Sub

End Module
