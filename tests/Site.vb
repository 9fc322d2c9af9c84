Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web

' The tests share one running site and database: run them one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A browser session on the running site: GET a page, post its form back, read HTML or a download.</summary>
Public Class Site
    Public Const Base As String = "http://127.0.0.1:8081/iInvMgmt/Inventory/"
    Public ReadOnly Client As HttpClient
    Public Url As String, Html As String, LastResponse As HttpResponseMessage

    Public Sub New()
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = True}) With {.Timeout = TimeSpan.FromMinutes(5)}
    End Sub

    Public Function [Get](page As String) As String
        Url = If(page.StartsWith("http"), page, Base & page)
        Return Take(Client.GetAsync(Url).Result)
    End Function

    Private Function Take(r As HttpResponseMessage) As String
        LastResponse = r
        Html = r.Content.ReadAsStringAsync().Result
        Assert.True(r.IsSuccessStatusCode, CInt(r.StatusCode) & " " & Url & vbLf & Html)
        Return Html
    End Function

    ''' <summary>The form's current fields: inputs (checked boxes only), selected options, text areas.</summary>
    Public Function Fields() As Dictionary(Of String, String)
        Dim f As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim tag = m.Value, name = Attr(tag, "name"), type = LCase(Attr(tag, "type"))
            If name Is Nothing OrElse type = "submit" OrElse type = "button" OrElse type = "image" OrElse type = "file" Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(tag, "\schecked", RegexOptions.IgnoreCase) Then Continue For
            f(name) = If(Attr(tag, "value"), If(type = "checkbox", "on", ""))
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(m.Groups(1).Value, "name"), opts = Regex.Matches(m.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase).Cast(Of Match)()
            Dim sel = opts.FirstOrDefault(Function(o) Regex.IsMatch(o.Value, "\sselected", RegexOptions.IgnoreCase))
            If sel Is Nothing Then sel = opts.FirstOrDefault()
            If name IsNot Nothing AndAlso sel IsNot Nothing Then f(name) = Attr(sel.Value, "value")
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(m.Groups(1).Value, "name")
            If name IsNot Nothing Then f(name) = Regex.Replace(HttpUtility.HtmlDecode(m.Groups(2).Value), "^\r?\n", "")
        Next
        Return f
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        Dim m = Regex.Match(tag, "\s" & name & "\s*=\s*(""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
        Return If(m.Success, HttpUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value), Nothing)
    End Function

    ''' <summary>Posts the form back with changed fields; button is a submit button's name, or a control for __EVENTTARGET.</summary>
    Public Function Post(Optional button As String = Nothing, Optional changes As IDictionary(Of String, String) = Nothing, Optional eventTarget As String = Nothing, Optional files As IDictionary(Of String, String) = Nothing) As String
        Dim f = Fields()
        If changes IsNot Nothing Then
            For Each kv In changes : If kv.Value Is Nothing Then f.Remove(kv.Key) Else f(kv.Key) = kv.Value
            Next
        End If
        If button IsNot Nothing Then
            Dim b = Regex.Match(Html, "<input\b[^>]*name=""" & Regex.Escape(button) & """[^>]*>", RegexOptions.IgnoreCase)
            f(button) = If(Attr(b.Value, "value"), "")
        End If
        If eventTarget IsNot Nothing Then f("__EVENTTARGET") = eventTarget
        Dim action = Attr(Regex.Match(Html, "<form\b[^>]*>", RegexOptions.IgnoreCase).Value, "action")
        Url = New Uri(New Uri(Url), action).ToString()
        Dim content As HttpContent
        If files Is Nothing Then
            content = New StringContent(String.Join("&", f.Select(Function(kv) WebUtility.UrlEncode(kv.Key) & "=" & WebUtility.UrlEncode(kv.Value))), Text.Encoding.UTF8, "application/x-www-form-urlencoded")
        Else
            Dim mp As New MultipartFormDataContent
            For Each kv In f : mp.Add(New StringContent(kv.Value), kv.Key) : Next
            For Each kv In files : mp.Add(New ByteArrayContent(IO.File.ReadAllBytes(kv.Value)), kv.Key, IO.Path.GetFileName(kv.Value)) : Next
            content = mp
        End If
        Return Take(Client.PostAsync(Url, content).Result)
    End Function

    ''' <summary>Finds the full name (with naming-container prefix) of a form field whose name ends with id.</summary>
    Public Function FieldName(id As String) As String
        Dim m = Regex.Match(Html, "name=""([^""]*\b" & Regex.Escape(id) & ")""")
        Assert.True(m.Success, "no field " & id & " on " & Url)
        Return m.Groups(1).Value
    End Function

    ''' <summary>Reads an InventorySecSetting through the settings page, and saves value when given; returns the old value.</summary>
    Public Function SecSetting(key As String, Optional value As String = Nothing) As String
        [Get]("EditiInvMgmtSetting.aspx?Cat=InventorySecSetting&Key=" & key & "&DO=1")
        Dim old = Fields()("txtDesc")
        If value Is Nothing Then Return old
        Post("btnSave", New Dictionary(Of String, String) From {{"txtDesc", value}})
        Assert.Contains("Setting Saved Successfully", Html)
        Return old
    End Function
End Class

''' <summary>Helpers shared by the test classes.</summary>
Public Module Helpers
    ''' <summary>The project's run folder (database, images, logs), beside the tests' build output.</summary>
    Public ReadOnly RunDir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "run"))

    ''' <summary>Runs SQL through the T-SQL stand-in with the values as @p0, @p1, ...; returns the first value.</summary>
    Public Function Sql(query As String, ParamArray values As Object()) As Object
        Using cn As New SqlServer.TSqlConnection("Data Source=127.0.0.1,33061;Initial Catalog=iinv;User ID=root;Password="), cmd = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = query
            For i = 0 To values.Length - 1
                Dim p = cmd.CreateParameter()
                p.ParameterName = "@p" & i : p.Value = values(i)
                cmd.Parameters.Add(p)
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A dictionary of form fields from name, value pairs.</summary>
    Public Function D(ParamArray kv() As String) As Dictionary(Of String, String)
        Dim r As New Dictionary(Of String, String)
        For i As Integer = 0 To kv.Length - 1 Step 2 : r(kv(i)) = kv(i + 1) : Next
        Return r
    End Function

    ''' <summary>A name no other test run uses: prefix and ten letters and digits, without E (a child SKU is its parent's SKU used as a number format, where E-0 would be an exponent).</summary>
    Public Function NewID(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper().Replace("E", "X")
    End Function

    ''' <summary>Writes content to a file of that name in a new temporary folder; returns its path.</summary>
    Public Function TempFile(name As String, content As Byte()) As String
        Dim p = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(p)
        p = IO.Path.Combine(p, name)
        IO.File.WriteAllBytes(p, content)
        Return p
    End Function

    ''' <summary>An .xlsx workbook of one sheet holding these rows, the column names first.</summary>
    Public Function Workbook(sheet As String, ParamArray rows As Object()()) As Byte()
        Using wb As New ClosedXML.Excel.XLWorkbook, ms As New IO.MemoryStream
            wb.AddWorksheet(sheet).Cell(1, 1).InsertData(rows)
            wb.SaveAs(ms)
            Return ms.ToArray()
        End Using
    End Function
End Module
