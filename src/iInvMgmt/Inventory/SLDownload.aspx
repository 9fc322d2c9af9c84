<%@ Page Language="C#" AutoEventWireup="false" EnableViewState="false" Inherits="iInvMgmt.SLDownload" %>
<asp:DataGrid ID="dgSalesLists" runat="server" />
