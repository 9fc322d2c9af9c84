<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.AddRelatedItem" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Related Item</title>
<asp:Literal ID="LitCss" runat="server" />
<telerik:RadStyleSheetManager ID="RadStyleSheetManager2" runat="server" />
<style>.hid{display:none}</style><%-- panels start hidden by class, not by a style attribute: Mono reads a markup style back stale on postback --%>
</head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<h3><asp:Label ID="lblTitle" runat="server" /></h3>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<div id="divRel" runat="server" style="display:block">
<table id="Table1" runat="server">
<tr><td>Relationship type</td><td><ic:iDropDownList ID="ddlRelType" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'ItemRelType' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
<tr><td>Status</td><td><ic:iDropDownList ID="iddlRelStatus" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'ItemRelActive' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
</table>
</div>
<div id="divAddRel" runat="server" class="hid">
<table id="Table2" runat="server">
<tr><td>Item</td><td><inv:iInvMgmtItemPickerACTB ID="actbSKU" runat="server" ShowID="true" Width="300px" /></td></tr>
<tr><td>Parent Qty</td><td><asp:TextBox ID="txtParentQty" runat="server" Width="80px" /></td></tr>
<tr><td>Child Qty</td><td><asp:TextBox ID="txtChildQty" runat="server" Width="80px" /></td></tr>
<tr><td></td><td><ic:SingleClickButton ID="sbtnAdd" runat="server" Text="Add" /> <asp:Button ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" /></td></tr>
</table>
</div>
<div id="divAddChild" runat="server" class="hid">
<table>
<tr><td>Quantity</td><td><asp:TextBox ID="txtQty" runat="server" Width="80px" /></td></tr>
<tr><td>Child UOM</td><td><ic:iDropDownList ID="ddlChildUOM" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'UOM' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
<tr><td></td><td><ic:SingleClickButton ID="sbAddChild" runat="server" Text="Add Child Item" /> <asp:Button ID="btnCancel2" runat="server" Text="Cancel" CausesValidation="false" /></td></tr>
</table>
</div>
</form>
</body>
</html>
