<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebApplication2.WebForm1" %>
<html>
<head><title>Camera</title></head>
<body id="body" runat="server">
  <form id="Form1" runat="server">
    <p><asp:Label id="Label1" runat="server" /></p>
    <table>
      <tr>
        <td><asp:Label id="Label2" Text="Pan" runat="server" /></td>
        <td><asp:TextBox id="txtPanVal" Text="120" runat="server" /> device: <asp:TextBox id="PanVal" ReadOnly="true" runat="server" /></td>
        <td><asp:Button id="butLeft" Text="Left" runat="server" /> step <asp:TextBox id="txtLeftRight" Text="10" runat="server" />
          <asp:Button id="butRight" Text="Right" runat="server" /> <asp:CustomValidator id="CusTxtLeftRight" runat="server" /></td>
        <td><asp:TextBox id="txtGoTo" AutoPostBack="true" runat="server" /> <asp:Button id="butGoTo" Text="Go to" runat="server" />
          <asp:CustomValidator id="CusTxtGoTo" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label id="Label6" Text="Pan limits" runat="server" /></td>
        <td><asp:TextBox id="txtSliderMin" Text="25" runat="server" /> to <asp:TextBox id="txtSliderMax" Text="215" runat="server" /></td>
        <td><asp:TextBox id="txtSliderValue" runat="server" /> <asp:Button id="butSetMin" Text="Set min" runat="server" />
          <asp:Button id="butSetMax" Text="Set max" runat="server" /> <asp:CustomValidator id="CusTxtSliderValue" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label id="Label3" Text="Tilt" runat="server" /></td>
        <td><asp:TextBox id="txtTiltVal" Text="120" runat="server" /> device: <asp:TextBox id="TiltVal" ReadOnly="true" runat="server" /></td>
        <td><asp:Button id="butDown" Text="Down" runat="server" /> step <asp:TextBox id="txtUpDown" Text="10" runat="server" />
          <asp:Button id="butUp" Text="Up" runat="server" /> <asp:CustomValidator id="CusTxtUpDown" runat="server" /></td>
        <td><asp:TextBox id="txtGoTo2" AutoPostBack="true" runat="server" /> <asp:Button id="butGoTo2" Text="Go to" runat="server" />
          <asp:CustomValidator id="CusTxtGoTo2" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label id="Label7" Text="Tilt limits" runat="server" /></td>
        <td><asp:TextBox id="txtSliderMin2" Text="25" runat="server" /> to <asp:TextBox id="txtSliderMax2" Text="215" runat="server" /></td>
        <td><asp:TextBox id="txtSliderValue2" runat="server" /> <asp:Button id="butSetMin2" Text="Set min" runat="server" />
          <asp:Button id="butSetMax2" Text="Set max" runat="server" /> <asp:CustomValidator id="CusTxtSliderValue2" runat="server" /></td>
      </tr>
    </table>
    <p><asp:Button id="Button5" Text="Log out" runat="server" /></p>
  </form>
</body>
</html>
