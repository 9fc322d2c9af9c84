Imports System.Web.Script.Serialization

''' <summary>Result code sent back to an AJAX caller.</summary>
Public Enum ResultCodes
    ''' <summary>
    ''' The values run 0 to 3 in declaration order, and JavaScriptSerializer writes enums as
    ''' numbers, so clients receive ResultCode as these integers.
    ''' </summary>
    Success
    NoItemsFound
    NoData
    NoAccess_NoLogin
End Enum

''' <summary>A DataTable as JSON: Rows holds one object per row; Cols the column names when asked for.</summary>
Public Class JSONRetTbl
    Public Rows As New List(Of Dictionary(Of String, Object))
    Public Cols As List(Of String)

    ''' <summary>
    ''' Each row becomes a dictionary keyed by column name, which serializes as one JSON object per
    ''' row; with SkipNulls a DBNull column is left out of that row's object, otherwise it becomes
    ''' null.
    ''' </summary>
    Public Sub New(dt As DataTable, IncludeCols As Boolean, SkipNulls As Boolean)
        If IncludeCols Then Cols = (From c As DataColumn In dt.Columns Select c.ColumnName).ToList()
        For Each dr As DataRow In dt.Rows
            Dim row As New Dictionary(Of String, Object)
            For Each dc As DataColumn In dt.Columns
                If Not (SkipNulls AndAlso IsDBNull(dr(dc))) Then row(dc.ColumnName) = If(IsDBNull(dr(dc)), Nothing, dr(dc))
            Next
            Rows.Add(row)
        Next
    End Sub
End Class

Public Module modJSON
    ''' <summary>Writes {"ResultCode","Message","Data"} as the response; ends the request when EndResponse.</summary>
    Public Sub SendJSON_Dynamic(Code As ResultCodes, Message As String, Data As Object, NoCache As Boolean, EndResponse As Boolean)
        Dim r As HttpResponse = HttpContext.Current.Response
        Dim d As New Dictionary(Of String, Object) From {{"ResultCode", Code}, {"Message", Message}, {"Data", Data}}
        r.Clear()
        r.ContentType = "application/json"
        If NoCache Then r.Cache.SetCacheability(HttpCacheability.NoCache)
        ' MaxJsonLength is raised so that large tables don't exceed the serializer's default
        ' length limit.
        r.Write(New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}.Serialize(d))
        ' CompleteRequest skips the later pipeline events, but the caller's code after this call
        ' still runs.
        If EndResponse Then HttpContext.Current.ApplicationInstance.CompleteRequest()
    End Sub

    ''' <summary>
    ''' Data is typed as a string, so it is serialized as a JSON string rather than as a nested
    ''' object.
    ''' </summary>
    Public Sub SendJSON(Code As ResultCodes, Message As String, Data As String, NoCache As Boolean, EndResponse As Boolean)
        SendJSON_Dynamic(Code, Message, Data, NoCache, EndResponse)
    End Sub
End Module
