<%@ Page Language="C#" AutoEventWireup="false" Inherits="ALM.UL_TimeBucketEnt_Add" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="THEMEPROCBS.Framework" %>
<!DOCTYPE html>
<html>
<head>
  <title>Time Bucket Entity</title>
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
    <h3><asp:Label id="LTXTPGCaption" runat="server" Text="Time Bucket Entity" /></h3>
    <div id="divToolBar"></div>
    <div id="divMsg"></div>
    <asp:Label id="msgvalue" runat="server" />
    <asp:Xml id="Xml1" runat="server" /><asp:Xml id="Xml2" runat="server" />
    <div id="divKeyF" runat="server">
      <table>
        <tr><td class="cap"><asp:Label id="LTXTTimeBktID" runat="server" Text="Time Bucket ID" /></td><td><tt:TTtext id="TXTTimeBktID" runat="server" /> <input type="button" id="TTFTXTTimeBktID" runat="server" class="find" value="..." /> <asp:Label id="VTXTTimeBktID" runat="server" CssClass="val" /></td></tr>
      </table>
    </div>
    <div id="divDet" runat="server">
      <table>
        <tr><td class="cap"><asp:Label id="LCBOPurpose" runat="server" Text="Purpose" /></td><td><asp:DropDownList id="CBOPurpose" runat="server" /> <asp:Label id="VCBOPurpose" runat="server" CssClass="val" /></td></tr>
        <tr><td colspan="2" class="grp"><asp:Label id="LTXTGN_Durations" runat="server" Text="Durations" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTTNLowerLmtYrs" runat="server" Text="Lower Limit Years" /></td><td><tt:TTtext id="TTNLowerLmtYrs" runat="server" /> <asp:Label id="VTTNLowerLmtYrs" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTTNLowerLmtMns" runat="server" Text="Lower Limit Months" /></td><td><tt:TTtext id="TTNLowerLmtMns" runat="server" /> <asp:Label id="VTTNLowerLmtMns" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTTNLowerLmtDays" runat="server" Text="Lower Limit Days" /></td><td><tt:TTtext id="TTNLowerLmtDays" runat="server" /> <asp:Label id="VTTNLowerLmtDays" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTTNUpperLmtYrs" runat="server" Text="Upper Limit Years" /></td><td><tt:TTtext id="TTNUpperLmtYrs" runat="server" /> <asp:Label id="VTTNUpperLmtYrs" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTTNUpperLmtMns" runat="server" Text="Upper Limit Months" /></td><td><tt:TTtext id="TTNUpperLmtMns" runat="server" /> <asp:Label id="VTTNUpperLmtMns" runat="server" CssClass="val" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTTNUpperLmtDays" runat="server" Text="Upper Limit Days" /></td><td><tt:TTtext id="TTNUpperLmtDays" runat="server" /> <asp:Label id="VTTNUpperLmtDays" runat="server" CssClass="val" /></td></tr>
        <tr><td colspan="2" class="grp"><asp:Label id="LTXTGN_Description" runat="server" Text="Description" /></td></tr>
        <tr><td class="cap"><asp:Label id="LMULDescription" runat="server" Text="Description" /></td><td><asp:TextBox id="MULDescription" runat="server" TextMode="MultiLine" Rows="3" /></td></tr>
        <tr><td colspan="2" class="grp"><asp:Label id="LTXTGN_SequenceOrder" runat="server" Text="Sequence Order" /></td></tr>
        <tr><td class="cap"><asp:Label id="LTTNSeqNo" runat="server" Text="Sequence No" /></td><td><tt:TTtext id="TTNSeqNo" runat="server" /> <asp:Label id="VTTNSeqNo" runat="server" CssClass="val" /></td></tr>
      </table>
    </div>
    <table class="sb">
      <tr><td id="sbUsrPnl" runat="server"></td><td id="sbDatePnl" runat="server"></td><td id="sbRecStatus" runat="server"></td><td id="sbRecModifiedStatus" runat="server"></td><td id="sbModifiedBy" runat="server"></td><td id="sbModifiedDate" runat="server"></td><td id="sbOprTag" runat="server"></td><td><asp:Label id="sbProcess" runat="server" /></td></tr>
    </table>
    <div class="hidden">
      <input type="hidden" id="HDNCommon" runat="server" />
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
