<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.InventoryList" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Inventory List</title><style>.hgh{background:#ffd}</style></head>
<body>
<form id="form1" runat="server">
<h3>Stock on Hand</h3>
<a href="#" onclick="var r=document.getElementById('trFilters');r.style.display=r.style.display=='none'?'':'none';return false;">Filters</a>:
<asp:Label ID="lblFilters" runat="server" />
<table>
<tr id="trFilters" runat="server"><td>
 Location <ic:iDropDownList ID="ddlLocation" runat="server" SQLString="SELECT LocationID, Name FROM tblINVLocations ORDER BY Name" DataValueField="LocationID" DataTextField="Name" />
 Sub-location <asp:TextBox ID="txtSubLocation" runat="server" Columns="8" />
 Location type <ic:iDropDownList ID="ddlLocationType" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat='LocationType' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" />
 SKU <asp:TextBox ID="txtSKU" runat="server" Columns="12" />
 Item type <ic:iDropDownList ID="ddlItemType" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat='ItemType' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" />
 Qty below <asp:TextBox ID="txtMaxQty" runat="server" Columns="5" />
 <asp:CheckBox ID="cbxPending" runat="server" Text="Include pending" />
 <asp:Button ID="btnGenerate" runat="server" Text="Generate" />
</td></tr>
</table>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Panel ID="pnlPaging" runat="server">
 <asp:LinkButton ID="FirstPage" runat="server" Text="First" /> <asp:LinkButton ID="PrevPage" runat="server" Text="Prev" />
 Page <asp:DropDownList ID="cmbPage" runat="server" AutoPostBack="true" /> of <asp:Label ID="lblTotalPages" runat="server" />
 <asp:LinkButton ID="NextPage" runat="server" Text="Next" /> <asp:LinkButton ID="LastPage" runat="server" Text="Last" />
 (<asp:Label ID="lblResultCount" runat="server" /> records) <igw:RedirectLinkButton ID="rlbExport" runat="server" Text="Export to Excel" />
</asp:Panel>
<asp:Panel ID="pnInventory" runat="server">
<asp:DataGrid ID="dgInventory" runat="server" AutoGenerateColumns="false" PageSize="50" CellPadding="3">
 <HeaderStyle Font-Bold="true" />
 <Columns>
  <asp:BoundColumn DataField="Name" HeaderText="Location" />
  <asp:HyperLinkColumn DataTextField="SKU" DataNavigateUrlField="SKU" DataNavigateUrlFormatString="ItemViewer.htm?SKU={0}" Target="_blank" HeaderText="SKU" />
  <asp:BoundColumn DataField="Description" HeaderText="Description" />
  <asp:BoundColumn DataField="Qty" HeaderText="Qty" DataFormatString="{0:#,##0.##}" />
  <asp:BoundColumn DataField="UOM" HeaderText="UOM" />
  <asp:BoundColumn DataField="StockLvl" HeaderText="Stock Level" />
 </Columns>
</asp:DataGrid>
</asp:Panel>
</form>
</body>
</html>
