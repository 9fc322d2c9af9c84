<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.ItemMain" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Item</title><asp:Literal ID="LitCss" runat="server" /></head>
<body>
<form id="form1" runat="server">
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<table>
<tr><td valign="top">
<table>
    <tr><td>SKU</td><td><asp:TextBox ID="txtSKU" runat="server" MaxLength="50" /> <small>(blank: numbered automatically)</small></td></tr>
    <tr><td>Description</td><td><asp:TextBox ID="txtDescription" runat="server" Width="320px" MaxLength="255" /></td></tr>
    <tr><td>Type</td><td><ic:iDropDownList ID="ddlType" runat="server" AutoPostBack="true" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'ItemType' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
    <tr><td>Status</td><td><ic:iDropDownList ID="ddlStatus" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'ItemStatus' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
    <tr><td>UOM</td><td><ic:iDropDownList ID="ddlUOM" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'UOM' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
    <tr><td><asp:Label ID="lblFC" runat="server" Text="Finance centre" /></td><td><ic:iDropDownList ID="ddlFC" runat="server" /></td></tr>
    <tr><td>Base currency</td><td><ic:iDropDownList ID="iddlBaseCurrency" runat="server" SQLString="SELECT LookupKey, Description FROM tblINVLookup WHERE LookupCat = 'Currency' ORDER BY DispOrder" DataValueField="LookupKey" DataTextField="Description" /></td></tr>
    <tr><td>Last purchase cost</td><td><asp:TextBox ID="txtLPC" runat="server" /></td></tr>
    <tr><td>Recommended retail price</td><td><asp:TextBox ID="txtRRP" runat="server" /></td></tr>
</table>
<asp:DataGrid ID="dgUDF" runat="server" AutoGenerateColumns="false" ShowHeader="false" BorderWidth="0" CellPadding="2">
    <Columns>
        <asp:TemplateColumn>
            <ItemTemplate>
                <asp:Label ID="lblFieldNameMask" runat="server" Text='<%# Eval("FieldNameMask") %>' />
                <asp:Label ID="lblFieldName" runat="server" Visible="false" Text='<%# Eval("FieldName") %>' />
                <asp:Label ID="lblRefFieldID" runat="server" Visible="false" Text='<%# Eval("RefFieldID") %>' />
                <asp:Label ID="lblFieldType" runat="server" Visible="false" Text='<%# Eval("FieldType") %>' />
                <asp:Label ID="lblCat" runat="server" Visible="false" Text='<%# Eval("Categories") %>' />
                <asp:Label ID="lblFieldData" runat="server" Visible="false" Text='<%# Eval("FieldData") %>' />
            </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
            <ItemTemplate>
                <div id="divDate" runat="server" visible="false"><telerik:RadDatePicker ID="dpDate" runat="server" /></div>
                <asp:TextBox ID="txtText" runat="server" Visible="false" />
                <asp:DropDownList ID="ddlList" runat="server" Visible="false" />
                <asp:TextBox ID="txtTextM" runat="server" Visible="false" TextMode="MultiLine" Rows="3" Columns="40" />
                <asp:CheckBox ID="cbCheck" runat="server" Visible="false" />
            </ItemTemplate>
        </asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
<p>
    <asp:Button ID="btnSave" runat="server" Text="Save" />
    <asp:Button ID="btnCancel" runat="server" Text="Cancel" OnClientClick="window.location.href=window.location.href;return false;" />
    <ic:SingleClickConfirmationButton ID="btnDelete" runat="server" Text="Delete" ConfirmText="Delete this item?" Visible="false" />
    <igw:RedirectButton ID="rbn" runat="server" Text="Add similar item" Visible="false" IsPopup="true" PWidth="1000" PHeight="800" />
</p>
</td>
<td id="tdImg" runat="server" valign="top"><asp:Image ID="imgShow" runat="server" ImageUrl="DownloadImage.aspx" AlternateText="Default image" /></td>
</tr>
</table>
</form>
</body>
</html>
