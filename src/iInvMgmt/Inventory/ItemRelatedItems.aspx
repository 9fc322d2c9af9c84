<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.ItemRelatedItems" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Item Relationships</title>
<asp:Literal ID="LitCss" runat="server" />
<telerik:RadStyleSheetManager ID="RadStyleSheetManager1" runat="server" />
</head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<h3><asp:Label ID="lblTitle" runat="server" Text="Item Relationships" /></h3>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblInfo" runat="server" />
<table>
<tr><td>Item</td><td>Type</td><td>Status</td><td>Parent Qty</td><td>Child Qty</td><td></td></tr>
<tr><td><inv:iInvMgmtItemPickerACTB ID="iactbRelatedItem" runat="server" ShowID="true" Width="250px" /></td>
<td><ic:iDropDownList ID="iddlRelType" runat="server" /></td>
<td><ic:iDropDownList ID="iddlIsActive" runat="server" /></td>
<td><asp:TextBox ID="txtParentQty" runat="server" Width="60px" Text="1" /></td>
<td><asp:TextBox ID="txtChildQty" runat="server" Width="60px" Text="1" /></td>
<td><ic:SingleClickButton ID="sbtnAdd" runat="server" Text="Add" /></td></tr>
</table>
<telerik:RadGrid ID="dgRelatedItems" runat="server" AutoGenerateColumns="false" Width="100%">
<MasterTableView DataKeyNames="RelID" NoMasterRecordsText="No relationships found">
<Columns>
<telerik:GridTemplateColumn HeaderText="Parent / Child" UniqueName="Items">
<ItemTemplate><table width="100%">
<tr id="trParent" runat="server"><td>Parent</td><td id="tdParentSKU" runat="server"><%# Eval("ParentSKU") %></td><td><%# Eval("ParentDesc") %></td><td><%# Eval("ParentQty") %> <%# Eval("PUOM") %></td></tr>
<tr id="trChild" runat="server"><td>Child</td><td id="tdChildSKU" runat="server"><%# Eval("ChildSKU") %></td><td><%# Eval("ChildDesc") %></td><td><%# Eval("ChildQty") %> <%# Eval("CUOM") %></td></tr>
</table></ItemTemplate>
</telerik:GridTemplateColumn>
<telerik:GridBoundColumn DataField="Type" HeaderText="Type" UniqueName="Type" />
<telerik:GridBoundColumn DataField="Status" HeaderText="Status" UniqueName="Status" />
<telerik:GridTemplateColumn UniqueName="Remove"><ItemTemplate>
<asp:LinkButton ID="lbnRemove" runat="server" Text="Remove" CommandName="Remove" CommandArgument='<%# Eval("RelID") %>' OnClientClick="return confirm('Remove this relationship?');" />
</ItemTemplate></telerik:GridTemplateColumn>
</Columns>
</MasterTableView>
</telerik:RadGrid>
</form>
</body>
</html>
