Public Class SearchTests
    <Fact>
    Public Sub SearchHostServesBothFramesAndRefusesOutsideAddresses()
        Dim s As New Site
        s.Get("Search.aspx?tp=SearchBasic.aspx&bp=SearchResult.aspx")
        Assert.Matches("name=""SearchBar""[^>]*src=""SearchBasic.aspx\?bp=SearchResult.aspx""|src=""SearchBasic.aspx\?bp=SearchResult.aspx""[^>]*name=""SearchBar""", s.Html)
        Assert.Contains("src=""SearchResult.aspx?tp=SearchBasic.aspx""", s.Html)
        s.Get("Search.aspx?tp=" & Uri.EscapeDataString("http://example.com/x.aspx"))
        Assert.DoesNotContain("example.com", s.Html)
        Assert.Contains("src=""SearchBasic.aspx?bp=SearchResult.aspx""", s.Html)
    End Sub
End Class
