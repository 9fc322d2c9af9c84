Imports System.Net.Http
Imports System.Text.RegularExpressions

Public Class RelationshipTests
    ''' <summary>
    ''' This relative path leads to the relationship popup. Callers append the SKU and then the add
    ''' and mode options.
    ''' </summary>
    Private Const Add As String = "../ItemRelationship/AddRelatedItem.aspx?SKU="

    ''' <summary>Adds a child item of Parent through the Add Child popup and returns its new SKU.</summary>
    Private Shared Function NewChild(s As Site, Parent As String, Optional UOM As String = "750ml", Optional Qty As String = "1") As String
        ' The parent's page is captured before the add, so the child created here can be told
        ' apart from earlier ones.
        Dim before = s.Get("RelatedItems.aspx?SKU=" & Parent)
        s.Get(Add & Parent & "&add=chd&mode=new")
        ' FieldName resolves the full control names inside the popup.
        s.Post("sbAddChild", New Dictionary(Of String, String) From {{s.FieldName("txtQty"), Qty}, {s.FieldName("ddlChildUOM"), UOM}})
        ' A popup that closes itself signals that the save worked.
        Assert.Contains("self.close()", s.Html)
        s.Get("RelatedItems.aspx?SKU=" & Parent)
        ' Child SKUs take the form parent-number. The first one not already shown as a cell before
        ' the add is the new child; for example, with GN-00001-1 already present, a new GN-00001-2
        ' is picked. If there is no new one, First throws.
        Dim sku = Regex.Matches(s.Html, Regex.Escape(Parent) & "-\d+").Cast(Of Match).Select(Function(m) m.Value).First(Function(v) Not before.Contains(">" & v & "<"))
        Return sku
    End Function

    Private Shared Function PostBackTarget(s As Site, pattern As String) As String
        ' The target is accepted in both quoting forms, a plain quote or &#39;. The pattern is
        ' inserted as a regex, so callers escape $ themselves.
        Dim m = Regex.Match(s.Html, "__doPostBack\((?:'|&#39;)(" & pattern & ")(?:'|&#39;)")
        Assert.True(m.Success, "no " & pattern)
        Return m.Groups(1).Value
    End Function

    <Fact>
    Public Sub ViewShowsParentAndChildGridsOrNoneFound()
        Dim s As New Site
        ' A random SKU matches nothing, so both grids show their empty messages.
        s.Get("RelatedItems.aspx?SKU=NONE-" & Guid.NewGuid.ToString("N"))
        Assert.Contains("No related child items found", s.Html)
        Assert.Contains("No related parent items found", s.Html)
        Dim c = NewChild(s, "GN-00001")
        s.Get("RelatedItems.aspx?SKU=" & c)
        ' The child's page lists the parent it was made from and has no children of its own.
        Assert.Contains(">GN-00001<", s.Html)
        Assert.Contains("No related child items found", s.Html)
        Assert.DoesNotContain("No related parent items found", s.Html)
    End Sub

    <Fact>
    Public Sub AddRelationshipThroughPopupAndRefuseDuplicate()
        Dim s As New Site, c = NewChild(s, "GN-00001")
        ' The same relationship is added twice. The second attempt must be refused.
        For i = 1 To 2
            s.Get(Add & c & "&add=rel&mode=new")
            Assert.Contains("Add New Relationship", s.Html)
            s.Post("sbtnAdd", New Dictionary(Of String, String) From {{s.FieldName("actb$hfld"), "SP-00001"}, {s.FieldName("txtParentQty"), "1"}, {s.FieldName("txtChildQty"), "2"}, {s.FieldName("ddlRelType"), "PC"}})
        Next
        Assert.Contains("Existing relationship, please double check fields", s.Html)
        s.Get("RelatedItems.aspx?SKU=" & c)
        ' Only one relationship row reaches the page.
        Assert.Equal(1, Regex.Matches(s.Html, ">SP-00001<").Count)
    End Sub

    <Fact>
    Public Sub AddChildItemCopiesParentWithUomRatio()
        Dim s As New Site
        s.Get("RelatedItems.aspx?SKU=WN-00001")
        ' For this item, the Add Child link is rendered visible.
        Assert.Matches("id=""lbnAddChild""[^>]*display:\s*block", s.Html)
        Dim c = NewChild(s, "WN-00001", "375ml", "1.5")
        s.Get("RelatedItems.aspx?SKU=WN-00001")
        ' The tempered pattern captures only the table row whose cell holds the new child's SKU,
        ' and does not run into later rows.
        Dim row = Regex.Match(s.Html, "<tr[^>]*>((?:(?!</tr>).)*>" & Regex.Escape(c) & "<.*?)</tr>", RegexOptions.Singleline).Groups(1).Value
        Assert.Contains("Barossa Shiraz 2019", row)
        Assert.Contains("375ml", row)
        ' Half a bottle a unit, 1.5 units: 0.75 of the parent.
        Assert.Matches(">0\.750*<", row)
        Assert.Matches(">1\.50*<", row)
    End Sub

    <Fact>
    Public Sub EditRelationshipSavesQuantities()
        Dim s As New Site, c = NewChild(s, "GN-00001")
        s.Get("RelatedItems.aspx?SKU=" & c)
        ' The edit link's & may be rendered plain or as &amp;.
        Dim id = Regex.Match(s.Html, "AddRelatedItem\.aspx\?id=(\d+)&(?:amp;)?mode=edit").Groups(1).Value
        s.Get("../ItemRelationship/AddRelatedItem.aspx?id=" & id & "&mode=edit")
        Assert.Contains("Save Changes", s.Html)
        ' In edit mode, the picker shows the child's SKU.
        Assert.Equal(c, s.Fields()(s.FieldName("actb$hfld")))
        s.Post("sbtnAdd", New Dictionary(Of String, String) From {{s.FieldName("txtChildQty"), "3"}, {s.FieldName("txtParentQty"), "7"}})
        Assert.Contains("self.close()", s.Html)
        s.Get("RelatedItems.aspx?SKU=" & c)
        ' The page must show the new parent quantity of 7 before the child quantity of 3.
        Assert.Matches(">7\.0*<[\s\S]*>3\.0*<", s.Html)
    End Sub

    <Fact>
    Public Sub DeleteRelationshipReloads()
        Dim s As New Site, c = NewChild(s, "GN-00001")
        s.Get(Add & c & "&add=rel&mode=new")
        ' Only a SKU is given, so the remaining fields take their form defaults.
        s.Post("sbtnAdd", New Dictionary(Of String, String) From {{s.FieldName("actb$hfld"), "SP-00001"}})
        s.Get("RelatedItems.aspx?SKU=" & c)
        ' The delete link in the child grid is found by its postback target. The response reloads
        ' the page.
        s.Post(eventTarget:=PostBackTarget(s, "dgChildItems\$[^'&]*\$lbnDelete"))
        Assert.Contains("window.location = window.location", s.Html)
        s.Get("RelatedItems.aspx?SKU=" & c)
        Assert.Contains("No related child items found", s.Html)
        ' After the delete, the child grid is empty again, while the parent link created with the
        ' child is still shown.
        Assert.Contains(">GN-00001<", s.Html)
    End Sub

    <Fact>
    Public Sub RelationshipFormRequiresSkuAndNumericQuantities()
        Dim s As New Site
        s.Get(Add & "GN-00001&add=rel&mode=new")
        ' A missing SKU and a non-numeric quantity are both reported, and the popup stays open.
        s.Post("sbtnAdd", New Dictionary(Of String, String) From {{s.FieldName("txtChildQty"), "x"}})
        Assert.Contains("Please enter SKU", s.Html)
        Assert.Contains("Please enter numeric value for Child Qty", s.Html)
        Assert.DoesNotContain("self.close()", s.Html)
    End Sub

    <Fact>
    Public Sub RadGridPageAddsRefusesReverseLinkAndRemoves()
        Dim s As New Site, c = NewChild(s, "GN-00001")
        s.Get("ItemRelatedItems.aspx?SKU=" & c)
        Assert.Contains("GN-00001", s.Html)
        ' Each pick posts a parent-child relationship type.
        Dim pick = Function(sku As String) s.Post("sbtnAdd", New Dictionary(Of String, String) From {{s.FieldName("actb$hfld"), sku}, {s.FieldName("iddlRelType"), "PC"}})
        pick("GN-00001")
        ' Linking the child back to its own parent is refused as circular.
        Assert.Contains("Possible circular reference error!", s.Html)
        pick("SP-00001")
        Assert.Contains(">SP-00001<", s.Html)
        ' Two remove links are expected here, one for the original parent and one for SP-00001.
        Assert.Equal(2, Regex.Matches(s.Html, "\$lbnRemove").Count)
        ' The lazy match takes the first remove postback that follows the SP-00001 cell, which is
        ' that row's link.
        s.Post(eventTarget:=Regex.Match(s.Html, ">SP-00001<[\s\S]*?__doPostBack\((?:'|&#39;)([^'&]*\$lbnRemove)").Groups(1).Value)
        Assert.Equal(1, Regex.Matches(s.Html, "\$lbnRemove").Count)
        Assert.DoesNotContain(">SP-00001<", s.Html)
    End Sub

    <Fact>
    Public Sub PickerSuggestsItemsAndPostBackKeepsChosenSku()
        Dim s As New Site
        s.Get(Add & "GN-00001&add=rel&mode=new")
        Dim f = s.Fields()
        ' This is an ASP.NET client callback. The callback ID is the picker's control name without
        ' $hfld, and the parameter is the text typed so far.
        f("__CALLBACKID") = s.FieldName("actb$hfld").Replace("$hfld", "")
        f("__CALLBACKPARAM") = "Harbour"
        ' The callback is posted straight through the HTTP client, and its JSON reply is read as
        ' text.
        Dim reply = s.Client.PostAsync(s.Url, New FormUrlEncodedContent(f)).Result.Content.ReadAsStringAsync().Result
        ' Each suggestion pairs a display text d with a key k.
        Assert.Contains("""d"":""Harbour Dry Gin (SP-00001)"",""k"":""SP-00001""", reply)
        s.Post("sbtnAdd", New Dictionary(Of String, String) From {{s.FieldName("actb$hfld"), "SP-00001"}, {s.FieldName("txtChildQty"), ""}})
        Assert.Contains("Please enter Child Qty", s.Html)
        ' After a failed postback, the chosen SKU remains in the hidden field.
        Assert.Equal("SP-00001", s.Fields()(s.FieldName("actb$hfld")))
        Assert.Contains("/iInvMgmt/Inventory/ItemViewer.htm?SKU=", s.Html)
        s.Get("ItemMovementLite.aspx")
        ' On this page, the item link opens the viewer with tid, hid and PB parameters,
        ' HTML-encoded.
        Assert.Matches("window\.open\(&#39;/iInvMgmt/Inventory/ItemViewer\.htm\?tid=\w+&amp;hid=\w+&amp;PB=y:\w+&amp;", s.Html)
    End Sub
End Class
