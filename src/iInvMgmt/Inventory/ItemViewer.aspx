<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.ItemViewer" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Item</title><style>.iMLTabStrip a, .iMLTabStrip span { margin-right: 14px } .iMLTabSel { font-weight: bold } .iMLTabDis { color: gray }</style></head>
<body style="margin:4px">
<form id="form1" runat="server">
    <h3 style="margin:2px 0"><asp:Label ID="lblHeader" runat="server" Text="New item" /></h3>
    <ic:iMLTabs ID="pnTabs" runat="server" Height="760px" />
</form>
</body>
</html>
