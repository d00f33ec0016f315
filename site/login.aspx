<%@ Page Language="VB" AutoEventWireup="false" Inherits="Login" %>
<html>
<head><title>Login</title></head>
<body style="background-color:<%= background %>; color:<%= font %>">
<form id="form1" runat="server">
<div style="background-color:<%= hf_background %>; color:<%= hf_font %>; border-bottom:2px solid <%= line %>">
    <asp:ImageButton ID="btnPri" runat="server" AlternateText="Primary language" OnClick="btnPri_Click" />
    <asp:ImageButton ID="btnSec" runat="server" AlternateText="Secondary language" OnClick="btnSec_Click" />
</div>
<p>User name <asp:TextBox ID="txtUserName" runat="server" /></p>
<p>Password <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></p>
<p><asp:CheckBox ID="PersistCookie" runat="server" Text="Remember me" /></p>
<p><asp:Button ID="btnLogin" runat="server" Text="Login" OnClick="btnLogin_Click" /></p>
<p><asp:Label ID="lblErrorMessage" runat="server" /></p>
</form>
</body>
</html>
