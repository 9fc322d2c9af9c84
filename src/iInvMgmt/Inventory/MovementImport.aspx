<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.MovementImport" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Movement import</title><asp:Literal ID="LitCss" runat="server" /></head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<telerik:RadStyleSheetManager ID="RadStyleSheetManager1" runat="server" />
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<h3><asp:Label ID="lblTitle" runat="server" Text="Movement import" /></h3>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblInfo" runat="server" />
<p><mc:McHtmlInputFile ID="McHtmlInputMovement" runat="server" /> <asp:Button ID="btnImport" runat="server" Text="Import" /></p>
<asp:Label ID="lblStatus" runat="server" />
</form>
</body>
</html>
