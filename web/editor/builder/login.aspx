<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="login.aspx.vb" Inherits="editor_builder_login" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Autoprovisioning - Login</title>
    <style>
        body { font-family: Arial, sans-serif; font-size: 13px; background: #f0f0f0; }
        .login { width: 320px; margin: 80px auto; padding: 20px; background: #fff; border: 1px solid #ccc; }
        .login label { display: block; margin-top: 10px; }
        .login input[type=text], .login input[type=password] { width: 100%; box-sizing: border-box; }
        .login .message { display: block; margin-top: 10px; color: #c00; }
    </style>
</head>
<body>
    <form id="form1" runat="server">
        <div class="login">
            <h2>Login</h2>
            <label for="txt_loginName">Login name</label>
            <asp:TextBox ID="txt_loginName" runat="server" />
            <label for="txt_loginPsw">Password</label>
            <asp:TextBox ID="txt_loginPsw" runat="server" TextMode="Password" />
            <p><asp:Button ID="btn_login" runat="server" Text="Login" /></p>
            <asp:Label ID="lbl_message" runat="server" CssClass="message" EnableViewState="false" />
        </div>
    </form>
</body>
</html>
