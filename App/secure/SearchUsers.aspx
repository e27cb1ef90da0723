<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" AutoEventWireup="false" Inherits="secure_SearchUsers" Title="Search users" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        if (<%= mintTimeout %> > 0) setTimeout(function () { window.location.href = '<%= mstrLoginURL %>'; }, <%= mintTimeout %>);
    </script>
    User name: <asp:TextBox ID="txtUserName" runat="server" />
    First name: <asp:TextBox ID="txtFirstName" runat="server" />
    Last name: <asp:TextBox ID="txtLastName" runat="server" />
    <asp:Label ID="Label2" runat="server" Text="Limit:" /> <asp:TextBox ID="txtLimit" runat="server" Text="100" />
    <asp:Button ID="btnSearch" runat="server" Text="Search" /><br />
    <asp:Label ID="lblError" runat="server" ForeColor="Red" />
    <asp:Label ID="Label1" runat="server" Text="Results:" /> <asp:Label ID="lblRowCount" runat="server" /><br />
    <asp:Label ID="lblOCRError" runat="server" ForeColor="Red" />
    <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" PageSize="5">
        <Columns>
            <asp:TemplateField HeaderText="User Name" SortExpression="User Name">
                <ItemTemplate><asp:Label ID="lblUserName" runat="server" Text='<%# Eval("User Name") %>' /></ItemTemplate>
            </asp:TemplateField>
            <asp:BoundField DataField="First Name" HeaderText="First Name" SortExpression="First Name" />
            <asp:BoundField DataField="Last Name" HeaderText="Last Name" SortExpression="Last Name" />
            <asp:TemplateField HeaderText="Locked" SortExpression="Lock Status">
                <ItemTemplate><asp:CheckBox ID="chkLock" runat="server" Enabled="false" Checked='<%# Eval("Lock Status") %>' /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="Enabled" SortExpression="Enable Status">
                <ItemTemplate><asp:CheckBox ID="chkEnable" runat="server" Enabled="false" Checked='<%# Eval("Enable Status") %>' /></ItemTemplate>
            </asp:TemplateField>
            <asp:CheckBoxField DataField="Expired Status" HeaderText="Expired" SortExpression="Expired Status" />
            <asp:CheckBoxField DataField="Password Expired" HeaderText="Password Expired" SortExpression="Password Expired" />
            <asp:TemplateField>
                <ItemTemplate><asp:Button ID="btnResetForm" runat="server" Text="Modify" CommandName="ResetForm" /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField>
                <ItemTemplate><asp:Button ID="btnOCReset" runat="server" Text="Unlock &amp; Reset" CommandName="OCReset" Visible='<%# OCREnabled() %>' /></ItemTemplate>
            </asp:TemplateField>
        </Columns>
    </asp:GridView>
</asp:Content>
