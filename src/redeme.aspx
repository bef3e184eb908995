<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebApplication2.redeme" %>
<html>
<head><title>Time is up</title></head>
<body>
  <form id="Form1" runat="server">
    <p><asp:Label id="Label1" Text="Your time is up. Thank you for visiting." runat="server" /></p>
    <p><asp:Button id="Button1" Text="Close" runat="server" /></p>
  </form>
</body>
</html>
