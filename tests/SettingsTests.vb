Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' Settings, locations, documents and the JSON handler are checked through pages and direct posts,
''' with setting keys made unique by NewID.
''' </summary>
Public Class SettingsTests
    ''' <summary>Adds a Storage setting through the edit popup, as the Lookups page's Add link opens it.</summary>
    Private Shared Sub AddSetting(s As Site, key As String, desc As String)
        ' The category and display order come from the query string, as the Lookups Add link sends
        ' them.
        s.Get("EditiInvMgmtSetting.aspx?Cat=Storage&DO=1")
        s.Post("btnSave", New Dictionary(Of String, String) From {{"txtKey", key}, {"txtDesc", desc}, {"txtDispOrder", "0"}})
    End Sub

    ''' <summary>
    ''' The category list's values are query strings such as Cat=Storage&amp;DO=1. Posting with
    ''' ddlCategory as the event target mimics its auto-postback.
    ''' </summary>
    Private Shared Sub ShowCategory(s As Site, cat As String)
        s.Get("Lookups.aspx")
        s.Post(changes:=New Dictionary(Of String, String) From {{"ddlCategory", cat}}, eventTarget:="ddlCategory")
    End Sub

    ''' <summary>The postback target of the link in the grid row that shows text.</summary>
    Private Shared Function RowLink(s As Site, text As String, id As String) As String
        ' Finds the table row containing an element whose text is exactly text. The tempered
        ' (?!</tr>) pattern keeps the match inside one row.
        Dim row = Regex.Match(s.Html, "<tr[^>]*>(?:(?!</tr>).)*>" & Regex.Escape(text) & "<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline)
        Assert.True(row.Success, text & " not listed")
        ' Accepts both raw and &#39;-encoded quotes, and id is a regex fragment, so a caller may
        ' pass a pattern such as ctl\d+.
        Return Regex.Match(row.Value, "__doPostBack\((?:'|&#39;)([^'&]*" & id & ")").Groups(1).Value
    End Function

    Private Shared Function PostJson(action As String, data As String) As String
        Dim s As New Site
        ' Posts straight to JSON.ashx with the payload in a form field named data, so no page is
        ' loaded first.
        Dim r = s.Client.PostAsync(Site.Base & "JSON.ashx?Action=" & action, New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"data", data}})).Result
        Assert.True(r.IsSuccessStatusCode)
        Return r.Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub LookupsListCategoryAndDeleteRow()
        Dim s As New Site, key = NewID("T")
        AddSetting(s, key, "Shelf " & key)
        ShowCategory(s, "Cat=Storage&DO=1")
        ' Cellar is an existing row that must survive the delete.
        Assert.Contains(">Cellar<", s.Html)
        Assert.Contains("Add Storage areas", s.Html)
        Assert.Contains("EditiInvMgmtSetting.aspx?Cat=Storage&DO=1", s.Html)
        s.Post(eventTarget:=RowLink(s, key, "lbnDelete"))
        Assert.DoesNotContain(">" & key & "<", s.Html)
        Assert.Contains(">Cellar<", s.Html)
    End Sub

    <Fact>
    Public Sub AddEditSettingAndRefuseDuplicate()
        Dim s As New Site, key = NewID("T")
        AddSetting(s, key, "Bin " & key)
        Assert.Contains("alert('Setting Saved Successfully')", s.Html)
        Assert.Contains("getElementById('hRefresh').value = '1'", s.Html)
        ' Saving the same key again in the same category is refused.
        AddSetting(s, key, "Again")
        Assert.Contains("alert('Setting with same Key and Category already exists!')", s.Html)
        ' Adding Key to the query opens the popup in edit mode for that row.
        s.Get("EditiInvMgmtSetting.aspx?Cat=Storage&DO=1&Key=" & key)
        Assert.Contains("Edit Setting", s.Html)
        Assert.Contains("value=""Bin " & key & """", s.Html)
        s.Post("btnSave", New Dictionary(Of String, String) From {{"txtDesc", "Rack " & key}})
        Assert.Contains("alert('Setting Saved Successfully')", s.Html)
        ShowCategory(s, "Cat=Storage&DO=1")
        Assert.Contains(">Rack " & key & "<", s.Html)
        ' Deletes the row this test added.
        s.Post(eventTarget:=RowLink(s, key, "lbnDelete"))
    End Sub

    <Fact>
    Public Sub LookupEditGroupStaysSelectedWhenThePopupRefreshesTheList()
        Dim s As New Site
        ShowCategory(s, "Cat=LookupEdit&DO=1")
        Assert.Contains(">Storage areas<", s.Html)
        ' Posts hRefresh as 1, as the popup does after a save, to reload the list.
        s.Post(changes:=New Dictionary(Of String, String) From {{"hRefresh", "1"}})
        ' The selected option keeps its query-string value, whose & the page writes as &amp;.
        Assert.Matches("<option selected=""selected"" value=""Cat=LookupEdit&amp;DO=1"">- Lookup Edit Group -</option>", s.Html)
        Assert.Contains("Add - Lookup Edit Group -", s.Html)
    End Sub

    <Fact>
    Public Sub CreateAndEditLocation()
        Dim s As New Site, name = "Store " & NewID("T")
        s.Get("LocationEntry.aspx")
        s.Post("btnSave", New Dictionary(Of String, String) From {{"ddlType", "WH"}, {"txtName", name}, {"txtAddress", "1 Test St"}})
        Assert.Contains("alert('Location saved successfully')", s.Html)
        ' The two alternatives cover either attribute order, so exactly one group is filled, and
        ' concatenating the two groups yields the id.
        Dim id = Regex.Match(s.Html, "name=""txtID""[^>]*value=""(\d+)""|value=""(\d+)""[^>]*name=""txtID""")
        Assert.True(id.Success)
        s.Get("LocationEntry.aspx?LocID=" & id.Groups(1).Value & id.Groups(2).Value)
        Assert.Contains("value=""" & name & """", s.Html)
        Assert.Matches("<option[^>]*selected[^>]*value=""WH""|<option[^>]*value=""WH""[^>]*selected", s.Html)
        s.Post("btnSave", New Dictionary(Of String, String) From {{"txtName", name & " B"}})
        ' After the first save, saving again answers with a different alert text, and the test
        ' checks that text exactly.
        Assert.Contains("alert('Location saved syccesfully')", s.Html)
        ' A name made only of whitespace counts as missing and produces no alert.
        s.Post("btnSave", New Dictionary(Of String, String) From {{"txtName", " "}})
        Assert.Contains("Location name is required.", s.Html)
        Assert.DoesNotContain("alert(", s.Html)
    End Sub

    <Fact>
    Public Sub DeleteDocument()
        Dim s As New Site, name = "doc" & NewID("T") & ".txt"
        Dim dir = IO.Path.Combine(RunDir, "docs"), file = IO.Path.Combine(dir, name)
        IO.Directory.CreateDirectory(dir)
        IO.File.WriteAllText(file, "document")
        ' Writes the file under RunDir and inserts its row directly. SCOPE_IDENTITY returns the
        ' new DocID, which CInt converts.
        Dim id = CInt(Sql("INSERT INTO tblComDocument (DocName, FileName, FilePath, CreatedBy) VALUES ('Test document', @p0, @p1, 1); SELECT SCOPE_IDENTITY()", name, dir))
        s.Get("DeleteDocument.aspx?DocID=" & id)
        Assert.Contains(name, s.Html)
        ' The delete link has a generated id, so the ctl\d+ pattern finds it.
        s.Post(eventTarget:=RowLink(s, name, "ctl\d+"))
        Assert.Contains("No document record found.", s.Html)
        Assert.Contains("getElementById('hRefresh')", s.Html)
        Assert.Equal(0, CInt(Sql("SELECT COUNT(*) FROM tblComDocument WHERE DocID = @p0", id)))
        ' Deleting removes both the row and the file on disk.
        Assert.False(IO.File.Exists(file))
        ' An unknown DocID gives the same message as a deleted one.
        s.Get("DeleteDocument.aspx?DocID=999999")
        Assert.Contains("No document record found.", s.Html)
    End Sub

    <Fact>
    Public Sub ReloadModuleSettings()
        Dim s As New Site
        s.Get("InitModule.ashx")
        Assert.Equal("OK", s.Html)
        ' The start's log line leaves the connection string out.
        Assert.DoesNotContain("Initial Catalog=", IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetTempPath(), "iInvMgmtLog_" & Format(Today, "yyyyMMdd") & ".txt")))
    End Sub

    <Fact>
    Public Sub ItemTabsJson()
        Dim j = PostJson("GenItemTabs", "{""SKU"":""WN-00001""}")
        Assert.Contains("""ResultCode"":0", j)
        Assert.Contains("""Title"":""Item: WN-00001""", j)
        Assert.Contains("""FullPath"":""ItemImages.aspx?SKU=WN-00001""", j)
        ' An empty SKU gives the entry title with the Images tab disabled.
        j = PostJson("GenItemTabs", "{""SKU"":""""}")
        Assert.Contains("""Title"":""Item Entry""", j)
        Assert.Contains("""TabName"":""Images"",""TabKey"":""2"",""URL"":""ItemImages.aspx"",""Disabled"":true", j)
    End Sub

    <Fact>
    Public Sub MovementTabsJson()
        Dim j = PostJson("GenMovementTabs", "{""MoveID"":""SI2401-0001""}")
        Assert.Contains("""ResultCode"":0", j)
        Assert.Contains("""Title"":""Item Movement""", j)
        Assert.Contains("""FullPath"":""MoveMain.aspx?MoveID=SI2401-0001""", j)
    End Sub

    <Fact>
    Public Sub ItemMasterListJson()
        Dim j = PostJson("GetItemMasterList", "{""Type"":""SP"",""Category"":"""",""ImgID"":""1""}")
        Assert.Contains("""ResultCode"":0", j)
        Assert.Contains("""SKU"":""SP-00001""", j)
        Assert.DoesNotContain("""Type"":""WN""", j)
        ' An unknown type gives ResultCode 2 with an empty Rows array.
        j = PostJson("GetItemMasterList", "{""Type"":""NONE"",""Category"":"""",""ImgID"":""""}")
        Assert.Contains("""ResultCode"":2", j)
        Assert.Contains("""Rows"":[]", j)
    End Sub

    <Fact>
    Public Sub JsonHandlerAnswersBadInputWithRetryMessage()
        ' A payload that is not valid JSON gives ResultCode 3 instead of failing the request.
        Dim j = PostJson("GenItemTabs", "{not json")
        Assert.Contains("""ResultCode"":3", j)
        Assert.Contains("AJAX Error-Please retry", j)
    End Sub
End Class
