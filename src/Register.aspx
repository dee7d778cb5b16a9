<%@ Page Language="vb" AutoEventWireup="false" MasterPageFile="~/MasterPage.master" Inherits="UsersOnline.Register" Title="Register" %>
<%@ Register TagPrefix="gh" Namespace="GHDiamond.Web.UI.WebControls" Assembly="GHDiamond" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h1>Register</h1>
    <p><asp:Label ID="lblMsg" runat="server" Visible="false" /></p>
    <p>Username: <asp:TextBox ID="f_Username" runat="server" /></p>
    <p>Password: <asp:TextBox ID="f_Password" runat="server" TextMode="Password" /></p>
    <p>Password again: <asp:TextBox ID="f_Password2" runat="server" TextMode="Password" /></p>
    <p>E-mail: <asp:TextBox ID="f_EMail" runat="server" /></p>
    <p><gh:Captcha ID="f_Captcha" runat="server" /> <asp:TextBox ID="f_CaptchaValue" runat="server" /></p>
    <p>
        <asp:RequiredFieldValidator ID="RV1" runat="server" ControlToValidate="f_Username" ErrorMessage="Please enter a username." />
        <asp:RequiredFieldValidator ID="RV2" runat="server" ControlToValidate="f_Password" ErrorMessage="Please enter a password." />
        <asp:RequiredFieldValidator ID="RV3" runat="server" ControlToValidate="f_Password2" ErrorMessage="Please repeat the password." />
        <asp:CompareValidator ID="RV4" runat="server" ControlToValidate="f_Password2" ControlToCompare="f_Password" ErrorMessage="The passwords differ." />
        <asp:RegularExpressionValidator ID="RV5" runat="server" ControlToValidate="f_EMail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="Please enter a valid e-mail address." />
        <asp:RequiredFieldValidator ID="RV6" runat="server" ControlToValidate="f_EMail" ErrorMessage="Please enter an e-mail address." />
    </p>
    <p><asp:Button ID="btnOK" runat="server" Text="OK" /></p>
</asp:Content>
