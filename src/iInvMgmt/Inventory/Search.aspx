<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.Search" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Item Search</title></head>
<body style="margin:0;overflow:hidden">
    <iframe id="frmTop" name="SearchBar" runat="server" src="SearchBasic.aspx" frameborder="0" style="width:100%;height:210px;border:0"></iframe>
    <iframe id="frmBottom" name="SearchResult" runat="server" src="SearchResult.aspx" frameborder="0" style="width:100%;height:calc(100vh - 215px);border:0"></iframe>
</body>
</html>
