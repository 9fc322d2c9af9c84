Imports Microsoft.VisualBasic
Imports Telerik.Web.UI
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ClosedXML.Excel
Imports System.IO
Imports System.Threading

''' <summary>
''' Code-behind for an upload page tied to one movement, identified by the MID query value. A
''' spreadsheet is copied into the tblINVTempMovementImport staging table, then processed row by row
''' on a background thread. Progress is reported through an ImportStatus row in tblINVLookup keyed
''' by the movement ID.
''' </summary>
Public Class UploadMovement
    Inherits System.Web.UI.Page

    Protected WithEvents LitCss As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadStyleSheetManager1 As Global.Telerik.Web.UI.RadStyleSheetManager
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hMoveID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hMoveIDRef As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadProgressManager1 As Global.Telerik.Web.UI.RadProgressManager
    Protected WithEvents divNoPermission As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divUpload As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbnDownload As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents RadUploadMovement As Global.Telerik.Web.UI.RadUpload
    Protected WithEvents btnUpload As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button
    Protected WithEvents RadProgressArea1 As Global.Telerik.Web.UI.RadProgressArea
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents litInfo As Global.System.Web.UI.WebControls.Literal

    ''' <summary>
    ''' Page fields are not kept between requests, so Page_Load refills this from the query string
    ''' on every request, postbacks included. Every staging and status query filters on it.
    ''' </summary>
    Dim MovementID As String = String.Empty

    PROTECTED SUB Page_Load(sender As Object, e as EventArgs) HANDLES Me.Load

        ' Rebuilt on every request from the session's SkinPath, so a session without that value
        ' produces links that start directly with "/css".
        LitCss.Text = "<LINK href=""" & Session("SkinPath") & "/css/BizCube.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/iContact/iContact.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/PDate.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/Paging.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/tables.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/iInvMgmt/iInvMgmt.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf & vbTab & vbTab & "<LINK href=""" & Session("SkinPath") & "/css/TelerikCustom.css"" type=""text/css"" rel=""stylesheet"">"

        ' The message controls are cleared on every request, so only messages raised in the
        ' current request are shown.
        lblError.Text = ""
        lblStatus.Text = ""
        litInfo.Text = ""

        MovementID = Request.QueryString("MID")

        ' Movement details are loaded only on the first GET. On postbacks hMoveID, hMoveIDRef and
        ' hType keep their posted values, and DoImportMovement2 later relies on those values.
        IF NOT Page.IsPostBack AndAlso Len(MovementID) > 0 Then
            hMoveID.Value = MovementID

            Dim MoveStatKey As String = String.Empty

            ' After this call, hType and hMoveIDRef are read to decide how rows are posted.
            ' MoveStatKey is fetched but not used afterwards.
            GetMovementMaster(hMoveID.Value, Nothing, Nothing, Nothing, hType.Value, MoveStatKey, hMoveIDRef.Value, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, lblError.Text)

            ' A movement with a reference ID is handled as a two-sided "T" movement. When the
            ' master type is "I", the two IDs are swapped first, so hMoveID and hMoveIDRef reach
            ' CreateUpdateMovementDetailsDoubleEntry2 in the other order.
            IF hMoveIDRef.Value <> "" Then
                If hType.Value = "I" Then
                    SwapStr(hMoveIDRef.Value, hMoveID.Value)
                    hType.Value = "T"
                Else
                    hType.Value = "T"
                End If
            End If

            ' On first arrival this shows either the result or the wait message of an import
            ' already started for this movement.
            CheckPageIsProcessing()

        END IF

    END SUB

    ''' <summary>
    ''' Saves the uploaded file and stages its rows. When staging succeeds, it starts the background
    ''' import.
    ''' </summary>
    PROTECTED SUB btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click

        Dim FilePath As String = String.Empty
        Dim FExt As String = String.Empty

        Dim Cnxn As SqlConnection = Nothing

        '----- Check invalid movement id.
        IF Len(MovementID) = 0 Then
            ' Reached when the request carried no MID, so there is no RefID to stage rows under.
            lblError.Text = "<li>Null/Invalid MovementID, please contact Software Support.</li>"
            FileLog2("UploadMovement»btnUpload_Click»Null/Invalid movement id, MovementID:" & MovementID, 0)
            Exit Sub
        END IF

        Try

            ' Only the first file in the upload control is used.
            If (RadUploadMovement.UploadedFiles.Count > 0) Then

                ' The file is named by session ID plus the original extension, and the True flag
                ' overwrites an earlier file. A second upload in the same session with the same
                ' extension replaces the first.
                FExt = Path.GetExtension(RadUploadMovement.UploadedFiles(0).FileName)
                FilePath = LogDir & "\" & "UploadMovement_" & Session.SessionID & FExt
                RadUploadMovement.UploadedFiles(0).SaveAs(FilePath, True)

            End If

            Cnxn = New SqlConnection(ConnStr)

            ' With no file uploaded, FilePath stays empty and the click ends without any message.
            If Len(FilePath) > 0 Then


                ' The extension is checked only after the file has been saved. For example, ".csv"
                ' is saved to LogDir but only produces the message below.
                Select Case Lcase(FExt)
                    Case ".xls", ".xlsx"

                        'Copy file into temp excel table first
                        If ImportIntoTempTable(FilePath, FExt, lblError.Text) Then

                            ' Messages are appended to lblError.Text, which already holds any
                            ' staging errors.
                            Call DoImportMovement(lblError.Text)

                        End If


                    Case Else
                        lblError.Text &= "<li>Please select an excel file (.xls, .xlsx) to upload.</li>"
                End Select

            End If

        Catch ex As Exception
            ' Only the log receives the exception; the user sees whatever lblError already holds.
            FileLog2("UploadMovement~btnUpload_Click~Exception:" & ex.Message, 0)
            Exit Sub
        End Try

    End SUB

    ''' <summary>
    ''' Reads every worksheet of the saved file into memory and inserts qualifying rows into the
    ''' staging table. Returns True only when at least one row was inserted and StrError is still
    ''' empty. If the file is missing or an exception occurs before the result is set, it returns
    ''' False.
    ''' </summary>
    PRIVATE FUNCTION ImportIntoTempTable(FilePath As String, Extension As String, Optional ByRef StrError As String = "") As Boolean

        Dim ds As DataSet = Nothing
        Dim schemaTable As DataTable = Nothing
        Dim cmd As OleDbCommand = Nothing
        Dim Cnxn As OleDbConnection = Nothing
        Dim oledbAdapter As OleDbDataAdapter = Nothing
        Dim SqlStat As String = ""
        Dim SqlInsert As String = ""
        Dim SqlSelect As String = ""
        Dim strConnection As String = ""
        Dim curRow As Integer = 0
        Dim ThisWorksheet As String = ""
        Dim SheetCount As Integer = 0
        Dim SSCommon As String = ""
        Dim SuccessCount As Integer = 0

        Try

            IF File.Exists(FilePath) Then

                ' Earlier staged rows for this movement are removed first. RowNo therefore
                ' restarts at 1, and the counts in CheckPageIsProcessing cover only this upload.
                SqlStat = "DELETE FROM tblINVTempMovementImport WHERE RefID = @p0"
                ExecSQLNonQuery(SqlStat, 240, False, "", {MovementID})

                SSCommon = "INSERT INTO tblINVTempMovementImport(RowNo, SKU, RefID, Qty, Remarks)"

                Select Case LCase(Extension)
                    Case ".xls"
                        ' HDR=Yes makes the first sheet row the column names. The column checks
                        ' below depend on that.
                        strConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FilePath & ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=2"""
                    Case ".xlsx"
                        strConnection = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & FilePath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2"""
                End Select

                Cnxn = New OleDbConnection(strConnection)

                ' The provider is picked only for ".xls" and ".xlsx", which matches the only case
                ' that calls this function.
                IF Cnxn.State = ConnectionState.Closed Then Cnxn.Open()

                ' The schema lists worksheets and also named ranges. The filter below keeps only
                ' names ending in "$" or "$'".
                schemaTable = Cnxn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)


                If (schemaTable Is Nothing Or schemaTable.Rows.Count = 0 ) Then
                    StrError &= "<li>No excel sheet(s) found for import</li>"
                Else
                    ds = New DataSet

                    For Each row As DataRow In schemaTable.Rows
                        ThisWorksheet = NZStr(row("TABLE_NAME"), "")
                        FileLog2("UploadMovement", "ImportIntoTempTable", "ThisWorksheet: " & ThisWorksheet, 0)

                        'Don't look at non data sheets
                        If ThisWorksheet.EndsWith("$") Or ThisWorksheet.EndsWith("$'") Then
                            ' The sheet name from the schema is used inside brackets as the table
                            ' name for the select.
                            SqlSelect = "SELECT * FROM [" & ThisWorksheet & "]"
                            cmd = New OleDbCommand(SqlSelect, Cnxn)
                            oledbAdapter = New OleDbDataAdapter(cmd)
                            ' Each accepted sheet fills its own table, "Tbl1", "Tbl2" and so on.
                            ' SheetCount counts accepted sheets only.
                            SheetCount += 1
                            oledbAdapter.Fill(ds, "Tbl" & SheetCount)
                            FileLog2("UploadMovement", "ImportIntoTempTable", "Total number of rows read from [" & ThisWorksheet & "]: " & ds.Tables("Tbl" & SheetCount).Rows.Count, 0)

                            If ds.Tables("Tbl" & SheetCount).Rows.Count > 0 Then

                                ' All four columns must exist on every non-empty sheet. Missing
                                ' ones are reported together, even though only SKU, Quantity and
                                ' Remarks are read below.
                                If Not ds.Tables("Tbl" & SheetCount).Columns.Contains("LocationID") Then
                                    StrError &= "<li>Import file is missing the 'LocationID' column in [" & ThisWorksheet & "], please check!</li>"
                                End If

                                If Not ds.Tables("Tbl" & SheetCount).Columns.Contains("SKU") Then
                                    StrError &= "<li>Import file is missing the 'SKU' column in [" & ThisWorksheet & "], please check!</li>"
                                End If

                                If Not ds.Tables("Tbl" & SheetCount).Columns.Contains("Quantity") Then
                                    StrError &= "<li>Import file is missing the 'Qantity' column in [" & ThisWorksheet & "], please check!</li>"
                                End If

                                If Not ds.Tables("Tbl" & SheetCount).Columns.Contains("Remarks") Then
                                    StrError &= "<li>Import file is missing the 'Remarks' column in [" & ThisWorksheet & "], please check!</li>"
                                End If

                                ' StrError accumulates across sheets. One sheet with a missing
                                ' column therefore stops row import for that sheet and every later
                                ' sheet.
                                If Len(StrError) = 0 Then

                                    'Row looping start
                                    For Each AdRow As DataRow In ds.Tables("Tbl" & SheetCount).Rows

                                        ' Rows with a blank SKU, or a Quantity that NZInt turns
                                        ' into 0 or less, are skipped. Skipped rows take no RowNo.
                                        If Len(NZStr(AdRow("SKU"), "")) > 0 And NZInt(AdRow("Quantity"), 0) > 0 Then

                                            ' curRow runs across all sheets, so RowNo stays unique
                                            ' per RefID. For example, 3 kept rows on sheet 1 get 1
                                            ' to 3, and sheet 2 continues at 4.
                                            curRow += 1
                                            SqlInsert = " VALUES (" & SQLQuotes(curRow, DBType.DBNumeric) & ", " & SQLQuotes(NZStr(AdRow("SKU"), ""), DBType.DBStringN) & ", " & SQLQuotes(MovementID, DBType.DBStringN) & ", " & SQLQuotes(NZInt(AdRow("Quantity"), 0), DBType.DBNumeric) & ", " & SQLQuotes(NZStr(AdRow("Remarks"), ""), DBType.DBStringN) & ");"
                                            SqlStat = SSCommon & SqlInsert

                                            ' An insert counts as successful only when exactly one
                                            ' row was affected. Failed inserts keep their RowNo,
                                            ' so the final log can read, for example, 5/6.
                                            If ExecSQLNonQuery(SqlStat, 240, False, "") = 1 Then
                                                SuccessCount += 1
                                            Else
                                                FileLog2("UploadMovement", "ImportIntoTempTable", "Import failed at: " & curRow & ", Import script:" & SSCommon & SqlInsert, 0)
                                            End If

                                        End If

                                    Next

                                End If

                            End If

                            'Release the command and adapter so the excel file is closed.
                            cmd.Dispose()
                            cmd = Nothing

                            oledbAdapter.Dispose()
                            oledbAdapter = Nothing

                        End If
                    Next

                    ' Disposed only inside this branch. When no sheets were found, ds was never
                    ' created.
                    ds.Dispose()

                End If

                ' Column errors force False even when earlier sheets inserted rows. Those staged
                ' rows stay in the table until the next upload deletes them.
                If SuccessCount > 0 And Len(StrError) = 0 Then
                    ImportIntoTempTable = True

                    'Final result
                    FileLog2("UploadMovement", "ImportIntoTempTable", "Total records imported: " & SuccessCount & "/" & curRow, 0)
                Else
                    ' This message is also added after column errors, so the user sees both.
                    ImportIntoTempTable = False
                    StrError &= "<li>No rows were imported! Please check your import file.</li>"
                    FileLog2("UploadMovement", "ImportIntoTempTable", "SuccessCount: " & SuccessCount, 0)
                End If

            End If


        Catch ex As Exception
            ' The exception is only logged. When it happens before the result is set, the function
            ' returns False without a user message.
            FileLog2("UploadMovement", "ImportIntoTempTable", "ex: " & ex.Message, 0)
            'do not exit, do cleanup before exit 
        Finally
            ' The connection is closed only when it reached Open; a failed Open leaves nothing to
            ' close.
            If Cnxn IsNot Nothing AndAlso Cnxn.State = ConnectionState.Open Then
                Cnxn.Close()
                Cnxn.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Confirms that rows were staged and marks the import as started. It then hands the posting to
    ''' a worker thread, so the request can return without waiting for every row.
    ''' </summary>
    PRIVATE SUB DoImportMovement(Optional ByRef StrMsg As String = "")

        Dim SqlStat As String = String.Empty
        Dim SqlCount As String = String.Empty
        Dim RowsInTemp As Integer = 0

        Dim submitThread As Thread = Nothing

        Try

            ' The count is taken again from the database, so it reflects the staged rows rather
            ' than the in-memory sheets.
            SqlCount = "SELECT COUNT(RowNo) RowsInTemp FROM tblINVTempMovementImport WHERE RefID = @p0"

            RowsInTemp = NZInt(ExecSQLScalar(SqlCount, 240, False, "", {MovementID}), 0)

            IF RowsInTemp > 0 Then

                'Mark header as begin import (so we can block the screen or whatever)
                SqlStat = "INSERT INTO tblINVLookup(LookupCat, LookupKey, Description) SELECT 'ImportStatus', @p0, 'Begin Import' WHERE NOT EXISTS (SELECT 1 FROM tblINVLookup WHERE LookupCat = 'ImportStatus' AND LookupKey = @p0); IF @@ROWCOUNT = 0 BEGIN UPDATE tblINVLookup SET Description = 'Begin Import' WHERE LookupCat = 'ImportStatus' AND LookupKey = @p0 END"

                ' A failed status write is only logged, and the import still starts.
                IF ExecSQLNonQuery(SqlStat, 240, False, "", {MovementID}) <= 0 Then
                    FileLog2("UploadMovement", "DoImportMovement", "SqlStat: " & SqlStat, 0)
                End If

                '----- CALLING The Thread now for processing.
                submitThread = New Thread(AddressOf DoImportMovement2)
                ' The worker reads MovementID and the hidden fields of this page instance after
                ' the request may already have finished.
                submitThread.Start()

                '----------Just two seconds delay
                Thread.Sleep(2000)

                ' Runs after the two-second pause. For a small file this can already report the
                ' Completed totals; otherwise it shows the wait message.
                CheckPageIsProcessing()

                Exit Sub
            Else
                StrMsg &= "No rows were imported! Please check your import file and try again."
                FileLog2("UploadMovement", "DoImportMovement", "RowsInTemp: " & RowsInTemp & "/SqlCount: " & SqlCount, 0)
            End If

        Catch ex As Exception
            FileLog2("UploadMovement", "DoImportMovement", "ex.Message: " & ex.Message, 0)
        End Try


    End SUB

    ''' <summary>
    ''' Posts each pending staged row to the movement and marks failed rows in the staging table. It
    ''' moves the status from 'Importing' to 'Completed' for CheckPageIsProcessing to read.
    ''' </summary>
    PRIVATE SUB DoImportMovement2()

        Dim dtImport As DataTable = Nothing
        Dim StrLoad As String = String.Empty
        Dim DR As DataRow

        Try

            ' Only rows without an ImportRemarks value are loaded, so rows already marked as
            ' failed are not retried.
            StrLoad = "SELECT RowNo, SKU, RefID, Qty, Remarks, ImportRemarks FROM tblINVTempMovementImport WHERE LEN(ISNULL(ImportRemarks, '')) = 0 AND RefID = @p0"


            ' When no pending rows load, the status stays as DoImportMovement set it.
            IF ExecSQLDR(StrLoad, dtImport, 240, False, "", {MovementID}) > 0 Then

                StrLoad = "UPDATE tblINVLookup SET [Description] = 'Importing' WHERE LookupCat = 'ImportStatus' AND LookupKey = @p0 IF @@ROWCOUNT = 0 INSERT INTO tblINVLookup(LookupCat, LookupKey, [Description], DispOrder) VALUES('ImportStatus', @p0, 'Importing', 0)"

                ExecSQLNonQuery(StrLoad, 240, False, "", {MovementID})

                ' Rows are posted one call each. A failure marks only that row, and the loop goes
                ' on to the next.
                FOR EACH DR IN dtImport.Rows

                    'V1.2 we add some more fields in as we are using the same one for load and unload
                    'V1.2 IF we pass 0 into move log ID it will create a new move log ID in the proc
                    'V1.2 IF TransType is I on the master we swap the record IDs on THAT procedure
                    Select Case UCase(hType.Value)

                        ' "T" is set in Page_Load whenever the movement has a reference ID, so
                        ' both movement IDs are passed.
                        Case "T"
                            ' A result of 0 or less counts as a failure. The 'Insert Failed'
                            ' remark is what CheckPageIsProcessing counts as failed.
                            IF CreateUpdateMovementDetailsDoubleEntry2(hMoveID.Value, hMoveIDRef.Value, 0, NZStr(DR("SKU"), ""), NZStr(DR("Qty"), ""), True, True, 0, NZStr(DR("Remarks"), ""), "", lblError.Text) <= 0 Then
                                StrLoad = "UPDATE tblINVTempMovementImport SET ImportRemarks = 'Insert Failed' WHERE RowNo = " & SQLQuotes(NZInt(DR("RowNo"), 0), DBType.DBNumeric) & " AND RefID = @p0"
                                ExecSQLNonQuery(StrLoad, 240, False, "", {MovementID})
                            End If

                        ' Single-sided movements post against MovementID from the query string,
                        ' not hMoveID.
                        Case Else
                            IF iInvMgmt2.CreateUpdateMovementDetails2(MovementID, 0, NZStr(DR("SKU"), ""), NZStr(DR("Qty"), ""), True, True, 0, NZStr(DR("Remarks"), ""), "", lblError.Text) <= 0 Then
                                StrLoad = "UPDATE tblINVTempMovementImport SET ImportRemarks = 'Insert Failed' WHERE RowNo = " & SQLQuotes(NZInt(DR("RowNo"), 0), DBType.DBNumeric) & " AND RefID = @p0"
                                ExecSQLNonQuery(StrLoad, 240, False, "", {MovementID})
                            End If
                    End Select

                NEXT
                ' The UPDATE turns the existing status row into 'Completed', which switches
                ' CheckPageIsProcessing to the totals view.
                StrLoad = "UPDATE tblINVLookup SET [Description] = 'Completed' WHERE LookupCat = 'ImportStatus' AND LookupKey = @p0 IF @@ROWCOUNT = 0 INSERT INTO tblINVLookup(LookupCat, LookupKey, [Description], DispOrder) VALUES('Completed', @p0, 'Importing', 0)"
                ExecSQLNonQuery(StrLoad, 240, False, "", {MovementID})

            END IF

        Catch ex As Exception
            ' An exception partway through the loop leaves the status at 'Importing'.
            FileLog2("UploadMovement", "DoImportMovement2", "ex.Message: " & ex.Message, 0)
        End Try


    End SUB

    ''' <summary>
    ''' Reports import progress from the ImportStatus row. Returns True only while a status exists
    ''' and does not contain "Completed", in which case the upload area is hidden.
    ''' </summary>
    PRIVATE FUNCTION CheckPageIsProcessing() As Boolean

        Dim SqlStat As String = String.Empty
        Dim LatestStatus As String = String.Empty
        Dim SqlTotal As String = String.Empty
        Dim SqlFail As String = String.Empty
        Dim MovementTotal As Integer = 0
        Dim MovementFail As Integer = 0

        Try

            SqlStat = "SELECT Description FROM tblINVLookup WHERE LookupCat = 'ImportStatus' AND LookupKey = @p0"

            LatestStatus = NZStr(ExecSQLScalar(SqlStat, 240, False, "", {MovementID}), "")

            ' An empty status means no import was ever started for this movement, so the page is
            ' left unchanged.
            If Len(LatestStatus) > 0 Then

                ' Matching is case-insensitive and accepts "Completed" anywhere in the text.
                IF InStr(LatestStatus, "Completed", CompareMethod.Text) > 0 Then
                    'Run the query to show what was passed, failed
                    SqlTotal = "SELECT COUNT(RowNo) FROM tblINVTempMovementImport WHERE RefID = @p0"
                    ' Any non-empty ImportRemarks counts as a failed row.
                    SqlFail = "SELECT COUNT(RowNo) FROM tblINVTempMovementImport WHERE LEN(ISNULL(ImportRemarks, '')) > 0 AND RefID = @p0"

                    MovementTotal = NZInt(ExecSQLScalar(SqlTotal, 240, False, "", {MovementID}), 0)
                    MovementFail = NZInt(ExecSQLScalar(SqlFail, 240, False, "", {MovementID}), 0)

                    ' For example, 12 staged rows with 2 marked failed give "Imported 10/12
                    ' records."
                    lblStatus.Text = "Imported " & (MovementTotal - MovementFail) & "/" & MovementTotal & " records."
                    lblStatus.Visible = True

                    ' Reloads the window that opened this page so it shows the posted details.
                    Page.ClientScript.RegisterStartupScript(Page.GetType(), "Imported", "<script type='text/javascript'>window.opener.location = window.opener.location;</script>")
                Else
                    'V1.3 Fix date and time with correct formatting provided .NET version slightly more recent than VB6 version
                    litInfo.Text = "<li>" & Format(Now(), "d MMM yyyy HH:mm:ss") & " Please wait - importing movement data.</li>" & "Current status is: " & LatestStatus & "</li>" & "<li><a href='UploadMovement.aspx?MID=" & Server.UrlEncode(MovementID) & "'>Click here</a> to reload this page and check on progress.</li>"

                    litInfo.Visible = True
                    ' Hiding the upload area stops a second upload for this movement while the
                    ' status is not Completed.
                    divUpload.Visible = False
                    CheckPageIsProcessing = True
                End If
            End If


        Catch ex As Exception
            ' Both the error and all three queries are logged; the page keeps whatever it already
            ' shows.
            FileLog2("UploadMovement", "CheckPageIsProcessing", "ex.Message: " & ex.Message, 0)
            FileLog2("UploadMovement", "CheckPageIsProcessing", "SqlStat: " & SqlStat & "/SqlTotal: " & SqlTotal & "/SqlFail: " & SqlFail, 0)
        End Try

    End FUNCTION

    ''' <summary>
    ''' Closes this window and reloads its opener.
    ''' </summary>
    PROTECTED SUB btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Page.ClientScript.RegisterStartupScript(Page.GetType(), "Closed", "<script type='text/javascript'>self.close(); window.opener.location = window.opener.location;</script>")
    End SUB

    ''' <summary>
    ''' Sends the stock balance at the movement's location as an .xls download.
    ''' </summary>
    PROTECTED SUB lbnDownload_Click(sender As Object, e As EventArgs) Handles lbnDownload.Click

        Dim SqlStat As String = String.Empty
        Dim dtLoc As DataTable = Nothing
        Dim LocationID As Integer = 0

        Try

            ' Reads the movement's LocationID; a missing movement or a null location gives 0.
            SqlStat = "SELECT LocationID FROM tblINVMovementMaster WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN)

            LocationID = NZInt(ExecSQLScalar(SqlStat, 240, False, ""), 0)

            ' With no location, or no rows from the procedure, the click produces nothing.
            IF LocationID > 0 Then
                SqlStat = "EXECUTE spINV_GetBalanceAtLocation " & SQLQuotes(LocationID, DBType.DBNumeric) & ", ''"

                IF ExecSQLDR(SqlStat, dtLoc, 240, False, "") > 0 Then
                    ' The result table goes to modExport.SendHTML under the name
                    ' "StockInHand.xls".
                    modExport.SendHTML(dtLoc, "StockInHand.xls")
                End If
            End If

        Catch ex As Exception
            FileLog2("UploadMovement", "lbnDownload_Click", "ex.Message: " & ex.Message, 0)
        End Try

    End SUB

End Class
