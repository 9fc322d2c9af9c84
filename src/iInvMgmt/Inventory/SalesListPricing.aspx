<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.SalesListPricing" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Sales List Pricing</title><style>td.n{text-align:right} input.p{width:60px}</style></head>
<body>
<form id="form1" runat="server">
<input type="hidden" id="hRefresh" runat="server" />
<h3>Sales List Pricing</h3>
<igw:RedirectLinkButton ID="rlb" runat="server" Text="New sales list" URL="SalesListEntry.aspx" IsPopup="true" PWidth="520" PHeight="420" /> |
<a href="#" onclick="var r=document.getElementById('trFilters');r.style.display=r.style.display=='none'?'':'none';return false;">Filters</a>:
<asp:Label ID="lblFilters" runat="server" />
<table>
<tr id="trFilters" runat="server"><td>
 SKU <asp:TextBox ID="txtSKU" runat="server" Columns="12" />
 Type <ic:iDropDownList ID="ddlType" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat='ItemType' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" />
 Cost from <asp:TextBox ID="txtMinCost" runat="server" Columns="6" /> to <asp:TextBox ID="txtMaxCost" runat="server" Columns="6" />
 Description <asp:TextBox ID="txtDescription" runat="server" Columns="14" />
 Status <ic:iDropDownList ID="ddlStatus" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat='ItemStatus' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" />
 <asp:Button ID="btnGenerate" runat="server" Text="Generate" />
</td></tr>
<tr><td>
 List 1 <ic:iDropDownList ID="ddlSL1" runat="server" SQLString="SELECT SLID, Description FROM tblINVSalesList ORDER BY Description" DataValueField="SLID" DataTextField="Description" /><asp:Button ID="btnSLGo1" runat="server" Text="Go" />
 List 2 <ic:iDropDownList ID="ddlSL2" runat="server" SQLString="SELECT SLID, Description FROM tblINVSalesList ORDER BY Description" DataValueField="SLID" DataTextField="Description" /><asp:Button ID="btnSLGo2" runat="server" Text="Go" />
 List 3 <ic:iDropDownList ID="ddlSL3" runat="server" SQLString="SELECT SLID, Description FROM tblINVSalesList ORDER BY Description" DataValueField="SLID" DataTextField="Description" /><asp:Button ID="btnSLGo3" runat="server" Text="Go" />
</td></tr>
<tr><td>
 Markup % on list 1 <asp:TextBox ID="txtMU1" runat="server" Columns="4" /><asp:Button ID="btnMU1" runat="server" Text="Apply" />
 list 2 <asp:TextBox ID="txtMU2" runat="server" Columns="4" /><asp:Button ID="btnMU2" runat="server" Text="Apply" />
 list 3 <asp:TextBox ID="txtMU3" runat="server" Columns="4" /><asp:Button ID="btnMU3" runat="server" Text="Apply" />
</td></tr>
</table>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Panel ID="pnlPaging" runat="server">
 <asp:LinkButton ID="FirstPage" runat="server" Text="First" /> <asp:LinkButton ID="PrevPage" runat="server" Text="Prev" />
 Page <asp:DropDownList ID="cmbPage" runat="server" AutoPostBack="true" /> of <asp:Label ID="lblTotalPages" runat="server" />
 <asp:LinkButton ID="NextPage" runat="server" Text="Next" /> <asp:LinkButton ID="LastPage" runat="server" Text="Last" />
 (<asp:Label ID="lblResultCount" runat="server" /> records) <igw:RedirectLinkButton ID="rlbExport" runat="server" Text="Export to Excel" />
