<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.ItemMovementLite" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Daily sales</title>
<asp:Literal ID="LitCss" runat="server" />
<telerik:RadStyleSheetManager ID="RadStyleSheetManager1" runat="server" />
</head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<h3><asp:Label ID="lblTitle" runat="server" Text="Daily sales entry" /></h3>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblInfo" runat="server" />
<table>
<tr><td>Date</td><td><pb:DateTextBox ID="dteRecDate" runat="server" AutoPostBack="true" Width="110" /></td>
<td>Location</td><td><ic:iDropDownList ID="iddlLocation" runat="server" /></td>
<td>Type</td><td><ic:iDropDownList ID="iddlMoveType" runat="server" /></td>
<td>Category</td><td><ic:iDropDownList ID="iddlMoveCat" runat="server" /></td>
<td><asp:Button ID="btnFilter" runat="server" Text="Filter" /></td></tr>
</table>
<table>
<tr><td>Item</td><td>Sales type</td><td>Size</td><td>Qty</td><td></td></tr>
<tr><td><inv:iInvMgmtItemPickerACTB ID="iactbItemMaster" runat="server" AutoPostBack="true" ShowID="true" Width="300px" /></td>
<td><ic:iRadioButtonList ID="irblSalesType" runat="server" RepeatDirection="Horizontal" /></td>
<td><ic:iDropDownList ID="iddlSize" runat="server" /></td>
<td><asp:TextBox ID="txtQty" runat="server" Width="50" /></td>
<td><ic:SingleClickButton ID="sbtnSave" runat="server" Text="Add" /> <asp:Button ID="btnCancel" runat="server" Text="Cancel" Visible="false" /> <asp:Button ID="btnUpload" runat="server" Text="Upload" Visible="false" /></td></tr>
</table>
<telerik:RadGrid ID="dgItemList" runat="server" AutoGenerateColumns="true">
<MasterTableView DataKeyNames="ParentLineNo,ParentSKU">
<Columns>
<telerik:GridTemplateColumn UniqueName="Action" HeaderText="Action"><ItemTemplate>
<asp:LinkButton ID="lbtnRemove" runat="server" Text="Remove" CommandName="RemoveParent" CommandArgument='<%# Eval("Line_No") %>' />
</ItemTemplate></telerik:GridTemplateColumn>
</Columns>
<DetailTables><telerik:GridTableView Name="SubItems" AutoGenerateColumns="true" /></DetailTables>
</MasterTableView>
</telerik:RadGrid>
<asp:Button ID="btnConfirm" runat="server" Text="Confirm" /> <ic:ConfirmationButton ID="cbtnRemoveAll" runat="server" Text="Cancel all" ConfirmText="Remove all pending items?" />
<h4><asp:Label ID="lblMoveList" runat="server" /></h4>
<asp:LinkButton ID="lbtnExport" runat="server" Text="Export to Excel" /> | <asp:LinkButton ID="lbtnPDF" runat="server" Text="Export to PDF" />
<telerik:RadGrid ID="dgMoveList" runat="server" AutoGenerateColumns="true" ShowFooter="true">
<ExportSettings FileName="DailySales" OpenInNewWindow="true" />
<MasterTableView DataKeyNames="SKU" ShowFooter="true">
<Columns>
<telerik:GridTemplateColumn UniqueName="Incoming" HeaderText="Incoming"><ItemTemplate>
<table id="tblIncoming" runat="server"><tr><td>Qty</td><td><%# Eval("IncomingQty") %></td></tr><tr><td>Value</td><td><%# Eval("IncomingValue", "{0:#,##0.00}") %></td></tr></table>
</ItemTemplate><FooterTemplate><asp:Literal ID="litIncomingQty" runat="server" /> / <asp:Literal ID="litIncomingValue" runat="server" /></FooterTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Outgoing" HeaderText="Outgoing"><ItemTemplate>
<table id="tblOutgoing" runat="server"><tr><td>Qty</td><td><%# Eval("OutgoingQty") %></td></tr><tr><td>Value</td><td><%# Eval("OutgoingValue", "{0:#,##0.00}") %></td></tr></table>
</ItemTemplate><FooterTemplate><asp:Literal ID="litOutgoingQty" runat="server" /> / <asp:Literal ID="litOutgoingValue" runat="server" /></FooterTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Balance" HeaderText="Balance"><ItemTemplate>
<table id="tblBalance" runat="server"><tr><td>Qty</td><td><%# Eval("BalanceQty") %></td></tr><tr><td>Value</td><td><%# Eval("BalanceValue", "{0:#,##0.00}") %></td></tr></table>
</ItemTemplate><FooterTemplate><asp:Literal ID="litBalanceQty" runat="server" /> / <asp:Literal ID="litBalanceValue" runat="server" /></FooterTemplate></telerik:GridTemplateColumn>
</Columns>
<DetailTables><telerik:GridTableView Name="Children" DataKeyNames="SKU" AutoGenerateColumns="true" /></DetailTables>
</MasterTableView>
</telerik:RadGrid>
</form>
</body>
</html>
