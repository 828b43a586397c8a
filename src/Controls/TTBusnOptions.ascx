<%@ Control Language="C#" AutoEventWireup="false" Inherits="WELNONO.TTBusnOptions" %>
<asp:Literal ID="LitBO" runat="server" EnableViewState="false" /><input type="hidden" id="HdnXML" runat="server" />
