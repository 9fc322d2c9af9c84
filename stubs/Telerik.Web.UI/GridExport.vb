' Stand-in for Telerik's RadGrid export: the rows as an HTML table (.xls) or a plain PDF.
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Telerik.Web.UI
    Friend Module GridExport
        ' The text a cell shows: its text, or the text of the controls in it (buttons and hidden controls left out).
        Function CellText(ByVal c As Control) As String
            Dim s As String
            If Not c.Visible OrElse TypeOf c Is IButtonControl Then
                s = ""
            ElseIf TypeOf c Is TableCell AndAlso c.Controls.Count = 0 Then
                s = CType(c, TableCell).Text
            ElseIf TypeOf c Is ITextControl Then
                s = CType(c, ITextControl).Text
            ElseIf TypeOf c Is LiteralControl Then
                s = CType(c, LiteralControl).Text
            ElseIf TypeOf c Is DataBoundLiteralControl Then
                s = CType(c, DataBoundLiteralControl).Text
            Else
                s = String.Join(" ", c.Controls.Cast(Of Control).Select(Function(x) CellText(x)))
            End If
            Return Regex.Replace(HttpUtility.HtmlDecode(Regex.Replace(s & "", "<[^>]*>", " ")), "\s+", " ").Trim()
        End Function

        Function Html(ByVal Data As List(Of String())) As String
            Dim sb As New StringBuilder("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8""></head><body><table border=""1"">")
            For i As Integer = 0 To Data.Count - 1
                sb.Append("<tr>")
                For Each v As String In Data(i)
                    sb.Append(IIf(i = 0, "<th>", "<td>") & HttpUtility.HtmlEncode(v) & IIf(i = 0, "</th>", "</td>"))
                Next
                sb.Append("</tr>")
            Next
            Return sb.Append("</table></body></html>").ToString()
        End Function

        ' Plain stand-in for a PDF export, written by hand: landscape A4 pages of Helvetica 8pt text in equal
        ' columns (a longer text wraps onto further lines), the header row repeated on each page. Characters
        ' outside Latin-1 become '?'.
        Function Pdf(ByVal Title As String, ByVal Data As List(Of String())) As Byte()
            Const PW As Integer = 842, PH As Integer = 595, M As Integer = 30, LH As Integer = 12
            Dim nCols As Integer = Math.Max(1, Data.Max(Function(r) r.Length)), ColW As Double = (PW - 2 * M) / nCols
            Dim MaxCh As Integer = Math.Max(1, CInt(ColW / 4.4))
            Dim Esc = Function(t As String) Regex.Replace(t, "[\\()]", "\$0")
            ' A row becomes as many lines as its longest cell needs, each cell's text cut into MaxCh pieces.
            Dim Wrap = Function(r As String()) Enumerable.Range(0, Math.Max(1, r.Select(Function(t) (t.Length + MaxCh - 1) \ MaxCh).DefaultIfEmpty(0).Max())).Select(
                Function(k) r.Select(Function(t) Mid(t, k * MaxCh + 1, MaxCh)).ToArray())
            Dim Head As List(Of String()) = Wrap(Data(0)).ToList(), Body As List(Of String()) = Data.Skip(1).SelectMany(Wrap).ToList()
            Dim Pages As New List(Of String), PerPage As Integer = Math.Max(1, (PH - 2 * M) \ LH - 2 - Head.Count)
            For p As Integer = 0 To Math.Max(0, (Body.Count - 1) \ PerPage)
                Dim sb As New StringBuilder("BT /F1 12 Tf 1 0 0 1 " & M & " " & (PH - M) & " Tm (" & Esc(Title) & ") Tj /F1 8 Tf" & vbLf)
                Dim Lines = Head.Concat(Body.Skip(p * PerPage).Take(PerPage)).ToList()
                For l As Integer = 0 To Lines.Count - 1
                    For c As Integer = 0 To Lines(l).Length - 1
                        sb.Append("1 0 0 1 " & CInt(M + c * ColW) & " " & (PH - M - 2 * LH - l * LH) & " Tm (" & Esc(Lines(l)(c)) & ") Tj" & vbLf)
                    Next
                Next
                Pages.Add(sb.Append("ET").ToString())
            Next
            ' Objects: 1 catalog, 2 page tree, 3 font, then a page and its content stream per page.
            Dim Objs As New List(Of String) From {"<</Type/Catalog/Pages 2 0 R>>",
                "<</Type/Pages/Count " & Pages.Count & "/Kids[" & String.Join(" ", Pages.Select(Function(x, i) (4 + 2 * i) & " 0 R")) & "]>>",
                "<</Type/Font/Subtype/Type1/BaseFont/Helvetica/Encoding/WinAnsiEncoding>>"}
            For i As Integer = 0 To Pages.Count - 1
                Objs.Add("<</Type/Page/Parent 2 0 R/MediaBox[0 0 " & PW & " " & PH & "]/Resources<</Font<</F1 3 0 R>>>>/Contents " & (5 + 2 * i) & " 0 R>>")
                Objs.Add("<</Length " & Pages(i).Length & ">>" & vbLf & "stream" & vbLf & Pages(i) & vbLf & "endstream")
            Next
            Dim Out As New StringBuilder("%PDF-1.4" & vbLf), Offsets As New List(Of Integer)
            For i As Integer = 0 To Objs.Count - 1
                Offsets.Add(Out.Length)
                Out.Append((i + 1) & " 0 obj" & vbLf & Objs(i) & vbLf & "endobj" & vbLf)
            Next
            Dim XRef As Integer = Out.Length
            Out.Append("xref" & vbLf & "0 " & (Objs.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o As Integer In Offsets
                Out.Append(o.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            Out.Append("trailer" & vbLf & "<</Size " & (Objs.Count + 1) & "/Root 1 0 R>>" & vbLf & "startxref" & vbLf & XRef & vbLf & "%%EOF" & vbLf)
            ' One byte per character (Latin-1), so string lengths above are byte offsets.
            Return Encoding.GetEncoding(28591).GetBytes(Regex.Replace(Out.ToString(), "[^\x00-\xFF]", "?"))
        End Function
    End Module
End Namespace
