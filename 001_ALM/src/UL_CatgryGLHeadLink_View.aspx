<%@ Page Language="C#" AutoEventWireup="false" Inherits="ALM.UL_CatgryGLHeadLink_Add" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="THEMEPROCBS.Framework" %>
<%@ Register TagPrefix="th" Namespace="THEMEPROCBS" Assembly="THEMEPROCBS.Framework" %>
<!DOCTYPE html>
<html>
<head>
  <title>GL Category Entity View</title>
  <link rel="stylesheet" href="/Includes/TTStyle.css" />
  <script src="/Includes/TTScripts.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <table class="hdr">
      <tr><td><asp:Label id="LBLCmpName" runat="server" /></td><td id="tdBankName" runat="server"></td><td id="tdPrdDesc" runat="server"></td><td id="tdBusDt" runat="server"></td></tr>
      <tr><td colspan="2" id="tdMenuPath" runat="server"></td><td colspan="2">
        <input type="text" id="txtGetIt" runat="server" size="6" /> <input type="button" id="btnGetIt" runat="server" value="Get It" />
        <input type="button" id="BtnParent" runat="server" value="Up" /> <input type="button" id="BtnClose" runat="server" value="Close" />
        <input type="button" id="BtnHome" runat="server" value="Menu" onclick="FnLinkUp('/UI_MainMenu.aspx')" />
        <input type="button" id="BtnLogout" runat="server" value="Sign out" onclick="FnLinkUp('/UI_login.aspx')" />
        <input type="button" id="BtnExit" runat="server" class="hidden" /> <input type="button" id="BtnHelp" runat="server" class="hidden" />
        <input type="button" id="btnChildMnu" runat="server" class="hidden" />
      </td></tr>
    </table>
    <h3><asp:Label id="LTXTPGCaption" runat="server" Text="GL Category Entity" /></h3>
    <div id="divToolBar"></div>
    <div id="divMsg"></div>
    <asp:Label id="msgvalue" runat="server" />
    <asp:Xml id="Xml1" runat="server" /><asp:Xml id="Xml2" runat="server" />
    <div id="divKeyF" runat="server">
      <table>
        <tr><td class="cap"><asp:Label id="LCBOPurpType" runat="server" Text="Category Type" /></td><td><asp:DropDownList id="CBOPurpType" runat="server" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTCatgId" runat="server" Text="Category ID" /></td><td><tt:TTtext id="TXTCatgId" runat="server" /> <input type="button" id="TTFTXTCatgId" runat="server" class="find" value="..." /> <asp:Label id="VTXTCatgId" runat="server" CssClass="val" /></td></tr>
      </table>
    </div>
    <div id="divDet" runat="server">
      <table>
        <tr><td class="cap"><asp:Label id="LTXTCatgName" runat="server" Text="Category Name" /></td><td><tt:TTtext id="TXTCatgName" runat="server" /> <asp:Label id="VTXTCatgName" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTCatgPurpId" runat="server" Text="Purpose" /></td><td><tt:TTtext id="TXTCatgPurpId" runat="server" /> <input type="button" id="TTFTXTCatgPurpId" runat="server" class="find" value="..." /> <asp:TextBox id="DTXTCatgPurpId" runat="server" Enabled="False" /> <asp:Label id="VTXTCatgPurpId" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTPrdId" runat="server" Text="Product ID" /></td><td><tt:TTtext id="TXTPrdId" runat="server" /> <input type="button" id="TTFTXTPrdId" runat="server" class="find" value="..." /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTType" runat="server" Text="Type" /></td><td><tt:TTtext id="TXTType" runat="server" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTSeqNo" runat="server" Text="Sequence No" /></td><td><tt:TTtext id="TXTSeqNo" runat="server" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTCatgId_FAS_tGLCatgHeadlnk" runat="server" Text="Category ID" /></td><td><tt:TTtext id="TXTCatgId_FAS_tGLCatgHeadlnk" runat="server" /> <input type="button" id="TTFTXTCatgId_FAS_tGLCatgHeadlnk" runat="server" class="find" value="..." /> <asp:TextBox id="DTXTCatgId_FAS_tGLCatgHeadlnk" runat="server" Enabled="False" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTGLHeadId" runat="server" Text="GLHeadID" /></td><td><tt:TTtext id="TXTGLHeadId" runat="server" /> <input type="button" id="TTFTXTGLHeadId" runat="server" class="find" value="..." /> <asp:TextBox id="DTXTGLHeadId" runat="server" Enabled="False" /></td></tr>
        <tr><td></td><td><input type="button" id="btnAddToGRDCatgHeadLnk" runat="server" value="Add to grid" onclick="fnAddToGrid('GRDCatgHeadLnk', 'GLHeadId:TXTGLHeadId')" /> <asp:Label id="VGRDCatgHeadLnk" runat="server" CssClass="val" /></td></tr>
        <tr><td colspan="2"><th:Grid id="GRDCatgHeadLnk" runat="server" /></td></tr>
      </table>
    </div>
    <table class="sb">
      <tr><td id="sbUsrPnl" runat="server"></td><td id="sbDatePnl" runat="server"></td><td id="sbRecStatus" runat="server"></td><td id="sbRecModifiedStatus" runat="server"></td><td id="sbModifiedBy" runat="server"></td><td id="sbModifiedDate" runat="server"></td><td id="sbOprTag" runat="server"></td><td><asp:Label id="sbProcess" runat="server" /></td></tr>
    </table>
    <div class="hidden">
      <input type="hidden" id="HDNCommon" runat="server" />
      <input type="hidden" id="HDNDisableAll" runat="server" />
      <input type="hidden" id="HDNOprBrID" runat="server" />
      <input type="hidden" id="HDN_HDU_PK_ID" runat="server" />
      <input type="hidden" id="HDN_URL" runat="server" />
      <input type="hidden" id="HdnDynTlBrChange" runat="server" />
      <input type="hidden" id="HdnErrMsgTxt" runat="server" />
      <input type="hidden" id="HdnErrMsgvalue" runat="server" />
      <input type="hidden" id="HdnMenuID" runat="server" />
      <input type="hidden" id="HdnPageQryStrVal" runat="server" />
      <input type="hidden" id="HdnScrType" runat="server" />
      <input type="hidden" id="HdnScreenID" runat="server" />
      <input type="hidden" id="HdnStrTag" runat="server" />
      <input type="hidden" id="Hdnxml" runat="server" />
      <input type="hidden" id="PrevToolTxt" runat="server" />
      <input type="hidden" id="ToolTxt" runat="server" />
      <input type="hidden" id="hdndt" runat="server" />
      <input type="button" id="btnToolHidden" runat="server" /> <input type="button" id="btnGHUHidden" runat="server" /> <input type="button" id="btnHidden" runat="server" /> <input type="button" id="btnHdnErrMsg" runat="server" />
    </div>
  </form>
</body>
</html>
