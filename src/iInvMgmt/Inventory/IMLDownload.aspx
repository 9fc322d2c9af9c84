<%@ Page Language="C#" AutoEventWireup="false" EnableViewState="false" Inherits="iInvMgmt.IMLDownload" %>
<asp:DataGrid ID="dgItemMaster" runat="server" />
