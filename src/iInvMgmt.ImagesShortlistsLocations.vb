Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel
Imports System.IO
Imports System.Web
Imports Telerik.Web.UI
Partial Public Module iInvMgmt

#Region "Images Management"
    ''' <summary>
    ''' Saves an uploaded file under ImgDir\SKU and returns the image record ID, or 0 when the
    ''' upload was refused or no record came of it. An image with the same original filename for the
    ''' SKU is replaced only when Overwrite is True. Messages are appended to strError and never
    ''' replace earlier ones.
    ''' </summary>
    Friend Function UploadImage(ByVal fileUploaderCtrl As Mediachase.FileUploader.Web.UI.McHtmlInputFile, ByVal SKU As String, Optional ByVal Description As String = Nothing, Optional ByVal IsDefaultImg As Boolean = False, Optional ByVal Overwrite As Boolean = False, Optional ByRef strError As String = Nothing) As Integer
        Dim strDir As String = ImgDir & "\" & SKU
        Dim uplFilename As String = Path.GetFileName(fileUploaderCtrl.PostedFile.FileName)
        Dim uplFileExt As String = Path.GetExtension(fileUploaderCtrl.PostedFile.FileName)
        Dim ImgPath As String
        Dim ImgID As Integer

        'ensure the directory stays inside the image directory
        If IsInImgDir(strDir) = False Then
            strError = strError & "Error accessing directory for saving uploaded file. Please check with the system administrator.<br>"
            GoTo processEnd
        End If

        'ensure the directory exists
        If Directory.Exists(strDir) = False Then
            Try
                Directory.CreateDirectory(strDir)
            Catch ex As Exception
                strError = strError & "Error accessing directory for saving uploaded file. Please check with the system administrator.<br>"
                ModuleLog("Error creating directory: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                GoTo processEnd
            End Try
        End If

        ' The cache entry keyed by directory and upload filename acts as the lock. Its value 1 is
        ' only a marker and its presence is what counts. Being in the ASP.NET cache, it holds only
        ' between requests served by this application instance. A busy file returns at once and
        ' leaves the other request's lock; every other exit below goes through processEnd, which
        ' removes the key.
        If HttpContext.Current.Cache(strDir & "\" & uplFilename) IsNot Nothing Then
            'error, simultaneous processing detected
            strError = strError & "Unable to upload file at this time. Please try again awhile later.<br>"
            Return ImgID
        Else
            'first put a lock on it so that simultaneous process aren't allowed
            HttpContext.Current.Cache(strDir & "\" & uplFilename) = 1
            'check if file already exists
            ImgID = GetItemImageID(SKU, uplFilename)
            If ImgID = 0 Then
                'file didn't exist, just save it and create the record
                ImgPath = FileMgmt.UploadFile(fileUploaderCtrl, strDir, "")
                If Len(ImgPath) > 0 Then
                    'save the src filename first
                    ImgID = CreateItemImage(SKU, strDir, uplFilename, uplFileExt, Description, IsDefaultImg, strError)
                    If ImgID > 0 Then
                        'then rename the uploaded file
                        Try
                            ' The stored file is named from the new record ID, so the record must
                            ' exist before the rename. An upload "photo.jpg" that gets ID 42 ends
                            ' up as "42.jpg".
                            File.Move(ImgPath, strDir & "\" & ImgID & uplFileExt)
                        Catch ex As Exception
                            strError = strError & "Error renaming file. Please check with the system administrator.<br>"
                            ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                            GoTo processEnd
                        End Try
                        'now generate the thumbnails
                        GenThumbNails(ImgID, strDir, uplFileExt, strError)
                    End If
                End If
            Else
                If Overwrite = True Then
                    'file to be overwritten
                    ImgPath = FileMgmt.UploadFile(fileUploaderCtrl, strDir, "")
                    If Len(ImgPath) = 0 Then
                        GoTo processEnd
                    End If
                    'delete the thumbnails
                    If DeleteThumbNails(ImgID, strDir, uplFileExt, strError) = False Then
                        GoTo processEnd
                    End If
                    'delete the old image file
                    Try
                        ' The existing record was matched on this same upload filename, so its
                        ' stored file carries the same extension as uplFileExt. The old file must
                        ' be gone before the move, because File.Move fails when the destination
                        ' exists.
                        File.Delete(strDir & "\" & ImgID & uplFileExt)
                    Catch ex As Exception
                        strError = strError & "Error overwriting file. Please check with the system administrator.<br>"
                        ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                        GoTo processEnd
                    End Try
                    'then rename the uploaded file
                    Try
                        File.Move(ImgPath, strDir & "\" & ImgID & uplFileExt)
                    Catch ex As Exception
                        strError = strError & "Error renaming file. Please check with the system administrator.<br>"
                        ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                        GoTo processEnd
                    End Try
                    'now generate the thumbnails
                    GenThumbNails(ImgID, strDir, uplFileExt, strError)
                    ' Filename and extension are not passed, since the upload matched the existing
                    ' record by that same filename. Only description and default flag are sent.
                    UpdateItemImage(ImgID, Nothing, Nothing, Nothing, Description, IsDefaultImg, strError)
                Else
                    'file to be saved as another name
                    strError = strError & "Unable to save file as it already existed.<br>"
                    ' Reset so the caller receives 0 and treats the upload as not saved.
                    ImgID = 0
                End If
            End If
        End If
processEnd:
        'remove active process lock here
        HttpContext.Current.Cache.Remove(strDir & "\" & uplFilename)
        'done
        Return ImgID
    End Function

    ''' <summary>
    ''' Replaces the file of an existing image record, which may change its extension. The old file
    ''' is removed under its stored extension and the new one takes uplFileExt. Returns True only
    ''' when the record update returns a value above 0.
    ''' </summary>
    Friend Function OverwriteImage(ByVal fileUploaderCtrl As Mediachase.FileUploader.Web.UI.McHtmlInputFile, ByVal ImgID As Integer, Optional ByVal Description As String = Nothing, Optional ByVal IsDefaultImg As Boolean = False, Optional ByRef strError As String = Nothing) As Boolean
        Dim strDir As String = String.Empty
        Dim FileName As String = String.Empty
        Dim FileExt As String = String.Empty
        Dim ImgPath As String = String.Empty
        Dim uplFilename As String = Path.GetFileName(fileUploaderCtrl.PostedFile.FileName)
        Dim uplFileExt As String = Path.GetExtension(fileUploaderCtrl.PostedFile.FileName)

        'get the directory and filename 1st
        If GetItemImageFileInfo(ImgID, strDir, FileName, FileExt, Nothing, strError) Then
            'ensure the has been a lock on it so that simultaneous process aren't allowed
            If HttpContext.Current.Cache(strDir & "\" & FileName) IsNot Nothing Then
                'error, simultaneous processing detected
                strError = strError & "Unable to overwrite file at this time. Please try again awhile later.<br>"
                Return False
            Else
                'first put a lock on it so that simultaneous process aren't allowed
                HttpContext.Current.Cache(strDir & "\" & FileName) = 1
                'then save the file
                ImgPath = FileMgmt.UploadFile(fileUploaderCtrl, strDir, "")
                If Len(ImgPath) = 0 Then
                    'error saving the file
                    strError = strError & "Error saving uploaded file.<br>"
                Else
                    'file saved. delete the thumbnails
                    If DeleteThumbNails(ImgID, strDir, FileExt, strError) = False Then
                        GoTo processEnd
                    End If
                    'delete the old image file
                    Try
                        File.Delete(strDir & "\" & ImgID & FileExt)
                    Catch ex As Exception
                        strError = strError & "Error overwriting file. Please check with the system administrator.<br>"
                        ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                        GoTo processEnd
                    End Try
                    'then rename the uploaded file
                    Try
                        File.Move(ImgPath, strDir & "\" & ImgID & uplFileExt)
                    Catch ex As Exception
                        strError = strError & "Error renaming file. Please check with the system administrator.<br>"
                        ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                        GoTo processEnd
                    End Try
                    'now generate the thumbnails
                    GenThumbNails(ImgID, strDir, uplFileExt, strError)
                    ' The record takes the new original filename and extension, so later lookups
                    ' build the new stored name.
                    OverwriteImage = UpdateItemImage(ImgID, Nothing, uplFilename, uplFileExt, Description, IsDefaultImg, strError) > 0
                End If
            End If
        End If


' When the record lookup failed, strDir and FileName are still empty here. The key removed is then
' just a backslash, which was never set.
processEnd:
        'remove active process lock here
        HttpContext.Current.Cache.Remove(strDir & "\" & FileName)
        'done
        Return OverwriteImage
    End Function

    ''' <summary>
    ''' Same steps as the Mediachase overload above, using only the first file of the RadUpload.
    ''' </summary>
    Friend Function OverwriteImage(ByVal fileUploaderCtrl As Telerik.Web.UI.RadUpload, ByVal ImgID As Integer, Optional ByVal Description As String = Nothing, Optional ByVal IsDefaultImg As Boolean = False, Optional ByRef strError As String = Nothing) As Boolean
        Dim strDir As String = String.Empty
        Dim FileName As String = String.Empty
        Dim FileExt As String = String.Empty
        Dim ImgPath As String = String.Empty
        Dim uplFilename As String = Path.GetFileName(fileUploaderCtrl.UploadedFiles(0).FileName)
        Dim uplFileExt As String = Path.GetExtension(fileUploaderCtrl.UploadedFiles(0).FileName)

        'get the directory and filename 1st
        If GetItemImageFileInfo(ImgID, strDir, FileName, FileExt, Nothing, strError) Then
            'ensure the has been a lock on it so that simultaneous process aren't allowed
            If HttpContext.Current.Cache(strDir & "\" & FileName) IsNot Nothing Then
                'error, simultaneous processing detected
                strError = strError & "Unable to overwrite file at this time. Please try again awhile later.<br>"
                Return False
            Else
                'first put a lock on it so that simultaneous process aren't allowed
                HttpContext.Current.Cache(strDir & "\" & FileName) = 1
                'then save the file
                ImgPath = FileMgmt.UploadFile(fileUploaderCtrl, strDir, "")
                If Len(ImgPath) = 0 Then
                    'error saving the file
                    strError = strError & "Error saving uploaded file.<br>"
                Else
                    'file saved. delete the thumbnails
                    If DeleteThumbNails(ImgID, strDir, FileExt, strError) = False Then
                        GoTo processEnd
                    End If
                    'delete the old image file
                    Try
                        File.Delete(strDir & "\" & ImgID & FileExt)
                    Catch ex As Exception
                        strError = strError & "Error overwriting file. Please check with the system administrator.<br>"
                        ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                        GoTo processEnd
                    End Try
                    'then rename the uploaded file
                    Try
                        File.Move(ImgPath, strDir & "\" & ImgID & uplFileExt)
                    Catch ex As Exception
                        strError = strError & "Error renaming file. Please check with the system administrator.<br>"
                        ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                        GoTo processEnd
                    End Try
                    'now generate the thumbnails
                    GenThumbNails(ImgID, strDir, uplFileExt, strError)
                    OverwriteImage = UpdateItemImage(ImgID, Nothing, uplFilename, uplFileExt, Description, IsDefaultImg, strError) > 0
                End If
            End If
        End If


processEnd:
        'remove active process lock here
        HttpContext.Current.Cache.Remove(strDir & "\" & FileName)
        'done
        Return OverwriteImage
    End Function

    ''' <summary>
    ''' Same steps as the Mediachase overload, using only the first file of the RadUpload.
    ''' </summary>
    Friend Function UploadImage(ByVal fileUploaderCtrl As Telerik.Web.UI.RadUpload, ByVal SKU As String, Optional ByVal Description As String = Nothing, Optional ByVal IsDefaultImg As Boolean = False, Optional ByVal Overwrite As Boolean = False, Optional ByRef strError As String = Nothing) As Integer
        Dim strDir As String = ImgDir & "\" & SKU
        Dim uplFilename As String = Path.GetFileName(fileUploaderCtrl.UploadedFiles(0).FileName)
        Dim uplFileExt As String = Path.GetExtension(fileUploaderCtrl.UploadedFiles(0).FileName)
        Dim ImgPath As String
        Dim ImgID As Integer

        'ensure the directory stays inside the image directory
        If IsInImgDir(strDir) = False Then
            strError = strError & "Error accessing directory for saving uploaded file. Please check with the system administrator.<br>"
            GoTo processEnd
        End If

        'ensure the directory exists
        If Directory.Exists(strDir) = False Then
            Try
                Directory.CreateDirectory(strDir)
            Catch ex As Exception
                strError = strError & "Error accessing directory for saving uploaded file. Please check with the system administrator.<br>"
                ModuleLog("Error creating directory: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                GoTo processEnd
            End Try
        End If

        ' Same lock as the Mediachase overload, keyed by directory and upload filename.
        If HttpContext.Current.Cache(strDir & "\" & uplFilename) IsNot Nothing Then
            'error, simultaneous processing detected
            strError = strError & "Unable to upload file at this time. Please try again awhile later.<br>"
            Return ImgID
        Else
            'first put a lock on it so that simultaneous process aren't allowed
            HttpContext.Current.Cache(strDir & "\" & uplFilename) = 1
            'check if file already exists
            ImgID = GetItemImageID(SKU, uplFilename)
            If ImgID = 0 Then
                'file didn't exist, just save it and create the record
                ImgPath = FileMgmt.UploadFile(fileUploaderCtrl, strDir, "")
                If Len(ImgPath) > 0 Then
                    'save the src filename first
                    ImgID = CreateItemImage(SKU, strDir, uplFilename, uplFileExt, Description, IsDefaultImg, strError)
                    If ImgID > 0 Then
                        'then rename the uploaded file
                        Try
                            File.Move(ImgPath, strDir & "\" & ImgID & uplFileExt)
                        Catch ex As Exception
                            strError = strError & "Error renaming file. Please check with the system administrator.<br>"
                            ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                            GoTo processEnd
                        End Try
                        'now generate the thumbnails
                        GenThumbNails(ImgID, strDir, uplFileExt, strError)
                    End If
                End If
            Else
                If Overwrite = True Then
                    'file to be overwritten
                    ImgPath = FileMgmt.UploadFile(fileUploaderCtrl, strDir, "")
                    If Len(ImgPath) = 0 Then
                        GoTo processEnd
                    End If
                    'delete the thumbnails
                    If DeleteThumbNails(ImgID, strDir, uplFileExt, strError) = False Then
                        GoTo processEnd
                    End If
                    'delete the old image file
                    Try
                        File.Delete(strDir & "\" & ImgID & uplFileExt)
                    Catch ex As Exception
                        strError = strError & "Error overwriting file. Please check with the system administrator.<br>"
                        ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                        GoTo processEnd
                    End Try
                    'then rename the uploaded file
                    Try
                        File.Move(ImgPath, strDir & "\" & ImgID & uplFileExt)
                    Catch ex As Exception
                        strError = strError & "Error renaming file. Please check with the system administrator.<br>"
                        ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                        GoTo processEnd
                    End Try
                    'now generate the thumbnails
                    GenThumbNails(ImgID, strDir, uplFileExt, strError)
                    UpdateItemImage(ImgID, Nothing, Nothing, Nothing, Description, IsDefaultImg, strError)
                Else
                    'file to be saved as another name
                    strError = strError & "Unable to save file as it already existed.<br>"
                    ImgID = 0
                End If
            End If
        End If
processEnd:
        'remove active process lock here
        HttpContext.Current.Cache.Remove(strDir & "\" & uplFilename)
        'done
        Return ImgID
    End Function

    ''' <summary>
    ''' Removes the thumbnails, then the image file, then the record. The record goes last, so if a
    ''' file cannot be deleted the record remains and the delete can be retried. Returns True only
    ''' when the record delete returns nonzero.
    ''' </summary>
    Friend Function DeleteImage(ByVal ImgID As Integer, Optional ByRef strError As String = Nothing) As Boolean
        Dim strDir As String = String.Empty
        Dim FileName As String = String.Empty
        Dim FileExt As String = String.Empty

        'get the directory and filename 1st
        If GetItemImageFileInfo(ImgID, strDir, FileName, FileExt, Nothing, strError) Then
            'ensure the has been a lock on it so that simultaneous process aren't allowed
            If HttpContext.Current.Cache(strDir & "\" & FileName) IsNot Nothing Then
                'error, simultaneous processing detected
                strError = strError & "Unable to delete file at this time. Please try again awhile later.<br>"
                Return False
            Else
                'first put a lock on it so that simultaneous process aren't allowed
                HttpContext.Current.Cache(strDir & "\" & FileName) = 1

                'delete the thumbnails
                If DeleteThumbNails(ImgID, strDir, FileExt, strError) = False Then
                    GoTo processEnd
                End If

                'delete the image file
                Try
                    File.Delete(strDir & "\" & ImgID & FileExt)
                Catch ex As Exception
                    strError = strError & "Error deleting file. Please check with the system administrator.<br>"
                    ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                    GoTo processEnd
                End Try

                'delete the sql record too
                DeleteImage = DeleteItemImage(ImgID, strError) <> 0

            End If
        End If


processEnd:
        'remove active process lock here
        HttpContext.Current.Cache.Remove(strDir & "\" & FileName)

        'done
        Return DeleteImage
    End Function

    ''' <summary>
    ''' Writes one thumbnail per ThumbnailHT entry, named ImgID, "T", the key, then the extension.
    ''' For example, ID 42, key 2 and ".jpg" give "42T2.jpg". Non-image extensions return True
    ''' with no thumbnails. The first failure stops the loop and leaves earlier thumbnails on disk.
    ''' Callers here ignore the return and rely on strError.
    ''' </summary>
    Public Function GenThumbNails(ByVal ImgID As Integer, ByVal FilePath As String, ByVal FileExt As String, ByRef strError As String) As Boolean
        If Regex.IsMatch(FileExt, ImageExtRegex, RegexOptions.IgnoreCase) Then
            For Each ThumbIdx In ThumbnailHT.Keys
                Dim ThumbSize As ThumbNailStruct = ThumbnailHT(ThumbIdx)
                If FileMgmt.GenThumbnail(FilePath & "\" & ImgID & FileExt, FilePath & "\" & ImgID & "T" & ThumbIdx & FileExt, ThumbSize.Width, ThumbSize.Height) = False Then
                    strError = strError & "Error creating image thumbnail. Please check with the system administrator.<br>"
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Does nothing and returns True for extensions that do not match ImageExtRegex, since no
    ''' thumbnails are made for them.
    ''' </summary>
    Private Function DeleteThumbNails(ByVal ImgID As Integer, ByVal FilePath As String, ByVal FileExt As String, ByRef strError As String) As Boolean
        If Regex.IsMatch(FileExt, ImageExtRegex, RegexOptions.IgnoreCase) Then
            For Each ThumbIdx In ThumbnailHT.Keys
                Try
                    ' File.Delete does not throw for an absent file, so a missing thumbnail is not
                    ' an error. The first failure stops the loop and leaves later thumbnails in
                    ' place.
                    File.Delete(FilePath & "\" & ImgID & "T" & ThumbIdx & FileExt)
                Catch ex As Exception
                    strError = strError & "Error deleting file. Please check with the system administrator.<br>"
                    ModuleLog("Error deleting file: " & ex.Message, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
                    Return False
                End Try
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when strDir resolves to ImgDir itself or a folder beneath it. The
    ''' comparison ignores case, as Windows paths do.
    ''' </summary>
    Private Function IsInImgDir(ByVal strDir As String) As Boolean
        Try
            ' Both paths get a trailing backslash before comparing, so a sibling folder that only
            ' shares the prefix fails. For example, with ImgDir "D:\Img", a SKU of "..\Img2"
            ' resolves to "D:\Img2\", which does not start with "D:\Img\". GetFullPath also
            ' collapses ".." segments, and any path it rejects throws and counts as outside.
            Dim basePath As String = Path.GetFullPath(ImgDir & "\")
            Dim fullPath As String = Path.GetFullPath(strDir & "\")
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Shortlist Management"
    ''' <summary>
    ''' Adds one row for the SKU, login and quantity and returns the result of ExecSQLNonQuery. A
    ''' result of 0 adds an error.
    ''' </summary>
    Friend Function CreateSKUShortlist(ByVal SKU As String, ByVal LoginID As Integer, ByVal Qty As Integer, Optional ByRef strError As String = Nothing) As Integer
        Dim SQLFields As String = ""
        Dim SQLQuery As String
        Dim SQLValues As String = ""
        AddInsertField(SQLFields, SQLValues, SKU, "SKU", DBType.DBStringN)
        AddInsertField(SQLFields, SQLValues, LoginID, "LoginID", DBType.DBNumeric)
        AddInsertField(SQLFields, SQLValues, Qty, "Qty", DBType.DBNumeric)
        SQLQuery = "INSERT INTO tblINVShortlist (" & SQLFields & ") VALUES (" & SQLValues & ")"

        CreateSKUShortlist = ExecSQLNonQuery(SQLQuery, 240, False, "")
        If CreateSKUShortlist = 0 Then
            strError = strError & "Error creating shortlist.<br>"
        End If
    End Function

    Friend Function UpdateSKUShortlist(ByVal SKU As String, ByVal LoginID As Integer, ByVal Qty As Integer, Optional ByRef strError As String = Nothing) As Integer
        Dim SQLFields As String = ""
        Dim SQLQuery As String
        AddUpdField(SQLFields, Qty, "Qty", DBType.DBNumeric, False)
        ' Only rows with SearchID 0 are touched, so shortlist rows with another SearchID for the
        ' same SKU and login stay as they are. A missing row also gives 0 and is reported as an
        ' error.
        SQLQuery = "UPDATE tblINVShortlist SET " & SQLFields & " WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN) & " AND LoginID = " & LoginID & " AND SearchID = 0"

        UpdateSKUShortlist = ExecSQLNonQuery(SQLQuery, 240, False, "")
        If UpdateSKUShortlist = 0 Then
            strError = strError & "Error updating shortlist.<br>"
        End If
    End Function

    Friend Function DeleteSKUShortlist(ByVal SKU As String, ByVal LoginID As Integer, ByRef strError As String) As Integer
        Dim SQLQuery As String
        ' Same SearchID 0 filter as the update. Deleting an item not on the list returns 0 and
        ' adds an error.
        SQLQuery = "DELETE FROM tblINVShortlist WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN) & " AND LoginID = " & LoginID & " AND SearchID = 0"

        DeleteSKUShortlist = ExecSQLNonQuery(SQLQuery, 240, False, "")
        If DeleteSKUShortlist = 0 Then
            strError = strError & "Error deleting from shortlist.<br>"
        End If
    End Function
#End Region

#Region "Locations Management"
    ''' <summary>
    ''' Fills only the ByRef arguments the caller passes as non-Nothing, so pass "" to ask for a
    ''' field. NULL columns come back as "". When no row matches, the arguments keep their values.
    ''' Only the first row is read.
    ''' </summary>
    Public Sub GetLocationDetails(ByVal LocationID As Integer, Optional ByRef Type As String = Nothing, Optional ByRef Name As String = Nothing, Optional ByRef Address As String = Nothing)
        Dim SQLFields As String = String.Empty
        Dim SQLQuery As String = String.Empty
        Dim SQLDR As DataRow
        Dim SQLDT As DataTable = Nothing

        AddSelField(SQLFields, Type, "Type")
        AddSelField(SQLFields, Name, "Name")
        AddSelField(SQLFields, Address, "Address")
        SQLQuery = "SELECT " & SQLFields & " FROM tblINVLocations" & " WHERE LocationID = " & SQLQuotes(LocationID, DBType.DBNumeric)
        If ExecSQLDR(SQLQuery, SQLDT, 240, False, "") > 0 Then
            'has result
            SQLDR = SQLDT.Rows(0)
            If Type IsNot Nothing Then
                Type = NZStr(SQLDR("Type"), "")
            End If
            If Name IsNot Nothing Then
                Name = NZStr(SQLDR("Name"), "")
            End If
            If Address IsNot Nothing Then
                Address = NZStr(SQLDR("Address"), "")
            End If
            SQLDR = Nothing
        End If
    End Sub

    Friend Function CreateLocation(ByVal Type As String, ByVal Name As String, Optional ByVal Address As String = Nothing, Optional ByRef strError As String = Nothing) As Integer
        Dim SQLFields As String = ""
        Dim SQLQuery As String
        Dim SQLValues As String = ""
        AddInsertField(SQLFields, SQLValues, Type, "Type", DBType.DBStringN)
        AddInsertField(SQLFields, SQLValues, Name, "Name", DBType.DBStringN)
        AddInsertField(SQLFields, SQLValues, Address, "Address", DBType.DBStringN)
        ' CreatedBy is taken from the current login, not from the caller.
        AddInsertField(SQLFields, SQLValues, IGWebAppSecure.Main.GetCurrentLoginID(), "CreatedBy", DBType.DBNumeric)
        ' SCOPE_IDENTITY in the same batch returns the ID generated by this insert, not one made
        ' by triggers or other sessions.
        SQLQuery = "INSERT INTO tblINVLocations (" & SQLFields & ") VALUES(" & SQLValues & ");SELECT SCOPE_IDENTITY();"

        ' NZInt turns a NULL result into 0, which counts as failure.
        CreateLocation = NZInt(ExecSQLScalar(SQLQuery, 240, False, ""), 0)
        If CreateLocation <= 0 Then
            strError = strError & "Error creating location record.<br>"
        End If
    End Function

    Friend Function UpdateLocation(ByVal LocationID As Integer, ByVal Type As String, ByVal Name As String, Optional ByVal Address As String = Nothing, Optional ByRef strError As String = Nothing) As Integer
        Dim SQLFields As String = String.Empty
        Dim SQLQuery As String = String.Empty
        AddUpdField(SQLFields, Type, "Type", DBType.DBStringN, True)
        AddUpdField(SQLFields, Name, "Name", DBType.DBStringN, True)
        AddUpdField(SQLFields, Address, "Address", DBType.DBStringN, True)
        AddUpdField(SQLFields, IGWebAppSecure.Main.GetCurrentLoginID(), "ModifiedBy", DBType.DBNumeric, False)
        ' ModifiedDate comes from the database server clock through GETDATE().
        AddUpdField(SQLFields, "GETDATE()", "ModifiedDate", DBType.DBFunction, False)
        SQLQuery = "UPDATE tblINVLocations SET " & SQLFields & " WHERE LocationID = " & SQLQuotes(LocationID, DBType.DBNumeric)

        UpdateLocation = ExecSQLNonQuery(SQLQuery, 240, False, "")
        ' A LocationID that matches no row also returns 0 and is reported as an error.
        If UpdateLocation = 0 Then
            strError = strError & "Error updating location record.<br>"
        End If
    End Function

#End Region

End Module
