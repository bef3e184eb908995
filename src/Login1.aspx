<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebApplication2.Login" %>
<html>
<head><title>Login</title></head>
<body>
  <form id="Form1" runat="server">
    <p>User name: <asp:TextBox id="txtUser" runat="server" /></p>
    <p>Password: <asp:TextBox id="txtPassword" TextMode="Password" runat="server" /></p>
    <p><asp:CheckBox id="chkPersistLogin" Text="Remember me" runat="server" /></p>
    <p><asp:Button id="cmdLogin" Text="Login" OnClick="ProcessLogin" runat="server" /></p>
    <p><asp:LinkButton id="lBAdd" Text="Add a user" PostBackUrl="CheckPassword.aspx" runat="server" /></p>
    <p><asp:Label id="ErrorMessage" runat="server" /></p>
  </form>
</body>
</html>
