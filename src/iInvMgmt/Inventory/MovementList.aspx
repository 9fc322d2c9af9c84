<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.MovementList" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Movements</title></head>
<body>
<form id="form1" runat="server">
<input type="hidden" id="hRefresh" runat="server" />
<h3>Movements</h3>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="false" />
<table>
<tr><td><igw:RedirectLinkButton ID="rlb" runat="server" Text="New movement" URL="MovementViewer.htm" IsPopup="true" PWidth="950" PHeight="720" />
 | <igw:RedirectLinkButton ID="rlbExport" runat="server" Text="Export to Excel" URL="MLDownload.aspx" />
 | <a href="#" onclick="var r=document.getElementById('trFilters');r.style.display=r.style.display=='none'?'':'none';return false;">Filters</a>:
 <asp:Label ID="lblFilters" runat="server" /></td></tr>
<tr id="trFilters" runat="server"><td>
 ID <asp:TextBox ID="txtMoveID" runat="server" Width="110" />
 Date <pb:DateTextBox ID="txtMinDate" runat="server" Width="90" /> to <pb:DateTextBox ID="txtMaxDate" runat="server" Width="90" />
 Type <ic:iDropDownList ID="ddlType" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'MovementType' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" />
 Status <ic:iDropDownList ID="ddlStatus" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'MovementStatus' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" />
 <asp:Button ID="btnGenerate" runat="server" Text="Search" />
</td></tr>
</table>
<asp:Panel ID="pnlPaging" runat="server">
 <asp:LinkButton ID="FirstPage" runat="server" Text="&lt;&lt;" /> <asp:LinkButton ID="PrevPage" runat="server" Text="&lt;" />
 Page <asp:DropDownList ID="cmbPage" runat="server" AutoPostBack="true" /> of <asp:Label ID="lblTotalPages" runat="server" />
 <asp:LinkButton ID="NextPage" runat="server" Text="&gt;" /> <asp:LinkButton ID="LastPage" runat="server" Text="&gt;&gt;" />
 (<asp:Label ID="lblResultCount" runat="server" /> movements)
</asp:Panel>
<asp:Panel ID="pnMovementMaster" runat="server">
<asp:DataGrid ID="dgMovementMaster" runat="server" AutoGenerateColumns="false" PageSize="20" DataKeyField="MovementID" CellPadding="3">
 <HeaderStyle Font-Bold="true" />
 <Columns>
  <asp:TemplateColumn HeaderText="Movement ID"><ItemTemplate><a href='MovementViewer.htm?MoveID=<%# HttpUtility.UrlEncode(Eval("MovementID").ToString()) %>' onclick="window.open(this.href,'_blank','width=950,height=720,resizable=yes,scrollbars=yes');return false;"><%# HttpUtility.HtmlEncode(Eval("MovementID")) %></a></ItemTemplate></asp:TemplateColumn>
  <asp:BoundColumn DataField="RecDate" HeaderText="Date" DataFormatString="{0:d MMM yyyy}" />
  <asp:BoundColumn DataField="Src" HeaderText="Source" />
  <asp:BoundColumn DataField="Dest" HeaderText="Destination" />
  <asp:BoundColumn DataField="Type" HeaderText="Type" />
  <asp:BoundColumn DataField="Status" HeaderText="Status" />
  <asp:BoundColumn DataField="Ref1" HeaderText="Reference" />
 </Columns>
</asp:DataGrid>
</asp:Panel>
</form>
</body>
</html>
