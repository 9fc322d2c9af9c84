''' <summary>Attached documents (tblComDocument) and the refresh of the page that lists them.</summary>
Public Module modDocument
    ''' <summary>Deletes the document record and its file; True when the record was deleted.</summary>
    Public Function DeleteDocument(DocID As Object, FileName As String, ByRef strError As String) As Boolean
        Dim strFilePath As String = NZStr(ExecSQLScalar("SELECT FilePath FROM tblComDocument WHERE DocID = @p0 AND FileName = @p1", 240, False, strError, {NZInt(DocID), FileName}))
        If ExecSQLNonQuery("DELETE FROM tblComDocument WHERE DocID = @p0 AND FileName = @p1", 240, False, strError, {NZInt(DocID), FileName}) <= 0 Then
            strError &= "Unable to delete the document."
            Return False
        End If
        Try
            ' The record keeps the folder in FilePath and the name in FileName.
            If IO.File.Exists(IO.Path.Combine(strFilePath, FileName)) Then IO.File.Delete(IO.Path.Combine(strFilePath, FileName))
        Catch ex As Exception
            strError &= ex.Message
        End Try
        Return True
    End Function

    ''' <summary>Reloads the window around the opener (its header) once the popup has refreshed the opener.</summary>
    Public Sub RefreshHeader()
        Dim pg As Page = CType(HttpContext.Current.Handler, Page)
        pg.ClientScript.RegisterStartupScript(pg.GetType(), "RefreshHeader", "<script type='text/javascript'>try{if(top.opener&&top.opener.top!=top.opener)top.opener.top.location.reload();}catch(e){}</script>")
    End Sub
End Module
