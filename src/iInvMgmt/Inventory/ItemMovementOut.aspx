<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.ItemMovementOut" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Movement items</title></head>
<body>
<form id="form1" runat="server">
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="false" />
<table>
<tr><td>Movement ID:</td><td><asp:TextBox ID="txtMoveID" runat="server" Width="160" /> <asp:Literal ID="litMoveIDRef" runat="server" /></td></tr>
<tr><td>Type:</td><td><ic:iDropDownList ID="ddlType" runat="server" AutoPostBack="true" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'MovementType' AND LookupKey IN ('O', 'I', 'T') ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /> <asp:Label ID="lblType" runat="server" /></td></tr>
<tr><td>Date:</td><td><pb:DateTextBox ID="txtDate" runat="server" Width="110" /></td></tr>
<tr><td><asp:Label ID="lblSrc" runat="server" Text="Location:" /></td><td><ic:iDropDownList ID="ddlLocation" runat="server" SQLString="SELECT LocationID, Name FROM tblINVLocations ORDER BY Name" DataValueField="LocationID" DataTextField="Name" /></td></tr>
<tr id="trDest" runat="server"><td>Destination:</td><td><ic:iDropDownList ID="ddlDestLocation" runat="server" SQLString="SELECT LocationID, Name FROM tblINVLocations ORDER BY Name" DataValueField="LocationID" DataTextField="Name" /></td></tr>
<tr><td>Status:</td><td><ic:iDropDownList ID="ddlStatus" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'MovementStatus' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
<tr id="trRef" runat="server"><td>Reference:</td><td><asp:TextBox ID="txtRefID" runat="server" Width="200" /></td></tr>
<tr id="trOrder" runat="server"><td>Order no:</td><td><asp:TextBox ID="txtOrderNo" runat="server" Width="200" /></td></tr>
<tr id="trRcpt" runat="server"><td>Recipient:</td><td><ict:iContactPickerACTB ID="txtRoleID" runat="server" Width="250" /></td></tr>
<tr id="trAdd" runat="server"><td>Address:</td><td><asp:TextBox ID="txtAddress" runat="server" TextMode="MultiLine" Rows="3" Columns="40" /></td></tr>
<tr><td>Remarks:</td><td><asp:TextBox ID="txtRemarks" runat="server" TextMode="MultiLine" Rows="2" Columns="40" /></td></tr>
<tr><td>Item:</td><td><inv:iInvMgmtItemPickerACTB ID="txtItemMaster" runat="server" Width="300" /> Qty <asp:TextBox ID="txtQty" runat="server" Width="50" /> <asp:Button ID="btnAdd" runat="server" Text="Add" /></td></tr>
</table>
<asp:Panel ID="pnlPaging" runat="server" Visible="false">
 <asp:LinkButton ID="FirstPage" runat="server" Text="&lt;&lt;" /> <asp:LinkButton ID="PrevPage" runat="server" Text="&lt;" />
 <asp:DropDownList ID="cmbPage" runat="server" AutoPostBack="true" /> of <asp:Label ID="lblTotalPages" runat="server" />
 <asp:LinkButton ID="NextPage" runat="server" Text="&gt;" /> <asp:LinkButton ID="LastPage" runat="server" Text="&gt;&gt;" /> <asp:Label ID="lblResultCount" runat="server" />
</asp:Panel>
<asp:Panel ID="pnItem" runat="server">
<asp:DataGrid ID="dgItems" runat="server" AutoGenerateColumns="false" DataKeyField="SKU" CellPadding="3">
 <HeaderStyle Font-Bold="true" />
 <Columns>
  <asp:BoundColumn DataField="SKU" HeaderText="SKU" />
  <asp:BoundColumn DataField="Description" HeaderText="Description" />
  <asp:TemplateColumn HeaderText="Qty"><ItemTemplate><asp:TextBox ID="txtDgQty" runat="server" Width="60" Text='<%# Eval("Qty") %>' /></ItemTemplate></asp:TemplateColumn>
  <asp:BoundColumn DataField="UOM" HeaderText="UOM" />
  <asp:TemplateColumn HeaderText="Remarks"><ItemTemplate><asp:TextBox ID="txtDgRemarks" runat="server" Width="200" Text='<%# Eval("Remarks") %>' /></ItemTemplate></asp:TemplateColumn>
 </Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Button ID="btnUpdate" runat="server" Text="Save" />
</form>
</body>
</html>
