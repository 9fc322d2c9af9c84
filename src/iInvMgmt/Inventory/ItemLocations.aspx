<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.ItemLocations" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Stock per location</title></head>
<body>
<form id="form1" runat="server">
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<p>
    <asp:CheckBox ID="cbxPending" runat="server" Text="Include pending" />
    <asp:CheckBox ID="cbxSubLocation" runat="server" Text="Split by sub location" />
    <asp:Button ID="btnGenerate" runat="server" Text="Generate" />
    <asp:Label ID="lblFilters" runat="server" Font-Italic="true" />
</p>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:DataGrid ID="dgInventory" runat="server" AutoGenerateColumns="false" DataKeyField="LocationID" CellPadding="4">
    <Columns>
        <asp:BoundColumn DataField="Name" HeaderText="Location" />
        <asp:BoundColumn DataField="Qty" HeaderText="Quantity" DataFormatString="{0:#,##0.##}" ItemStyle-HorizontalAlign="Right" />
        <asp:BoundColumn DataField="UOM" HeaderText="UOM" />
        <asp:TemplateColumn HeaderText="Reorder quantity">
            <ItemTemplate>
                <asp:TextBox ID="txtReorderQty" runat="server" Columns="8" Text='<%# Eval("ReorderQty", "{0:0.##}") %>' />
                <input type="hidden" id="hCurReorderQty" runat="server" value='<%# Eval("ReorderQty", "{0:0.##}") %>' />
            </ItemTemplate>
        </asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
<p><asp:Button ID="btnUpdate" runat="server" Text="Update reorder quantities" /></p>
</form>
</body>
</html>
