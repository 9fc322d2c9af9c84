<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.SearchBasic" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Search</title>
<script type="text/javascript">
function ChangeDisplay(b) {
  var p = document.getElementById('pnSearch'), show = p.style.display == 'none';
  p.style.display = show ? '' : 'none'; b.value = show ? 'Hide' : 'Show';
  window.parent.document.getElementById('frmTop').style.height = show ? '210px' : '66px';
}
</script></head>
<body style="margin:4px;font:12px sans-serif">
<form id="Form1" runat="server">
<input type="hidden" id="hCSID" runat="server" value="0" />
<b><asp:Label ID="lblPageTitle" runat="server" Text="Item search" /></b> <asp:Label ID="lblPageTitleCaption" runat="server" />
<asp:Button ID="btnViewTog" runat="server" Text="Hide" />
<asp:Label ID="lblMsg" runat="server" ForeColor="Green" />
<asp:Panel ID="pnSearch" runat="server">
<table>
  <tr><td><ic:iDropDownList ID="ddlSearch1" runat="server" DataTextField="T" DataValueField="V" SQLString="SELECT T, V FROM (SELECT 1 AS O, N'  SKU' AS T, N'IM.SKU' AS V UNION ALL SELECT 2 AS O, N'  Description' AS T, N'IM.Description' AS V UNION ALL SELECT 3 AS O, N'  Supplier' AS T, N'IM.SupplierName' AS V UNION ALL SELECT 4 AS O, N'  RRP' AS T, N'IM.RRP' AS V UNION ALL SELECT 5 AS O, N'  Barcode' AS T, N'IM.Barcode' AS V UNION ALL SELECT 6 AS O, N'  UOM' AS T, N'IM.UOM' AS V UNION ALL SELECT 7 AS O, N'  Last cost' AS T, N'IM.LastCost' AS V UNION ALL SELECT 8 AS O, N'  SKU, description or barcode' AS T, N'IM.SKU|IM.Description|IM.Barcode' AS V UNION ALL SELECT 100 + DispOrder, N'  ' + FieldName, N'IM.' + RefFieldID FROM tblINVFieldMap WHERE RefFieldID LIKE N'UDF%') F ORDER BY O" /></td><td><asp:TextBox ID="txtSearch1" runat="server" Columns="30" /></td></tr>
  <tr><td><ic:iDropDownList ID="ddlSearch2" runat="server" DataTextField="T" DataValueField="V" SQLString="SELECT T, V FROM (SELECT 1 AS O, N'  SKU' AS T, N'IM.SKU' AS V UNION ALL SELECT 2 AS O, N'  Description' AS T, N'IM.Description' AS V UNION ALL SELECT 3 AS O, N'  Supplier' AS T, N'IM.SupplierName' AS V UNION ALL SELECT 4 AS O, N'  RRP' AS T, N'IM.RRP' AS V UNION ALL SELECT 5 AS O, N'  Barcode' AS T, N'IM.Barcode' AS V UNION ALL SELECT 6 AS O, N'  UOM' AS T, N'IM.UOM' AS V UNION ALL SELECT 7 AS O, N'  Last cost' AS T, N'IM.LastCost' AS V UNION ALL SELECT 8 AS O, N'  SKU, description or barcode' AS T, N'IM.SKU|IM.Description|IM.Barcode' AS V UNION ALL SELECT 100 + DispOrder, N'  ' + FieldName, N'IM.' + RefFieldID FROM tblINVFieldMap WHERE RefFieldID LIKE N'UDF%') F ORDER BY O" /></td><td><asp:TextBox ID="txtSearch2" runat="server" Columns="30" /></td></tr>
  <tr><td><ic:iDropDownList ID="ddlSearch3" runat="server" DataTextField="T" DataValueField="V" SQLString="SELECT T, V FROM (SELECT 1 AS O, N'  SKU' AS T, N'IM.SKU' AS V UNION ALL SELECT 2 AS O, N'  Description' AS T, N'IM.Description' AS V UNION ALL SELECT 3 AS O, N'  Supplier' AS T, N'IM.SupplierName' AS V UNION ALL SELECT 4 AS O, N'  RRP' AS T, N'IM.RRP' AS V UNION ALL SELECT 5 AS O, N'  Barcode' AS T, N'IM.Barcode' AS V UNION ALL SELECT 6 AS O, N'  UOM' AS T, N'IM.UOM' AS V UNION ALL SELECT 7 AS O, N'  Last cost' AS T, N'IM.LastCost' AS V UNION ALL SELECT 8 AS O, N'  SKU, description or barcode' AS T, N'IM.SKU|IM.Description|IM.Barcode' AS V UNION ALL SELECT 100 + DispOrder, N'  ' + FieldName, N'IM.' + RefFieldID FROM tblINVFieldMap WHERE RefFieldID LIKE N'UDF%') F ORDER BY O" /></td><td><asp:TextBox ID="txtSearch3" runat="server" Columns="30" /></td></tr>
  <tr><td><ic:iDropDownList ID="ddlSearch4" runat="server" DataTextField="T" DataValueField="V" SQLString="SELECT T, V FROM (SELECT 1 AS O, N'  SKU' AS T, N'IM.SKU' AS V UNION ALL SELECT 2 AS O, N'  Description' AS T, N'IM.Description' AS V UNION ALL SELECT 3 AS O, N'  Supplier' AS T, N'IM.SupplierName' AS V UNION ALL SELECT 4 AS O, N'  RRP' AS T, N'IM.RRP' AS V UNION ALL SELECT 5 AS O, N'  Barcode' AS T, N'IM.Barcode' AS V UNION ALL SELECT 6 AS O, N'  UOM' AS T, N'IM.UOM' AS V UNION ALL SELECT 7 AS O, N'  Last cost' AS T, N'IM.LastCost' AS V UNION ALL SELECT 8 AS O, N'  SKU, description or barcode' AS T, N'IM.SKU|IM.Description|IM.Barcode' AS V UNION ALL SELECT 100 + DispOrder, N'  ' + FieldName, N'IM.' + RefFieldID FROM tblINVFieldMap WHERE RefFieldID LIKE N'UDF%') F ORDER BY O" /></td><td><asp:TextBox ID="txtSearch4" runat="server" Columns="30" /></td></tr>
  <tr><td><ic:iDropDownList ID="ddlType" runat="server" DataTextField="Description" DataValueField="LookupKey"
      SQLString="SELECT LookupKey, Description FROM tblInvLookup WHERE LookupCat = N'ItemType' ORDER BY DispOrder, Description" /></td>
    <td><ic:iDropDownList ID="ddlStatus" runat="server" DataTextField="Description" DataValueField="LookupKey"
      SQLString="SELECT LookupKey, Description FROM tblInvLookup WHERE LookupCat = N'ItemStatus' ORDER BY DispOrder, Description" /></td></tr>
