' Stand-in for JsonFx's JsonReader: only the members this application calls. Parsing is Newtonsoft.Json's;
' objects come back as ExpandoObjects so callers can read members late-bound (Obj.SKU).
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace JsonFx.Json
    Public Class JsonReader
        Public Function Read(ByVal input As String) As Object
            If String.IsNullOrWhiteSpace(input) Then Return Nothing
            ' Wrapped in an object so arrays and plain values come back in the same forms (List(Of Object), values).
            Dim w As IDictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dynamic.ExpandoObject)("{""v"":" & input & vbLf & "}", New ExpandoObjectConverter())
            Return w("v")
        End Function
    End Class
End Namespace
