<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.UploadMovement" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Import movement lines</title><asp:Literal ID="LitCss" runat="server" /></head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<telerik:RadStyleSheetManager ID="RadStyleSheetManager1" runat="server" />
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<telerik:RadProgressManager ID="RadProgressManager1" runat="server" />
<input type="hidden" id="hMoveID" runat="server" /><input type="hidden" id="hMoveIDRef" runat="server" /><input type="hidden" id="hType" runat="server" />
<div id="divNoPermission" runat="server" visible="false">You do not have permission to import movements.</div>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<div id="divUpload" runat="server">
<p><asp:LinkButton ID="lbnDownload" runat="server" Text="Download stock in hand at this location" /></p>
<p>Excel file (.xls, .xlsx) with the columns LocationID, SKU, Quantity, Remarks:</p>
<telerik:RadUpload ID="RadUploadMovement" runat="server" />
<asp:Button ID="btnUpload" runat="server" Text="Upload" />
<asp:Button ID="btnClose" runat="server" Text="Close" />
<telerik:RadProgressArea ID="RadProgressArea1" runat="server" />
</div>
<asp:Label ID="lblStatus" runat="server" />
<asp:Literal ID="litInfo" runat="server" />
</form>
</body>
</html>
