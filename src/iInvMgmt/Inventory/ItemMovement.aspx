<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.ItemMovement" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Item movements</title></head>
<body>
<form id="form1" runat="server">
<p><a href="#" onclick="var r=document.getElementById('trFilters');r.style.display=(r.style.display=='none'?'':'none');return false;">Filters</a>:
    <asp:Label ID="lblFilters" runat="server" Font-Italic="true" /></p>
<table>
    <tr id="trFilters" runat="server">
        <td>Location <ic:iDropDownList ID="ddlLocation" runat="server" SQLString="SELECT LocationID, Name FROM tblINVLocations ORDER BY Name" DataValueField="LocationID" DataTextField="Name" /></td>
        <td>Destination <asp:TextBox ID="txtDestination" runat="server" /></td>
        <td>From <pb:DateTextBox ID="txtMinDate" runat="server" /></td>
        <td>To <pb:DateTextBox ID="txtMaxDate" runat="server" /></td>
        <td><asp:Button ID="btnGenerate" runat="server" Text="Generate" /></td>
    </tr>
</table>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Panel ID="pnInventory" runat="server">
<asp:Repeater ID="rptInventory" runat="server">
    <HeaderTemplate><table border="1" cellpadding="3" style="border-collapse:collapse">
        <tr><th>Movement</th><th>Date</th><th>Source</th><th>Destination</th><th>Qty</th><th>GR/DO</th><th>Reference</th><th>Ref. date</th><th>Bought from</th></tr></HeaderTemplate>
    <ItemTemplate><tr><td><%# HttpUtility.HtmlEncode(Convert.ToString(Eval("MvID"))) %></td><td><%# Eval("RecDate", "{0:d MMM yyyy}") %></td>
        <td><%# HttpUtility.HtmlEncode(Convert.ToString(Eval("Source"))) %></td><td><%# HttpUtility.HtmlEncode(Convert.ToString(Eval("Destination"))) %></td>
        <td align="right"><%# Eval("Qty", "{0:#,##0.00}") %></td><td><%# HttpUtility.HtmlEncode(Convert.ToString(Eval("DOID"))) %></td>
        <td><%# HttpUtility.HtmlEncode(Convert.ToString(Eval("RefID"))) %></td><td><%# Eval("RefDate", "{0:d MMM yyyy}") %></td>
        <td><%# HttpUtility.HtmlEncode(Convert.ToString(Eval("BuyFrom"))) %></td></tr></ItemTemplate>
    <FooterTemplate><tr><td colspan="4" align="right"><b>Total</b></td><td align="right"><b><asp:Literal ID="litTotal" runat="server" /></b></td><td colspan="4"></td></tr></table></FooterTemplate>
</asp:Repeater>
</asp:Panel>
<asp:Panel ID="pnlPaging" runat="server">
    <asp:LinkButton ID="FirstPage" runat="server" Text="&laquo; First" />
    <asp:LinkButton ID="PrevPage" runat="server" Text="&lsaquo; Prev" />
    Page <asp:DropDownList ID="cmbPage" runat="server" AutoPostBack="true" /> of <asp:Label ID="lblTotalPages" runat="server" />
    <asp:LinkButton ID="NextPage" runat="server" Text="Next &rsaquo;" />
    <asp:LinkButton ID="LastPage" runat="server" Text="Last &raquo;" />
    (<asp:Label ID="lblResultCount" runat="server" /> rows)
</asp:Panel>
</form>
</body>
</html>
