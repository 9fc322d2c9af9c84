' Code-behind for a page that loads an uploaded Excel sheet into an import table and hands the
' rows to a stored procedure. The upload click saves the file, then reads the sheet name, column
' list, table name and procedure name from tblINVLookup 'ImportSetup' rows. It keeps the table,
' procedure and ImportID in ViewState so the later steps can build their queries. ImportSheet
' inserts the rows, ProcessImport marks the shared 'ImportStatus' row and starts the procedure on
' a second thread. CheckPageIsProcessing then reports either the imported and total counts or a
' please-wait message, depending on that status text.
Imports Telerik.Web.UI

Partial Public Class ItemMasterUpload
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The labels are cleared on every request, so a message shows only on the postback that
        ' set it.
        lblError.Text = ""
        lblStatus.Text = ""
    End Sub

    Protected Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Dim strExcelFile As String = String.Empty
        Dim strExt As String = String.Empty
        Dim strTableName As String = String.Empty
        Dim strTableColList As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim strSheetName As String = String.Empty
        Dim strSPToExecute As String = String.Empty

        Try
            lblError.Visible = True
            lblStatus.Visible = True

            If ruItems.UploadedFiles.Count > 0 Then
                strExt = System.IO.Path.GetExtension(ruItems.UploadedFiles(0).FileName)
                ' The name depends only on the day and the extension, and SaveAs is told to
                ' overwrite, so a second upload on the same day with the same extension replaces
                ' the first file.
                strExcelFile = modLogging.LogDir & "\ItemMasterImport_" & Format(Today, "yyyyMMdd") & strExt
                Select Case LCase(strExt)
                    Case ".xls", ".xlsx", ".xlsm"
                        ruItems.UploadedFiles(0).SaveAs(strExcelFile, True)
                End Select
            End If

            Dim sqlConn As New SqlClient.SqlConnection(modData.ConnStr)

            ' strExcelFile is set for any uploaded file before the extension is checked, so a
            ' non-Excel upload reaches the Case Else message below. With no upload, nothing at all
            ' happens.
            If Len(strExcelFile) > 0 Then 'check on excel
                Select Case LCase(strExt)
                    Case ".xls", ".xlsx", ".xlsm"
                        Dim strCriteria As String = "SELECT LookupCat, LookupKey, Description, DispOrder FROM tblINVLookup WHERE LookupCat = 'ImportSetup'"
                        Dim drR As DataRow

                        ' If no 'ImportSetup' rows come back, every setting stays an empty string
                        ' and is passed on as such.
                        If modData.ExecSQLDR(strCriteria, dt, 240, False, "") > 0 Then
                            For Each drR In dt.Rows
                                If LCase(modData.NZStr(drR("LookupKey"), "")) = "sheetname" Then
                                    strSheetName = modData.NZStr(drR("Description"), "")
                                ElseIf LCase(modData.NZStr(drR("LookupKey"), "")) = "sptoexecute" Then
                                    strSPToExecute = modData.NZStr(drR("Description"), "")
                                    ViewState("SPToExecute") = strSPToExecute
                                ElseIf LCase(modData.NZStr(drR("LookupKey"), "")) = "tablecollist" Then
                                    strTableColList = modData.NZStr(drR("Description"), "")
                                ElseIf LCase(modData.NZStr(drR("LookupKey"), "")) = "tablename" Then
                                    strTableName = modData.NZStr(drR("Description"), "")
                                    ViewState("TableName") = strTableName
                                Else
                                    ' Rows with any other key are skipped, so the settings are read
                                    ' whatever order the query returns them in.
                                    Continue For
                                End If
                            Next
                        End If
                        ' The sheet's rows go into the import table under a new ImportID, and the
                        ' import runs on them.
                        ViewState("ImportID") = modData.GetNextNo("ImportID", strTableName)
                        ' The ImportID from ViewState is converted to Integer on the call, and
                        ' ProcessImport and the later steps read it back from ViewState.
                        ImportSheet(strExcelFile, strExt, strSheetName, strTableColList, strTableName, ViewState("ImportID"))
                        ' lblError.Text is a property passed ByRef, so VB copies the value in and
                        ' writes it back afterwards, and any message ProcessImport appends ends up
                        ' on the label.
                        ProcessImport(lblError.Text)
                    Case Else
                        lblError.Text &= "<li>Please select an excel file (.xls, .xlsx) to upload.</li>"
                End Select

            End If

        Catch ex As Exception
            ' Errors are only logged, so the user sees no message when a step here throws.
            FileLog2("test> btnUpload_Click> ex.Message> " & ex.Message, 0)
        Finally
            If dt IsNot Nothing Then dt.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Reads the ColList columns of the sheet SheetName through OLE DB, as UploadMovement reads its
    ''' sheet, and adds each row to TableName under ImportID with empty ImportRemarks.
    ''' </summary>
    Private Sub ImportSheet(FilePath As String, Extension As String, SheetName As String, ColList As String, TableName As String, ImportID As Integer)
        Dim dt As New DataTable
        Try
            ' The Jet 4.0 provider is used for .xls and the ACE 12.0 provider for .xlsx and .xlsm.
            ' HDR=Yes makes the first sheet row supply the column names that ColList refers to.
            Dim strConnection As String = If(LCase(Extension) = ".xls", "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FilePath & ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=2""",
                                             "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & FilePath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
            ' The "$" suffix addresses the worksheet by name, and only the listed columns are
            ' read.
            Using da As New OleDbDataAdapter("SELECT " & ColList & " FROM [" & SheetName & "$]", strConnection)
                da.Fill(dt)
            End Using
            Dim Cols() As String = Split(ColList, ",")
            ' For ColList "A, B, C" this builds "INSERT INTO T (ImportID, ImportRemarks, A, B, C)
            ' VALUES (@p0, '', @p1, @p2, @p3)". The empty ImportRemarks is what ProcessImport
            ' later counts as rows waiting to be processed.
            Dim strSQL As String = "INSERT INTO " & TableName & " (ImportID, ImportRemarks, " & ColList & ") VALUES (@p0, ''" & String.Concat(Cols.Select(Function(c, i) ", @p" & (i + 1))) & ")"
            For Each dr As DataRow In dt.Rows
                ' The value list starts with ImportID and then follows the ColList order, matching
                ' the @p0, @p1 and later numbering. Each name is trimmed so " B" still finds
                ' column B. The Try encloses the loop, so the first row that throws stops every
                ' row after it.
                modData.ExecSQLNonQuery(strSQL, 240, False, "", {CObj(ImportID)}.Concat(Cols.Select(Function(c) dr(Trim(c)))).ToList())
            Next
        Catch ex As Exception
            FileLog2("ItemMasterUpload> ImportSheet> ex.Message> " & ex.Message, 0)
        End Try
    End Sub

    Protected Sub ProcessImport(Optional ByRef strError As String = "")
        Dim intRows As Integer = 0, iThread As System.Threading.Thread = Nothing

        Try
            Dim strRows As String = "SELECT COUNT(RowNo) AS RowsProcessing FROM " & modData.NZStr(ViewState("TableName"), "") &
                                    " WHERE ImportRemarks='' AND ImportID=" & modData.NZInt(ViewState("ImportID"), 0)
            ' Only rows of this ImportID that still have an empty ImportRemarks are counted. Zero
            ' means the sheet produced nothing and takes the error branch.
            intRows = modData.NZInt(modData.ExecSQLScalar(strRows, 240, False, ""), 0)

            If intRows > 0 Then
                ' The single 'ImportStatus'/'ItemMasterImport' row is shared by all imports. The
                ' INSERT adds it only when absent, and when it inserts nothing, @@ROWCOUNT is 0
                ' and the UPDATE resets the existing row to 'Begin Import'.
                Dim sql As String = "INSERT INTO tblINVLookup(LookupCat, LookupKey, Description) " & _
                                    "SELECT 'ImportStatus','ItemMasterImport','Begin Import' WHERE NOT EXISTS (" & _
                                    "SELECT 1 FROM tblINVLookup WHERE LookupCat='ImportStatus' AND LookupKey='ItemMasterImport'); " & _
                                    "IF @@ROWCOUNT=0 BEGIN UPDATE tblINVLookup SET Description='Begin Import' WHERE " & _
                                    "LookupCat='ImportStatus' AND LookupKey='ItemMasterImport' END"

                If modData.ExecSQLNonQuery(sql, 240, False, "") <= 0 Then
                    FileLog2("ItemMasterUpload> ProcessImport> sql> " & sql, 0)
                End If

                'continue rest of processing using thread
                iThread = New System.Threading.Thread(AddressOf ProcessImport2)
                ' The thread runs ProcessImport2 through its optional parameter, so any message it
                ' sets there is not returned to this page.
                iThread.Start()
                ' The two-second pause gives the procedure time to run before the status is read
                ' once below.
                System.Threading.Thread.Sleep(2000)

                CheckPageIsProcessing()
            Else
                strError &= "<li>No rows were imported! Please check your import file and try again</li>"
            End If

        Catch ex As Exception
            FileLog2("ItemMasterUpload> ProcessImport> ex.Message> " & ex.Message, 0)
        End Try
    End Sub

    Protected Sub ProcessImport2(Optional ByRef strError As String = "")
        Try
            ' With no procedure configured, the inserted rows stay in the table with empty
            ' ImportRemarks.
            If Len(modData.NZStr(ViewState("SPToExecute"), "")) = 0 Then
                strError = "<li>No stored procedure to further process data import, all imported recorded will be stored in temp table</li>"
                FileLog2("ItemMasterUpload> ProcessImport2> Missing stored procedure name", 0)
            Else
                ' With procedure P, ImportID 7 and login 3, this runs "DECLARE @RtnMsg
                ' NVARCHAR(MAX); EXECUTE P 7,3,@OMsg=@RtnMsg OUTPUT; SELECT @RtnMsg", so the
                ' scalar result is the procedure's output message.
                Dim strSPCmd As String = "DECLARE @RtnMsg NVARCHAR(MAX); EXECUTE " & modData.NZStr(ViewState("SPToExecute"), "") & " " & modData.NZInt(ViewState("ImportID"), 0) & "," &
                                         IGWebAppSecure.Main.GetCurrentLoginID() & ",@OMsg=@RtnMsg OUTPUT; SELECT @RtnMsg"
                strError = modData.NZStr(modData.ExecSQLScalar(strSPCmd, 240, False, ""), "")
            End If

        Catch ex As Exception
            FileLog2("ItemMasterUpload> ProcessImport2> ex.Message> " & ex.Message, 0)
        End Try
    End Sub

    Protected Function CheckPageIsProcessing() As Boolean
        Dim strImportStatus As String = String.Empty
        Dim intTotProcessed As Integer = 0, intTotFailed As Integer = 0
        Dim blnIsProcessing As Boolean

        Try
            Dim sql As String = "SELECT [Description] FROM tblINVLookup WHERE LookupCat='ImportStatus' AND LookupKey='ItemMasterImport'"
            ' An empty or missing status skips both branches and returns False with no message
            ' shown.
            strImportStatus = modData.NZStr(modData.ExecSQLScalar(sql, 240, False, ""), "")

            If Len(strImportStatus) > 0 Then
                ' The match is case-insensitive and anywhere in the text, so any status containing
                ' "completed" counts as done.
                If InStr(strImportStatus, "Completed", CompareMethod.Text) > 0 Then
                    'continue/refresh page only when done
                    Dim strTotProcessed As String = "SELECT COUNT(RowNo) AS TotalProcessed FROM " & modData.NZStr(ViewState("TableName"), "") &
                                                    " WHERE ImportID=" & modData.NZInt(ViewState("ImportID"), 0)
                    intTotProcessed = modData.NZInt(modData.ExecSQLScalar(strTotProcessed, 240, False, ""), 0)

                    strTotProcessed = "SELECT COUNT(RowNo) AS TotalFailed FROM " & modData.NZStr(ViewState("TableName"), "") &
                                      " WHERE ImportID=" & modData.NZInt(ViewState("ImportID"), 0) & " AND ImportRemarks<>'Imported' AND LEN(ISNULL(ImportRemarks,''))>0"
                    intTotFailed = modData.NZInt(modData.ExecSQLScalar(strTotProcessed, 240, False, ""), 0)
                    lblStatus.Visible = True
                    ' With 10 rows of which 2 failed, this shows "Imported:8/10 records".
                    lblStatus.Text = "<li>Imported:" & intTotProcessed - intTotFailed & "/" & intTotProcessed & " records</li>"
                    blnIsProcessing = False

                Else
                    litInfo.Text = "<li>" & Format(Now, "d MMM yyyy HH:mm:ss") & " Please wait while importing data.</li> Current status is: " & _
                                   strImportStatus & "</li><li><a href='ItemMasterUpload.aspx'>Click here</a> to reload this page and check on progress.</li>"
                    litInfo.Visible = True
                    blnIsProcessing = True
                End If

            End If
        Catch ex As Exception
            FileLog2("ItemMasterUpload> CheckPageIsProcessing> ex.Message> " & ex.Message, 0)
            ' Counts that were read before the exception are logged, and True is returned, so an
            ' error is treated as still processing.
            FileLog2("ItemMasterUpload> CheckPageIsProcessing> Imported>" & intTotProcessed - intTotFailed & "/" & intTotProcessed & " records", 5)
            blnIsProcessing = True
        End Try

        Return blnIsProcessing
    End Function

End Class
