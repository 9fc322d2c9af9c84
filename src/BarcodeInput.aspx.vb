Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Collections.Generic
Imports Telerik.Web.UI
Imports Telerik.Web.UI.Grid
Imports Telerik.Web
Imports iInvMgmt.modData

Imports System.Drawing.Imaging
Imports System.Drawing
Imports ClosedXML.Excel

''' <summary>
''' Code-behind for a page that records barcode scans and typed quantities against one inventory
''' movement, and can remove the last scanned item again.
''' </summary>
Public Class BarcodeInput
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Rebuilt from the "mid" query-string value on every request, unlike hMoveID, which keeps the
    ''' possibly swapped id across postbacks.
    ''' </summary>
    Private MovementID As String = String.Empty
    ''' <summary>
    ''' Column key read from Lookup("Barcode") in Page_Load; only CreateUpdateScannedItems passes it
    ''' on.
    ''' </summary>
    Private FieldName As String = String.Empty
    ''' <summary>
    ''' Filled by FillLookup on every request; stays Nothing when the lookup query returns no rows,
    ''' so the indexing in Page_Load then throws and the rest of the load is skipped after logging.
    ''' </summary>
    Private Lookup As Dictionary(Of String, String) = Nothing

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Each stylesheet path is prefixed with the session's SkinPath, so a missing session value
        ' yields root-relative links such as "/css/BizCube.css".
        LitCss.Text = "<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/BizCube.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf &
                "	" &
                "	<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/iContact/iContact.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf &
                "	" &
                "	<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/PDate.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf &
                "	" &
                "	<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/Paging.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf &
                "	" &
                "	<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/tables.css"" type=""text/css"" rel=""stylesheet"">" & vbCrLf &
                "	" &
                "	<LINK href=""" & HttpContext.Current.Session("SkinPath") & "/css/iInvMgmt/iInvMgmt.css"" type=""text/css"" rel=""stylesheet"">"

        Dim MoveDate As String = String.Empty, Remarks As String
        Try
            lblError.Text = ""
            lblError.Visible = True

            ' Read before FillLookup on every request because AddSKU uses it in its quantity-sum
            ' queries.
            MovementID = Request.QueryString("mid")
            FillLookup()

            ' Throws KeyNotFoundException when no "Barcode" key was loaded; the catch below then
            ' logs it and the page header stays unfilled.
            FieldName = Lookup("Barcode")
            ' lblItems keeps its text across postbacks, so the delete button stays enabled after a
            ' scan; lblItems_PreRender re-enables it once a handler writes a new result.
            If Len(lblItems.Text) = 0 Then
                clbtnDelete2.Enabled = False
            End If

            If Not Page.IsPostBack Then
                If Len(MovementID) > 0 Then

                    hMoveID.Value = MovementID

                    Remarks = ""

                    ' Fills MoveDate, hType, Remarks and hMoveIDRef by reference, and writes any
                    ' error text straight into lblError.
                    Call GetMovementMaster(hMoveID.Value, MoveDate, Nothing, Nothing, hType.Value, Remarks, hMoveIDRef.Value, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, lblError.Text)

                    ' A movement with a reference id is treated as a transfer: hType becomes "T"
                    ' whatever type was stored, which sends AddSKU down the double-entry path.
                    If hMoveIDRef.Value <> "" Then
                        ' For an "I" movement both ids go to SwapStr before display.
                        If hType.Value = "I" Then
                            Call SwapStr(hMoveIDRef.Value, hMoveID.Value)
                        End If

                        hType.Value = "T"
                    End If

                    lblMoveID.Text = hMoveID.Value
                    litMoveIdRef.Text = hMoveIDRef.Value
                    div2.Visible = Len(hMoveIDRef.Value) > 0
                    ' Needs a Lookup key for the final type, including "T" for linked movements,
                    ' or this line throws and the date below is not shown.
                    lblMoveType.Text = Lookup(hType.Value)
                    ' CDate throws on an empty or unparsable MoveDate; the catch logs it and
                    ' leaves lblMoveDate blank.
                    lblMoveDate.Text = Format(CDate(MoveDate), "d MMM yyyy")

                End If
            End If
        Catch ex As Exception
            FileLog2("BarcodeInput", "Page_Load", "ex.Message: " & ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Entries longer than five characters are treated as item codes adding one unit; shorter ones
    ''' as a quantity for ViewState("PreviousSKU"). Messages are appended to the ByRef Message.
    ''' </summary>
    Private Sub CreateUpdateScannedItems(ByVal MID As String, ByVal Barcode As String, Optional ByRef RefMid As String = "", Optional ByRef Message As String = "")
        Dim SaveMaster As Boolean
        Dim ExtSKU As String = String.Empty
        Dim ExtDesc As String = String.Empty
        Dim currentQty As Double = 0
        Dim actualQty As Double = 0
        '-1 for source 1 for destination
        Dim rowDirection As Integer = 0

        SaveMaster = True

        If Len(MID) = 0 Then
            Message &= "Unknown MovementID, please double check or contact Software Support."
            Exit Sub
        End If

        ' DataOk checks txtBarcode rather than the Barcode argument, so an empty text box stops
        ' processing even when a barcode was passed in.
        If DataOk(Message) > 0 Then
            Exit Sub
        End If

        'clear here
        lblItems.Text = ""

        Try

            ' The five-character cutoff means a short item code is read as a quantity, and a
            ' quantity of six or more digits is read as a code.
            If Len(Barcode) > 5 Then
                ' Direction is +1 for "I", and for "O" only when a reference movement is given;
                ' otherwise "O" gives -1. Any other type leaves it 0.
                Select Case hfMoveType.Value
                    Case "I"
                        rowDirection = 1
                    Case "O"
                        If Len(MID) > 0 And Len(RefMid) > 0 Then
                            rowDirection = 1
                        Else
                            rowDirection = -1
                        End If
                End Select

                SaveMaster = True

                ' Looks in the movement's existing lines first, so currentQty holds the quantity
                ' already scanned; the item master is only a fallback for items not yet on the
                ' movement.
                GetMovementDetailsByItemCode(MID, Barcode, FieldName, ExtSKU, ExtDesc, currentQty, actualQty, Message)
                If Len(ExtSKU) > 0 Then
                    ViewState("PreviousSKU") = ExtSKU
                Else
                    ' Most arguments are fixed placeholders; only ExtSKU, ExtDesc and Message are
                    ' used afterwards.
                    Call GetItemMasterDetails2(Barcode, FieldName, ExtSKU, ExtDesc, "", 0, 0, 0, 0, "", 0, "", 0, "", "", "", "", "", "", "", "", "", "", "", "", Message)
                    If Len(ExtSKU) > 0 Then
                        ViewState("PreviousSKU") = ExtSKU
                    Else
                        Message = "<li>Error inserting item, Please contact software support.</li>"
                        Call FileLog2("BarcodeInput->CreateUpdateScannedItems->ExtSKU:" & ExtSKU, 0)
                    End If
                End If
            Else
                ' The typed number becomes the signed row quantity. For example "3" on an "O"
                ' movement without a reference gives -3. Assigning the Double to an Integer rounds
                ' fractions.
                Select Case hfMoveType.Value
                    Case "I"
                        ' Multiplying by 1 keeps the sign of the typed value.
                        rowDirection = NZDbl(Barcode, 0) * 1
                    Case "O"
                        If Len(MID) > 0 And Len(RefMid) > 0 Then
                            rowDirection = NZDbl(Barcode, 0) * 1
                        Else
                            rowDirection = NZDbl(Barcode, 0) * -1
                        End If
                End Select

                ' Quantity entries pass SaveMaster False, so only barcode scans ask the save
                ' routine to write the master.
                SaveMaster = False
                ' The previously resolved SKU is looked up again, so a quantity typed before any
                ' scan has no SKU and ends in the error message below.
                GetMovementDetailsByItemCode(MID, NZStr(ViewState("PreviousSKU"), ""), FieldName, ExtSKU, ExtDesc, currentQty, actualQty, Message)
                If Len(ExtSKU) > 0 Then
                    ViewState("PreviousSKU") = ExtSKU
                Else
                    Call GetItemMasterDetails2(NZStr(ViewState("PreviousSKU"), ""), FieldName, ExtSKU, ExtDesc, "", 0, 0, 0, 0, "", 0, "", 0, "", "", "", "", "", "", "", "", "", "", "", "", Message)
                    If Len(ExtSKU) > 0 Then
                        ViewState("PreviousSKU") = ExtSKU
                    Else
                        Message = "<li>Error inserting item, Please contact software support.</li>"
                        Call FileLog2("BarcodeInput->CreateUpdateScannedItems->ExtSKU:" & ExtSKU, 0)
                    End If
                End If
            End If

            ' With a reference id, the row goes through the double-entry routine, passing both
            ' movement ids and the signed direction.
            If Len(MID) > 0 And Len(RefMid) > 0 Then
                If CreateUpdateMovementDetailsDoubleEntry(MID, RefMid, NZStr(ViewState("PreviousSKU"), ""), rowDirection, Nothing, Nothing, SaveMaster, Message) > 0 Then
                    ' For a scan the new figure is shown as |current|+1, e.g. 4 -> 5; for a typed
                    ' quantity the entered amount is shown, e.g. 4 -> 3 after typing 3.
                    lblItems.Text = "<span style='font-size:14px;'>" & IIf(Abs(currentQty) > 0, "Updated", "Added") & " <b>" & ExtDesc & "</b> (SKU:" & ExtSKU & ")<br /> Quantity = " & Abs(currentQty) & " -> <b>" & IIf(Len(Barcode) > 5, Abs(currentQty) + Abs(rowDirection), Abs(rowDirection)) & "</b></span>"
                End If
            Else
                If CreateUpdateMovementDetails(MID, NZStr(ViewState("PreviousSKU"), ""), NZStr(rowDirection, ""), Nothing, Nothing, SaveMaster, Message) > 0 Then
                    lblItems.Text = "<span style='font-size:14px;'>" & IIf(Abs(currentQty) > 0, "Updated", "Added") & " <b>" & ExtDesc & "</b> (SKU:" & ExtSKU & ")<br /> Quantity = " & Abs(currentQty) & " -> <b>" & IIf(Len(Barcode) > 5, Abs(currentQty) + Abs(rowDirection), Abs(rowDirection)) & "</b></span>"
                End If
            End If

        Catch ex As Exception
            Call FileLog2("BarcodeInput->CreateUpdateMovementDetails->Exception:" & ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the box after each entry means the next scan always differs from the previous
    ''' value, so TextChanged fires again even for a repeated code.
    ''' </summary>
    Private Sub txtBarcode_TextChanged(sender As Object, e As EventArgs) Handles txtBarcode.TextChanged
        AddSKU()

        txtBarcode.Text = ""
    End Sub

    ' Enter or the button on an empty box does not raise TextChanged, so it is checked here.
    Private Sub sbtnUpdate_Click(sender As Object, e As EventArgs) Handles sbtnUpdate.Click, btnImHidden.Click
        ' When the posted box is not empty, TextChanged already runs AddSKU, so skipping it here
        ' keeps one post from being processed twice; an empty post reaches DataOk and shows its
        ' prompt.
        If Len(Request.Form(txtBarcode.UniqueID)) = 0 Then AddSKU()
    End Sub

    ''' <summary>
    ''' Resolves the input to a SKU and adds one unit; if no SKU matches, a numeric input becomes
    ''' the quantity for ViewState("LastSKU"). The quantity total is read before and after the write
    ''' to build the result line.
    ''' </summary>
    Private Sub AddSKU()
        If DataOk(lblError.Text) > 0 Then
            Exit Sub
        End If

        Dim ExtSKU As String = String.Empty
        Dim Sql As String = String.Empty
        Dim currentQty As Double = 0
        Dim actualQty As Double = 0
        Dim inputQty As Double = 0

        Try
            'clear here
            lblItems.Text = ""

            ' A numeric entry that happens to match a barcode is taken as that item, not as a
            ' quantity. An ambiguous match returns "" with a message and may still fall through to
            ' the quantity branch.
            ExtSKU = Me.ConvertToSKU(txtBarcode.Text, "Barcode", lblError.Text)
            If Len(ExtSKU) > 0 Then
                ViewState("LastSKU") = ExtSKU
            End If

            ' "T" movements write to both hMoveID and hMoveIDRef through the double-entry routine;
            ' every other type writes to hMoveID alone.
            Select Case hType.Value
                Case "T"
                    If Len(ExtSKU) > 0 Then
                        ' Sums over MovementID from the query string, while the write below
                        ' targets hMoveID.Value; the two are equal unless Page_Load swapped them.
                        Sql = "SELECT SUM(Qty) FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " AND SKU = " & SQLQuotes(ExtSKU, DBType.DBStringN)
                        currentQty = NZDbl(ExecSQLScalar(Sql, 240, False, ""), 0)
                        'update

                        If CreateUpdateMovementDetailsDoubleEntry2(hMoveID.Value, hMoveIDRef.Value, 0, ExtSKU, 1, True, True, 0, "Scanned by barcode", "", lblError.Text) > 0 Then
                            Sql = "SELECT SUM(Qty) FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " AND SKU = " & SQLQuotes(ExtSKU, DBType.DBStringN)
                            actualQty = NZDbl(ExecSQLScalar(Sql, 240, False, ""), 0)
                            ' Abs hides the sign, so an outgoing total going from -2 to -3 is
                            ' shown as "2 -> 3".
                            lblItems.Text = "<span style='font-size:14px;'>" & IIf(Abs(currentQty) > 0, "Updated", "Added") & " <b>1</b> (SKU:" & ExtSKU & ")<br /> Quantity = " & Abs(currentQty) & " -> <b>" & Abs(actualQty) & "</b></span>"
                        End If

                    Else

                        ' Len on a missing ViewState entry is 0, so a quantity typed before any
                        ' successful scan is silently ignored.
                        If Len(ViewState("LastSKU")) > 0 Then
                            ' Non-numeric text that matched no SKU does nothing apart from any
                            ' error ConvertToSKU wrote.
                            If IsNumeric(txtBarcode.Text) Then
                                inputQty = NZDbl(txtBarcode.Text, 0)

                                Sql = "SELECT SUM(Qty) FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " AND SKU = " & SQLQuotes(ViewState("LastSKU"), DBType.DBStringN)
                                currentQty = NZDbl(ExecSQLScalar(Sql, 240, False, ""), 0)

                                If CreateUpdateMovementDetailsDoubleEntry2(hMoveID.Value, hMoveIDRef.Value, 0, ViewState("LastSKU"), NZStr(inputQty, ""), True, True, 0, "Scanned by barcode", "", lblError.Text) > 0 Then
                                    Sql = "SELECT SUM(Qty) FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " AND SKU = " & SQLQuotes(ViewState("LastSKU"), DBType.DBStringN)
                                    actualQty = NZDbl(ExecSQLScalar(Sql, 240, False, ""), 0)

                                    lblItems.Text = "<span style='font-size:14px;'>" & IIf(Abs(currentQty) > 0, "Updated", "Added") & " <b>" & inputQty & "</b> (SKU:" & ViewState("LastSKU") & ")<br /> Quantity = " & Abs(currentQty) & " -> <b>" & Abs(actualQty) & "</b></span>"
                                End If
                            End If
                        End If
                    End If
                ' Same two-step flow as the "T" branch, but through the single-movement routine,
                ' so no reference movement is touched.
                Case Else
                    If Len(ExtSKU) > 0 Then
                        Sql = "SELECT SUM(Qty) FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " AND SKU = " & SQLQuotes(ExtSKU, DBType.DBStringN)
                        currentQty = NZDbl(ExecSQLScalar(Sql, 240, False, ""), 0)
                        'update
                        If iInvMgmt2.CreateUpdateMovementDetails2(hMoveID.Value, 0, ExtSKU, 1, True, True, 0, "Scanned by barcode", "", lblError.Text) > 0 Then
                            Sql = "SELECT SUM(Qty) FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " AND SKU = " & SQLQuotes(ExtSKU, DBType.DBStringN)
                            actualQty = NZDbl(ExecSQLScalar(Sql, 240, False, ""), 0)
                            lblItems.Text = "<span style='font-size:14px;'>" & IIf(Abs(currentQty) > 0, "Updated", "Added") & " <b>1</b> (SKU:" & ExtSKU & ")<br /> Quantity = " & Abs(currentQty) & " -> <b>" & Abs(actualQty) & "</b></span>"
                        End If
                    Else
                        If Len(ViewState("LastSKU")) > 0 Then
                            If IsNumeric(txtBarcode.Text) Then
                                inputQty = NZDbl(txtBarcode.Text, 0)

                                Sql = "SELECT SUM(Qty) FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " AND SKU = " & SQLQuotes(ViewState("LastSKU"), DBType.DBStringN)
                                currentQty = NZDbl(ExecSQLScalar(Sql, 240, False, ""), 0)
                                'update
                                If iInvMgmt2.CreateUpdateMovementDetails2(hMoveID.Value, 0, ViewState("LastSKU"), NZStr(inputQty, ""), True, True, 0, "Scanned by barcode", "", lblError.Text) > 0 Then
                                    Sql = "SELECT SUM(Qty) FROM tblINVMovementDetails WHERE MovementID = " & SQLQuotes(MovementID, DBType.DBStringN) & " AND SKU = " & SQLQuotes(ViewState("LastSKU"), DBType.DBStringN)
                                    actualQty = NZDbl(ExecSQLScalar(Sql, 240, False, ""), 0)
                                    lblItems.Text = "<span style='font-size:14px;'>" & IIf(Abs(currentQty) > 0, "Updated", "Added") & " <b>" & inputQty & "</b> (SKU:" & ViewState("LastSKU") & ")<br /> Quantity = " & Abs(currentQty) & " -> <b>" & Abs(actualQty) & "</b></span>"
                                End If
                            End If
                        End If
                    End If
            End Select
        Catch ex As Exception
            FileLog2("BarcodeInput", "txtBarcode_TextChanged", "ex.Message: " & ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' PreRender runs after the click and text-change handlers, so it sees any result line a
    ''' handler has just written.
    ''' </summary>
    Private Sub lblItems_PreRender(sender As Object, e As EventArgs) Handles lblItems.PreRender
        If Len(lblItems.Text) > 0 Then
            clbtnDelete2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Removes only the SKU stored as LastSKU from the ids shown on the page, which are the values
    ''' after any swap in Page_Load.
    ''' </summary>
    Protected Sub clbtnDelete2_Click(sender As Object, e As EventArgs) Handles clbtnDelete2.Click
        RemoveScannedItem(lblMoveID.Text, NZStr(ViewState("LastSKU"), ""), litMoveIdRef.Text, lblError.Text)
    End Sub

    ''' <summary>
    ''' Uses the double-entry delete when a reference id exists, otherwise deletes by SKU from the
    ''' single movement; errors go to StrError.
    ''' </summary>
    Private Sub RemoveScannedItem(ByVal MID As String, ByVal SKU As String, Optional ByVal RefMid As String = "", Optional ByRef StrError As String = "")

        Try
            ' The double-entry result counts as success when nonzero, while the single delete
            ' needs a positive result.
            If Len(MID) > 0 And Len(RefMid) > 0 Then
                If DeleteMovementDetailsDoubleEntry(MID, RefMid, SKU, StrError) <> 0 Then
                    ' The script reloads this page and its opener so both show the updated lines;
                    ' the fixed key registers it only once per response.
                    ClientScript.RegisterClientScriptBlock(Me.Page.GetType, "ItemRemoved", "<script type='text/javascript'>window.location = window.location; window.opener.location = window.opener.location;</script>")
                End If
            Else
                If DeleteMovementDetailsBySKU(MID, SKU, StrError) > 0 Then
                    ClientScript.RegisterClientScriptBlock(Me.Page.GetType, "ItemRemoved", "<script type='text/javascript'>window.location = window.location; window.opener.location = window.opener.location;</script>")
                End If
            End If
        Catch ex As Exception
            Call FileLog2("BarcodeInput->RemoveScannedItem->Exception:" & ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the SourceType key to a column name through tblINVLookup's FieldRef category, then
    ''' matches Content against that column in tblINVItemMaster. It returns a SKU only for exactly
    ''' one match.
    ''' </summary>
    Private Function ConvertToSKU(ByVal Content As String, ByVal SourceType As String, Optional ByRef strError As String = "") As String
        Dim Sql As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim FieldRef As String = String.Empty
        Dim Count As Integer = 0

        Try
            FieldRef = NZStr(ExecSQLScalar("SELECT [Description] FROM tblINVLookup WHERE LookupCat = 'FieldRef' AND LookupKey = " & SQLQuotes(SourceType, DBType.DBStringN), 240, False, ""), "")
            If Len(FieldRef) > 0 Then
                ' FieldRef is inserted as a column name, so the lookup Description must hold a
                ' valid column of tblINVItemMaster.
                Sql = "SELECT [SKU] FROM [tblINVItemMaster] WHERE " & FieldRef & "=" & SQLQuotes(Content, DBType.DBStringN)
                ExecSQLDR(Sql, dt, 240, False, "")
                Count = dt.Rows.Count
                ' Zero matches return "" without a message, which lets AddSKU treat the input as a
                ' quantity.
                If Count = 1 Then
                    Return NZStr(dt.Rows(0)("SKU"), "")
                ElseIf Count > 1 Then
                    strError = "<li>More than 1 matching SKUs found! Please select item manually!</li>"
                    Return ""
                Else
                    Return ""
                End If
            Else
                strError = "<li>Barcode field configuration wrong! Please contact software support.</li>"
                Return ""
            End If
        Catch ex As Exception
            strError = "<li>Error converting " & SourceType & " to SKU! Please contact software support.</li>"
            Call FileLog2("BarcodeInput>ConvertToSKU()>ex.Message:" & ex.Message, 0)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Movement types and field references share one dictionary, so a key present in both
    ''' categories makes Add throw. The catch then leaves the dictionary only partly filled.
    ''' </summary>
    Private Sub FillLookup()
        Dim Sql As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim dr As DataRow

        Try
            ' The "Barcode" key and the movement-type codes such as "T" must all come from these
            ' two categories.
            Sql = "SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat IN ('MovementType', 'FieldRef')"
            If ExecSQLDR(Sql, dt, 240, False, "") > 0 Then
                Lookup = New Dictionary(Of String, String)
                For Each dr In dt.Rows
                    Lookup.Add(NZStr(dr("LookupKey"), ""), NZStr(dr("Description"), ""))
                Next
            Else
                FileLog2("BarcodeInput->GetMovementTypes->No rows selected, Sql:" & Sql, 0)
            End If
        Catch ex As Exception
            FileLog2("BarcodeInput->GetMovementTypes->Exception:" & ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of problems found and appends one list item per problem to Message. An
    ''' empty text box is the case that stops scanning.
    ''' </summary>
    Private Function DataOk(Optional ByRef Message As String = "") As Integer
        Dim ErrCnt As Integer = 0

        ' Uses the control's current text, so callers passing another value are still judged by
        ' the box.
        If Len(txtBarcode.Text) = 0 Then
            Message &= "<li>Please scan barcode or enter quantity.</li>"
            ErrCnt += 1
        ElseIf Len(txtBarcode.Text) < 0 AndAlso Not IsNumeric(txtBarcode.Text) Then
            Message &= "<li>Please enter numeric value for quantity.</li>"
            ErrCnt += 1
        End If

        Return ErrCnt
    End Function

End Class
