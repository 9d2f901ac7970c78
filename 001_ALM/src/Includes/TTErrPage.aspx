<%@ Page Language="C#" AutoEventWireup="false" Inherits="ALM.TTErrPage" %>
<!DOCTYPE html>
<html>
<head>
  <title>Error</title>
  <link rel="stylesheet" href="/Includes/TTStyle.css" />
</head>
<body>
  <form id="Form1" runat="server">
    <h3>The request could not be completed</h3>
    <p><asp:Label id="LBLErrMsg" runat="server" /></p>
    <p><a href="/UI_MainMenu.aspx">Menu</a> &nbsp; <a href="/UI_login.aspx">Sign in</a></p>
  </form>
</body>
</html>
