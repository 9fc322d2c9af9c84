<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.SalesLists" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Sales Lists</title><style>.hgh{background:#ffd}</style></head>
<body>
<form id="form1" runat="server">
<input type="hidden" id="hRefresh" runat="server" />
<h3>Sales Lists</h3>
<igw:RedirectLinkButton ID="rlb" runat="server" Text="New sales list" URL="SalesListEntry.aspx" IsPopup="true" PWidth="520" PHeight="420" /> |
<a href="#" onclick="var r=document.getElementById('trFilters');r.style.display=r.style.display=='none'?'':'none';return false;">Filters</a>:
<asp:Label ID="lblFilters" runat="server" />
<table>
<tr id="trFilters" runat="server"><td>
 Description <asp:TextBox ID="txtDesc" runat="server" Columns="14" />
 Type <ic:iDropDownList ID="ddlType" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat='SalesListType' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" />
 Location <ic:iDropDownList ID="ddlLocation" runat="server" SQLString="SELECT LocationID, Name FROM tblINVLocations ORDER BY Name" DataValueField="LocationID" DataTextField="Name" />
 Contact group <ic:iDropDownList ID="ddlTags" runat="server" SQLString="SELECT DISTINCT ContactGroup FROM vwCtcPRoles WHERE ContactGroup <> '' ORDER BY ContactGroup" DataValueField="ContactGroup" DataTextField="ContactGroup" />
 Active from <pb:DateTextBox ID="txtMinDate" runat="server" Columns="10" /> to <pb:DateTextBox ID="txtMaxDate" runat="server" Columns="10" />
 <asp:Button ID="btnGenerate" runat="server" Text="Search" />
</td></tr>
</table>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Panel ID="pnlPaging" runat="server">
 <asp:LinkButton ID="FirstPage" runat="server" Text="First" /> <asp:LinkButton ID="PrevPage" runat="server" Text="Prev" />
 Page <asp:DropDownList ID="cmbPage" runat="server" AutoPostBack="true" /> of <asp:Label ID="lblTotalPages" runat="server" />
 <asp:LinkButton ID="NextPage" runat="server" Text="Next" /> <asp:LinkButton ID="LastPage" runat="server" Text="Last" />
 (<asp:Label ID="lblResultCount" runat="server" /> records) <igw:RedirectLinkButton ID="rlbExport" runat="server" Text="Export to Excel" />
</asp:Panel>
<asp:Panel ID="pnSalesLists" runat="server">
<asp:DataGrid ID="dgSalesLists" runat="server" AutoGenerateColumns="false" DataKeyField="SLID" PageSize="50" CellPadding="3">
 <HeaderStyle Font-Bold="true" />
 <Columns>
  <asp:BoundColumn DataField="Priority" HeaderText="Priority" />
  <asp:TemplateColumn HeaderText="Description"><ItemTemplate><a href="SalesListEntry.aspx?SLID=<%# Eval("SLID") %>" onclick="window.open(this.href,'SalesListEntry','width=520,height=420,resizable=yes');return false;"><%# Eval("Description") %></a></ItemTemplate></asp:TemplateColumn>
  <asp:BoundColumn DataField="Type" HeaderText="Type" />
  <asp:BoundColumn DataField="Location" HeaderText="Location" />
  <asp:BoundColumn DataField="ForTagName" HeaderText="Contact Group" />
  <asp:BoundColumn DataField="ActiveFrom" HeaderText="Active From" DataFormatString="{0:d MMM yyyy}" />
  <asp:BoundColumn DataField="ActiveTo" HeaderText="Active To" DataFormatString="{0:d MMM yyyy}" />
  <asp:TemplateColumn HeaderText="Move"><ItemTemplate>
   <asp:LinkButton ID="lbnShiftDown" runat="server" CommandName="ShiftDown" CommandArgument='<%# Eval("Priority") %>' Text="Up" ToolTip="Move up (priority - 1)" />
   <asp:LinkButton ID="lbnShiftUp" runat="server" CommandName="ShiftUp" CommandArgument='<%# Eval("Priority") %>' Text="Down" ToolTip="Move down (priority + 1)" />
  </ItemTemplate></asp:TemplateColumn>
 </Columns>
</asp:DataGrid>
</asp:Panel>
</form>
</body>
</html>
