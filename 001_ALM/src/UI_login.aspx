<%@ Page Language="C#" AutoEventWireup="false" Inherits="ALM.UI_login" %>
<!DOCTYPE html>
<html>
<head>
  <title>Sign in</title>
  <link rel="stylesheet" href="/Includes/TTStyle.css" />
</head>
<body>
  <form id="Form1" runat="server">
    <h3>Asset Liability Management</h3>
    <table>
      <tr><td class="cap">User ID</td><td><asp:TextBox id="TXTUsrId" runat="server" /></td></tr>
      <tr><td class="cap">Password</td><td><asp:TextBox id="TXTPassword" runat="server" TextMode="Password" /></td></tr>
      <tr><td></td><td><asp:Button id="BtnLogin" runat="server" Text="Sign in" /></td></tr>
    </table>
    <asp:Label id="LBLMsg" runat="server" CssClass="val" />
  </form>
</body>
</html>
