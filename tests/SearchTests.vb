Imports System.Text.RegularExpressions

''' <summary>
''' The search bar and the result frame are driven as separate Site sessions, joined only by the
''' step id the bar returns.
''' </summary>
Public Class SearchTests
    <Fact>
    Public Sub SearchHostServesBothFramesAndRefusesOutsideAddresses()
        Dim s As New Site
        ' tp names the top frame's page and bp the bottom's; each frame receives the other's
        ' address as a parameter.
        s.Get("Search.aspx?tp=SearchBasic.aspx&bp=SearchResult.aspx")
        ' Either attribute order is accepted.
        Assert.Matches("name=""SearchBar""[^>]*src=""SearchBasic.aspx\?bp=SearchResult.aspx""|src=""SearchBasic.aspx\?bp=SearchResult.aspx""[^>]*name=""SearchBar""", s.Html)
        Assert.Contains("src=""SearchResult.aspx?tp=SearchBasic.aspx""", s.Html)
        ' An address with a query of its own keeps it, and reaches the other frame whole.
        s.Get("Search.aspx?tp=" & Uri.EscapeDataString("SearchBasic.aspx?a=1&b=2") & "&bp=SearchResult.aspx")
        ' In the top frame, the bp parameter is appended with &, and the whole address is
        ' HTML-encoded as &amp;.
        Assert.Contains("src=""SearchBasic.aspx?a=1&amp;b=2&amp;bp=SearchResult.aspx""", s.Html)
        ' The bottom frame receives the top address percent-encoded with lowercase hex.
        Assert.Contains("src=""SearchResult.aspx?tp=SearchBasic.aspx%3fa%3d1%26b%3d2""", s.Html)
        ' An absolute address is dropped, and the top frame falls back to SearchBasic.aspx.
        s.Get("Search.aspx?tp=" & Uri.EscapeDataString("http://example.com/x.aspx"))
        Assert.DoesNotContain("example.com", s.Html)
        Assert.Contains("src=""SearchBasic.aspx?bp=SearchResult.aspx""", s.Html)
    End Sub

    ''' <summary>
    ''' Clears the shortlist first, so the shortlist counts in each test start from 0.
    ''' </summary>
    Private Shared Function Bar() As Site
        Dim s As New Site
        s.Get("SearchBasic.aspx?bp=SearchResult.aspx")
        s.Post(eventTarget:="btnClearSL")
        Return s
    End Function

    ''' <summary>Searches field for text (ddlSearch1); returns the result step id the page sends to the result frame.</summary>
    Private Shared Function Find(s As Site, field As String, text As String, Optional refine As Boolean = False, Optional type As String = "-1") As Integer
        ' rblSearchOptions 2 refines the previous results and 1 starts a new search. ddlType -1 is
        ' the default type passed when no type is given.
        s.Post("btnSearch", New Dictionary(Of String, String) From {{"ddlSearch1", field}, {"txtSearch1", text}, {"ddlType", type}, {"rblSearchOptions", If(refine, "2", "1")}})
        ' The step id is read from the script that loads the result frame. If no match is found,
        ' CInt of an empty string throws, which fails the test.
        Return CInt(Regex.Match(s.Html, "'&csid=(\d+)'").Groups(1).Value)
    End Function

    ''' <summary>
    ''' A new Site with its own cookies opens the result frame for that step id.
    ''' </summary>
    Private Shared Function Results(csid As Integer) As Site
        Dim r As New Site
        r.Get("SearchResult.aspx?bp=SearchResult.aspx&csid=" & csid)
        Return r
    End Function

    ''' <summary>
    ''' Throws if lblSL shows no number.
    ''' </summary>
    Private Shared Function SLCount(s As Site) As Integer
        Return CInt(Regex.Match(s.Html, "id=""lblSL""[^>]*>(\d+)<").Groups(1).Value)
    End Function

    <Fact>
    Public Sub SearchItemsAndRefuseNoCriteria()
        Dim s = Bar(), csid = Find(s, "IM.SKU", "=WN-00001")
        ' The first search in this fresh session is step 1.
        Assert.Equal(1, csid)
        Dim r = Results(csid)
        Assert.Contains("Barossa Shiraz 2019", r.Html)
        Assert.Contains("href=""ItemViewer.htm?SKU=WN-00001""", r.Html)
        Assert.Contains("getElementById('hCSID').value = 1", r.Html)
        ' Both search boxes are sent empty.
        s.Post("btnSearch", New Dictionary(Of String, String) From {{"txtSearch1", ""}, {"txtSearch2", ""}})
        Assert.Contains("alert('Please select a search criteria to perform search')", s.Html)
    End Sub

    <Fact>
    Public Sub RefineSearch()
        Dim s = Bar()
        Find(s, "IM.SKU", "-00001")
        ' Empty text with type SP narrows step 1's results, giving step 2.
        Dim csid = Find(s, "IM.SKU", "", True, "SP")
        Assert.Equal(2, csid)
        Dim r = Results(csid)
        Assert.Contains("Harbour Dry Gin", r.Html)
        Assert.DoesNotContain("Barossa Shiraz", r.Html)
    End Sub

    <Fact>
    Public Sub SaveResultsToShortlist()
        Dim s = Bar()
        Assert.Equal(0, SLCount(s))
        Find(s, "IM.SKU", "=WN-00001")
        s.Post("btnSaveSL")
        Assert.Equal(1, SLCount(s))
        Assert.Contains("id=""dvSLPrint""", s.Html)
    End Sub

    <Fact>
    Public Sub RemoveResultsFromShortlist()
        Dim s = Bar()
        Find(s, "IM.SKU", "-00001")
        s.Post("btnSaveSL")
        Dim n = SLCount(s)
        ' "-00001" matches at least the five sample SKUs WN, SP, BR, FD and GN.
        Assert.True(n >= 5)
        Find(s, "IM.SKU", "=WN-00001")
        s.Post("btnRemoveSL")
        ' Removing the single WN-00001 result lowers the count by exactly one.
        Assert.Equal(n - 1, SLCount(s))
    End Sub

    <Fact>
    Public Sub IntersectShortlist()
        Dim s = Bar()
        Find(s, "IM.SKU", "-00001")
        s.Post("btnSaveSL")
        Find(s, "IM.SKU", "=SP-00001")
        ' Intersecting keeps only shortlisted items that are also in the current results, which
        ' leaves SP-00001.
        s.Post("btnIntersectSL")
        Assert.Equal(1, SLCount(s))
    End Sub

    <Fact>
    Public Sub ViewShortlist()
        Dim s = Bar()
        Find(s, "IM.SKU", "=BR-00001")
        s.Post("btnSaveSL")
        s.Post("btnViewSL")
        ' Viewing the shortlist points the result frame at step 0, which holds the shortlist with
        ' quantity inputs.
        Assert.Contains("'&csid=0'", s.Html)
        Dim r = Results(0)
        Assert.Contains("Pale Ale 375ml", r.Html)
        Assert.Contains("txtQty", r.Html)
        Assert.DoesNotContain("Barossa", r.Html)
    End Sub

    <Fact>
    Public Sub ClearShortlist()
        Dim s = Bar()
        Find(s, "IM.SKU", "=BR-00001")
        s.Post("btnSaveSL")
        Assert.Equal(1, SLCount(s))
        s.Post(eventTarget:="btnClearSL")
        Assert.Equal(0, SLCount(s))
        Assert.DoesNotContain("dvSLPrint", s.Html)
    End Sub

    <Fact>
    Public Sub UpdateShortlistQuantities()
        Dim s = Bar()
        Find(s, "IM.SKU", "=FD-00001")
        s.Post("btnSaveSL")
        Dim r = Results(0)
        ' FieldName resolves the row's prefixed txtQty name, and posting UpdateSL stores the
        ' quantity.
        r.Post(changes:=New Dictionary(Of String, String) From {{r.FieldName("txtQty"), "3"}}, eventTarget:="UpdateSL")
        ' The result frame answers by scripting an UpdateSuccess postback, which the bar session
        ' then posts itself.
        Assert.Contains("__doPostBack('UpdateSuccess','')", r.Html)
        ' The updated item must appear once, not duplicated.
        Assert.Equal(1, Regex.Matches(r.Html, "Salted Nuts").Count)
        Assert.Contains("value=""3""", r.Html)
        s.Post(eventTarget:="UpdateSuccess")
        Assert.Contains("Shortlist updated.", s.Html)
        ' A quantity of 0 removes the item, so the count drops to 0.
        r.Post(changes:=New Dictionary(Of String, String) From {{r.FieldName("txtQty"), "0"}}, eventTarget:="UpdateSL")
        s.Post(eventTarget:="UpdateSuccess")
        Assert.Equal(0, SLCount(s))
    End Sub

    <Fact>
    Public Sub SaveDefaultSearchFields()
        Dim s As New Site
        s.Get("SearchBasic.aspx")
        Assert.Matches("<option[^>]*selected[^>]*value=""IM.SKU""", s.Html)
        ' lbnDefault stores the chosen field and type, and a fresh GET must show them preselected.
        s.Post(changes:=New Dictionary(Of String, String) From {{"ddlSearch1", "IM.Barcode"}, {"ddlType", "SP"}}, eventTarget:="lbnDefault")
        s.Get("SearchBasic.aspx")
        Assert.Matches("<option[^>]*selected[^>]*value=""IM.Barcode""", s.Html)
        Assert.Matches("<option[^>]*selected[^>]*value=""SP""", s.Html)
    End Sub

    <Fact>
    Public Sub PrintBarcodeSheet()
        Dim s = Bar()
        Find(s, "IM.SKU", "=GN-00001")
        s.Post("btnSaveSL")
        s.Post("btnPrint")
        Assert.Contains("window.open(", s.Html)
        Assert.Contains("Barcode sheet", s.Html)
        Assert.Contains("Cocktail Napkins", s.Html)
        ' The sheet's file name holds twelve digits followed by _1.pdf.
        Assert.Matches("Barcode_\d{12}_1\.pdf", s.Html)
    End Sub

    <Fact>
    Public Sub PageThroughResults()
        Dim s As New Site, key = NewID("Pg")
        ' Eleven items share the description key; their two-digit SKU suffixes run from 01 to 11.
        For i = 1 To 11
            s.Get("ItemMain.aspx")
            s.Post("btnSave", New Dictionary(Of String, String) From {{"txtSKU", key & "-" & i.ToString("00")}, {"txtDescription", key & " item"}, {"ddlType", "GN"},
                {"ddlStatus", "A"}, {"ddlUOM", "Each"}, {"txtLPC", "1"}, {"txtRRP", "2"}})
        Next
        s = Bar()
        Dim r = Results(Find(s, "IM.Description", key))
        ' The count is 11, yet the first page stops at -10, so ten rows fit on a page.
        Assert.Contains(">11<", r.Html)
        Assert.Contains(key & "-10", r.Html)
        Assert.DoesNotContain(key & "-11", r.Html)
        r.Post(eventTarget:="NextPage")
        Assert.Contains(key & "-11", r.Html)
        ' The second page holds -11 and no longer holds -01.
        Assert.DoesNotContain(key & "-01", r.Html)
        r.Post(eventTarget:="FirstPage")
        Assert.Contains(key & "-01", r.Html)
    End Sub

    <Fact>
    Public Sub PleaseWaitPage()
        Dim s As New Site
        s.Get("PleaseWait.aspx")
        Assert.Contains("please wait", s.Html)
    End Sub
End Class
