<%-- Stand-in for the sign-in service: a user id (no password) opens a session and lists the screens of the user's job role. --%>
<%@ Page Language="C#" AutoEventWireup="false" Inherits="WELNONO.UI_login" ValidateRequest="false" EnableEventValidation="false" %>
<!DOCTYPE html>
<html>
<head><title>WELNONO sign in</title></head>
<body>
  <form id="frmLogin" runat="server">
    <p>User id <asp:TextBox ID="txtUsrId" runat="server" /> <asp:Button ID="btnLogin" runat="server" Text="Sign in" /></p>
    <p><asp:Literal ID="litMsg" runat="server" /></p>
    <asp:Literal ID="litMenu" runat="server" />
  </form>
</body>
</html>
