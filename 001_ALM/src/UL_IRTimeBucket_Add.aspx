<%@ Page Language="C#" AutoEventWireup="false" Inherits="ALM.UL_IRTimeBucket_Add" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="THEMEPROCBS.Framework" %>
<%@ Register TagPrefix="th" Namespace="THEMEPROCBS" Assembly="THEMEPROCBS.Framework" %>
<!DOCTYPE html>
<html>
<head>
  <title>Category Data Entry</title>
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
    <h3><asp:Label id="LTXTPGCaption" runat="server" Text="Category Data Entry" /></h3>
    <div id="divToolBar"></div>
    <div id="divMsg"></div>
    <asp:Label id="msgvalue" runat="server" />
    <asp:Xml id="Xml1" runat="server" /><asp:Xml id="Xml2" runat="server" />
    <div id="divKeyF" runat="server">
      <table>
        <tr><td class="cap"><asp:Label id="LCBOCatgPurpId" runat="server" Text="Category" /></td><td><asp:DropDownList id="CBOCatgPurpId" runat="server" /> <asp:Label id="VCBOCatgPurpId" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTCataID" runat="server" Text="Category ID" /></td><td><tt:TTtext id="TXTCataID" runat="server" /> <input type="button" id="TTFTXTCataID" runat="server" class="find" value="..." /> <asp:TextBox id="DTXTCataID" runat="server" Enabled="False" /> <asp:Label id="VTXTCataID" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTBrId" runat="server" Text="Branch ID" /></td><td><tt:TTtext id="TXTBrId" runat="server" /> <input type="button" id="TTFTXTBrId" runat="server" class="find" value="..." /> <asp:TextBox id="DTXTBrId" runat="server" Enabled="False" /> <asp:Label id="VTXTBrId" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTPrdId" runat="server" Text="Product ID" /></td><td><tt:TTtext id="TXTPrdId" runat="server" /> <input type="button" id="TTFTXTPrdId" runat="server" class="find" value="..." /> <asp:TextBox id="DTXTPrdId" runat="server" Enabled="False" /> <asp:Label id="VTXTPrdId" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTXTAsOnDate" runat="server" Text="As On Date" /></td><td><tt:TTtext id="TXTAsOnDate" runat="server" /> <input type="button" id="TTFTXTAsOnDate" runat="server" class="find" value="..." /> <asp:Label id="VTXTAsOnDate" runat="server" CssClass="val" /></td></tr>
      </table>
    </div>
    <div id="divDet" runat="server">
      <table>
        <tr><td colspan="2" class="grp"><asp:Label id="LTXTGN_BucketDetails" runat="server" Text="Bucket Details" /></td></tr>
        <tr><td class="cap"><asp:Label id="LLBLTimeBktID" runat="server" Text="Bucket Id" /></td><td><asp:TextBox id="LBLTimeBktID" runat="server" /> <asp:TextBox id="DLBLTimeBktID" runat="server" Enabled="False" /></td></tr>
        <tr><td class="cap"><asp:Label id="LLBLType" runat="server" Text="Type" /></td><td><asp:TextBox id="LBLType" runat="server" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTTNAmount" runat="server" Text="Amount" /></td><td><tt:TTtext id="TTNAmount" runat="server" /> <asp:Label id="VTTNAmount" runat="server" CssClass="val" /></td></tr>
        <tr><td></td><td><input type="button" id="btnAddToGRDGrdTimeBkt" runat="server" value="Add to grid" onclick="fnAddToGrid('GRDGrdTimeBkt', 'TimeBktID:LBLTimeBktID,Type:LBLType,Amount:TTNAmount')" /> <asp:Label id="VGRDGrdTimeBkt" runat="server" CssClass="val" /></td></tr>
        <tr><td colspan="2"><th:Grid id="GRDGrdTimeBkt" runat="server" /></td></tr>
      </table>
    </div>
    <table class="sb">
      <tr><td id="sbUsrPnl" runat="server"></td><td id="sbDatePnl" runat="server"></td><td id="sbRecStatus" runat="server"></td><td id="sbRecModifiedStatus" runat="server"></td><td id="sbModifiedBy" runat="server"></td><td id="sbModifiedDate" runat="server"></td><td id="sbOprTag" runat="server"></td><td><asp:Label id="sbProcess" runat="server" /></td></tr>
    </table>
    <div class="hidden">
      <input type="hidden" id="HDNCommon" runat="server" />
      <input type="hidden" id="HDNDisableAll" runat="server" />
      <input type="hidden" id="HDNMnuID" runat="server" />
      <input type="hidden" id="HDN_HDU_PK_ID" runat="server" />
      <input type="hidden" id="HDN_URL" runat="server" />
      <input type="hidden" id="HDNoprtnBranch" runat="server" />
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
