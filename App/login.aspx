<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" AutoEventWireup="false" Inherits="Login" Title="Log in" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="lblError" runat="server" ForeColor="Red" /><br />
    User ID: <asp:TextBox ID="txtUserID" runat="server" /><br />
    Password: <asp:TextBox ID="txtPassword" runat="server" /><br />
    <asp:Button ID="btnLogin" runat="server" Text="Log in" />
</asp:Content>
