Imports IGWebAppSecure

''' <summary>
''' Saves uploaded files under generated names, makes scaled thumbnails and streams files back to
''' the browser through the current HTTP response. Both UploadFile overloads name the saved file
''' from a timestamp and the login ID, and return the full path or an empty string. GenThumbnail
''' writes a scaled copy of an image file. DownloadFile sets the content type and headers itself,
''' then either writes the whole file or hands off to BitTransmit for chunked output; both end the
''' response.
''' </summary>
Module FileMgmt
    Friend Function UploadFile(fileUploaderCtrl As Mediachase.FileUploader.Web.UI.McHtmlInputFile, ByVal SaveFileDir As String, Optional ByRef FileName As String = "") As String
        ' Any error jumps to err_cUpload, which makes the result an empty string and logs the
        ' error number and description.
        On Error GoTo err_cUpload

        If fileUploaderCtrl.PostedFile.FileName <> "" Then
            ' The new name is a 12-digit timestamp running from two-digit year down to seconds, an
            ' underscore, the current login ID and the original extension, so "a.pdf" becomes
            ' something like "<12 digits>_<login>.pdf". The caller receives this name through the
            ' ByRef FileName.
            FileName = Format(Now, "yyMMddHHmmss") & "_" & GetCurrentLoginID() & System.IO.Path.GetExtension(fileUploaderCtrl.PostedFile.FileName)
            Dim strFileNewName As String = SaveFileDir & "\" & FileName
            ' SaveFileDir is joined with a backslash, so it should not already end in one.
            fileUploaderCtrl.PostedFile.SaveAs(strFileNewName)
            Return strFileNewName
        Else
            Return ""
        End If