</asp:Panel>
<asp:Panel ID="pnItemSalesList" runat="server">
<asp:Repeater ID="rptItemSalesList" runat="server">
 <HeaderTemplate><table border="1" cellspacing="0" cellpadding="2"><tr><th rowspan="2">SKU</th><th rowspan="2">Description</th><th rowspan="2">UOM</th><th rowspan="2">Last Cost</th>
  <th colspan="3"><%# ddlSL1.SelectedItem.Text %></th><asp:PlaceHolder runat="server" Visible='<%# ddlSL2.SelectedValue != "0" %>'><th colspan="3"><%# ddlSL2.SelectedItem.Text %></th></asp:PlaceHolder><asp:PlaceHolder runat="server" Visible='<%# ddlSL3.SelectedValue != "0" %>'><th colspan="3"><%# ddlSL3.SelectedItem.Text %></th></asp:PlaceHolder></tr>
  <tr><th>Price</th><th>Disc $</th><th>Disc %</th><asp:PlaceHolder runat="server" Visible='<%# ddlSL2.SelectedValue != "0" %>'><th>Price</th><th>Disc $</th><th>Disc %</th></asp:PlaceHolder><asp:PlaceHolder runat="server" Visible='<%# ddlSL3.SelectedValue != "0" %>'><th>Price</th><th>Disc $</th><th>Disc %</th></asp:PlaceHolder></tr></HeaderTemplate>
 <ItemTemplate><tr><td><asp:Label ID="lblSKU" runat="server" Text='<%# Eval("SKU") %>' /></td><td><%# Eval("Description") %></td><td><asp:Label ID="lblUOM" runat="server" Text='<%# Eval("UOM") %>' /></td><td class="n"><%# Eval("LastCost", "{0:0.00}") %></td>
  <td><asp:TextBox ID="txtUP1" runat="server" CssClass="p" Text='<%# Eval("UPSL1", "{0:0.00}") %>' /><input type="hidden" id="hUP1" runat="server" value='<%# Eval("UPSL1", "{0:0.00}") %>' /></td>
  <td><asp:TextBox ID="txtDA1" runat="server" CssClass="p" Text='<%# Eval("DASL1", "{0:0.00}") %>' /><input type="hidden" id="hDA1" runat="server" value='<%# Eval("DASL1", "{0:0.00}") %>' /></td>
  <td><asp:TextBox ID="txtDP1" runat="server" CssClass="p" Text='<%# Eval("DPSL1", "{0:0.##}") %>' /><input type="hidden" id="hDP1" runat="server" value='<%# Eval("DPSL1", "{0:0.##}") %>' /></td>
  <asp:PlaceHolder runat="server" Visible='<%# ddlSL2.SelectedValue != "0" %>'>
  <td><asp:TextBox ID="txtUP2" runat="server" CssClass="p" Text='<%# Eval("UPSL2", "{0:0.00}") %>' /><input type="hidden" id="hUP2" runat="server" value='<%# Eval("UPSL2", "{0:0.00}") %>' /></td>
  <td><asp:TextBox ID="txtDA2" runat="server" CssClass="p" Text='<%# Eval("DASL2", "{0:0.00}") %>' /><input type="hidden" id="hDA2" runat="server" value='<%# Eval("DASL2", "{0:0.00}") %>' /></td>
  <td><asp:TextBox ID="txtDP2" runat="server" CssClass="p" Text='<%# Eval("DPSL2", "{0:0.##}") %>' /><input type="hidden" id="hDP2" runat="server" value='<%# Eval("DPSL2", "{0:0.##}") %>' /></td>
  </asp:PlaceHolder><asp:PlaceHolder runat="server" Visible='<%# ddlSL3.SelectedValue != "0" %>'>
  <td><asp:TextBox ID="txtUP3" runat="server" CssClass="p" Text='<%# Eval("UPSL3", "{0:0.00}") %>' /><input type="hidden" id="hUP3" runat="server" value='<%# Eval("UPSL3", "{0:0.00}") %>' /></td>
  <td><asp:TextBox ID="txtDA3" runat="server" CssClass="p" Text='<%# Eval("DASL3", "{0:0.00}") %>' /><input type="hidden" id="hDA3" runat="server" value='<%# Eval("DASL3", "{0:0.00}") %>' /></td>
  <td><asp:TextBox ID="txtDP3" runat="server" CssClass="p" Text='<%# Eval("DPSL3", "{0:0.##}") %>' /><input type="hidden" id="hDP3" runat="server" value='<%# Eval("DPSL3", "{0:0.##}") %>' /></td>
  </asp:PlaceHolder></tr></ItemTemplate>
 <FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<asp:Button ID="btnUpdate" runat="server" Text="Save Prices" />
</asp:Panel>
</form>
</body>
</html>
