<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" AutoEventWireup="false" Inherits="ValidateUser" Title="Validate user" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="lblError" runat="server" /><br />
    User ID: <asp:TextBox ID="txtUserID" runat="server" /><br />
    Password: <asp:TextBox ID="txtPassword" runat="server" /><br />
    <asp:Button ID="btnValidate" runat="server" Text="Validate" />
</asp:Content>
