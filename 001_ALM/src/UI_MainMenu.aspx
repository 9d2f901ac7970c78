<%@ Page Language="C#" AutoEventWireup="false" Inherits="ALM.UI_MainMenu" %>
<!DOCTYPE html>
<html>
<head>
  <title>Menu</title>
  <link rel="stylesheet" href="/Includes/TTStyle.css" />
</head>
<body>
  <form id="Form1" runat="server">
    <table class="hdr"><tr><td><asp:Label id="LBLCmpName" runat="server" /></td><td><asp:Label id="LBLUsr" runat="server" /></td>
      <td><a href="/UI_login.aspx">Sign out</a></td></tr></table>
    <h3><asp:Label id="LBLMenu" runat="server" /></h3>
    <asp:PlaceHolder id="PHItems" runat="server" />
  </form>
</body>
</html>
