<%@ Control Language="C#" AutoEventWireup="false" Inherits="WELNONO.Grid" %>
<input type="hidden" id="hdnGridXml" runat="server" />
<input type="hidden" id="hdnTotXml" runat="server" />
<input type="hidden" id="hdnDelRows" runat="server" />
<input type="hidden" id="hdnRecNo" runat="server" />
<input type="hidden" id="hdnRecCnt" runat="server" />
