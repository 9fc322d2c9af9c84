<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.iInvMgmtSettings" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Settings</title><style>.hgh{background:#ffc}</style></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hRefresh" runat="server" />
<h3>Settings</h3>
Category: <ic:iDropDownList ID="ddlCategory" runat="server" AutoPostBack="true" DataValueField="CatVal" DataTextField="Description"
    SQLString="SELECT N'Cat=' + LookupKey + N'&DO=' + CAST(ISNULL(DispOrder, 1) AS NVARCHAR(10)) AS CatVal, Description FROM tblInvLookup WHERE LookupCat = N'LookupEdit' ORDER BY Description" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Panel ID="pnOthers" runat="server">
<p><igw:RedirectLinkButton ID="lbnAdd" runat="server" IsPopup="true" PWidth="520" PHeight="360" /></p>
<asp:DataGrid ID="dgSetting" runat="server" AutoGenerateColumns="false" DataKeyField="LookupKey" PageSize="10" CellPadding="3">
  <HeaderStyle Font-Bold="true" />
  <Columns>
    <asp:BoundColumn DataField="LookupKey" HeaderText="Key" />
    <asp:BoundColumn DataField="Description" HeaderText="Description" />
    <asp:BoundColumn DataField="DispOrder" HeaderText="Order" />
    <asp:TemplateColumn><ItemTemplate><a href="#" onclick="<%# "window.open('EditiInvMgmtSetting.aspx?" + ddlCategory.SelectedValue + "&Key=" + HttpUtility.UrlEncode(Eval("LookupKey").ToString()) + "','EditSetting','width=520,height=360');return false;" %>">Edit</a></ItemTemplate></asp:TemplateColumn>
    <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lbnDelete" runat="server" Text="Delete" CausesValidation="false" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
</asp:DataGrid>
<asp:Panel ID="pnlPaging" runat="server">
  <asp:LinkButton ID="FirstPage" runat="server" Text="First" /> <asp:LinkButton ID="PrevPage" runat="server" Text="Prev" />
  Page <asp:DropDownList ID="cmbPage" runat="server" AutoPostBack="true" /> of <asp:Label ID="lblTotalPages" runat="server" />
  <asp:LinkButton ID="NextPage" runat="server" Text="Next" /> <asp:LinkButton ID="LastPage" runat="server" Text="Last" />
  (<asp:Label ID="lblResultCount" runat="server" /> settings)
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
