<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.MovementViewer" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Movement</title>
<style>.iMLTabStrip a,.iMLTabStrip span{display:inline-block;padding:4px 12px;border:1px solid #999;border-bottom:0;margin-right:2px;text-decoration:none}.iMLTabSel{background:#ddd;font-weight:bold}.iMLTabDis{color:#aaa}</style></head>
<body style="margin:4px">
<form id="form1" runat="server">
<asp:Label ID="lblName" runat="server" />
<ic:iMLTabs ID="pnTabs" runat="server" Height="680px" />
</form>
</body>
</html>
