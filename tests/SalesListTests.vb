Imports System.Text.RegularExpressions

''' <summary>
''' Each test works through its own Site session and builds its lists under a fresh NewID prefix, so
''' a search by that prefix returns only that test's rows.
''' </summary>
Public Class SalesListTests
    ''' <summary>Saves a new sales list through SalesListEntry and returns its SLID, found through SalesLists.</summary>
    Private Shared Function CreateList(s As Site, desc As String, Optional priority As String = "1") As String
        s.Get("SalesListEntry.aspx")
        s.Post("btnSave", D("txtDesc", desc, "ddlType", "RT", "txtPriority", priority))
        Assert.Contains("alert('Sales List saved successfully.')", s.Html)
        ListSearch(s, desc)
        ' Reads the SLID from the search-result link whose text is exactly desc. Regex.Escape
        ' keeps desc literal, and the closing < stops a longer description such as desc & "
        ' edited" from matching.
        Dim slid = Regex.Match(s.Html, "SalesListEntry\.aspx\?SLID=(\d+)""[^>]*>" & Regex.Escape(desc) & "<").Groups(1).Value
        ' An empty group means no link matched, so the saved list was not listed.
        Assert.NotEqual("", slid)
        Return slid
    End Function

    ''' <summary>
    ''' Leaves the SalesLists grid, filtered by description, in s.Html for the caller's assertions
    ''' and postbacks.
    ''' </summary>
    Private Shared Sub ListSearch(s As Site, desc As String)
        s.Get("SalesLists.aspx")
        s.Post("btnGenerate", D("txtDesc", desc))
    End Sub

    ''' <summary>
    ''' Returns the full posted name of a control whose name ends in $id, such as a grid row's
    ''' txtUP1, or an empty string if none matches. The $ limits matches to names inside a naming
    ''' container, and id is used as a regex fragment unescaped.
    ''' </summary>
    Private Shared Function Field(s As Site, id As String) As String
        Return Regex.Match(s.Html, "name=""([^""]*\$" & id & ")""").Groups(1).Value
    End Function

    <Fact>
    Public Sub ListSalesListsByPriority()
        Dim s As New Site, n = NewID("T61-")
        CreateList(s, n & " A")
        CreateList(s, n & " B")
        ListSearch(s, n)
        ' Both lists have priority 1, so they are the only two rows under the prefix.
        Assert.Contains("<span id=""lblResultCount"">2</span>", s.Html)
        ' Whitespace is collapsed so that ., which stops at newlines, can span rows. B must come
        ' before A, and the Retail label for type RT must fall between them.
        Assert.Matches(n & " B<.*Retail.*" & n & " A<", Regex.Replace(s.Html, "\s+", " "))
    End Sub

    <Fact>
    Public Sub ShiftChangesPriorityOrder()
        Dim s As New Site, n = NewID("T62-")
        CreateList(s, n & " A")
        CreateList(s, n & " B")
        ListSearch(s, n)
        ' Collects every grid postback target ending in lbnShiftDown or lbnShiftUp, whose quotes
        ' the page encodes as &#39;, and takes the match at the zero-based position row. It reads
        ' s.Html when called, so each call sees the page left by the previous post.
        Dim shift = Function(cmd As String, row As Integer) Regex.Matches(s.Html, "__doPostBack\(&#39;([^&]*lbn" & cmd & ")&#39;")(row).Groups(1).Value
        s.Post(eventTarget:=shift("ShiftDown", 1))
        ' The assertions check only that A and B trade places and then trade back.
        Assert.Matches(n & " A<.*" & n & " B<", Regex.Replace(s.Html, "\s+", " "))
        s.Post(eventTarget:=shift("ShiftUp", 0))
        Assert.Matches(n & " B<.*" & n & " A<", Regex.Replace(s.Html, "\s+", " "))
    End Sub

    <Fact>
    Public Sub ExportSalesLists()
        Dim s As New Site, n = NewID("T63-")
        CreateList(s, n & " A")
        CreateList(s, n & " B")
        ListSearch(s, n)
        ' The export follows the search just run, so it holds the same filtered rows in grid
        ' order.
        Dim body = ReportTests.Export(s, "SLDownload.aspx", "SalesListing_")
        Assert.Matches("<td>\d+</td><td>" & n & " B</td><td>Retail</td>[\s\S]*" & n & " A</td>", body)
        ' The pricing page's column heading must not appear in this export.
        Assert.DoesNotContain("Standard retail prices", body)
    End Sub

    <Fact>
    Public Sub CreateAndEditSalesList()
        Dim s As New Site, n = NewID("T64-")
        ' A blank priority is accepted on save.
        Dim slid = CreateList(s, n, "")
        s.Get("SalesListEntry.aspx?SLID=" & slid)
        Assert.Contains("value=""" & n & """", s.Html)
        ' The active-to date is typed day, month, year.
        s.Post("btnSave", D("txtDesc", n & " edited", "ddlType", "WS", "txtTo", "31 12 2030", "txtTarget", "1|InvAdmin"))
        Assert.Contains("alert('Sales List saved successfully.')", s.Html)
        ' The save response also scripts the hRefresh element.
        Assert.Contains("getElementById('hRefresh')", s.Html)
        ListSearch(s, n)
        ' WS shows as Wholesale, and the date shows as 31 Dec 2030.
        Assert.Matches(n & " edited</a></td><td>Wholesale</td>.*31 Dec 2030", Regex.Replace(s.Html, "\s+", " "))
        s.Get("SalesListEntry.aspx?SLID=" & slid)
        ' Fields reads back the stored value, so the pipe-separated target must survive a save and
        ' reload unchanged.
        Assert.Equal("1|InvAdmin", s.Fields()("txtTarget"))
        ' A at 0 and then B at 0 leaves B at 0 and A at 1; moving B to 1 and back swaps them.
        Dim a = CreateList(s, n & " A", "0"), b = CreateList(s, n & " B", "0")
        ' Each pass reloads B before posting. Post builds the form from the current page, so this
        ' keeps B's other fields as stored and changes only txtPriority.
        For Each p In {"1", "0"}
            s.Get("SalesListEntry.aspx?SLID=" & b)
            s.Post("btnSave", D("txtPriority", p))
            Assert.Contains("alert('Sales List saved successfully.')", s.Html)
            ' A is reloaded after each save to read the priority that B's move gave it.
            s.Get("SalesListEntry.aspx?SLID=" & a)
            Assert.Equal(If(p = "1", "0", "1"), s.Fields()("txtPriority"))
        Next
    End Sub

    <Fact>
    Public Sub SalesListEntryValidation()
        Dim s As New Site
        s.Get("SalesListEntry.aspx")
        ' Sends four faults at once: an empty description, an empty type, a non-numeric priority,
        ' and a to-date of 1 Jan that falls before the from-date of 10 Jan.
        s.Post("btnSave", D("txtDesc", "", "ddlType", "", "txtPriority", "x", "txtFrom", "10 01 2025", "txtTo", "1 01 2025"))
        Assert.Contains("Description is required.", s.Html)
        Assert.Contains("Type is required.", s.Html)
        Assert.Contains("Priority only allows numbers.", s.Html)
        Assert.Contains("Active to date must not be before the active from date.", s.Html)
        ' None of the faults may let the save go through.
        Assert.DoesNotContain("saved successfully", s.Html)
    End Sub

    <Fact>
    Public Sub ComparePricesAndEdit()
        Dim s As New Site, slid = CreateList(s, NewID("T65-"))
        s.Get("SalesListPricing.aspx")
        ' Before any list is chosen, the page only prompts for one.
        Assert.Contains("Please select at least 1 sales list", s.Html)
        s.Post("btnGenerate", D("ddlSL1", slid, "ddlSL2", "1", "txtSKU", "=WN-00001"))
        Assert.Contains(">WN-00001</span>", s.Html)
        ' Choosing list 1 as the second list adds the column headed Standard retail prices.
        Assert.Contains("Standard retail prices</th>", s.Html)
        ' Column 1 is the new list: a unit price of 33 with a DP of 5 is one row update.
        s.Post("btnUpdate", D(Field(s, "txtUP1"), "33", Field(s, "txtDP1"), "5"))
        Assert.Contains("alert('Sales List Pricing update successfully (1 records updated).')", s.Html)
        ' Either attribute order is accepted, and the price comes back with two decimals.
        Assert.Matches("txtUP1"" type=""text"" value=""33.00""|value=""33.00""[^>]*txtUP1", s.Html)
        ' A DP of 150 lies outside the 0 to 100 range and is refused.
        s.Post("btnUpdate", D(Field(s, "txtDP1"), "150"))
        Assert.Contains("must be between 0 and 100.", s.Html)
        ' Clearing a default-list price zeroes the row (GN-00001's price is 0 already).
        s.Post("btnGenerate", D("ddlSL1", slid, "ddlSL2", "1", "txtSKU", "=GN-00001"))
        ' The count of 1 shows that an emptied price counts as an update rather than being
        ' skipped.
        s.Post("btnUpdate", D(Field(s, "txtUP2"), ""))
        Assert.Contains("alert('Sales List Pricing update successfully (1 records updated).')", s.Html)
        ' A refused price keeps the page it was typed on.
        Dim n = NewID("T65-")
        ' Inserts 51 items, SKUs n-0 to n-50 with description n, in one statement that repeats
        ' @p0. This gives the next-page request more rows to move to.
        Sql("INSERT INTO tblINVItemMaster (SKU, Description, Type, UOM, Status) " & String.Join(" UNION ALL ", Enumerable.Range(0, 51).Select(Function(i) "SELECT @p0 + '-" & i & "', @p0, 'WN', 'Each', 'A'")), n)
        ' Filters by description only, on list 1 with no second list.
        s.Post("btnGenerate", D("ddlSL1", "1", "ddlSL2", "0", "txtSKU", "", "txtDescription", n))
        Dim first = Regex.Match(s.Html, "lblSKU[^>]*>([^<]+)<").Groups(1).Value
        Assert.StartsWith(n, first)
        ' The invalid price is typed on page one and posted together with the NextPage request.
        s.Post(changes:=D(Field(s, "txtUP1"), "-1"), eventTarget:="NextPage")
        Assert.Contains("must be > 0.", s.Html)
        ' The same first SKU shows the grid stayed on its page after the refusal.
        Assert.Equal(first, Regex.Match(s.Html, "lblSKU[^>]*>([^<]+)<").Groups(1).Value)
    End Sub

    <Fact>
    Public Sub BulkMarkupOnAList()
        Dim s As New Site, slid = CreateList(s, NewID("T66-"))
        s.Get("SalesListPricing.aspx")
        s.Post("btnGenerate", D("ddlSL1", slid, "txtSKU", "=SP-00001"))
        ' Takes the first numeric cell after the SKU's label. Singleline and the lazy .*? let the
        ' match span lines without running past that cell.
        Dim cost = CDec(Regex.Match(s.Html, ">SP-00001</span>.*?<td class=""n"">([\d.]+)</td>", RegexOptions.Singleline).Groups(1).Value)
        ' Non-numeric markup is refused with a message.
        s.Post("btnMU1", D("txtMU1", "abc"))
        Assert.Contains("Please key in numeric value for markup.", s.Html)
        s.Post("btnMU1", D("txtMU1", "25"))
        Assert.Contains("alert('Sales List Pricing update successfully (1 records updated).')", s.Html)
        ' A 25 percent markup multiplies cost by 1.25 and rounds half away from zero. For example,
        ' a cost of 10.004 becomes 12.505, which shows as 12.51.
        Assert.Contains("value=""" & Math.Round(cost * 1.25D, 2, MidpointRounding.AwayFromZero).ToString("0.00") & """", s.Html)
    End Sub

    <Fact>
    Public Sub ExportItemMasterWithPrices()
        Dim s As New Site, sku = NewID("T67-")
        s.Get("ItemMain.aspx")
        ' The accented description checks that the export keeps characters outside ASCII.
        s.Post("btnSave", D("txtSKU", sku, "txtDescription", "Côtes du Rhône Rosé", "ddlType", "WN", "ddlStatus", "A", "ddlUOM", "750ml", "txtLPC", "10", "txtRRP", "25"))
        s.Get("SalesListPricing.aspx")
        ' The pricing search is narrowed to this SKU so that the export holds only it.
        s.Post("btnGenerate", D("ddlSL1", "1", "txtSKU", "=" & sku))
        Dim body = ReportTests.Export(s, "IMLDownload.aspx", "ItemMasterListing_")
        ' Type WN shows as Wine, and the LPC of 10 shows with four decimals.
        Assert.Contains("<td>" & sku & "</td><td>Wine</td><td>10.0000</td><td>Côtes du Rhône Rosé</td>", body)
        ' The body must end with the closing table tag, with nothing after it.
        Assert.EndsWith("</table>", body.TrimEnd())
        Assert.DoesNotContain("WN-00001", body)
    End Sub
End Class
