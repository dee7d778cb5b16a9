<%@ Page Language="vb" AutoEventWireup="false" MasterPageFile="~/MasterPage.master" Inherits="UsersOnline._Default" Title="Users Online" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h1>Users Online</h1>
</asp:Content>
