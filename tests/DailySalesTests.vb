Imports System.Text.RegularExpressions

''' <summary>
''' Each case opens ItemMovementLite.aspx on a date nobody else uses and creates its own items
''' through ItemMain, so cases stay independent even when they run in parallel on one database.
''' </summary>
Public Class DailySalesTests
    ''' <summary>
    ''' System.Random is not thread-safe, and cases can run in parallel, so Open takes a lock on
    ''' this shared instance before each draw.
    ''' </summary>
    Private Shared ReadOnly Rnd As New Random

    ''' <summary>Opens the page on a date of its own (so the day's summary holds only this test's sales).</summary>
    Private Shared Function Open() As Site
        Dim s As New Site
        ' The first GET supplies the form that the date postback below is built from.
        s.Get("ItemMovementLite.aspx")
        ' The date is 1 Jan 2100 plus 0 to 2,499,999 days, which lands roughly between 2100 and
        ' 8944. That range stays under the 9000-12-31 MaxDate used in RemoveDeletesPendingLine.
        ' With the invariant culture it is upper-cased, so 31 extra days gives "1 FEB 2100".
        ' Posting with dteRecDate as the event target triggers the page's date-change postback.
        SyncLock Rnd
            s.Post(Nothing, D("dteRecDate", UCase(New Date(2100, 1, 1).AddDays(Rnd.Next(0, 2500000)).ToString("d MMM yyyy", Globalization.CultureInfo.InvariantCulture))), "dteRecDate")
        End SyncLock
        Return s
    End Function

    ''' <summary>A new item of its own (through ItemMain), so relationships other tests add to the sample items do not matter.</summary>
    Private Shared Function NewItem(uom As String, Optional cost As String = "12.5") As String
        Dim s As New Site, sku = NewID("DS-")
        s.Get("ItemMain.aspx")
        ' Type SP is the type that DailySales rows show as Spirits. The cost defaults to 12.5,
        ' which is where the $12.50 and the -25.00 values in the assertions below come from.
        s.Post("btnSave", D("txtSKU", sku, "txtDescription", "Daily " & sku, "ddlType", "SP", "ddlStatus", "A", "ddlUOM", uom, "txtLPC", cost, "txtRRP", "30"))
        ' This fails at once if the item was not created, rather than later with a confusing grid
        ' mismatch.
        Assert.Contains("Item is saved successfully.", s.Html)
        Return sku
    End Function

    ''' <summary>
    ''' The sale is posted with "sbtnSave" as the event target. AC with size 30 is the ordinary sale
    ''' used by most cases, while HP with a size is used for house pours.
    ''' </summary>
    Private Shared Sub Add(s As Site, sku As String, qty As String, Optional type As String = "AC", Optional size As String = "30")
        s.Post(Nothing, D("iactbItemMaster$actb$hfld", sku, "txtQty", qty, "irblSalesType", type, "iddlSize", size), "sbtnSave")
    End Sub

    Private Shared Function Grid(s As Site, id As String) As String
        ' The lazy match stops at the first </div> after the grid's opening tag, so this assumes
        ' the grid markup holds no nested div.
        Return Regex.Match(s.Html, "<div id=""" & id & """>.*?</div>", RegexOptions.Singleline).Value
    End Function

    Private Shared Function Row(s As Site, id As String, sku As String) As String
        ' The sku is placed into the pattern as written, so it must contain no regex
        ' metacharacters. The match runs from the sku cell up to, but not including, the next row
        ' with an id or the footer row that opens with a colspan cell.
        Return Regex.Match(Grid(s, id), "<td>" & sku & "</td>.*?(?=<tr id=|<tr>\s*<td colspan)", RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub QuickSaleAddsWholeItemToPendingList()
        Dim s = Open(), a = NewItem("Each")
        Add(s, a, "2")
        ' The [.0]* lets the quantity render as 2, 2.0 or 2.00. Spirits is how type SP is shown.
        Assert.Matches("<td>" & a & "</td><td>Daily " & a & "</td><td>Spirits</td><td>2[.0]*</td><td>Each</td><td>\$12.50</td>", Grid(s, "dgItemList"))
        ' A blank SKU and, after that, a blank quantity must each be refused with their own
        ' message.
        Add(s, "", "1")
        Assert.Contains("Missing/Invalid SKU. Please select the item before adding to item list.", s.Html)
        Add(s, a, "")
        Assert.Contains("Please specify quantity for movement.", s.Html)
    End Sub

    <Fact>
    Public Sub HousePourSaleAddsChildSizeItem()
        Dim s = Open(), a = NewItem("700ml")
        ' Picking an "Each" item through the autocomplete's postback target must disable the
        ' second sales-type radio. The assertion depends on the exact attribute order written by
        ' iRadioButtonList.
        s.Post(Nothing, D("iactbItemMaster$actb$hfld", NewItem("Each")), "iactbItemMaster$actb$pb")
        Assert.Contains("<input disabled=""disabled"" id=""irblSalesType_1""", s.Html)
        ' Picking a 700ml item must enable that radio again.
        s.Post(Nothing, D("iactbItemMaster$actb$hfld", a), "iactbItemMaster$actb$pb")
        Assert.DoesNotContain("disabled=""disabled"" id=""irblSalesType_1""", s.Html)
        Add(s, a, "3", "HP", "60")
        ' Three 60ml pours from a 700ml item should give a parent quantity starting with 0.258.
        ' This equals 3 × 0.086, the 60/700 share rounded to three places. The unrounded 180/700
        ' would start with 0.257.
        Assert.Matches("<td>" & a & "</td>(<td>[^<]*</td>){2}<td>0.258", Grid(s, "dgItemList"))
        ' The pour line is a separate row whose SKU begins with the parent's SKU and carries the 3
        ' pours in the 60ml unit. Group 1 captures that child SKU.
        Dim child = Regex.Match(Grid(s, "dgItemList"), "<td>(" & a & "[^<]+)</td>(<td>[^<]*</td>){2}<td>3[.0]*</td><td>60ml</td>")
        Assert.True(child.Success, Grid(s, "dgItemList"))
        Add(s, a, "1", "HP", "60")
        Assert.Contains("<td>" & a & "</td>", Grid(s, "dgItemList"))
        ' A second pour of the same item adds its own child line, so the child SKU now appears
        ' twice.
        Assert.Equal(2, Regex.Matches(Grid(s, "dgItemList"), "<td>" & child.Groups(1).Value & "</td>").Count)
        ' The next movement's pour line shows its own line only, not the confirmed one's.
        Dim dte = s.Fields()("dteRecDate")
        s.Post("btnConfirm")
        s.Get("ItemMovementLite.aspx")
        s.Post(Nothing, D("dteRecDate", dte), "dteRecDate")
        Add(s, a, "1", "HP", "60")
        ' After the confirm and the reopen, only the new pending pour's child line is listed.
        Assert.Equal(1, Regex.Matches(Grid(s, "dgItemList"), "<td>" & child.Groups(1).Value & "</td>").Count)
    End Sub

    <Fact>
    Public Sub RemoveDeletesPendingLine()
        Dim s = Open(), a = NewItem("Each"), b = NewItem("Each")
        Add(s, a, "1")
        Add(s, b, "4")
        ' The remove link's postback target is read from its __doPostBack call, where the quotes
        ' are HTML-encoded as &#39;.
        s.Post(Nothing, Nothing, Regex.Match(Row(s, "dgItemList", a), "__doPostBack\(&#39;([^&]+lbtnRemove)&#39;").Groups(1).Value)
        Assert.DoesNotContain("<td>" & a & "</td>", Grid(s, "dgItemList"))
        Assert.Contains("<td>" & b & "</td>", Grid(s, "dgItemList"))
        ' A house pour's row goes with the pour line its detail table shows.
        Dim p = NewItem("700ml")
        Add(s, p, "3", "HP", "60")
        Dim child = Regex.Match(Grid(s, "dgItemList"), "<td>(" & p & "[^<]+)</td>").Groups(1).Value
        Assert.NotEqual("", child)
        s.Post(Nothing, Nothing, Regex.Match(Row(s, "dgItemList", p), "__doPostBack\(&#39;([^&]+lbtnRemove)&#39;").Groups(1).Value)
        ' The confirm still has item b pending, so the movement is saved even though the pour was
        ' removed.
        s.Post("btnConfirm")
        ' This date window covers every date Open can pick, so any movement of the child SKU would
        ' be listed with an "Mv: " line.
        s.Get("ItemMovement.aspx?SKU=" & child & "&MinDate=2100-01-01&MaxDate=9000-12-31")
        Assert.DoesNotContain("Mv: ", s.Html)
    End Sub

    <Fact>
    Public Sub ConfirmMakesPendingSalesOutgoing()
        Dim s = Open(), a = NewItem("Each")
        Add(s, a, "2")
        s.Post("btnConfirm")
        Assert.DoesNotContain("Unable to update", s.Html)
        ' A successful confirm answers with a script that reloads the page.
        Assert.Contains("window.location = window.location", s.Html)
        ' Confirmed sales are outgoing, so the 2 sold appear in the day's movement list as -2.
        Assert.Matches("Qty</td><td>-2[.0]*</td>", Row(s, "dgMoveList", a))
        Assert.DoesNotContain("<td>" & a & "</td>", Grid(s, "dgItemList"))
    End Sub

    <Fact>
    Public Sub CancelAllRemovesEveryPendingLine()
        Dim s = Open(), a = NewItem("Each"), b = NewItem("Each"), c = NewItem("Each")
        Add(s, a, "1")
        Add(s, b, "2")
        ' The cancel-all button is posted directly as the submitting button.
        s.Post("cbtnRemoveAll")
        Assert.DoesNotContain("Unable to cancel", s.Html)
        ' A line added after the cancel checks that the page still accepts sales and that only the
        ' new line is pending.
        Add(s, c, "1")
        Dim g = Grid(s, "dgItemList")
        Assert.Contains("<td>" & c & "</td>", g)
        Assert.DoesNotContain("<td>" & a & "</td>", g)
        Assert.DoesNotContain("<td>" & b & "</td>", g)
    End Sub

    <Fact>
    Public Sub DailySummaryShowsTotalsAndNegativeBalanceInRed()
        ' Item b costs 2.2, so its 10 units are worth 22. Together with a's 2 × 12.5 = 25, the day
        ' totals -12 units and -47.00 in value, both shown in red because they are negative.
        Dim s = Open(), a = NewItem("Each"), b = NewItem("Each", "2.2")
        Dim dte = s.Fields()("dteRecDate")
        Add(s, a, "2")
        Add(s, b, "10")
        s.Post("btnConfirm")
        s.Get("ItemMovementLite.aspx")
        ' Reopening the date alone leaves the confirmed movements out of dgMoveList. Only the
        ' filter postback at btnFilter lists them.
        s.Post(Nothing, D("dteRecDate", dte), "dteRecDate")
        Assert.DoesNotContain("<td>" & a & "</td>", Grid(s, "dgMoveList"))
        s.Post("btnFilter")
        Assert.Contains("Item movement details for " & dte, s.Html)
        Dim r = Row(s, "dgMoveList", a)
        Assert.Contains("style=""color:red;""", r)
        Assert.Matches("Value</td><td>-25.00</td>", r)
        ' The footer prints quantity and value totals side by side, each wrapped in a red span.
        Assert.Contains("<span style='color:red;'>-12</span> / <span style='color:red;'>-47.00</span>", Grid(s, "dgMoveList"))
    End Sub

    <Fact>
    Public Sub ConfirmWithoutPendingMovementIsRefused()
        ' No sale is added, so the confirm has no pending movement to save.
        Dim s = Open()
        s.Post("btnConfirm")
        Assert.Contains("<li>Unable to update movement master</li>", s.Html)
    End Sub

    <Fact>
    Public Sub ExportSummaryToExcelAndPdf()
        Dim s = Open(), a = NewItem("Each")
        Add(s, a, "2")
        s.Post("btnConfirm")
        ' The export responses replace the current HTML, so the summary page is kept here.
        Dim page = s.Html
        s.Post(Nothing, Nothing, "lbtnExport")
        Assert.Equal("application/vnd.ms-excel", s.LastResponse.Content.Headers.ContentType.MediaType)
        Assert.Contains("<td>" & a & "</td><td>Daily " & a & "</td>", s.Html)
        ' The summary page is restored as the current HTML before the second export postback.
        s.Html = page
        s.Post(Nothing, Nothing, "lbtnPDF")
        Assert.Equal("application/pdf", s.LastResponse.Content.Headers.ContentType.MediaType)
        Assert.StartsWith("%PDF", s.Html)
        ' "(text) Tj" is the PDF text-showing operator, so these checks find the SKU and the
        ' -25.00 value as literal text in the PDF content.
        Assert.Contains("(" & a & ") Tj", s.Html)
        Assert.Contains("-25.00) Tj", s.Html)
    End Sub
End Class
