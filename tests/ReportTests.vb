Imports System.Text.RegularExpressions

Public Class ReportTests
    ''' <summary>Follows the page's export link (a redirect link button) and checks the download's file name.</summary>
    Friend Shared Function Export(s As Site, page As String, fileStart As String) As String
        ' The link's markup is decoded first, so the single-quoted href can be read with its &
        ' intact.
        Dim m = Regex.Match(System.Web.HttpUtility.HtmlDecode(Regex.Match(s.Html, "<a id=""rlbExport""[^>]*>").Value), "href='([^']+)'")
        Assert.True(m.Success, "no export link on " & s.Url)
        Dim url = m.Groups(1).Value
        ' The link must lead to the given download page with a query string.
        Assert.StartsWith(page & "?", url)
        Dim body = s.Get(url)
        Assert.Equal("application/vnd.ms-excel", s.LastResponse.Content.Headers.ContentType.MediaType)
        ' The file name is the prefix followed by today's date in yyyyMMdd and .xls.
        Assert.Contains("filename=" & fileStart & Format(Now, "yyyyMMdd") & ".xls", s.LastResponse.Content.Headers.GetValues("Content-Disposition").First())
        Return body
    End Function

    <Fact>
    Public Sub StockOnHandListByLocationAndSKU()
        Dim s As New Site
        s.Get("InventoryList.aspx")
        ' Before any filter is set, the page only asks for one.
        Assert.Contains("Location or SKU filters is required.", s.Html)
        ' With a leading =, the SKU filter should match that SKU alone. The check below confirms
        ' that another SKU is absent.
        s.Post("btnGenerate", D("ddlLocation", "1", "txtSKU", "=WN-00001"))
        Assert.Contains("href=""ItemViewer.htm?SKU=WN-00001""", s.Html)
        ' Each row shows the location, the SKU and a stock level of NA, Low or Good.
        Assert.Matches("Main Bar</td><td>.*WN-00001.*</td><td>(NA|Low|Good)</td>", s.Html)
        Assert.DoesNotContain("SP-00001", s.Html)
    End Sub

    <Fact>
    Public Sub StockOnHandExport()
        Dim s As New Site
        s.Get("InventoryList.aspx")
        s.Post("btnGenerate", D("txtSKU", "=SP-00001"))
        Dim body = Export(s, "ILDownload.aspx", "InventoryListing_")
        Assert.Contains("<table", body)
        Assert.Contains("<td>SP-00001</td>", body)
        Assert.DoesNotContain("WN-00001", body)
    End Sub

    <Fact>
    Public Sub MovementReportWithFooterTotals()
        Dim s As New Site
        s.Get("InvMvRpt.aspx")
        ' The page requires a location before it produces a report.
        Assert.Contains("Location is required.", s.Html)
        s.Post("btnGenerate", D("ddlLocation", "2", "txtSKU", "WN-00001"))
        Assert.DoesNotContain("Location is required.", s.Html)
        Assert.Contains("<td>WN-00001</td>", s.Html)
        ' The footer row must contain eight totals, each with two decimals and an optional sign
        ' and thousands separators.
        Assert.Matches("Total</th>(\s*<th[^>]*>-?[\d,]+\.\d\d</th>){8}", s.Html)
    End Sub

    <Fact>
    Public Sub MovementReportExport()
        Dim s As New Site
        s.Get("InvMvRpt.aspx")
        ' Several SKUs are given in one field, separated by commas, together with a start-date
        ' filter.
        s.Post("btnGenerate", D("ddlLocation", "1", "txtSKU", "BR-00001,FD-00001", "txtMinDate", "1 01 2024"))
        Dim body = Export(s, "IMRDownload.aspx", "InvMvRpt_")
        Assert.Contains("<td>BR-00001</td>", body)
        Assert.Contains("<td>FD-00001</td>", body)
        ' The export header names the chosen location.
        Assert.Contains("Location:Main Bar", body)
        ' Without a location the export still answers.
        Assert.Contains("<td>BR-00001</td>", s.Get("IMRDownload.aspx?Location=&SKU=BR-00001"))
    End Sub

    <Fact>
    Public Sub MovementReportByDestinationShowsGoodsOut()
        Dim s As New Site
        s.Get("InvMvRpt.aspx")
        s.Post("btnGenerate", D("ddlLocation", "1", "txtDestination", "Jane Citizen", "txtSKU", "BR-00001"))
        ' With a destination filter, the page warns that the report needs exporting, but it still
        ' lists the matching row.
        Assert.Contains("When destination is specified, you need to export to excel", s.Html)
        Assert.Contains("<td>BR-00001</td>", s.Html)
        Dim body = Export(s, "IMRDownload.aspx", "InvMvRpt_")
        Assert.Contains("<td>BR-00001</td>", body)
    End Sub

    <Fact>
    Public Sub PrintShowsStockAtTheLocation()
        Dim s As New Site
        s.Get("LocationEntry.aspx")
        ' The location name contains a non-ASCII character, which the export check below relies
        ' on.
        Dim name = NewID("Café ")
        s.Post("btnSave", D("ddlType", "WH", "txtName", name, "txtAddress", "1 Test St"))
        ' The new location's ID is read from the txtID field, in either attribute order.
        Dim loc = Regex.Match(s.Html, "name=""txtID""[^>]*value=""(\d+)""|value=""(\d+)""[^>]*name=""txtID""").Groups.Cast(Of Group).Skip(1).First(Function(g) g.Success).Value
        s.Get("ItemMovementOut.aspx")
        s.Post("btnAdd", D(s.FieldName("actb$hfld"), "WN-00001", "txtQty", "3"))
        s.Post("btnAdd", D(s.FieldName("actb$hfld"), "SP-00001", "txtQty", "2"))
        ' This saves a confirmed record at the new location with two lines, so stock is placed
        ' there.
        s.Post("btnUpdate", D("txtMoveID", NewID("PR"), "ddlLocation", loc, "ddlStatus", "C"))
        s.Get("InvMovementRpt.aspx")
        s.Post("btnGenerate", D("ddlLocation", loc))
        ' The print view is embedded as a base64 HTML data URL in the iframe. Decoding it gives
        ' the report page.
        Dim src = Regex.Match(s.Html, "<iframe id=""fmPrintPDF""[^>]*src=""data:text/html;base64,([^""]+)""", RegexOptions.IgnoreCase).Groups(1).Value
        Dim page = Text.Encoding.UTF8.GetString(Convert.FromBase64String(src))
        ' Quantities are printed with four decimals.
        Assert.Contains("<td>WN-00001</td><td>Barossa Shiraz 2019</td><td>3.0000</td>", page)
        Assert.Contains("<td>SP-00001</td><td>Harbour Dry Gin</td><td>2.0000</td>", page)
        ' The export's declared length counts the bytes of the name outside ASCII, so the whole report arrives.
        Dim body = s.Get("IMRDownload.aspx?Location=" & loc & "&SKU=WN-00001")
        Assert.Contains("Location:" & name, body)
        ' If the report ends with its closing table tag, the body was not cut short.
        Assert.EndsWith("</table>", body.TrimEnd())
    End Sub
End Class
