' Serves AJAX requests for the inventory screens, choosing an operation from the "Action"
' parameter and reading its arguments from a JSON object posted in the "data" form field. The tab
' operations load tab definitions for one category, build a FullPath link per tab that carries the
' selected SKU or movement ID, and send them back with a title. The list operation runs a stored
' procedure and returns its rows. Every reply is written through SendJSON_Dynamic with a result
' code, and any runtime error ends in a logged failure reply.
Imports System.Web
Imports System.Web.Services

Imports System.Data
Imports System.Data.SqlClient

Public Class JSON
    Implements System.Web.IHttpHandler
    
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        On Error GoTo ErrorHandler

        Dim Obj As Object
        Dim jsonReader As New JsonFx.Json.JsonReader
        ' Obj is late-bound, so reading a member such as Obj.SKU that the posted JSON lacks raises
        ' an error and jumps to ErrorHandler.
        Obj = jsonReader.Read(context.Request.Form("data"))

        ' An unknown or missing Action matches no case, so no reply is written.
        Select Case context.Request.Params("Action")
            Case "GenItemTabs"
                GetItemTabs(Obj.SKU)

            Case "GenMovementTabs"
                GetMovementTabs(Obj.MoveID)

            Case "GetItemMasterList"
                GetItemMasterList(Obj.Type, Obj.Category, Obj.ImgID)

        End Select

        Exit Sub
ErrorHandler:
        ' Every error, including a bad JSON payload, is logged and answered with the
        ' NoAccess_NoLogin code and a retry message.
        ModuleLog("Error in Iinventory.JSON.ashx.ProcessRequest() : " & Err.Number & ", " & "Description: " & Err.Description & ", Error: " & Err.ToString(), SeverityLvl.ErrorNotify, False, False)
        SendJSON(ResultCodes.NoAccess_NoLogin, "AJAX Error-Please retry. If this happens again, please inform support.", "", False, True)

    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            ' False makes ASP.NET create a new handler instance for each request.
            Return False
        End Get
    End Property

    Private Sub GetItemTabs(Optional SKU As String = "")
        Dim Data As DataTable
        Dim Msg As String = ""
        Dim o As Object = New Dynamic.ExpandoObject
        Dim strSQL As String
        Dim iIndex As Integer

        'Get data
        strSQL = "SELECT TabName, TabKey, URL, Disabled, Css, Js FROM tblInvTabs WHERE Category = 'ItemMaster' ORDER BY DispOrder, TabName"

        Data = New DataTable
        ExecSQLDR(strSQL, Data, 240, False, "")
        ' With no SKU, only the first tab keeps its stored Disabled value and the rest are
        ' disabled. With four tabs, rows 1 to 3 are disabled and row 0 is left as it is.
        If SKU = "" Then
            'Disable items if SKU not selected
            For iIndex = 1 To Data.Rows.Count - 1
                Data.Rows(iIndex)("Disabled") = True
            Next
        End If

        If Data.Rows.Count > 0 Then
            Dim drRow As DataRow

            Data.Columns.Add("FullPath")
            For Each drRow In Data.Rows
                ' A "~" marks an application-relative path, which ToAbsolute turns into a root
                ' path. The joiner is "&" if the URL already has a query, so "page.aspx?x=1" with
                ' SKU "A 1" becomes "page.aspx?x=1&SKU=A+1".
                If InStr(drRow("Url").ToString, "~") > 0 Then
                    drRow("FullPath") = VirtualPathUtility.ToAbsolute(drRow("Url").ToString) & IIf(InStr(drRow("Url"), "?") > 0, "&SKU=", "?SKU=") & HttpUtility.UrlEncode(NZStr(SKU))
                Else
                    drRow("FullPath") = drRow("Url").ToString & IIf(InStr(drRow("Url"), "?") > 0, "&SKU=", "?SKU=") & HttpUtility.UrlEncode(NZStr(SKU))
                End If
            Next

            o.Tbl = New JSONRetTbl(Data, False, False)
            If Len(SKU) > 0 Then
                o.Title = "Item: " & NZStr(SKU)
            Else
                o.Title = "Item Entry"
            End If
            SendJSON_Dynamic(ResultCodes.Success, Msg, o, False, True)
            ' The added column is dropped only after the reply has been sent.
            Data.Columns.Remove("FullPath")
        Else
            '=== End of the Result dataset
            SendJSON_Dynamic(ResultCodes.NoItemsFound, Msg, o, False, True)
        End If

    End Sub

    Private Sub GetMovementTabs(Optional MoveID As String = "")
        Dim Data As DataTable
        Dim Msg As String = ""
        Dim o As Object = New Dynamic.ExpandoObject
        Dim strSQL As String
        Dim iIndex As Integer

        'Get data
        strSQL = "SELECT TabName, TabKey, URL, Disabled, Css, Js FROM tblInvTabs WHERE Category = 'Movement' ORDER BY DispOrder, TabName"

        Data = New DataTable
        ExecSQLDR(strSQL, Data, 240, False, "")

        ' Works like the SKU case in GetItemTabs: only the first tab stays enabled when no
        ' movement is selected.
        If MoveID = "" Then
            'Disable items if movement not selected
            For iIndex = 1 To Data.Rows.Count - 1
                Data.Rows(iIndex)("Disabled") = True
            Next
        End If

        If Data.Rows.Count > 0 Then
            Dim drRow As DataRow

            Data.Columns.Add("FullPath")
            For Each drRow In Data.Rows
                If InStr(drRow("Url").ToString, "~") > 0 Then
                    drRow("FullPath") = VirtualPathUtility.ToAbsolute(drRow("Url").ToString) & IIf(InStr(drRow("Url"), "?") > 0, "&MoveID=", "?MoveID=") & NZStr(MoveID)
                Else
                    drRow("FullPath") = drRow("Url").ToString & IIf(InStr(drRow("Url"), "?") > 0, "&MoveID=", "?MoveID=") & NZStr(MoveID)
                End If
            Next

            o.Tbl = New JSONRetTbl(Data, False, False)
            o.Title = "Item Movement"
            SendJSON_Dynamic(ResultCodes.Success, Msg, o, False, True)
            Data.Columns.Remove("FullPath")
        Else
            '=== End of the Result dataset
            SendJSON_Dynamic(ResultCodes.NoItemsFound, Msg, o, False, True)
        End If

    End Sub

    Private Sub GetItemMasterList(Optional Type As String = "", Optional Category As String = "", Optional ImgID As String = "")
        Dim Msg As String = ""
        ' Each argument is passed through SQLQuotes as a string, and the resulting statement is
        ' logged at debug level.
        Dim SQL As String = "EXEC dbo.spINV_GetItemMasterList " & SQLQuotes(Type, DBType.DBStringN) & "," & SQLQuotes(Category, DBType.DBStringN) & "," & SQLQuotes(ImgID, DBType.DBStringN)
        ModuleLog(SQL, SeverityLvl.DebugInfo, False, False)

        'Get data
        Dim Data As DataTable = New DataTable
        ExecSQLDR(SQL, Data, 240, False, "")

        Dim o As Object = New Dynamic.ExpandoObject

        'Build the Result object
        o.Tbl = New JSONRetTbl(Data, False, False)

        ' Tbl is set even when no rows are found, so the NoData reply still carries the empty
        ' table.
        If Data.Rows.Count > 0 Then
            SendJSON_Dynamic(ResultCodes.Success, Msg, o, False, True)
        Else
            '=== End of the Result dataset
            SendJSON_Dynamic(ResultCodes.NoData, Msg, o, False, True)
        End If

    End Sub


End Class
