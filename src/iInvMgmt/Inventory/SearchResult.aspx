<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.SearchResult" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Search results</title><style>.hgh{background:#ffc}</style></head>
<body style="margin:4px;font:12px sans-serif">
<form id="Form1" runat="server">
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:DataGrid ID="dgResult" runat="server" AutoGenerateColumns="false" DataKeyField="SKU" PageSize="10" CellPadding="3">
  <HeaderStyle Font-Bold="true" />
  <Columns>
    <asp:TemplateColumn HeaderText="SKU"><ItemTemplate><a target="_blank" href="<%# "ItemViewer.htm?SKU=" + HttpUtility.UrlEncode(Eval("SKU").ToString()) %>"><%# HttpUtility.HtmlEncode(Eval("SKU")) %></a></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="Description" HeaderText="Description" />
    <asp:BoundColumn DataField="ItemType" HeaderText="Type" />
    <asp:BoundColumn DataField="ItemStatus" HeaderText="Status" />
    <asp:BoundColumn DataField="SupplierName" HeaderText="Supplier" />
    <asp:TemplateColumn HeaderText="Qty"><ItemTemplate><asp:TextBox ID="txtQty" runat="server" Columns="4" Text='<%# Eval("Qty") %>' /><input type="hidden" id="hQty" runat="server" value='<%# Eval("Qty") %>' /></ItemTemplate></asp:TemplateColumn>
  </Columns>
</asp:DataGrid>
<asp:Panel ID="pnlPaging" runat="server" Visible="false">
  <asp:LinkButton ID="FirstPage" runat="server" Text="First" /> <asp:LinkButton ID="PrevPage" runat="server" Text="Prev" />
  Page <asp:DropDownList ID="cmbPage" runat="server" AutoPostBack="true" /> of <asp:Label ID="lblTotalPages" runat="server" />
  <asp:LinkButton ID="NextPage" runat="server" Text="Next" /> <asp:LinkButton ID="LastPage" runat="server" Text="Last" />
  (<asp:Label ID="lblResultCount" runat="server" /> items)
</asp:Panel>
</form>
</body>
</html>
