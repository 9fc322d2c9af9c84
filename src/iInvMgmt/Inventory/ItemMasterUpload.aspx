<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.ItemMasterUpload" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Item master import</title></head>
<body>
<ic:SkinResource ID="sr1" runat="server" />
<form id="form1" runat="server" enctype="multipart/form-data">
<telerik:RadStyleSheetManager ID="RadStyleSheetManager1" runat="server" />
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<telerik:RadProgressManager ID="RadProgressManager1" runat="server" />
<h3>Import items from Excel</h3>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<p><telerik:RadUpload ID="ruItems" runat="server" /></p>
<telerik:RadProgressArea ID="RadProgressArea1" runat="server" />
<p><asp:Button ID="btnUpload" runat="server" Text="Upload" /></p>
<asp:Label ID="lblStatus" runat="server" />
<asp:Literal ID="litInfo" runat="server" />
</form>
</body>
</html>
