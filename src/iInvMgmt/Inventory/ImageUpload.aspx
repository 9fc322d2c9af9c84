<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.ImageUpload" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Upload image</title><asp:Literal ID="LitCss2" runat="server" /></head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<p><telerik:RadUpload ID="RadUploadImage" runat="server" /></p>
<p><asp:CheckBox ID="cbxDefault" runat="server" Text="Default image of the item" /></p>
<p><asp:Button ID="btnUpload" runat="server" Text="Upload" /> <input type="button" value="Close" onclick="window.close();" /></p>
</form>
</body>
</html>
