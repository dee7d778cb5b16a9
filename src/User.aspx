<%@ Page Language="vb" AutoEventWireup="false" MasterPageFile="~/MasterPage.master" Inherits="UsersOnline.User" Title="User" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h1>User</h1>
</asp:Content>
