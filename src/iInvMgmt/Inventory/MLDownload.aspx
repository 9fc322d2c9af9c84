<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.MLDownload" %>
<asp:DataGrid ID="dgMovementMaster" runat="server" AutoGenerateColumns="false">
 <HeaderStyle Font-Bold="true" />
 <Columns>
  <asp:BoundColumn DataField="MovementID" HeaderText="Movement ID" />
  <asp:BoundColumn DataField="RecDate" HeaderText="Date" DataFormatString="{0:d MMM yyyy}" />
  <asp:BoundColumn DataField="Src" HeaderText="Source" />
  <asp:BoundColumn DataField="Dest" HeaderText="Destination" />
  <asp:BoundColumn DataField="Type" HeaderText="Type" />
  <asp:BoundColumn DataField="Status" HeaderText="Status" />
 </Columns>
</asp:DataGrid>
