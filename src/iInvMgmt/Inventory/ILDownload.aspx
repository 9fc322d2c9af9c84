<%@ Page Language="C#" AutoEventWireup="false" EnableViewState="false" Inherits="iInvMgmt.ILDownload" %>
<asp:DataGrid ID="dgInventory" runat="server" />
