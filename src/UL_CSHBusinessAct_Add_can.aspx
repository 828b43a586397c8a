<%@ Page Language="C#" AutoEventWireup="false" Inherits="WELNONO.UL_CSHBusinessAct_Add_can" ValidateRequest="false" EnableEventValidation="false" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<%@ Register TagPrefix="uc" TagName="TTBusnOptions" Src="~/Controls/TTBusnOptions.ascx" %>
<%@ Register TagPrefix="uc" TagName="CyDenom_can" Src="~/Controls/CyDenom_can.ascx" %>
<%@ Register TagPrefix="uc" TagName="Grid" Src="~/Controls/Grid.ascx" %>
<!DOCTYPE html>
<html>
<head>
  <title>Cashier Business Action</title>
  <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
  <link rel="stylesheet" type="text/css" href="/Scripts/cashier.css" />
  <style type="text/css">.TTGridRow { cursor: pointer; } .TTGridSel td { background: #ffe9a8; } .TTGridTbl th { background: #dfe6ec; }</style>
  <script type="text/javascript">var TTService = '/OM_CSHInstLgr.asmx';</script>
  <script type="text/javascript" src="/Scripts/cashier.js"></script>
  <script type="text/javascript" src="/Scripts/grid.js"></script>
</head>
<body onload="if (typeof OnLoad === 'function') OnLoad();">
<form id="Form1" method="post" runat="server">

  <table class="pghead">
    <tr>
      <td class="pgcaption"><asp:Label id="LTXTPGCaption" runat="server" /></td>
      <td id="tdBankName" runat="server"></td>
      <td><asp:Label id="LBLCmpName" runat="server" /></td>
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
        <td class="TDNameAdd"><asp:Label id="LCBOCVType" runat="server" CssClass="mandatorylabel" /></td>
        <td class="TDValueAdd"><asp:DropDownList id="CBOCVType" runat="server" /> <asp:Label id="VCBOCVType" runat="server" CssClass="validator" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd"><asp:Label id="LLBLBusnDt" runat="server" CssClass="mandatorylabel" /></td>
        <td class="TDValueAdd"><asp:TextBox id="LBLBusnDt" runat="server" /> <asp:Label id="VLBLBusnDt" runat="server" CssClass="validator" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd"><asp:Label id="LLBLCshrID" runat="server" CssClass="mandatorylabel" /></td>
        <td class="TDValueAdd"><asp:TextBox id="LBLCshrID" runat="server" /> <asp:Label id="VLBLCshrID" runat="server" CssClass="validator" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd"><asp:Label id="LTTNInsGrpID" runat="server" /></td>
        <td class="TDValueAdd"><tt:TTtext id="TTNInsGrpID" runat="server" /> <input type="button" id="TTFTTNInsGrpID" runat="server" value="..." class="find" /> <asp:Label id="VTTNInsGrpID" runat="server" CssClass="validator" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd"><asp:Label id="LCHKChkForIDH" runat="server" /></td>
        <td class="TDValueAdd"><asp:CheckBox id="CHKChkForIDH" runat="server" /></td>
      </tr>
    </table>
  </div>

  <div id="divDet" runat="server" class="section">
    <table class="fields">
      <tr>
        <td class="TDNameAdd"><asp:Label id="LTXTBrID" runat="server" CssClass="mandatorylabel" /></td>
        <td class="TDValueAdd"><tt:TTtext id="TXTBrID" runat="server" /> <input type="button" id="TTFTXTBrID" runat="server" value="..." class="find" /> <asp:TextBox id="DTXTBrID" runat="server" ReadOnly="true" /> <asp:Label id="VTXTBrID" runat="server" CssClass="validator" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd"><asp:Label id="LCBOCyID" runat="server" CssClass="mandatorylabel" /></td>
        <td class="TDValueAdd"><asp:DropDownList id="CBOCyID" runat="server" /> <asp:Label id="VCBOCyID" runat="server" CssClass="validator" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd"><asp:Label id="LTXTOprID" runat="server" CssClass="mandatorylabel" /></td>
        <td class="TDValueAdd"><tt:TTtext id="TXTOprID" runat="server" onchange="FnOprChange();" /> <input type="button" id="TTFTXTOprID" runat="server" value="..." class="find" /> <asp:TextBox id="DTXTOprID" runat="server" ReadOnly="true" /> <asp:Label id="VTXTOprID" runat="server" CssClass="validator" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd"><asp:Label id="LTXTAcctID" runat="server" CssClass="mandatorylabel" /></td>
        <td class="TDValueAdd"><tt:TTtext id="TXTAcctID" runat="server" onchange="FnAcctChange();" /> <input type="button" id="TTFTXTAcctID" runat="server" value="..." class="find" /> <asp:TextBox id="DTXTAcctID" runat="server" ReadOnly="true" /> <asp:Label id="VTXTAcctID" runat="server" CssClass="validator" />
          <input type="button" id="TTFHDNPrdID" runat="server" value="..." class="hidden" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd"><asp:Label id="LTXTTokenNum" runat="server" /></td>
        <td class="TDValueAdd"><tt:TTtext id="TXTTokenNum" runat="server" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd"><asp:Label id="LBtnImage" runat="server" Text="Signature" /></td>
        <td class="TDValueAdd"><input type="button" id="Image" runat="server" value="Image" class="navbtn" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd">Amounts</td>
        <td class="TDValueAdd"><uc:TTBusnOptions id="TTBCSHBusnsAct" runat="server" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd"></td>
        <td class="TDValueAdd">
          <asp:Label id="LBTNAddOprtnDet" runat="server" Text="Add to operations" />
          <input type="button" id="btnAddOprtnDet" runat="server" value="Add" class="navbtn" onclick="FnGridAdd('GRDOprtnDet');" />
          <input type="button" id="btnAddToGRDOprtnDet" runat="server" value="Add" style="display:none" onclick="FnGridAdd('GRDOprtnDet');" />
          <asp:Label id="LBTNBOFill" runat="server" Text="Amounts of the selected operation" />
          <input type="button" id="BTNBOFill" runat="server" value="Fill" class="navbtn" onclick="FnBOFill('GRDOprtnDet');" />
          <asp:Label id="LBTNViewAll" runat="server" Text="Operations" />
          <input type="button" id="BTNViewAll" runat="server" value="View all" class="navbtn" onclick="FnGridToggle('DivGRDOprtnDet');" />
        </td>
      </tr>
      <tr>
        <td class="TDNameAdd">Operations</td>
        <td class="TDValueAdd"><div id="DivGRDOprtnDet"><uc:Grid id="GRDOprtnDet" runat="server" /></div> <asp:Label id="VGRDOprtnDet" runat="server" CssClass="validator" /></td>
      </tr>
      <tr>
        <td class="TDNameAdd">Denominations</td>
        <td class="TDValueAdd"><uc:CyDenom_can id="DENCSHDenmDetl" runat="server" /> <asp:Label id="VDENCSHDenmDetl" runat="server" CssClass="validator" /></td>
      </tr>
    </table>
  </div>

  <asp:Xml id="Xml1" runat="server" />
  <asp:Xml id="Xml2" runat="server" />
  <asp:Label id="msgvalue" runat="server" CssClass="hidden" />

  <table class="statusbar">
    <tr>
      <td id="sbUsrPnl" runat="server"></td>
      <td id="sbDatePnl" runat="server"></td>
      <td id="sbOprTag" runat="server"></td>
      <td id="sbRecStatus" runat="server"></td>
      <td id="sbRecModifiedStatus" runat="server"></td>
      <td id="sbModifiedBy" runat="server"></td>
      <td id="sbModifiedDate" runat="server"></td>
      <td><asp:Label id="sbProcess" runat="server" /></td>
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
  <input type="hidden" id="HDNDisableAll" runat="server" />
  <input type="hidden" id="HdnStrTag" runat="server" />
  <input type="hidden" id="HdnMenuID" runat="server" />
  <input type="hidden" id="HdnScreenID" runat="server" />
  <input type="hidden" id="Hdnxml" runat="server" />
  <input type="hidden" id="HDN_HDU_PK_ID" runat="server" />
  <input type="hidden" id="HDN_URL" runat="server" />
  <input type="hidden" id="HDNQryVUAcronym" runat="server" />
  <input type="hidden" id="HDNVUIsChildPage" runat="server" />
  <input type="hidden" id="HDNVUClrKeyFlds" runat="server" />
  <input type="hidden" id="HDNVUClrNonKeyFlds" runat="server" />
  <input type="hidden" id="HDNVUScrTaskName" runat="server" />
  <input type="hidden" id="HDNBOXML" runat="server" />
  <input type="hidden" id="HDNOprtnDetl" runat="server" />
  <input type="hidden" id="HDNOprBrID" runat="server" />
  <input type="hidden" id="HDNOprTag" runat="server" />
  <input type="hidden" id="HDNOprtnName" runat="server" />
  <input type="hidden" id="HDNPrdID" runat="server" />
  <input type="hidden" id="HDNTxnSrc" runat="server" />
  <input type="hidden" id="HDNUpdFlag" runat="server" />
  <input type="hidden" id="HdnCusID" runat="server" />
  <input type="hidden" id="HdnIsDenmReq" runat="server" />
  <input type="hidden" id="HDNCommon" runat="server" />
  <input type="hidden" id="hdndt" runat="server" />
  <input type="hidden" id="Hidden1" runat="server" />
  <input type="hidden" id="hdnGrdRecStatus" runat="server" />

  <input type="button" id="btnToolHidden" runat="server" style="display:none" />
  <input type="button" id="btnGHUHidden" runat="server" style="display:none" />
  <input type="button" id="btnHidden" runat="server" style="display:none" />
  <input type="button" id="btnHdnErrMsg" runat="server" style="display:none" />
  <input type="button" id="btnGetIt" runat="server" style="display:none" />

  <script type="text/javascript">gridLoad('GRDOprtnDet','OprtnDet','TXTBrID.BrID:HDNOprtnName.OprtnName:CBOCyID.Cy:TXTAcctID.AcctID:TXTOprID.OprtnID:HDNPrdID.PrdID:hdnGrdRecStatus.GrdRecStatus','btnAddToGRDOprtnDet','N');</script>
</form>
</body>
</html>
