<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.MoveMain" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Movement</title></head>
<body>
<form id="form1" runat="server">
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="false" />
<table>
<tr><td>Movement ID:</td><td><asp:TextBox ID="txtMoveID" runat="server" Width="160" /> <asp:Literal ID="litMoveIDRef" runat="server" /></td></tr>
<tr id="trType" runat="server"><td>Type:</td><td><ic:iDropDownList ID="ddlType" runat="server" AutoPostBack="true" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'MovementType' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
<tr><td>Date:</td><td><pb:DateTextBox ID="txtDate" runat="server" Width="110" /></td></tr>
<tr><td><asp:Label ID="lblSrc" runat="server" Text="Location:" /></td><td><ic:iDropDownList ID="ddlLocation" runat="server" SQLString="SELECT LocationID, Name FROM tblINVLocations ORDER BY Name" DataValueField="LocationID" DataTextField="Name" />
 Sub-location <asp:TextBox ID="txtSubLocation" runat="server" Width="120" /></td></tr>
<tr id="trDest" runat="server"><td>Destination:</td><td><ic:iDropDownList ID="ddlDestLocation" runat="server" SQLString="SELECT LocationID, Name FROM tblINVLocations ORDER BY Name" DataValueField="LocationID" DataTextField="Name" />
 Sub-location <asp:TextBox ID="txtDestSubLocation" runat="server" Width="120" /></td></tr>
<tr><td>Status:</td><td><ic:iDropDownList ID="ddlStatus" runat="server" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
<tr id="trRef" runat="server"><td>Reference:</td><td><asp:TextBox ID="txtRefID" runat="server" Width="200" /></td></tr>
<tr id="trOrder" runat="server"><td>Order no:</td><td><asp:TextBox ID="txtOrderNo" runat="server" Width="200" /></td></tr>
<tr id="trRcpt" runat="server"><td>Recipient:</td><td><ict:iContactPickerACTB ID="txtRoleID" runat="server" Width="250" /></td></tr>
<tr id="trAdd" runat="server"><td>Address:</td><td><asp:TextBox ID="txtAddress" runat="server" TextMode="MultiLine" Rows="3" Columns="40" /></td></tr>
<tr><td>Remarks:</td><td><asp:TextBox ID="txtRemarks" runat="server" TextMode="MultiLine" Rows="3" Columns="40" /></td></tr>
<tr><td></td><td><asp:Button ID="btnUpdate" runat="server" Text="Save" /></td></tr>
</table>
</form>
</body>
</html>
