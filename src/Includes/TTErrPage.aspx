<%@ Page Language="C#" AutoEventWireup="false" Inherits="WELNONO.TTErrPage" ValidateRequest="false" EnableEventValidation="false" %>
<!DOCTYPE html>
<html>
<head><title>WELNONO error</title></head>
<body>
  <form id="frmErr" runat="server">
    <p><asp:Literal ID="litErrMsg" runat="server" /></p>
    <p><a href="/UI_login.aspx">Main menu</a></p>
  </form>
</body>
</html>
