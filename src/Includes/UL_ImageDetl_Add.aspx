<%@ Page Language="C#" AutoEventWireup="false" Inherits="WELNONO.UL_ImageDetl_Add" ValidateRequest="false" EnableEventValidation="false" %>
<!DOCTYPE html>
<html>
<head><title>Image and signature</title></head>
<body>
  <form id="frmImage" runat="server">
    <asp:Literal ID="litImgDetl" runat="server" />
  </form>
</body>
</html>
