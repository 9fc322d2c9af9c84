<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.DeleteDocument" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Delete document</title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hRefresh" runat="server" />
<h3>Delete document</h3>
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:DataGrid ID="dgFiles" runat="server" AutoGenerateColumns="false" DataKeyField="FileName" CellPadding="3">
  <HeaderStyle Font-Bold="true" />
  <Columns>
    <asp:BoundColumn DataField="DocID" HeaderText="ID" />
    <asp:BoundColumn DataField="DocName" HeaderText="Document" />
    <asp:BoundColumn DataField="FileName" HeaderText="File" />
    <asp:ButtonColumn CommandName="DELETE" Text="Delete" />
  </Columns>
</asp:DataGrid>
<p><input type="button" value="Close" onclick="top.close();" /></p>
</form>
</body>
</html>
