<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" AutoEventWireup="false" Inherits="ChangePassword" Title="Change password" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="lblStatus" runat="server" /><br />
    User name: <asp:TextBox ID="txtUserName" runat="server" AutoPostBack="true" /><br />
    Old password: <asp:TextBox ID="txtPassword" runat="server" /><br />
    New password: <asp:TextBox ID="txtNewPassword" runat="server" /><br />
    Confirm password: <asp:TextBox ID="txtcnfPassword" runat="server" /><br />
    <asp:Button ID="btnChangePW" runat="server" Text="Change password" />
    <asp:Button ID="btnRandom" runat="server" Text="Random" />
    <p>
        <asp:Label ID="lblPolicy" runat="server" /><br />
        <asp:Label ID="lblPasswordReq" runat="server" /><br />
        <asp:Label ID="lblPasswordReq1" runat="server" />
    </p>
</asp:Content>
