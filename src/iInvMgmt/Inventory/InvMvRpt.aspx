<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.InvMvRpt" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Inventory Movement Report</title><style>.warning{color:red} td.n{text-align:right}</style></head>
<body>
<form id="form1" runat="server">
<h3>Inventory Movement Report</h3>
<a href="#" onclick="var r=document.getElementById('trFilters');r.style.display=r.style.display=='none'?'':'none';return false;">Filters</a>:
<asp:Label ID="lblFilters" runat="server" />
<table>
<tr id="trFilters" runat="server"><td>
 Location <ic:iDropDownList ID="ddlLocation" runat="server" SQLString="SELECT LocationID, Name FROM tblINVLocations ORDER BY Name" DataValueField="LocationID" DataTextField="Name" />
 Item type <ic:iDropDownList ID="ddlType" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat='ItemType' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" />
 Destination <asp:TextBox ID="txtDestination" runat="server" Columns="12" />
 From <pb:DateTextBox ID="txtMinDate" runat="server" Columns="10" /> To <pb:DateTextBox ID="txtMaxDate" runat="server" Columns="10" />
 SKUs <asp:TextBox ID="txtSKU" runat="server" Columns="16" ToolTip="comma separated" />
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
<asp:Repeater ID="rptInventory" runat="server">
 <HeaderTemplate><table border="1" cellspacing="0" cellpadding="3"><tr><th>SKU</th><th>Description</th><th>UOM</th><th>Current Bal</th><th>Value</th><th>Period Bal</th><th>Value</th><th>In</th><th>Value</th><th>Out</th><th>Value</th><th>Stock</th></tr></HeaderTemplate>
 <ItemTemplate><tr class='<%# Eval("Err") %>'><td><%# Eval("SKU") %></td><td><%# Eval("Description") %></td><td><%# Eval("UOM") %></td>
  <td class="n"><%# Eval("CURBAL", "{0:#,##0.##}") %></td><td class="n"><%# Eval("CURBALV", "{0:#,##0.00}") %></td>
  <td class="n"><%# Eval("BAL", "{0:#,##0.##}") %></td><td class="n"><%# Eval("BALV", "{0:#,##0.00}") %></td>
  <td class="n"><%# Eval("ICO", "{0:#,##0.##}") %></td><td class="n"><%# Eval("ICOV", "{0:#,##0.00}") %></td>
  <td class="n"><%# Eval("OGO", "{0:#,##0.##}") %></td><td class="n"><%# Eval("OGOV", "{0:#,##0.00}") %></td>
  <td><%# Eval("Reorder") %></td></tr></ItemTemplate>
 <FooterTemplate><tr><th colspan="3">Total</th>
  <th class="n"><asp:Literal ID="litCURBAL" runat="server" /></th><th class="n"><asp:Literal ID="litCURBALV" runat="server" /></th>
  <th class="n"><asp:Literal ID="litBAL" runat="server" /></th><th class="n"><asp:Literal ID="litBALV" runat="server" /></th>
  <th class="n"><asp:Literal ID="litICO" runat="server" /></th><th class="n"><asp:Literal ID="litICOV" runat="server" /></th>
  <th class="n"><asp:Literal ID="litOGO" runat="server" /></th><th class="n"><asp:Literal ID="litOGOV" runat="server" /></th>
  <th></th></tr></table></FooterTemplate>
</asp:Repeater>
</asp:Panel>
</form>
</body>
</html>
