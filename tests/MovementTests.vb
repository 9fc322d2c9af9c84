Imports System.Text.RegularExpressions

Public Class MovementTests
    ''' <summary>Saves a new header through MoveMain with a typed ID; returns the stored ID (suffixed -S&lt;type&gt; or -TO).</summary>
    Private Shared Function CreateMovement(s As Site, type As String, status As String, Optional loc As String = "1", Optional extra As Dictionary(Of String, String) = Nothing) As String
        Dim id = NewID("MT")
        s.Get("MoveMain.aspx")
        s.Post(Nothing, D("ddlType", type), "ddlType")
        Dim f = D("txtMoveID", id, "ddlLocation", loc, "ddlStatus", status)
        If extra IsNot Nothing Then
            ' Extra fields are written over the base form, so a caller can replace the location or
            ' status as well as add new fields such as ddlDestLocation.
            For Each kv In extra : f(kv.Key) = kv.Value : Next
        End If
        s.Post("btnUpdate", f)
        Assert.Contains("Movement record saved successfully.", s.Html)
        ' The returned ID matches what the page stores. For example, type "O" turns MT123 into
        ' MT123-SO, and type "T" gives the outgoing side MT123-TO.
        Return id & If(type = "T", "-TO", "-S" & type)
    End Function

    Private Shared Function Name(s As Site, id As String) As String
        ' Grid and picker controls render with container prefixes, so this returns the first full
        ' name attribute that ends with the given ID. For "txtDgQty" that could be something like
        ' dg$ctl02$txtDgQty. If nothing matches, the result is an empty string.
        Return Regex.Match(s.Html, "name=""([^""]*" & Regex.Escape(id) & ")""").Groups(1).Value
    End Function

    ''' <summary>Asserts the quantity of the one line on each side of a transfer.</summary>
    Private Shared Sub AssertBothSides(s As Site, id As String, qty As Double)
        ' A transfer is stored as two records: the outgoing -TO record and a matching -TI record.
        ' Each is loaded and must hold exactly this quantity.
        For Each m In {id, id.Replace("-TO", "-TI")}
            s.Get("ItemMovementOut.aspx?MoveID=" & m)
            Assert.Equal(qty, CDbl(s.Fields()(Name(s, "txtDgQty"))))
        Next
    End Sub

    ''' <summary>Posts a file to the movement's upload page.</summary>
    Private Shared Sub Upload(s As Site, id As String, file As String)
        s.Get("UploadMovement.aspx?MID=" & id)
        ' The file goes under whatever name the page gives its file input, so the test does not
        ' depend on the control's rendered name.
        s.Post("btnUpload", files:=D(FileField(s), file))
    End Sub

    Private Shared Function FileField(s As Site) As String
        ' The two alternatives cover name appearing before or after type. Only one capture group
        ' succeeds, and Skip(1) passes over group 0, which is the whole match. If the page has no
        ' file input, First throws.
        Return Regex.Match(s.Html, "<input[^>]*type=""file""[^>]*name=""([^""]+)""|<input[^>]*name=""([^""]+)""[^>]*type=""file""").Groups.Cast(Of Group)().Skip(1).First(Function(g) g.Success).Value
    End Function

    <Fact>
    Public Sub ListMovementsFiltersByIDAndLinksToViewer()
        Dim s As New Site, id = CreateMovement(s, "O", "P")
        s.Get("MovementList.aspx")
        s.Post("btnGenerate", D("txtMoveID", id))
        Assert.Contains("MovementViewer.htm?MoveID=" & id, s.Html)
        ' Status "P" is expected to be shown as the word "Pending" in the list.
        Assert.Contains("Pending", s.Html)
        ' NewID makes the ID unique, so filtering on it must yield exactly one row.
        Assert.Matches("lblResultCount""[^>]*>1<", s.Html)
    End Sub

    <Fact>
    Public Sub ExportMovementsGivesSpreadsheetOfTheFilteredList()
        Dim s As New Site, id = CreateMovement(s, "I", "P")
        s.Get("MovementList.aspx")
        s.Post("btnGenerate", D("txtMoveID", id))
        ' The pattern stops at a quote or an ampersand. The equality check therefore proves the
        ' link's query starts with MoveID and carries only that ID before any further parameter.
        Dim url = Regex.Match(s.Html, "MLDownload\.aspx\?[^'&]*").Value
        Assert.Equal("MLDownload.aspx?MoveID=" & id, url)
        s.Get(url)
        ' The download name is built from today's date, for example MovementListing_ followed by
        ' yyyyMMdd and .xls.
        Assert.Equal("MovementListing_" & Now.ToString("yyyyMMdd") & ".xls", s.LastResponse.Content.Headers.ContentDisposition.FileName)
        ' The ID must appear exactly once, so the export holds only the filtered record.
        Assert.Equal(1, Regex.Matches(s.Html, id).Count)
        Assert.Contains("Incoming", s.Html)
    End Sub

    <Fact>
    Public Sub CreateHeaderOpensViewerWithItemsTab()
        Dim s As New Site, id = NewID("MT")
        s.Get("MoveMain.aspx")
        s.Post(Nothing, D("ddlType", "O"), "ddlType")
        ' The location is blank and the role is 3, so this first save must be refused.
        s.Post("btnUpdate", D("txtMoveID", id, "ddlLocation", "", "ddlStatus", "P", "txtRefID", "INV-" & id, "txtRoleID$ddl", "3"))
        Assert.DoesNotContain("saved successfully", s.Html)
        ' Only the location is sent this time. The reference and role entered above must survive
        ' in the re-rendered form, as the reload below checks.
        s.Post("btnUpdate", D("ddlLocation", "1"))
        Assert.Contains("alert('Movement record saved successfully.')", s.Html)
        ' After a save, the viewer link uses the suffixed ID with Key=2.
        Assert.Contains("MovementViewer.htm?MoveID=" & id & "-SO&Key=2", s.Html)
        s.Get("MoveMain.aspx?MoveID=" & id & "-SO")
        Assert.Contains("value=""INV-" & id & """", s.Html)
        ' The stored type comes back selected in the type dropdown.
        Assert.Matches("<option selected=""selected"" value=""O""", s.Html)
        ' A typed ID that carries its type's suffix keeps it once.
        s.Get("MoveMain.aspx")
        s.Post(Nothing, D("ddlType", "O"), "ddlType")
        ' Here the typed ID already ends in -SO, so the saved ID must not become ...B-SO-SO.
        s.Post("btnUpdate", D("txtMoveID", id & "B-SO", "ddlLocation", "1", "ddlStatus", "P"))
        Assert.Contains("MovementViewer.htm?MoveID=" & id & "B-SO&Key=2", s.Html)
    End Sub

    <Fact>
    Public Sub RecipientFillsAddress()
        Dim s As New Site
        s.Get("MoveMain.aspx")
        s.Post(Nothing, D("ddlType", "O"), "ddlType")
        ' Choosing recipient 3 posts back through the role picker's dropdown, which should fill
        ' the address box.
        s.Post(Nothing, D("txtRoleID$ddl", "3"), "txtRoleID$ddl")
        ' The match takes the textarea's opening tag and its text up to the next tag.
        Assert.Contains("8 Park Ave", Regex.Match(s.Html, "<textarea[^>]*txtAddress[^>]*>[^<]*").Value)
    End Sub

    <Fact>
    Public Sub CreateTransferWritesLinkedRecords()
        Dim s As New Site
        Dim id = NewID("MT")
        s.Get("MoveMain.aspx")
        s.Post(Nothing, D("ddlType", "T"), "ddlType")
        ' This transfer goes from location 2 to location 1. The header page must show both the
        ' incoming ID and the destination.
        s.Post("btnUpdate", D("txtMoveID", id, "ddlLocation", "2", "ddlDestLocation", "1", "ddlStatus", "P"))
        Assert.Contains("Movement record saved successfully.", s.Html)
        s.Get("MoveMain.aspx?MoveID=" & id & "-TO")
        Assert.Contains(id & "-TI", s.Html)
        ' The destination list must begin with a blank option, followed by any numbered options,
        ' and then option 1 selected.
        Assert.Matches("ddlDestLocation""[^>]*>\s*<option value=""""[^>]*>[^<]*</option>(\s*<option value=""\d+"">[^<]*</option>)*\s*<option selected=""selected"" value=""1""", s.Html)
        s.Get("MovementList.aspx")
        ' The trailing % lets one filter match both the -TO and the -TI record, so both transfer
        ' labels are listed.
        s.Post("btnGenerate", D("txtMoveID", id & "%"))
        Assert.Contains("Transfer Outgoing", s.Html)
        Assert.Contains("Transfer Incoming", s.Html)
    End Sub

    <Fact>
    Public Sub EditPendingHeaderUpdatesAndReloadsSubLocation()
        Dim s As New Site, id = CreateMovement(s, "I", "P")
        s.Get("MoveMain.aspx?MoveID=" & id)
        ' An existing pending record offers an Update button.
        Assert.Contains("value=""Update""", s.Html)
        ' Only remarks and sub-location are posted. The reload checks that both were stored.
        s.Post("btnUpdate", D("txtRemarks", "checked " & id, "txtSubLocation", "Shelf 4"))
        Assert.Contains("Movement record updated successfully.", s.Html)
        s.Get("MoveMain.aspx?MoveID=" & id)
        Assert.Contains("checked " & id, s.Html)
        Assert.Contains("value=""Shelf 4""", s.Html)
    End Sub

    <Fact>
    Public Sub ConfirmedHeaderIsEditableOnlyForInventoryAdmin()
        ' The configured login (1) holds the InvAdmin role named by InventorySecSetting/ADMIN.
        Dim s As New Site, id = CreateMovement(s, "I", "C")
        s.Get("MoveMain.aspx?MoveID=" & id)
        ' While the login holds the admin role, the reference field of a confirmed record has no
        ' readonly attribute.
        Assert.DoesNotContain("readonly", Regex.Match(s.Html, "<input[^>]*name=""txtRefID""[^>]*>").Value)
        s.Post("btnUpdate", D("txtRefID", "A-" & id))
        Assert.Contains("Movement record updated successfully.", s.Html)
        ' The current setting is kept so that Finally can put it back even when an assertion
        ' fails. Without that, later tests would run without the admin role.
        Dim admin = s.SecSetting("ADMIN")
        Try
            ' With the admin setting naming a role this login does not hold, the confirmed record
            ' must become readonly and lose its Update button.
            s.SecSetting("ADMIN", "{Nobody}")
            s.Get("MoveMain.aspx?MoveID=" & id)
            Assert.Contains("readonly", Regex.Match(s.Html, "<input[^>]*name=""txtRefID""[^>]*>").Value)
            Assert.DoesNotContain("name=""btnUpdate""", s.Html)
        Finally
            s.SecSetting("ADMIN", admin)
        End Try
    End Sub

    <Fact>
    Public Sub ViewerShowsMovementTabs()
        Dim s As New Site, id = CreateMovement(s, "I", "P")
        s.Get("MovementViewer.aspx?MoveID=" & id & "&Key=2")
        ' The tab link to the header page keeps Key and is HTML-encoded, so the & appears as
        ' &amp;.
        Assert.Contains("MoveMain.aspx?MoveID=" & id & "&amp;Key=2", s.Html)
        Assert.Matches("src=""[^""]*ItemMovementOut.aspx\?MoveID=" & id, s.Html)
        ' Without a MoveID, the viewer renders its tabs with the disabled class.
        s.Get("MovementViewer.aspx")
        Assert.Contains("iMLTabDis", s.Html)
        s.Get("MovementViewer.htm?MoveID=" & id)
        ' The .htm page only forwards its own query string to the .aspx viewer.
        Assert.Contains("'MovementViewer.aspx' + location.search", s.Html)
    End Sub

    <Fact>
    Public Sub EnterMovementWithLinesThenEditIt()
        Dim s As New Site, id = NewID("MT")
        s.Get("ItemMovementOut.aspx")
        ' Lines can be added before any header exists. The picker's hidden field carries the SKU,
        ' and the item's name must appear in the grid.
        s.Post("btnAdd", D(Name(s, "actb$hfld"), "WN-00001", "txtQty", "3"))
        Assert.Contains("Barossa Shiraz 2019", s.Html)
        s.Post("btnUpdate", D("txtMoveID", id, "ddlLocation", "1", "ddlStatus", "P", "txtRefID", "R-" & id, "txtOrderNo", "O-" & id))
        Assert.Contains("Movement record saved successfully.", s.Html)
        ' A header saved from this page without a type is reloaded as an incoming record, using
        ' the -SI suffix.
        s.Get("ItemMovementOut.aspx?MoveID=" & id & "-SI")
        Assert.Equal("R-" & id, s.Fields()("txtRefID"))
        Assert.Equal("O-" & id, s.Fields()("txtOrderNo"))
        Dim qty = Name(s, "txtDgQty")
        Assert.Equal(3.0, CDbl(s.Fields()(qty)))
        ' The grid quantity is changed from 3 to 5 through the same Update button.
        s.Post("btnUpdate", D(qty, "5"))
        Assert.Contains("Movement record saved successfully.", s.Html)
        s.Get("ItemMovementOut.aspx?MoveID=" & id & "-SI")
        Assert.Equal(5.0, CDbl(s.Fields()(qty)))
        s.Get("MovementList.aspx")
        s.Post("btnGenerate", D("txtMoveID", id & "%"))
        ' The filter with % still finds one record, so editing did not create a second header.
        Assert.Matches("lblResultCount""[^>]*>1<", s.Html)
    End Sub

    <Fact>
    Public Sub ScanBarcodeThenQuantityThenRemoveLastScan()
        Dim s As New Site, id = CreateMovement(s, "I", "P")
        s.Get("BarcodeInput.aspx?mid=" & id)
        ' Posting the barcode field as the event target acts like a scan. The first scan adds the
        ' item with quantity 0 -> 1.
        s.Post(Nothing, D("txtBarcode", "9300000000042"), "txtBarcode")
        Assert.Contains("Added <b>1</b> (SKU:FD-00001)<br /> Quantity = 0 -> <b>1</b>", s.Html)
        ' A short number entered after a scan is added to the last scanned item: 1 + 4 gives 5.
        s.Post(Nothing, D("txtBarcode", "4"), "txtBarcode")
        Assert.Contains("Updated <b>4</b> (SKU:FD-00001)<br /> Quantity = 1 -> <b>5</b>", s.Html)
        ' Removing the last scan reloads the opener and takes the line off the movement.
        s.Post("clbtnDelete2")
        Assert.Contains("window.opener.location = window.opener.location", s.Html)
        s.Get("ItemMovementOut.aspx?MoveID=" & id)
        Assert.DoesNotContain("FD-00001", s.Html)
        ' On a transfer, a quantity beyond the source's stock changes neither line.
        id = CreateMovement(s, "T", "P", "1", D("ddlDestLocation", "2"))
        s.Get("BarcodeInput.aspx?mid=" & id)
        s.Post(Nothing, D("txtBarcode", "9300000000042"), "txtBarcode")
        ' The large quantity exceeds the source location's stock. Both sides must keep the 1 from
        ' the scan.
        s.Post(Nothing, D("txtBarcode", "99999"), "txtBarcode")
        Assert.Contains("Not enough stock of FD-00001", s.Html)
        AssertBothSides(s, id, 1.0)
    End Sub

    <Fact>
    Public Sub ScanWithEmptyInputAsksForBarcode()
        Dim s As New Site, id = CreateMovement(s, "I", "P")
        s.Get("BarcodeInput.aspx?mid=" & id)
        ' An empty value posted through the update button raises a validation message instead of a
        ' scan.
        s.Post("sbtnUpdate", D("txtBarcode", ""))
        Assert.Contains("<li>Please scan barcode or enter quantity.</li>", s.Html)
    End Sub

    <Fact>
    Public Sub UploadSheetAddsItsLinesToTheMovement()
        Dim s As New Site, id = CreateMovement(s, "I", "P")
        Dim columns = {"LocationID", "SKU", "Quantity", "Remarks"}
        ' A .csv file is refused by its extension before its content is read.
        Upload(s, id, TempFile("lines.csv", Text.Encoding.UTF8.GetBytes(String.Join(",", columns))))
        Assert.Contains("<li>Please select an excel file (.xls, .xlsx) to upload.</li>", s.Html)
        ' The sheet has only three of the four columns. The message names the sheet in its
        ' [Sheet1$] form.
        Upload(s, id, TempFile("lines.xlsx", Workbook("Sheet1", columns.Take(3).ToArray(), {1, "WN-00001", 3})))
        Assert.Contains("Import file is missing the 'Remarks' column in [Sheet1$], please check!", s.Html)
        ' The third row has no SKU. The result of 2/2 shows that this row is left out of both
        ' counts.
        Upload(s, id, TempFile("lines.xlsx", Workbook("Sheet1", columns, {1, "SP-00001", 3, "a"}, {1, "BR-00001", 2, "b"}, {1, Nothing, 5, "c"})))
        Assert.Contains("Imported 2/2 records.", s.Html)
        ' Reloading the page shows the import's state.
        s.Get("UploadMovement.aspx?MID=" & id)
        Assert.Contains("Imported 2/2 records.", s.Html)
        s.Get("ItemMovementOut.aspx?MoveID=" & id)
        ' The grid quantities must match the two imported rows in order, 3 and then 2.
        Assert.Equal({3.0, 2.0}, s.Fields().Where(Function(f) f.Key.EndsWith("txtDgQty")).Select(Function(f) CDbl(f.Value)))
        ' A transfer gets both of its sides, as a scan does.
        id = CreateMovement(s, "T", "P", "1", D("ddlDestLocation", "2"))
        ' The extension check accepts upper-case .XLSX.
        Upload(s, id, TempFile("LINES.XLSX", Workbook("Sheet1", columns, {1, "SP-00001", 4, "t"})))
        Assert.Contains("Imported 1/1 records.", s.Html)
        AssertBothSides(s, id, 4.0)
    End Sub

    <Fact>
    Public Sub UploadsToTwoMovementsAtOnceKeepTheirOwnLines()
        ' Two Site sessions each own one movement, so each upload runs under its own session.
        Dim s As New Site, t As New Site, a = CreateMovement(s, "I", "P"), b = CreateMovement(t, "I", "P")
        Dim columns = {"LocationID", "SKU", "Quantity", "Remarks"}
        Dim fa = TempFile("a.xlsx", Workbook("Sheet1", columns, {1, "SP-00001", 3, "a"})), fb = TempFile("b.xlsx", Workbook("Sheet1", columns, {1, "BR-00001", 4, "b"}))
        s.Get("UploadMovement.aspx?MID=" & a)
        t.Get("UploadMovement.aspx?MID=" & b)
        ' Both uploads run at once. Each movement must end with only its own SKU.
        Task.WaitAll(Task.Run(Sub() s.Post("btnUpload", files:=D(FileField(s), fa))), Task.Run(Sub() t.Post("btnUpload", files:=D(FileField(t), fb))))
        ' Each tuple holds the session, its movement, the SKU it must show and the SKU it must not
        ' show.
        For Each m In {(s, a, "SP-00001", "BR-00001"), (t, b, "BR-00001", "SP-00001")}
            Assert.Contains("Imported 1/1 records.", m.Item1.Html)
            m.Item1.Get("ItemMovementOut.aspx?MoveID=" & m.Item2)
            Assert.Contains(m.Item3, m.Item1.Html)
            Assert.DoesNotContain(m.Item4, m.Item1.Html)
        Next
    End Sub

    <Fact>
    Public Sub DownloadStockInHandAtMovementLocation()
        Dim s As New Site, id = CreateMovement(s, "I", "P")
        s.Get("UploadMovement.aspx?MID=" & id)
        ' The download link is a postback with no button. The stock list comes from the movement's
        ' location "1".
        s.Post(Nothing, Nothing, "lbnDownload")
        Assert.Equal("StockInHand.xls", s.LastResponse.Content.Headers.ContentDisposition.FileName)
        Assert.Contains("<th>SKU</th>", s.Html)
        Assert.Contains("<td>WN-00001</td>", s.Html)
    End Sub

    <Fact>
    Public Sub MovementImportShowsFileNameAndExtension()
        Dim s As New Site
        s.Get("MovementImport.aspx")
        s.Post("btnImport", files:=D(FileField(s), TempFile("stock.csv", Text.Encoding.UTF8.GetBytes("SKU"))))
        ' The import page echoes back the uploaded name and its extension.
        Assert.Contains("<li>infilename: stock.csv>extension: .csv</li>", s.Html)
    End Sub
End Class
