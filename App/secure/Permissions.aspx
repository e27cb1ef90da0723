<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" AutoEventWireup="false" Inherits="secure_Permissions" Title="Permissions" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    Users and groups:
    <asp:DropDownList ID="DropDownList1" runat="server" AutoPostBack="true"><asp:ListItem>All</asp:ListItem><asp:ListItem>A</asp:ListItem><asp:ListItem>B</asp:ListItem><asp:ListItem>C</asp:ListItem><asp:ListItem>D</asp:ListItem><asp:ListItem>E</asp:ListItem><asp:ListItem>F</asp:ListItem><asp:ListItem>G</asp:ListItem><asp:ListItem>H</asp:ListItem><asp:ListItem>I</asp:ListItem><asp:ListItem>J</asp:ListItem><asp:ListItem>K</asp:ListItem><asp:ListItem>L</asp:ListItem><asp:ListItem>M</asp:ListItem><asp:ListItem>N</asp:ListItem><asp:ListItem>O</asp:ListItem><asp:ListItem>P</asp:ListItem><asp:ListItem>Q</asp:ListItem><asp:ListItem>R</asp:ListItem><asp:ListItem>S</asp:ListItem><asp:ListItem>T</asp:ListItem><asp:ListItem>U</asp:ListItem><asp:ListItem>V</asp:ListItem><asp:ListItem>W</asp:ListItem><asp:ListItem>X</asp:ListItem><asp:ListItem>Y</asp:ListItem><asp:ListItem>Z</asp:ListItem></asp:DropDownList>
    <asp:DropDownList ID="lstUsers" runat="server" AutoPostBack="true" /><br />
    Groups and OUs:
    <asp:DropDownList ID="DropDownList2" runat="server" AutoPostBack="true"><asp:ListItem>All</asp:ListItem><asp:ListItem>A</asp:ListItem><asp:ListItem>B</asp:ListItem><asp:ListItem>C</asp:ListItem><asp:ListItem>D</asp:ListItem><asp:ListItem>E</asp:ListItem><asp:ListItem>F</asp:ListItem><asp:ListItem>G</asp:ListItem><asp:ListItem>H</asp:ListItem><asp:ListItem>I</asp:ListItem><asp:ListItem>J</asp:ListItem><asp:ListItem>K</asp:ListItem><asp:ListItem>L</asp:ListItem><asp:ListItem>M</asp:ListItem><asp:ListItem>N</asp:ListItem><asp:ListItem>O</asp:ListItem><asp:ListItem>P</asp:ListItem><asp:ListItem>Q</asp:ListItem><asp:ListItem>R</asp:ListItem><asp:ListItem>S</asp:ListItem><asp:ListItem>T</asp:ListItem><asp:ListItem>U</asp:ListItem><asp:ListItem>V</asp:ListItem><asp:ListItem>W</asp:ListItem><asp:ListItem>X</asp:ListItem><asp:ListItem>Y</asp:ListItem><asp:ListItem>Z</asp:ListItem></asp:DropDownList><br />
    <table>
        <tr>
            <td>Available<br /><asp:ListBox ID="ListBox1" runat="server" Rows="10" /></td>
            <td>
                <asp:Button ID="btnSelect" runat="server" Text="&gt;" /><br />
                <asp:Button ID="btnSelectAll" runat="server" Text="&gt;&gt;" /><br />
                <asp:Button ID="btnRemove" runat="server" Text="&lt;" /><br />
                <asp:Button ID="btnRemoveAll" runat="server" Text="&lt;&lt;" />
            </td>
            <td>Granted<br /><asp:ListBox ID="ListBox2" runat="server" Rows="10" /></td>
        </tr>
    </table>
    <asp:Button ID="btnSave" runat="server" Text="Save" /><br />
    <asp:Label ID="lblRowCount" runat="server" />
    <asp:GridView ID="GridView1" runat="server" AllowSorting="true" AllowPaging="true" PageSize="10" />
</asp:Content>
