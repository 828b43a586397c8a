<%@ Control Language="C#" AutoEventWireup="false" Inherits="WELNONO.CyDenom_can" %>
<div id="DenDiv" runat="server" class="cydenomctl"><asp:Literal ID="LitDenom" runat="server" EnableViewState="false" /></div>
<input type="hidden" id="HdnDenomXml" runat="server" />
<input type="hidden" id="HdnDenomTot" runat="server" />
<input type="hidden" id="HdnResult" runat="server" />
<input type="hidden" id="HdnDenomDet" runat="server" />
<input type="hidden" id="HdnDenMode" runat="server" />
<input type="hidden" id="HdnCshXchg" runat="server" />
