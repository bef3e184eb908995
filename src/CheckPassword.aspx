<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebApplication2.AddLogin" %>
<html>
<head><title>Add a user</title></head>
<body>
  <form id="Form1" runat="server">
    <p>User name: <asp:TextBox id="txtUser" runat="server" /></p>
    <p>Password: <asp:TextBox id="txtPassword" TextMode="Password" runat="server" /></p>
    <p><asp:Button id="cmdLogin" Text="Add user" OnClick="ProcessLogin" runat="server" /></p>
    <p><asp:Label id="ErrorMessage" runat="server" /></p>
  </form>
</body>
</html>
