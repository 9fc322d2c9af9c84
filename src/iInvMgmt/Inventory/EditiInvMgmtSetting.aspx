<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.EditiInvMgmtSetting" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Setting</title></head>
<body>
<form id="Form1" runat="server">
<h3><asp:Label ID="lblLabel" runat="server" /></h3>
<asp:Label ID="lblCategory" runat="server" Font-Bold="true" />
<asp:ValidationSummary ID="vsAdd" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Panel ID="Panel1" runat="server">
<table>
  <tr><td>Key</td><td><asp:TextBox ID="txtKey" runat="server" MaxLength="50" /><asp:Label ID="lblKey" runat="server" />
    <asp:RequiredFieldValidator ID="rfvKey" runat="server" ControlToValidate="txtKey" ErrorMessage="Key is required." Text="*" /></td></tr>
  <tr><td>Description</td><td><asp:Panel ID="pnDesc" runat="server"><asp:TextBox ID="txtDesc" runat="server" Columns="40" /></asp:Panel></td></tr>
</table>
<asp:Panel ID="pnDispOrder" runat="server" Visible="false">Display order
  <asp:TextBox ID="txtDispOrder" runat="server" Columns="5" Text="0" />
  <asp:RangeValidator ID="rvDispOrder" runat="server" ControlToValidate="txtDispOrder" Type="Integer" MinimumValue="0" MaximumValue="32767"
    Enabled="false" ErrorMessage="Display order must be a whole number." Text="*" />
</asp:Panel>
<p><asp:Button ID="btnSave" runat="server" Text="Save" /> <input type="button" value="Close" onclick="top.close();" /></p>
</asp:Panel>
</form>
</body>
</html>
