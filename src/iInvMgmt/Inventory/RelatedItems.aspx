<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.RelatedItems" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Related Items</title>
<asp:Literal ID="LitCss" runat="server" />
<telerik:RadStyleSheetManager ID="RadStyleSheetManager2" runat="server" />
</head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblGridInfo" runat="server" />
<h4>Child items</h4>
<asp:LinkButton ID="lbnAddChild" runat="server" Text="Add child item" />
<asp:LinkButton ID="lbnAddRelationship" runat="server" Text="Add relationship" />
<asp:DataGrid ID="dgChildItems" runat="server" AutoGenerateColumns="false" DataKeyField="ID" CssClass="tbl" Width="100%">
<Columns>
<asp:BoundColumn DataField="ChildSKU" HeaderText="SKU" />
<asp:BoundColumn DataField="ItemDesc" HeaderText="Description" />
<asp:BoundColumn DataField="ItemType" HeaderText="Type" />
<asp:BoundColumn DataField="UOM" HeaderText="UOM" />
<asp:BoundColumn DataField="ParentQty" HeaderText="Parent Qty" />
<asp:BoundColumn DataField="ChildQty" HeaderText="Child Qty" />
<asp:BoundColumn DataField="RelType" HeaderText="Relationship" />
<asp:BoundColumn DataField="RelStatus" HeaderText="Status" />
<asp:TemplateColumn><ItemTemplate>
<asp:LinkButton ID="lbnEdit" runat="server" Text="Edit" />
<asp:LinkButton ID="lbnDelete" runat="server" Text="Delete" CommandName="DeleteCmd" CommandArgument='<%# Eval("ID") %>' OnClientClick="return confirm('Delete this relationship?');" />
</ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblChild" runat="server" />
<h4>Parent items</h4>
<asp:DataGrid ID="dgParentItems" runat="server" AutoGenerateColumns="false" DataKeyField="ID" CssClass="tbl" Width="100%">
<Columns>
<asp:BoundColumn DataField="ParentSKU" HeaderText="SKU" />
<asp:BoundColumn DataField="ItemDesc" HeaderText="Description" />
<asp:BoundColumn DataField="ItemType" HeaderText="Type" />
<asp:BoundColumn DataField="UOM" HeaderText="UOM" />
<asp:BoundColumn DataField="ParentQty" HeaderText="Parent Qty" />
<asp:BoundColumn DataField="ChildQty" HeaderText="Child Qty" />
<asp:BoundColumn DataField="RelType" HeaderText="Relationship" />
<asp:BoundColumn DataField="RelStatus" HeaderText="Status" />
<asp:TemplateColumn><ItemTemplate>
<asp:LinkButton ID="lbnEdit" runat="server" Text="Edit" />
<asp:LinkButton ID="lbnDelete" runat="server" Text="Delete" CommandName="DeleteCmd" CommandArgument='<%# Eval("ID") %>' OnClientClick="return confirm('Delete this relationship?');" />
</ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblParent" runat="server" />
</form>
</body>
</html>
