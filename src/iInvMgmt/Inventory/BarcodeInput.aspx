<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.BarcodeInput" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Barcode input</title><asp:Literal ID="LitCss" runat="server" /></head>
<body>
<form id="form1" runat="server" defaultbutton="btnImHidden" defaultfocus="txtBarcode">
<input type="hidden" id="hMoveID" runat="server" /><input type="hidden" id="hMoveIDRef" runat="server" /><input type="hidden" id="hType" runat="server" />
<asp:HiddenField ID="hfMoveType" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="false" />
<div id="div1" runat="server">Movement: <asp:Label ID="lblMoveID" runat="server" Font-Bold="true" /></div>
<div id="div2" runat="server">Linked: <asp:Literal ID="litMoveIdRef" runat="server" /></div>
<div id="div3" runat="server">Date: <asp:Label ID="lblMoveDate" runat="server" /> Type: <asp:Label ID="lblMoveType" runat="server" /></div>
<p>Scan a barcode or type a quantity:<br />
<asp:TextBox ID="txtBarcode" runat="server" AutoPostBack="true" Width="250" />
<asp:Button ID="btnImHidden" runat="server" Text="" style="display:none" />
<ic:SingleClickButton ID="sbtnUpdate" runat="server" Text="Enter" /></p>
<p><asp:Label ID="lblItems" runat="server" /></p>
<ic:ConfirmationButton ID="clbtnDelete2" runat="server" Text="Remove last scanned item" ConfirmText="Remove the last scanned item from this movement?" />
</form>
</body>
</html>