</table>
<asp:RadioButtonList ID="rblSearchOptions" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
  <asp:ListItem Value="1" Selected="True">New search</asp:ListItem><asp:ListItem Value="2">Refine results</asp:ListItem>
</asp:RadioButtonList>
<asp:CheckBox ID="cbxAHide" runat="server" Text="Hide after search" />
<asp:Button ID="btnSearch" runat="server" Text="Search" /> <asp:LinkButton ID="lbnDefault" runat="server" Text="Save search fields as default" />
</asp:Panel>
<div>Shortlist: <asp:Label ID="lblSL" runat="server" Text="0" /> item(s)
<asp:Button ID="btnSaveSL" runat="server" Text="Add results" Visible="false" />
<asp:Button ID="btnRemoveSL" runat="server" Text="Remove results" Visible="false" />
<asp:Button ID="btnIntersectSL" runat="server" Text="Keep common" Visible="false" />
<asp:Button ID="btnViewSL" runat="server" Text="View" />
<asp:Button ID="btnUpdateSL" runat="server" Text="Update quantities" Visible="false" />
<ic:SingleClickConfirmationButton ID="btnClearSL" runat="server" Text="Clear" ConfirmText="Clear the shortlist?" />
<span id="dvSLPrint" runat="server"><asp:Button ID="btnPrint" runat="server" Text="Print barcode sheet" /></span>
</div>
</form>
</body>
</html>
