<%@ Page Language="vb" AutoEventWireup="false" MasterPageFile="~/MasterPage.master" Inherits="UsersOnline.Login" Title="Login" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h1>Login</h1>
    <p>Username: <asp:TextBox ID="f_Username" runat="server" /></p>
    <p>Password: <asp:TextBox ID="f_Password" runat="server" TextMode="Password" /></p>
    <p><asp:CheckBox ID="f_Save" runat="server" Text="Save" /></p>
    <p><asp:Button ID="btnOK" runat="server" Text="OK" /></p>
</asp:Content>
