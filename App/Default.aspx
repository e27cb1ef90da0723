<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" AutoEventWireup="false" Inherits="_Default" Title="Home" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="lblError" runat="server" ForeColor="Red" />
    <asp:ImageButton ID="ImageButton1" runat="server" ImageUrl="~/Images/Login.gif" AlternateText="Log in" />
    <asp:Panel ID="PanelLogin" runat="server">Log in</asp:Panel>
    <asp:ImageButton ID="ImageButton6" runat="server" CommandName="ResetPassword" AlternateText="Reset password" />
    <asp:Panel ID="PanelResetPassword" runat="server">Search and reset users</asp:Panel>
    <asp:ImageButton ID="ImageButton2" runat="server" CommandName="ChangePassword" AlternateText="Change password" />
    <asp:Panel ID="PanelChangePassword" runat="server">Change password</asp:Panel>
    <asp:ImageButton ID="ImageButton3" runat="server" CommandName="ValidateUser" AlternateText="Validate user" />
    <asp:Panel ID="PanelUser" runat="server">Validate user</asp:Panel>
    <asp:ImageButton ID="ImageButton5" runat="server" CommandName="ViewLog" AlternateText="View log" />
    <asp:Panel ID="PanelLog" runat="server">View log</asp:Panel>
    <asp:ImageButton ID="ImageButton4" runat="server" CommandName="ConfigureSettings" AlternateText="Settings" />
    <asp:Panel ID="PanelSettings" runat="server">Settings</asp:Panel>
    <asp:ImageButton ID="ImageButton7" runat="server" CommandName="ConfigurePermissions" AlternateText="Permissions" />
    <asp:Panel ID="PanelPermissions" runat="server">Permissions</asp:Panel>
    <asp:ImageButton ID="ImageButton8" runat="server" ImageUrl="~/Images/Log.gif" AlternateText="Log" />
</asp:Content>
