<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.LocationEntry" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Location</title></head>
<body>
<form id="Form1" runat="server">
<h3>Location</h3>
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<table>
  <tr id="trID" runat="server" visible="false"><td>ID</td><td><asp:TextBox ID="txtID" runat="server" ReadOnly="true" /></td></tr>
  <tr><td>Type</td><td><ic:iDropDownList ID="ddlType" runat="server" DataValueField="LookupKey" DataTextField="Description"
    SQLString="SELECT LookupKey, Description FROM tblInvLookup WHERE LookupCat = N'LocationType' ORDER BY DispOrder, Description" /></td></tr>
  <tr><td>Name</td><td><asp:TextBox ID="txtName" runat="server" MaxLength="100" Columns="40" /></td></tr>
  <tr><td>Address</td><td><asp:TextBox ID="txtAddress" runat="server" TextMode="MultiLine" Rows="3" Columns="40" /></td></tr>
</table>
<asp:Button ID="btnSave" runat="server" Text="Save" />
</form>
</body>
</html>
