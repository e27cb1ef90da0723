<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" AutoEventWireup="false" Inherits="Settings" Title="Settings" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="Label1" runat="server" Text="Domain admin:" /> <asp:TextBox ID="txtAdmin" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" Text="Domain password:" /> <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /><br />
    <asp:Label ID="Label10" runat="server" Text="Domain:" /> <asp:TextBox ID="txtDomain" runat="server" />
    <asp:CustomValidator ID="Validator1" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" Text="Mask password:" />
    <asp:RadioButtonList ID="RadioButtonList1" runat="server" RepeatDirection="Horizontal">
        <asp:ListItem Value="yes">yes</asp:ListItem>
        <asp:ListItem Value="no">no</asp:ListItem>
    </asp:RadioButtonList>
    <asp:Label ID="Label4" runat="server" Text="Serial number:" /> <asp:TextBox ID="txtSerialNo" runat="server" /><br />
    <asp:Label ID="Label5" runat="server" Text="Session timeout:" /> <asp:TextBox ID="txtTimeout" runat="server" /><br />
    <asp:Label ID="Label6" runat="server" Text="Identity user:" /> <asp:TextBox ID="txtIdentityAdmin" runat="server" /><br />
    <asp:Label ID="Label7" runat="server" Text="Identity password:" /> <asp:TextBox ID="txtIdentityPassword" runat="server" TextMode="Password" /><br />
    <asp:Label ID="Label8" runat="server" Text="Connection user:" /> <asp:TextBox ID="txtConnectionUser" runat="server" /><br />
    <asp:Label ID="Label9" runat="server" Text="Connection password:" /> <asp:TextBox ID="txtConnectionPassword" runat="server" TextMode="Password" /><br />
    <asp:Label ID="Label12" runat="server" Text="One-click reset:" /> <asp:CheckBox ID="chkOCR" runat="server" AutoPostBack="true" /><br />
    <asp:Label ID="Label13" runat="server" Text="Force change at next logon:" /> <asp:CheckBox ID="chkOCRForce" runat="server" /><br />
    <asp:Label ID="Label11" runat="server" Text="One-click reset password:" /> <asp:TextBox ID="txtOCRPassword" runat="server" TextMode="Password" /><br />
    <asp:Label ID="lblError" runat="server" /><br />
    <asp:Button ID="btnSaveSettings" runat="server" Text="Save" />
    <asp:Button ID="btnEncryptSettings" runat="server" Text="Encrypt settings" />
    <asp:Button ID="btnDecryptSettings" runat="server" Text="Decrypt settings" />
</asp:Content>
