Public Class DownloadImage
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim intImageID As Int32 = 0
        Dim strBaseDir As String = String.Empty
        Dim strFileName As String = String.Empty
        Dim strFileExt As String = String.Empty
        Dim strContentType As String = String.Empty
        Dim strFullPathFileName As String = String.Empty
        Dim tSKU As String = String.Empty
        Dim tFName As String = String.Empty


        If Not IsPostBack Then
            Try
                intImageID = NZInt(Request.QueryString("ImgID"), 0)
                tSKU = NZStr(Request.QueryString("sku"), "")
                tFName = NZStr(Request.QueryString("fn"), "")

                ' Both sku and fn are needed. Otherwise the ImgID query value is used as given.
                If Len(tSKU) > 0 And Len(tFName) > 0 Then
                    FileLog2("qsSKU> " & tSKU & "/qsFilename> " & tFName, 0)

                    'This mode will be used specifiy a SKU and a filename of an image from tblINVItemImages.
                    If UCase(tFName) = "DEFAULT.JPG" Then
                        'This is will return current item's default image.
                        intImageID = NZInt(ExecSQLScalar("SELECT DefaultImgID FROM tblINVItemMaster " & _
                             "WHERE SKU = " & SQLQuotes(tSKU, DBType.DBStringN)), 0)
                    Else
                        ' GetExtension keeps the leading dot: "a.jpg" gives ".jpg".
                        Dim tExt As String = IO.Path.GetExtension(tFName)
                        ' The literal sku "SKU" searches all items by file name and takes the
                        ' first match.
                        If UCase(tSKU) = "SKU" And UCase(tFName) <> "DEFAULT.JPG" Then
                            'Filename qs is a ImgID
                            'This clause should not be used unless required.. Security breach!
                            intImageID = NZInt(ExecSQLScalar("SELECT TOP(1) ImgID FROM tblINVItemImages " & _
                                    "WHERE FileName = " & SQLQuotes(tFName, DBType.DBStringN) & _
                                    " AND FileExt = " & SQLQuotes(tExt, DBType.DBStringN)), 0)
                        ElseIf UCase(tSKU) <> "SKU" And UCase(tFName) <> "DEFAULT.JPG" Then
                            ' No matching row leaves intImageID at 0.
                            intImageID = NZInt(ExecSQLScalar("SELECT ImgID FROM tblINVItemImages " & _
                                    "WHERE SKU = " & SQLQuotes(tSKU, DBType.DBStringN) & _
                                    " AND FileName = " & SQLQuotes(tFName, DBType.DBStringN) & _
                                    " AND FileExt = " & SQLQuotes(tExt, DBType.DBStringN)), 0)
                        End If

                    End If
                End If
                If GetItemImageFileInfo(intImageID, strBaseDir, strFileName, strFileExt, strContentType) Then
                    If Request.QueryString("ThumbNailID") <> "" Then
                        ' Thumbnail file name: base "D:\img", ID 42, ThumbNailID "2", ext ".jpg"
                        ' gives "D:\img\42T2.jpg".
                        strFullPathFileName = String.Concat(strBaseDir, "\", intImageID, "T", Request.QueryString("ThumbNailID"), strFileExt)
                    Else
                        strFullPathFileName = strBaseDir & "\" & intImageID & strFileExt
                    End If

                    'This portion will be used for non-image files that needs to be downloaded (forced) to the client's local machine.
                    If Not IsPathInFolder(strBaseDir, strFullPathFileName) Then
                        'Default NoImage.gif
                        DownloadFile(ImgDir & "\" & NoImageFile, NoImageFile, NoImageFileExt, True)
                    ElseIf Request.QueryString("DL") = "1" Then
                        ' DL=1 leaves off the final True argument that every other call here
                        ' passes.
                        DownloadFile(strFullPathFileName, strFileName, strFileExt)
                    Else
                        DownloadFile(strFullPathFileName, strFileName, strFileExt, True)
                    End If
                Else
                    'Default NoImage.gif
                    DownloadFile(ImgDir & "\" & NoImageFile, NoImageFile, NoImageFileExt, True)
                End If

            Catch ex As Exception
                ' Errors are only logged, so the response may be empty.
                FileLog2("DownloadImage> Page_Load> ex.Message> " & ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' True only when the resolved path lies under baseDir. GetFullPath resolves "..", so
    ''' "D:\img\..\x.jpg" becomes "D:\x.jpg" and is rejected.
    ''' </summary>
    Private Shared Function IsPathInFolder(ByVal baseDir As String, ByVal fullPath As String) As Boolean
        ' Exactly one trailing separator, so "D:\img2\a.jpg" does not match base "D:\img".
        Dim tBase As String = IO.Path.GetFullPath(baseDir & "\").TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Return IO.Path.GetFullPath(fullPath).StartsWith(tBase, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