err_cUpload:
        UploadFile = ""
        FileLog2("FileMgmt»UploadFile_Mediachase»Error:" & Err.Number & "/" & Err.Description, 0)
    End Function
    Friend Function UploadFile(fileUploaderCtrl As Telerik.Web.UI.RadUpload, ByVal SaveFileDir As String, Optional ByRef FileName As String = "") As String

        Try
            ' Only the first uploaded file is considered. Any exception raised while reading or
            ' saving it is caught, logged and returns an empty string.
            If fileUploaderCtrl.UploadedFiles.Item(0).FileName <> "" Then
                FileName = Format(Now, "yyMMddHHmmss") & "_" & GetCurrentLoginID() & System.IO.Path.GetExtension(fileUploaderCtrl.UploadedFiles.Item(0).FileName)
                Dim strFileNewName As String = SaveFileDir & "\" & FileName
                fileUploaderCtrl.UploadedFiles.Item(0).SaveAs(strFileNewName)
                Return strFileNewName
            Else
                Return ""
            End If

        Catch ex As Exception
            UploadFile = ""
            FileLog2("FileMgmt»UploadFile_Telerik»Exception:" & ex.Message, 0)

        End Try
    End Function
    Friend Function GenThumbnail(ByVal SourcePath As String, _
                             ByVal DestinationPath As String, _
                             Optional ByVal ResizeWidth As Integer = 0, _
                             Optional ByVal ResizeHeight As Integer = 0) As Boolean

        Dim srcImage As System.Drawing.Image = Nothing
        Dim desImage As System.Drawing.Image = Nothing

        ' System.Drawing opens files natively, outside the host's backslash path mapping.
        SourcePath = SourcePath.Replace("\"c, IO.Path.DirectorySeparatorChar) : DestinationPath = DestinationPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
        ' The source is opened before the Try, so a failure to load it reaches the caller rather
        ' than the log below.
        srcImage = System.Drawing.Image.FromFile(SourcePath)
        Try
            If Not srcImage Is Nothing Then
                Dim newHeight As Integer = srcImage.Height
                Dim newWidth As Integer = srcImage.Width

                Dim wRatio As Double
                Dim hRatio As Double
                ' With no size given, the box defaults to 50x50.
                If ResizeHeight = 0 And ResizeWidth = 0 Then
                    ResizeHeight = 50
                    ResizeWidth = 50
                End If
                ' Each ratio is how many times the image exceeds its limit, or 1 if it already
                ' fits. A limit of zero leaves its ratio at 0, so the other side decides.
                If ResizeHeight > 0 Then
                    If newHeight > ResizeHeight Then
                        hRatio = CDbl(newHeight) / CDbl(ResizeHeight)
                    Else
                        hRatio = 1
                    End If
                End If

                If ResizeWidth > 0 Then
                    If newWidth > ResizeWidth Then
                        wRatio = CDbl(newWidth) / CDbl(ResizeWidth)
                    Else
                        wRatio = 1
                    End If
                End If

                ' The larger ratio keeps both sides in the box and preserves aspect. For example,
                ' a 400x200 image in a 50x50 box gives wRatio 8 and hRatio 4, so both sides are
                ' divided by 8 to give 50x25.
                If hRatio > wRatio Then
                    newHeight = CInt(newHeight / hRatio)
                    newWidth = CInt(newWidth / hRatio)
                Else
                    newHeight = CInt(newHeight / wRatio)
                    newWidth = CInt(newWidth / wRatio)
                End If

                Dim myCallBack As New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
                desImage = srcImage.GetThumbnailImage(newWidth, newHeight, myCallBack, New System.IntPtr())
                ' Saving with the source's RawFormat keeps the original image format, whatever the
                ' destination extension.
                desImage.Save(DestinationPath, srcImage.RawFormat)

                Return True
            End If
        Catch ex As Exception
            ModuleLog("Err generating thumbnails: " & ex.Message, SeverityLvl.ErrorNotifyUrgent, False, False)
        Finally
            srcImage.Dispose()
            srcImage = Nothing
            If Not desImage Is Nothing Then
                desImage.Dispose()
                desImage = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' GetThumbnailImage requires this abort delegate; returning False never requests an abort.
    ''' </summary>
    Private Function ThumbnailCallback() As Boolean
        Return False
    End Function
    Friend Function DownloadFile(ByVal FilePathNName As String, ByVal FileName As String, ByVal FileExt As String, _
                              Optional ByVal inline As Boolean = False, Optional ByRef ErrMsg As String = "") As Boolean
        ' A missing file returns False and leaves ErrMsg untouched.
        If System.IO.File.Exists(FilePathNName) Then
            Dim TransmitFile As Boolean = True
            Try
                ' Already buffered output is discarded so only the file reaches the client, and
                ' unbuffered output sends data as it is written.
                System.Web.HttpContext.Current.Response.ClearContent()
                System.Web.HttpContext.Current.Response.BufferOutput = False
                Dim strContentType As String
                ' FileExt is expected to include its leading dot, so ".pdf" becomes "PDF".
                ' Extensions not listed fall back to a generic binary type.
                Select Case UCase(Mid(FileExt, 2))
                    Case "ZIP" : strContentType = "application/x-zip-compressed"
                    Case "PDF" : strContentType = "application/pdf"
                    Case "GIF" : strContentType = "image/gif"
                    Case "JPG", "JPEG" : strContentType = "image/jpeg"
                    Case "HTM", "HTML" : strContentType = "text/html"
                    Case "DOC" : strContentType = "application/msword"
                    Case "TXT" : strContentType = "text/plain"
                    Case "BMP" : strContentType = "image/bmp"
                    Case "TIF", "TIFF" : strContentType = "image/tiff"
                    Case "XLS" : strContentType = "application/vnd.ms-excel"
                    Case Else : strContentType = "application/octet-stream"

                End Select
                System.Web.HttpContext.Current.Response.ContentType = strContentType
                If inline Then
                    ' The name is percent-encoded as UTF-8 in filename*, so non-ASCII names
                    ' survive. The inline flag chooses between showing the file in the browser and
                    ' saving it.
                    System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "inline; filename*=UTF-8''" & Uri.EscapeDataString(FileName))
                Else
                    System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename*=UTF-8''" & Uri.EscapeDataString(FileName))
                End If
                Dim fi As New System.IO.FileInfo(FilePathNName)
                System.Web.HttpContext.Current.Response.AddHeader("Content-Length", fi.Length)
                fi = Nothing

                If TransmitFile Then
                    System.Web.HttpContext.Current.Response.WriteFile(FilePathNName)
                    ModuleLog("TransmitFile", SeverityLvl.AccessDetail, False, False)
                    Try
                        ' Response.End aborts the request thread. That exception is swallowed
                        ' here, so the method can still record success.
                        System.Web.HttpContext.Current.Response.End()
                    Catch ex As Exception
                        'just disregard this
                    End Try

                    DownloadFile = True
                Else
                    DownloadFile = BitTransmit(FilePathNName, ErrMsg)
                End If

            Catch ex As Exception When Not TypeOf ex Is Threading.ThreadAbortException
                ErrMsg &= "<LI>Unable to download file. Please try again and contact your system administrator if this problem persists."
                ModuleLog("Exception in WriteFile DL file: " & ex.Message, SeverityLvl.ErrorNotifyUrgent, False, False)
            End Try
        End If
    End Function
    Private Function BitTransmit(ByVal FilePathNName As String, Optional ByRef ErrMsg As String = "") As Boolean
        Dim FileToWrite As System.IO.FileInfo = Nothing
        Dim DocFile As System.IO.FileStream = Nothing
        Dim ReadFile As System.IO.BinaryReader = Nothing
        Try
            FileToWrite = New System.IO.FileInfo(FilePathNName)
            DocFile = New System.IO.FileStream(FileToWrite.FullName, IO.FileMode.Open, IO.FileAccess.Read)
            Dim bufferSize As Long = 1024
            Dim sizeChunk As Long = 0
            Dim totSize As Long = DocFile.Length

            ReadFile = New System.IO.BinaryReader(DocFile)

            ' The file is read in 1024-byte chunks, and ReadBytes returns fewer bytes at the end.
            ' For example, a 2500-byte file takes steps 0, 1024 and 2048, giving reads of 1024,
            ' 1024 and 452 bytes.
            For sizeChunk = 0 To totSize Step bufferSize
                System.Web.HttpContext.Current.Response.BinaryWrite(ReadFile.ReadBytes(CInt(bufferSize)))
            Next
            DocFile.Close()
            DocFile = Nothing

            ' The result is set before Response.End, because End raises a thread abort that the
            ' filter below does not catch.
            BitTransmit = True
            System.Web.HttpContext.Current.Response.End()
        Catch ex As Exception When Not TypeOf ex Is Threading.ThreadAbortException
            ErrMsg &= "<LI>Unable to download file. Please try again and contact your system administrator if this problem persists."
            ModuleLog("Exception in BitTransmit DL file: " & ex.Message, SeverityLvl.ErrorNotifyUrgent, False, False)
        Finally
            ' This cleanup runs on success, on error and on the thread abort from Response.End.
            ' Closing the reader also closes its underlying stream.
            If Not ReadFile Is Nothing Then
                ReadFile.Close()
                ReadFile = Nothing
            End If
            If Not DocFile Is Nothing Then
                DocFile.Close()
                DocFile = Nothing
            End If
            If Not FileToWrite Is Nothing Then FileToWrite = Nothing
        End Try
    End Function
End Module
