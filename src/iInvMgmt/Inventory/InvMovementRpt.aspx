<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.InvMovementRpt" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Print Movement Report</title></head>
<body>
<form id="form1" runat="server">
<h3>Print Movement Report</h3>
Location <ic:iDropDownList ID="ddlLocation" runat="server" SQLString="SELECT LocationID, Name FROM tblINVLocations ORDER BY Name" DataValueField="LocationID" DataTextField="Name" />
<asp:Button ID="btnGenerate" runat="server" Text="Print" />
<br /><iframe id="fmPrintPDF" runat="server" frameborder="0" style="width:100%;height:600px;border:0"></iframe>
</form>
</body>
</html>
