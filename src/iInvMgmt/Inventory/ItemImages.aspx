<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.ItemImages" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Item images</title></head>
<body>
<form id="form1" runat="server">
<input type="hidden" id="hRefresh" runat="server" />
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<p><igw:RedirectLinkButton ID="rlbNewImg" runat="server" Text="Upload a new image" URL="ImageUpload.aspx" IsPopup="true" PWidth="520" PHeight="260" /></p>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:DataGrid ID="dgImages" runat="server" AutoGenerateColumns="false" DataKeyField="ImgID" CellPadding="4">
    <Columns>
        <asp:TemplateColumn HeaderText="Image">
            <ItemTemplate><a href='DownloadImage.aspx?ImgID=<%# Eval("ImgID") %>' target="_blank"><img src='DownloadImage.aspx?ImgID=<%# Eval("ImgID") %>&amp;ThumbNailID=1' alt="" /></a></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="File">
            <ItemTemplate><%# HttpUtility.HtmlEncode(Convert.ToString(Eval("FileName"))) %><br /><%# HttpUtility.HtmlEncode(Convert.ToString(Eval("Description"))) %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Default">
            <ItemTemplate><asp:CheckBox ID="cbxDefault" runat="server" AutoPostBack="true" Checked='<%# Convert.ToInt64(Eval("ImgID")) == Convert.ToInt64(Eval("DefaultImgID")) %>' /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
            <ItemTemplate>
                <a href='DownloadImage.aspx?ImgID=<%# Eval("ImgID") %>&amp;DL=1'>Download</a>
                <a href="#" onclick="window.open('ImageUpload.aspx?ImgID=<%# Eval("ImgID") %>','_blank','width=520,height=260,resizable=yes');return false;">Replace</a>
                <asp:LinkButton ID="lbnDelete" runat="server" Text="Delete" CommandName="Delete" CommandArgument='<%# Eval("ImgID") %>' OnClientClick="return confirm('Delete this image?');" />
            </ItemTemplate>
        </asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
</form>
</body>
</html>
