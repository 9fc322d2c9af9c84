<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.SalesListEntry" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Sales List</title></head>
<body>
<form id="form1" runat="server">
<h3>Sales List</h3>
<asp:ValidationSummary ID="vsThisPage" runat="server" ForeColor="Red" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<table>
<tr><td>Description</td><td><asp:TextBox ID="txtDesc" runat="server" Columns="40" /></td></tr>
<tr><td>Type</td><td><ic:iDropDownList ID="ddlType" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat='SalesListType' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
<tr><td>Location</td><td><ic:iDropDownList ID="ddlLocation" runat="server" SQLString="SELECT LocationID, Name FROM tblINVLocations ORDER BY Name" DataValueField="LocationID" DataTextField="Name" /></td></tr>
<tr><td>Contact group</td><td><ic:iDropDownList ID="ddlTags" runat="server" SQLString="SELECT DISTINCT ContactGroup FROM vwCtcPRoles WHERE ContactGroup <> '' ORDER BY ContactGroup" DataValueField="ContactGroup" DataTextField="ContactGroup" /></td></tr>
<tr><td>Active from</td><td><pb:DateTextBox ID="txtFrom" runat="server" Columns="10" /> to <pb:DateTextBox ID="txtTo" runat="server" Columns="10" />
 <pb:DateTextBoxCompareValidator ID="dcvActiveTo" runat="server" ControlToValidate="txtTo" ControlToCompare="txtFrom" Operator="GreaterThanEqual" ErrorMessage="Active to date must not be before the active from date." Text="*" ForeColor="Red" /></td></tr>
<tr><td>Priority</td><td><asp:TextBox ID="txtPriority" runat="server" Columns="4" /></td></tr>
<tr><td>Target</td><td><igw:TargetPickerTextBox ID="txtTarget" runat="server" Columns="40" /></td></tr>
</table>
<asp:Button ID="btnSave" runat="server" Text="Save" />
</form>
</body>
</html>
