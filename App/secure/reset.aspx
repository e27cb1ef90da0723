<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" AutoEventWireup="false" Inherits="secure_Reset" Title="Modify user" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        if (<%= mintTimeout %> > 0) setTimeout(function () { window.location.href = '<%= mstrLoginURL %>'; }, <%= mintTimeout %>);
    </script>
    <h3><asp:Label ID="lblUser" runat="server" /></h3>
    <asp:Panel ID="PanelEnable" runat="server">
        <asp:ImageButton ID="btnEnable" runat="server" AlternateText="Enable" /> <asp:Label ID="lblEnable" runat="server" Text="Enable account" />
    </asp:Panel>
    <asp:Panel ID="PanelUnlock" runat="server">
        <asp:ImageButton ID="btnUnlock" runat="server" AlternateText="Unlock" /> <asp:Label ID="lblUnlock" runat="server" Text="Unlock account" />
    </asp:Panel>
    <asp:Panel ID="PanelUserReset" runat="server">
        <asp:ImageButton ID="btnChangePW" runat="server" AlternateText="Reset password" /> <asp:Label ID="lblReset" runat="server" Text="Reset password" />
    </asp:Panel>
    <asp:Label ID="lblStatus" runat="server" />
    <asp:Panel ID="PanelReset" runat="server">
        New password: <asp:TextBox ID="txtNewPassword" runat="server" /><br />
        Confirm password: <asp:TextBox ID="txtcnfPassword" runat="server" /><br />
        <asp:CheckBox ID="chk1" runat="server" Text="User must change password at next logon" /><br />
        <asp:Button ID="btnResetPW" runat="server" Text="Reset" />
        <asp:Button ID="btnRandom" runat="server" Text="Random" />
    </asp:Panel>
    <p>
        <asp:Label ID="lblPolicy" runat="server" /><br />
        <asp:Label ID="lblPasswordReq" runat="server" /><br />
        <asp:Label ID="lblPasswordReq1" runat="server" />
    </p>
</asp:Content>
