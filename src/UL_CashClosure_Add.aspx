<%@ Page Language="C#" AutoEventWireup="false" Inherits="WELNONO.UL_CashClosure_Add" ValidateRequest="false" EnableEventValidation="false" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<%@ Register TagPrefix="uc" TagName="TTBusnOptions" Src="~/Controls/TTBusnOptions.ascx" %>
<%@ Register TagPrefix="uc" TagName="CyDenom" Src="~/Controls/CyDenom.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Cash Closure</title>
    <link rel="stylesheet" type="text/css" href="/Scripts/cashier.css" />
    <script type="text/javascript" src="/Scripts/cashier.js"></script>
</head>
<body data-denomrefresh="Y">
<form id="Form1" method="post" runat="server">

    <table class="pghead">
        <tr>
            <td class="pgcaption"><asp:Label ID="LTXTPGCaption" runat="server" /></td>
            <td id="tdBankName" runat="server"></td>
            <td><asp:Label ID="LBLCmpName" runat="server" /></td>
        </tr>
        <tr>
            <td id="tdMenuPath" runat="server" class="menupath"></td>
            <td id="tdPrdDesc" runat="server"></td>
            <td id="tdBusDt" runat="server"></td>
        </tr>
    </table>

    <table class="toolrow">
        <tr>
            <td><div id="TTToolBar" class="toolbar"></div></td>
            <td style="text-align:right; white-space:nowrap">
                <input type="text" id="txtGetIt" runat="server" size="10" />
                <input type="button" id="BtnGetItClient" value="GetIt" class="navbtn" onclick="FnGetIt();" />
                <input type="button" id="BtnParent" runat="server" value="Up" class="navbtn" />
                <input type="button" id="BtnClose" runat="server" value="Close" class="navbtn" />
                <input type="button" id="btnChildMnu" runat="server" value="Menu" class="hidden" />
                <input type="button" id="BtnHome" runat="server" value="Home" class="hidden" />
                <input type="button" id="BtnLogout" runat="server" value="Logout" class="hidden" />
                <input type="button" id="BtnExit" runat="server" value="Exit" class="hidden" />
                <input type="button" id="BtnHelp" runat="server" value="Help" class="hidden" />
            </td>
        </tr>
    </table>

    <div id="divKeyF" runat="server" class="section">
        <table class="fields">
            <tr>
                <td class="TDNameAdd"><asp:Label ID="LCHKChkForIDH" runat="server" /></td>
                <td class="TDValueAdd"><asp:CheckBox ID="CHKChkForIDH" runat="server" /></td>
            </tr>
            <tr>
                <td class="TDNameAdd"><asp:Label ID="LCBOCshrID" runat="server" CssClass="mandatorylabel" /></td>
                <td class="TDValueAdd"><asp:DropDownList ID="CBOCshrID" runat="server" /> <asp:Label ID="VCBOCshrID" runat="server" CssClass="validator" /></td>
            </tr>
            <tr>
                <td class="TDNameAdd"><asp:Label ID="LLBLBusnDt" runat="server" CssClass="mandatorylabel" /></td>
                <td class="TDValueAdd"><asp:TextBox ID="LBLBusnDt" runat="server" /> <asp:Label ID="VLBLBusnDt" runat="server" CssClass="validator" /></td>
            </tr>
            <tr>
                <td class="TDNameAdd"><asp:Label ID="LCBOCyID" runat="server" CssClass="mandatorylabel" /></td>
                <td class="TDValueAdd"><asp:DropDownList ID="CBOCyID" runat="server" /> <asp:Label ID="VCBOCyID" runat="server" CssClass="validator" /></td>
            </tr>
            <tr>
                <td class="TDNameAdd"><asp:Label ID="LTTNInsGrpID" runat="server" /></td>
                <td class="TDValueAdd"><tt:TTtext ID="TTNInsGrpID" runat="server" /> <input type="button" id="TTFTTNInsGrpID" runat="server" value="..." class="find" /> <asp:Label ID="VTTNInsGrpID" runat="server" CssClass="validator" /></td>
            </tr>
        </table>
    </div>

    <div id="divDet" runat="server" class="section">
        <table class="fields">
            <tr>
                <td class="TDNameAdd"><asp:Label ID="LLBLBrID" runat="server" CssClass="mandatorylabel" /></td>
                <td class="TDValueAdd"><asp:TextBox ID="LBLBrID" runat="server" /> <asp:Label ID="VLBLBrID" runat="server" CssClass="validator" /></td>
            </tr>
            <tr>
                <td class="TDNameAdd"><asp:Label ID="LTXTAcctID" runat="server" CssClass="mandatorylabel" /></td>
                <td class="TDValueAdd"><tt:TTtext ID="TXTAcctID" runat="server" /> <asp:Label ID="VTXTAcctID" runat="server" CssClass="validator" /></td>
            </tr>
            <tr>
                <td class="TDNameAdd">Amounts</td>
                <td class="TDValueAdd"><uc:TTBusnOptions ID="TTBCSHClosure" runat="server" /></td>
            </tr>
            <tr>
                <td class="TDNameAdd">Denominations</td>
                <td class="TDValueAdd"><uc:CyDenom ID="DENCSHDenmDetl" runat="server" /> <asp:Label ID="VDENCSHDenmDetl" runat="server" CssClass="validator" /></td>
            </tr>
        </table>
    </div>

    <asp:Xml ID="Xml1" runat="server" />
    <asp:Xml ID="Xml2" runat="server" />
    <asp:Label ID="msgvalue" runat="server" CssClass="hidden" />

    <table class="statusbar">
        <tr>
            <td id="sbUsrPnl" runat="server"></td>
            <td id="sbDatePnl" runat="server"></td>
            <td id="sbOprTag" runat="server"></td>
            <td id="sbRecStatus" runat="server"></td>
            <td id="sbRecModifiedStatus" runat="server"></td>
            <td id="sbModifiedBy" runat="server"></td>
            <td id="sbModifiedDate" runat="server"></td>
            <td><asp:Label ID="sbProcess" runat="server" /></td>
        </tr>
    </table>

    <div id="TTMsgBox" class="msgbox" style="display:none"></div>

    <input type="hidden" id="HdnPageQryStrVal" runat="server" />
    <input type="hidden" id="ToolTxt" runat="server" />
    <input type="hidden" id="PrevToolTxt" runat="server" />
    <input type="hidden" id="HdnErrMsgvalue" runat="server" />
    <input type="hidden" id="HdnErrMsgTxt" runat="server" />
    <input type="hidden" id="HdnDynTlBrChange" runat="server" />
    <input type="hidden" id="HdnScrType" runat="server" />
    <input type="hidden" id="HdnStrTag" runat="server" />
    <input type="hidden" id="HdnMenuID" runat="server" />
    <input type="hidden" id="HdnScreenID" runat="server" />
    <input type="hidden" id="HDN_HDU_PK_ID" runat="server" />
    <input type="hidden" id="HDNQryVUAcronym" runat="server" />
    <input type="hidden" id="HDNCshrID" runat="server" />
    <input type="hidden" id="HDNOprID" runat="server" />
    <input type="hidden" id="HDNOprBrID" runat="server" />
    <input type="hidden" id="HDNOprtnName" runat="server" />
    <input type="hidden" id="HDNLogin" runat="server" />
    <input type="hidden" id="HDNTxnSrc" runat="server" />
    <input type="hidden" id="HdnIsDenmReq" runat="server" />
    <input type="hidden" id="HDNPrdID" runat="server" />
    <input type="hidden" id="Hdnxml" runat="server" />
    <input type="hidden" id="HDNCommon" runat="server" />
    <input type="hidden" id="hdndt" runat="server" />
    <input type="hidden" id="hdnGrdRecStatus" runat="server" />

    <input type="button" id="btnToolHidden" runat="server" style="display:none" />
    <input type="button" id="btnGHUHidden" runat="server" style="display:none" />
    <input type="button" id="btnHidden" runat="server" style="display:none" />
    <input type="button" id="btnHdnErrMsg" runat="server" style="display:none" />
    <input type="button" id="btnGetIt" runat="server" style="display:none" />

</form>
</body>
</html>
