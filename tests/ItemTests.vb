Imports System.Text.RegularExpressions

''' <summary>
''' Covers item maintenance, item images, stock locations, reorder levels, movement history, list
''' pricing and the item master upload. Each case drives the site over HTTP through Site.
''' </summary>
Public Class ItemTests
    ''' <summary>
    ''' These are two fixed image byte arrays. Cases compare downloaded bytes against them to tell
    ''' which upload is being served.
    ''' </summary>
    Private Shared ReadOnly Red As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAFoAAABGCAIAAADD3hS1AAAAbklEQVR42u3QMQ0AAAgDsCmZfynI4sMCT5MqaKblRIEOHTp06NChQ4cOHTp06NChQ4cOHTrQoUOHDh06dOjQoUOHDh06dOjQoUOHDnTo0KFDhw4dOnTo0KFDhw4dOnTo0KEDHTp06NChQ4cOHX8WBDD/2Z6gqdQAAAAASUVORK5CYII=")
    Private Shared ReadOnly Blue As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAFAAAAAoCAIAAADmAupWAAAASklEQVR4nO3PAQkAMAzAsCmZfymXdRmHPlABzeyer5rnB8DAwMDAwMDfBFwPuB5wPeB6wPWA6wHXA64HXA+4HnA94HrA9YDrAde7QmuytddRZ5cAAAAASUVORK5CYII=")

    ''' <summary>Opens ItemMain (new item) and saves it with the given fields; sku "" lets the database number it.</summary>
    Private Shared Function SaveNewItem(s As Site, sku As String, desc As String, Optional type As String = "WN", Optional cost As String = "10") As String
        s.Get("ItemMain.aspx")
        ' Only the fields named here are posted with a change. The returned value is whatever
        ' Site.Post gives back, and callers mostly read s.Html afterwards.
        Return s.Post("btnSave", New Dictionary(Of String, String) From {{"txtSKU", sku}, {"txtDescription", desc}, {"ddlType", type},
            {"ddlStatus", "A"}, {"ddlUOM", "750ml"}, {"txtLPC", cost}, {"txtRRP", "25"}})
    End Function

    Private Shared Function CreateItem(s As Site, Optional type As String = "WN") As String
        Dim sku = NewID("T-")
        SaveNewItem(s, sku, "Test item " & sku, type)
        ' Every case built on CreateItem can assume the item exists.
        Assert.Contains("Item is saved successfully.", s.Html)
        Return sku
    End Function

    ''' <summary>Uploads a file through ImageUpload.aspx (query "SKU=.." or "ImgID=..").</summary>
    Private Shared Sub Upload(s As Site, query As String, file As String, Optional isDefault As Boolean = False)
        s.Get("ImageUpload.aspx?" & query)
        ' The type and name attributes can come in either order, so two alternatives are tried.
        ' Only one of them matches, and the group that did not match is empty, so joining groups 1
        ' and 2 gives the file input's name.
        Dim input = Regex.Match(s.Html, "<input[^>]*type=""file""[^>]*name=""([^""]+)""|<input[^>]*name=""([^""]+)""[^>]*type=""file""")
        Dim ch As New Dictionary(Of String, String)
        ' Ticking the default box is sent as the checkbox value "on" under its full field name.
        If isDefault Then ch(s.FieldName("cbxDefault")) = "on"
        s.Post("btnUpload", ch, files:=New Dictionary(Of String, String) From {{input.Groups(1).Value & input.Groups(2).Value, file}})
    End Sub

    Private Shared Function ImageIds(s As Site, sku As String) As List(Of String)
        s.Get("ItemImages.aspx?SKU=" & Uri.EscapeDataString(sku))
        ' The IDs come from the download links in page order. DeleteImageMovesDefault relies on
        ' this order matching the order of the delete links on the same page.
        Return Regex.Matches(s.Html, "DownloadImage\.aspx\?ImgID=(\d+)&amp;DL=1").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    Private Shared Function Download(s As Site, query As String) As Byte()
        ' The client is called directly so the body is read as raw bytes.
        Dim r = s.Client.GetAsync(Site.Base & "DownloadImage.aspx?" & query).Result
        ' LastResponse is set here so callers can check the Content-Type and Content-Disposition
        ' headers of the download.
        s.LastResponse = r
        Return r.Content.ReadAsByteArrayAsync().Result
    End Function

    Private Shared Function IsPng(b As Byte()) As Boolean
        ' A PNG file begins with byte 0x89 followed by "PNG", so the first two bytes are enough to
        ' tell PNG thumbnails apart from other formats.
        Return b.Length > 8 AndAlso b(0) = &H89 AndAlso b(1) = AscW("P"c)
    End Function

    Private Shared Function IsGif(b As Byte()) As Boolean
        ' Files in GIF format begin with "GIF". The cases use this to recognise the image served
        ' when no real image is found.
        Return b.Length > 6 AndAlso Text.Encoding.ASCII.GetString(b, 0, 3) = "GIF"
    End Function

    <Fact>
    Public Sub ViewerShowsTabsForAnItemAndOnlyTheFirstForANewOne()
        Dim s As New Site, sku = CreateItem(s)
        ' Key=2 selects the images tab, so the frame's src is the images URL with the SKU and Key
        ' query text appended. The other tabs are plain links carrying the same query.
        s.Get("ItemViewer.aspx?SKU=" & sku & "&Key=2")
        Assert.Contains("Item: " & sku, s.Html)
        Assert.Matches("src=""[^""]*/ItemImages\.aspx\?SKU=" & sku & "&amp;Key=2""", s.Html)
        Assert.Matches("href=""[^""]*/ItemMovement\.aspx\?SKU=" & sku & "&amp;Key=2""", s.Html)
        ' Without a SKU, only the ItemMain tab is active and the other tabs render as disabled
        ' spans, so no images link appears.
        s.Get("ItemViewer.aspx")
        Assert.Matches("href=""[^""]*/ItemMain\.aspx""", s.Html)
        Assert.DoesNotContain("ItemImages.aspx", s.Html)
        Assert.Contains("iMLTabDis", s.Html)
        s.Get("ItemViewer.htm?SKU=" & sku)
        ' ItemViewer.htm only forwards its own query string to ItemViewer.aspx through script.
        Assert.Contains("'ItemViewer.aspx' + location.search", s.Html)
    End Sub

    <Fact>
    Public Sub CreateItemWithTypedSku()
        Dim s As New Site, sku = NewID("T-")
        SaveNewItem(s, sku, "Typed " & sku)
        Assert.Contains("alert('Item is saved successfully.')", s.Html)
        Assert.DoesNotContain("Error updating sales list details", s.Html)
        ' After a new item is saved, the page sends the browser to the viewer on the images tab
        ' (Key=2).
        Assert.Contains("ItemViewer.htm?SKU=" & sku & "&Key=2", s.Html)
        s.Get("ItemMain.aspx?SKU=" & sku)
        Assert.Contains("value=""Typed " & sku & """", s.Html)
        Assert.Matches("<option selected=""selected"" value=""WN"">", s.Html)
    End Sub

    <Fact>
    Public Sub CreateItemWithBlankSkuGetsNextNumber()
        Dim s As New Site, desc = NewID("Auto ")
        ' A blank SKU with type SP gets the type prefix and a five-digit number, for example
        ' SP-00012. The SKU is read back from the viewer link because no SKU was typed.
        SaveNewItem(s, "", desc, "SP")
        Assert.Contains("Item is saved successfully.", s.Html)
        Dim sku = Regex.Match(s.Html, "ItemViewer\.htm\?SKU=([^&']+)&Key=2").Groups(1).Value
        Assert.Matches("^SP-\d{5}$", sku)
        Assert.Contains("value=""" & sku & """", s.Html)
        s.Get("ItemMain.aspx?SKU=" & sku)
        Assert.Contains(desc, s.Html)
    End Sub

    <Fact>
    Public Sub EditAndRenameItemDuplicateRefused()
        Dim s As New Site, a = CreateItem(s), b = CreateItem(s), a2 = NewID("R-")
        s.Get("ItemMain.aspx?SKU=" & a)
        ' Posting txtSKU with a new value renames the item. The save message checked next has no
        ' full stop, unlike the one for a new item.
        s.Post("btnSave", New Dictionary(Of String, String) From {{"txtSKU", a2}, {"txtDescription", "Renamed"}, {"txtRRP", "31.5"}})
        Assert.Contains("alert('Item is saved successfully')", s.Html)
        Assert.Contains("ItemViewer.htm?SKU=" & a2, s.Html)
        s.Get("ItemMain.aspx?SKU=" & a2)
        Assert.Contains("value=""Renamed""", s.Html)
        Assert.Contains("31.50", s.Html)
        s.Get("ItemMain.aspx?SKU=" & b)
        ' Renaming b to a2, which already exists, is refused.
        s.Post("btnSave", New Dictionary(Of String, String) From {{"txtSKU", a2}})
        Assert.Contains("SKU already exists.", s.Html)
        s.Get("ItemMain.aspx?SKU=" & b)
        ' After the refused rename, b keeps its original description.
        Assert.Contains("value=""Test item " & b & """", s.Html)
        ' A new item under a SKU that exists is refused.
        SaveNewItem(s, b, "Copy of " & b)
        Assert.DoesNotContain("Item is saved successfully", s.Html)
    End Sub

    <Fact>
    Public Sub EditUserDefinedFields()
        Dim s As New Site, sku = CreateItem(s), note = NewID("Notes ")
        s.Get("ItemMain.aspx?SKU=" & sku)
        ' The user-defined fields are looked up by their full form names through FieldName.
        s.Post("btnSave", New Dictionary(Of String, String) From {{s.FieldName("txtTextM"), note}, {s.FieldName("dpDate"), "2 Mar 2021"}})
        Assert.Contains("Item is saved successfully", s.Html)
        s.Get("ItemMain.aspx?SKU=" & sku)
        Assert.Contains(note & "</textarea>", s.Html)
        Assert.Contains("value=""2 Mar 2021""", s.Html)
        ' Changing the type through its autopostback rebuilds the user-defined fields. Type GN has
        ' no txtTextM field and shows the Wholesale text.
        s.Post(changes:=New Dictionary(Of String, String) From {{"ddlType", "GN"}}, eventTarget:="ddlType")
        Assert.DoesNotContain("txtTextM", s.Html)
        Assert.Contains("Wholesale", s.Html)
    End Sub

    <Fact>
    Public Sub NonNumericCostRefused()
        Dim s As New Site, sku = NewID("T-")
        ' A non-numeric cost and then a blank type must each be refused, and neither may create
        ' the item.
        SaveNewItem(s, sku, "Bad cost", cost:="abc")
        Assert.Contains("Please input numeric values for Last Purchase Cost", s.Html)
        Assert.DoesNotContain("Item is saved", s.Html)
        SaveNewItem(s, sku, "No type", type:="")
        Assert.Contains("Please select Item Type", s.Html)
        Assert.DoesNotContain("Item is saved", s.Html)
        s.Get("ItemViewer.aspx?SKU=" & sku)
        s.Get("ItemMain.aspx?SKU=" & sku)
        ' Nothing is stored under the SKU, so the "Bad cost" description is absent.
        Assert.DoesNotContain("Bad cost", s.Html)
    End Sub

    <Fact>
    Public Sub DeleteItem()
        Dim s As New Site, sku = CreateItem(s)
        s.Get("ItemMain.aspx?SKU=" & sku)
        Assert.Contains("name=""btnDelete""", s.Html)
        ' The delete is sent as an event-target postback. A successful delete alerts and then
        ' closes the top window.
        s.Post(eventTarget:="btnDelete")
        Assert.Contains("alert('Item is deleted successfully.')", s.Html)
        Assert.Contains("top.close()", s.Html)
        s.Get("ItemMain.aspx?SKU=" & sku)
        Assert.DoesNotContain("Test item " & sku, s.Html)
    End Sub

    <Fact>
    Public Sub EditPermissionHidesSaveAndDelete()
        Dim s As New Site, sku = CreateItem(s)
        ' For sample item WN-00001 the page shows Save but not Delete, and the SKU box is
        ' read-only.
        s.Get("ItemMain.aspx?SKU=WN-00001")
        Assert.Contains("name=""btnSave""", s.Html)
        Assert.DoesNotContain("name=""btnDelete""", s.Html)
        Assert.Matches("readonly=""ReadOnly""[^>]*name=""txtSKU""", s.Html)
        ' Both security settings are read first so the Finally block can put them back. That way a
        ' failing assertion does not leave the site without edit rights for other cases.
        Dim admin = s.SecSetting("ADMIN"), editor = s.SecSetting("ITEMEDIT")
        Try
            ' With both settings set to {Nobody}, neither button may render.
            s.SecSetting("ADMIN", "{Nobody}")
            s.SecSetting("ITEMEDIT", "{Nobody}")
            s.Get("ItemMain.aspx?SKU=" & sku)
            Assert.DoesNotContain("name=""btnSave""", s.Html)
            Assert.DoesNotContain("name=""btnDelete""", s.Html)
        Finally
            s.SecSetting("ADMIN", admin)
            s.SecSetting("ITEMEDIT", editor)
        End Try
        s.Get("ItemMain.aspx?SKU=" & sku)
        ' Once the settings are restored, Delete is back for the item created in this case.
        Assert.Contains("name=""btnDelete""", s.Html)
    End Sub

    <Fact>
    Public Sub AddSimilarItemPrefillsTheNewOne()
        Dim s As New Site, sku = CreateItem(s)
        s.Get("ItemMain.aspx?SKU=" & sku)
        ' The "add similar" link carries the item's status, type and UOM, with Supplier=-1.
        Assert.Contains("ItemViewer.htm?Supplier=-1&amp;Status=A&amp;Type=WN&amp;UOM=750ml", s.Html)
        s.Get("ItemViewer.htm?Supplier=-1&Status=I&Type=SP&UOM=700ml")
        s.Get("ItemViewer.aspx?Supplier=-1&Status=I&Type=SP&UOM=700ml")
        ' The frame's src is HTML-encoded, so it is decoded before being requested.
        Dim src = Regex.Match(s.Html, "<iframe[^>]*src=""[^""]*/(ItemMain[^""]+)""").Groups(1).Value
        Assert.Equal("ItemMain.aspx?Supplier=-1&amp;Status=I&amp;Type=SP&amp;UOM=700ml", src)
        s.Get(Net.WebUtility.HtmlDecode(src))
        Assert.Contains("<option selected=""selected"" value=""SP"">", s.Html)
        Assert.Contains("<option selected=""selected"" value=""I"">", s.Html)
        ' Each value passed through ItemViewer ends up selected in the new item's form.
        Assert.Contains("<option selected=""selected"" value=""700ml"">", s.Html)
    End Sub

    <Fact>
    Public Sub ListAndUploadImageWithThumbnails()
        Dim s As New Site, sku = CreateItem(s)
        Assert.Empty(ImageIds(s, sku))
        ' A new item has no images, and the list offers an upload link for its SKU.
        Assert.Contains("No image record found.", s.Html)
        Assert.Contains("ImageUpload.aspx?SKU=" & sku, s.Html)
        Upload(s, "SKU=" & sku, TempFile("label.png", Red))
        ' A plain upload sets the hRefresh field to '1', while an upload marked as default sets it
        ' to '2' (see SetDefaultImage).
        Assert.Contains("getElementById('hRefresh').value = '1'", s.Html)
        Dim ids = ImageIds(s, sku)
        Assert.Single(ids)
        Assert.Contains("label.png", s.Html)
        ' Thumbnail IDs 1 to 3 must each be served as PNG for the new image.
        For Each t In {"1", "2", "3"}
            Assert.True(IsPng(Download(s, "ImgID=" & ids(0) & "&ThumbNailID=" & t)), "thumbnail " & t)
        Next
    End Sub

    <Fact>
    Public Sub DuplicateImageNameRefused()
        Dim s As New Site, sku = CreateItem(s), f = TempFile("same.png", Red)
        Upload(s, "SKU=" & sku, f)
        ' A second upload with the same file name for the same SKU is refused, and the image count
        ' stays at one.
        Upload(s, "SKU=" & sku, f)
        Assert.Contains("Unable to save file as it already existed.", s.Html)
        Assert.Single(ImageIds(s, sku))
    End Sub

    <Fact>
    Public Sub ReplaceImage()
        Dim s As New Site, sku = CreateItem(s)
        Upload(s, "SKU=" & sku, TempFile("old.png", Red))
        Dim id = ImageIds(s, sku)(0), newFile = TempFile("new.png", Blue)
        ' An upload with ImgID replaces that image in place, so the ID stays the same, the bytes
        ' equal the new file and the list shows the new name.
        Upload(s, "ImgID=" & id, newFile)
        Assert.Contains("hRefresh", s.Html)
        Assert.Equal(IO.File.ReadAllBytes(newFile), Download(s, "ImgID=" & id))
        Assert.True(IsPng(Download(s, "ImgID=" & id & "&ThumbNailID=2")))
        Assert.Equal(id, ImageIds(s, sku).Single())
        Assert.Contains("new.png", s.Html)
    End Sub

    <Fact>
    Public Sub SetDefaultImage()
        Dim s As New Site, sku = CreateItem(s)
        Upload(s, "SKU=" & sku, TempFile("a.png", Red), True)
        Assert.Contains("getElementById('hRefresh').value = '2'", s.Html)
        Upload(s, "SKU=" & sku, TempFile("b.png", Blue))
        ' The later upload is taken to have the larger ID.
        Dim ids = ImageIds(s, sku), second = ids.Max(Function(x) CInt(x)).ToString()
        Dim boxes = Regex.Matches(s.Html, "<input[^>]*name=""([^""]*cbxDefault)""[^>]*>").Cast(Of Match).ToList()
        Assert.Equal(2, boxes.Count)
        ' Only the first image is default, so the unchecked box belongs to the other image.
        ' Checking it posts back with that box as the event target.
        Dim unchecked = boxes.First(Function(m) Not m.Value.Contains("checked")).Groups(1).Value
        s.Post(changes:=New Dictionary(Of String, String) From {{unchecked, "on"}}, eventTarget:=unchecked)
        Assert.Contains("hRefresh", s.Html)
        s.Get("ItemMain.aspx?SKU=" & sku)
        ' ItemMain shows thumbnail 3 of the new default image, and the fixed name DEFAULT.JPG
        ' serves that image's bytes.
        Assert.Contains("DownloadImage.aspx?ImgID=" & second & "&amp;ThumbNailID=3", s.Html)
        Assert.Equal(Blue, Download(s, "sku=" & sku & "&fn=DEFAULT.JPG"))
    End Sub

    <Fact>
    Public Sub DeleteImageMovesDefault()
        Dim s As New Site, sku = CreateItem(s)
        Upload(s, "SKU=" & sku, TempFile("a.png", Red))
        Upload(s, "SKU=" & sku, TempFile("b.png", Blue), True)
        ' The delete targets are listed in the same page order as ids, so ids.IndexOf(second)
        ' finds the delete link for the default image.
        Dim ids = ImageIds(s, sku), first = ids.Min(Function(x) CInt(x)).ToString(), second = ids.Max(Function(x) CInt(x)).ToString()
        Dim targets = Regex.Matches(s.Html, "__doPostBack\((?:&#39;|')([^&']*lbnDelete)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
        s.Post(eventTarget:=targets(ids.IndexOf(second)))
        Assert.Equal({first}, ImageIds(s, sku))
        ' The deleted image's ID now serves the GIF fallback, and the default moves to the
        ' remaining image.
        Assert.True(IsGif(Download(s, "ImgID=" & second)))
        s.Get("ItemMain.aspx?SKU=" & sku)
        Assert.Contains("DownloadImage.aspx?ImgID=" & first & "&amp;ThumbNailID=3", s.Html)
    End Sub

    <Fact>
    Public Sub DownloadOrViewImageWithNoImageFallback()
        Dim s As New Site, sku = CreateItem(s), f = TempFile("view.png", Red)
        ' The log file is named after today's date, for example Log_20240131.txt. Counting the
        ' failure lines before and after lets the case check that the downloads add none.
        Dim log = IO.Path.Combine(RunDir, "logs", "Log_" & Format(Today, "yyyyMMdd") & ".txt")
        Dim failures = Function() If(IO.File.Exists(log), Regex.Matches(IO.File.ReadAllText(log), "Exception in WriteFile DL file").Count, 0)
        Dim before = failures()
        Upload(s, "SKU=" & sku, f)
        Dim id = ImageIds(s, sku)(0)
        Assert.Equal(IO.File.ReadAllBytes(f), Download(s, "ImgID=" & id))
        ' A plain download is sent inline, while DL=1 makes it an attachment. Both return the
        ' uploaded bytes.
        Assert.Equal("inline", s.LastResponse.Content.Headers.ContentDisposition.DispositionType)
        Assert.Equal(IO.File.ReadAllBytes(f), Download(s, "ImgID=" & id & "&DL=1"))
        Assert.Equal("attachment", s.LastResponse.Content.Headers.ContentDisposition.DispositionType)
        ' An image can also be fetched by SKU and file name.
        Assert.Equal(IO.File.ReadAllBytes(f), Download(s, "sku=" & sku & "&fn=view.png"))
        ' An unknown image ID, and a DEFAULT.JPG request for an item with no default image, both
        ' get the GIF fallback.
        Assert.True(IsGif(Download(s, "ImgID=99999999")))
        Assert.True(IsGif(Download(s, "sku=" & sku & "&fn=DEFAULT.JPG")))
        ' A download that ends the response is not logged as a failure.
        Assert.Equal(before, failures())
    End Sub

    <Fact>
    Public Sub StockPerLocation()
        Dim s As New Site
        ' Sample item WN-00001 already holds stock at both locations.
        s.Get("ItemLocations.aspx?SKU=WN-00001")
        Assert.Contains("Main Bar", s.Html)
        Assert.Contains("Cellar Warehouse", s.Html)
        s.Post("btnGenerate", New Dictionary(Of String, String) From {{"cbxPending", "on"}, {"cbxSubLocation", "on"}})
        ' The report header names the chosen options, spelled as the page spells them.
        Assert.Contains("Include pending, Split by sub locaton", s.Html)
        Assert.Contains("Cellar Warehouse", s.Html)
        Dim sku = CreateItem(s)
        s.Get("ItemMovementOut.aspx")
        ' Two units of a new item are moved out at location 2 with status C.
        s.Post("btnAdd", D(s.FieldName("actb$hfld"), sku, "txtQty", "2"))
        s.Post("btnUpdate", D("txtMoveID", NewID("IL"), "ddlLocation", "2", "ddlStatus", "C"))
        s.Get("ItemLocations.aspx?SKU=" & sku)
        s.Post("btnGenerate", D("cbxSubLocation", "on"))
        ' With the sub-location split on, a stock line that has no sub-location shows the plain
        ' location name, with no "/" part after it.
        Assert.Contains("Cellar Warehouse<", s.Html)
        Assert.DoesNotContain("Cellar Warehouse/", s.Html)
        ' A cancelled movement holds no stock.
        s.Get("ItemMovementOut.aspx")
        s.Post("btnAdd", D(s.FieldName("actb$hfld"), sku, "txtQty", "5"))
        ' Five units to location 1 with status X are recorded as a cancelled movement, so Main Bar
        ' must not be listed for the item.
        s.Post("btnUpdate", D("txtMoveID", NewID("IL"), "ddlLocation", "1", "ddlStatus", "X"))
        s.Get("ItemLocations.aspx?SKU=" & sku)
        Assert.DoesNotContain("Main Bar", s.Html)
        s.Get("ItemLocations.aspx?SKU=" & CreateItem(s))
        ' An item with no incoming movement gets this message instead of a list.
        Assert.Contains("Item has not been added to any location via incoming movement.", s.Html)
    End Sub

    <Fact>
    Public Sub ReorderLevels()
        Dim s As New Site
        ' The HTML is matched again on every call. Group 1 is the current value and group 2 the
        ' field name of the first reorder box after "Cellar Warehouse".
        Dim box = Function() Regex.Match(s.Html, "Cellar Warehouse.*?value=""([^""]*)""[^>]*name=""([^""]*txtReorderQty)""", RegexOptions.Singleline).Groups
        s.Get("ItemLocations.aspx?SKU=WN-00001")
        For Each v In {"7", "9", "0"}
            ' Each value is posted and then read back from the refreshed page.
            s.Post("btnUpdate", New Dictionary(Of String, String) From {{box()(2).Value, v}})
            Assert.Equal(v, box()(1).Value)
        Next
    End Sub

    <Fact>
    Public Sub MovementHistoryWithTotal()
        Dim s As New Site
        ' The window covers the first quarter of 2024 and lists SI2401-0001 and SO2402-0002 but
        ' not TI2402-0001.
        s.Get("ItemMovement.aspx?SKU=WN-00001&MinDate=2024-01-01&MaxDate=2024-03-31")
        Assert.Contains("Mv: SI2401-0001", s.Html)
        Assert.Contains("Mv: SO2402-0002", s.Html)
        Assert.DoesNotContain("Mv: TI2402-0001", s.Html)
        ' Only the plain right-aligned number cells are summed. The bold total has a <b> tag and
        ' is not matched. The sum formatted as #,##0.00 must equal that total.
        Dim qtys = Regex.Matches(s.Html, "<td align=""right"">([-0-9.,]+)</td>").Cast(Of Match).Sum(Function(m) CDec(m.Groups(1).Value))
        Assert.Equal(qtys.ToString("#,##0.00"), Regex.Match(s.Html, "<td align=""right""><b>([-0-9.,]+)</b>").Groups(1).Value)
        ' Filtering to location 2 switches the history to Cellar Warehouse movements.
        s.Post("btnGenerate", New Dictionary(Of String, String) From {{"ddlLocation", "2"}})
        Assert.Contains("Location: Cellar Warehouse", s.Html)
        Assert.Contains("Mv: SI2401-0002", s.Html)
        Assert.DoesNotContain("Mv: SI2401-0001", s.Html)
    End Sub

    <Fact>
    Public Sub ReplacingAnUnknownImageReportsIt()
        Dim s As New Site
        ' Replacing an image ID that does not exist reports an error and does not set hRefresh.
        Upload(s, "ImgID=99999999", TempFile("x.png", Red))
        Assert.Contains("Error retriving item image info.", s.Html)
        Assert.DoesNotContain("hRefresh", s.Html)
    End Sub

    <Fact>
    Public Sub DefaultListPriceEditUpdatesItemRrp()
        Dim s As New Site, sku = CreateItem(s)
        s.Get("ItemMain.aspx?SKU=" & sku)
        ' The base currency is set first so the check at the end can show it survives the price
        ' edit.
        s.Post("btnSave", New Dictionary(Of String, String) From {{"iddlBaseCurrency", "NZD"}})
        s.Get("SalesListPricing.aspx")
        ' Price list 1 is generated for the item, with "=" placed before the SKU in the filter.
        s.Post("btnGenerate", New Dictionary(Of String, String) From {{"ddlSL1", "1"}, {"txtSKU", "=" & sku}})
        s.Post("btnUpdate", New Dictionary(Of String, String) From {{s.FieldName("txtUP1"), "41"}})
        Assert.DoesNotContain("SKU already exists", s.Html)
        s.Get("ItemMain.aspx?SKU=" & sku)
        ' Editing the price list's unit price to 41 must carry through to the item's RRP, shown as
        ' $41.00.
        Assert.Contains("value=""$41.00""", s.Html)
        Assert.Contains("<option selected=""selected"" value=""NZD"">", s.Html)
    End Sub

    <Fact>
    Public Sub ItemMasterUploadImportsSheetAndRefusesOtherFiles()
        Dim s As New Site, a = NewID("IU"), b = NewID("IU"), c = NewID("IU")
        s.Get("ItemMasterUpload.aspx")
        Dim name = Regex.Match(s.Html, "<input[^>]*type=""file""[^>]*name=""([^""]+)""").Groups(1).Value
        ' A file with a .txt name is refused by its extension before anything is read.
        s.Post("btnUpload", files:=New Dictionary(Of String, String) From {{name, TempFile("items.txt", Blue)}})
        Assert.Contains("Please select an excel file (.xls, .xlsx) to upload.", s.Html)
        ' The third row has no type, so the first import brings in 2 of the 3 rows.
        Dim sheet = TempFile("items.xlsx", Workbook("ItemMaster", {"SKU", "Description", "Type", "UOM", "Status", "LastCost", "RRP", "SupplierName", "Barcode"},
            {a, "Sheet wine " & a, "WN", "750ml", "A", 7.5, 15, "Vine Imports Pty Ltd", "93" & a},
            {b, "Sheet beer " & b, "BR", "375ml", "A", 2, 4, "Vine Imports Pty Ltd", "94" & b},
            {c, "No type", Nothing, "each", "A", 1, 2, "", ""}))
        ' Uploading the same sheet again imports none of the rows, because SKUs a and b now exist.
        For Each expected In {"Imported:2/3 records", "Imported:0/3 records"}
            s.Get("ItemMasterUpload.aspx")
            s.Post("btnUpload", files:=New Dictionary(Of String, String) From {{name, sheet}})
            Assert.Contains(expected, s.Html)
        Next
        s.Get("ItemMain.aspx?SKU=" & a)
        Assert.Contains("Sheet wine " & a, s.Html)
        ' The barcode column is stored and shown on the item form.
        Assert.Contains("value=""93" & a & """", s.Html)
        s.Get("ItemMain.aspx?SKU=" & b)
        Assert.Contains("Sheet beer " & b, s.Html)
        s.Get("ItemMain.aspx?SKU=" & c)
        ' The row without a type was never created.
        Assert.DoesNotContain("No type", s.Html)
    End Sub
End Class
