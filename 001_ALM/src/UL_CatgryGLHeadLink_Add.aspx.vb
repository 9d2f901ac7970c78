' Declares the server-side state of an ASP.NET page: the controls it binds to by field name, plus
' the helper objects, datasets and strings that the page's request handling works with. The class
' body holds only declarations and an empty designer initializer. The WithEvents fields let
' Handles clauses attach to the controls' events. ASP.NET creates a new Page instance for each
' request, so every field initializer below runs again on each request and plain field values do
' not carry over between postbacks.
Imports System.Xml
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI

Imports System

Partial Public Class UL_CatgryGLHeadLink_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each control field is declared WithEvents so a handler can attach to it with a Handles
    ''' clause. ASP.NET assigns the instance only when the field name matches the control's ID in
    ''' the markup, so renaming one side without the other leaves the field Nothing.
    ''' </summary>
    Protected WithEvents btnChildMnu As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnParent As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents Xml2 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Hidden inputs carry values between server and browser on each postback through their Value
    ''' property, so client script and server code can share state through them.
    ''' </summary>
    Protected WithEvents HDNCommon As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnToolHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents PrevToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnMenuID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLCmpName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdMenuPath As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBankName As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPrdDesc As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBusDt As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedBy As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbOprTag As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HdnStrTag As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_HDU_PK_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnDynTlBrChange As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGrdRecStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnAddToGRDCatgHeadLnk As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' The only drop-down on the page; its items and selection are held by the control itself, not
    ''' by any field here.
    ''' </summary>
    Protected WithEvents CBOPurpType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DTXTCatgId_FAS_tGLCatgHeadlnk As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTCatgPurpId As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTGLHeadId As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Typed as the application's own grid class rather than a standard ASP.NET grid, so its
    ''' members and events come from that type.
    ''' </summary>
    Protected WithEvents GRDCatgHeadLnk As Global.THEMEPROCBS.Grid
    Protected WithEvents HDNOprBrID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LCBOPurpType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTCatgId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTCatgId_FAS_tGLCatgHeadlnk As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTCatgName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTCatgPurpId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTGLHeadId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTSeqNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TTFTXTCatgId As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTCatgId_FAS_tGLCatgHeadlnk As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTCatgPurpId As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTGLHeadId As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdId As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' These inputs use a custom text control type, unlike the three plain TextBox fields declared
    ''' above them.
    ''' </summary>
    Protected WithEvents TXTCatgId As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTCatgId_FAS_tGLCatgHeadlnk As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTCatgName As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTCatgPurpId As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTGLHeadId As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTPrdId As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTSeqNo As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTType As Global.TTtext.FRW.TTtext
    Protected WithEvents VGRDCatgHeadLnk As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTCatgId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTCatgName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTCatgPurpId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divDet As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Must stay above StrSeperator. VB runs field initializers in declaration order, and the next
    ''' field calls a method on this object. Moving this line below it would throw a
    ''' NullReferenceException while the page is being constructed.
    ''' </summary>
    Dim objUIFunctions As New THEMEPROCBS.clsUIFunctions
    ''' <summary>
    ''' The delimiter is fetched once per page instance, at construction, by passing the literal
    ''' "GetIt". Later code can reuse this value instead of calling again.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")

    ''' <summary>
    ''' Created empty here, unlike dsFlds below, which stays Nothing until assigned. Code must
    ''' assign dsFlds before reading from it.
    ''' </summary>
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Starts as an empty ERRMSG element rather than an empty string, so the value is already
    ''' well-formed XML before any message is added.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Starts False on every request; nothing in these declarations sets it, so any override has to
    ''' be granted later in the same request.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False

    ''' <summary>
    ''' Both strings start as Nothing, not as an empty string, until assigned.
    ''' </summary>
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String

    Dim dsFlds As DataSet

    '--Object Declaration for Audit Trial
    Dim objAudTrl As New THEMEPROCBSFRW.FRW.TTAuditTrail.DAL_AuditTrial

    '--Objects for Security Functions
    Dim objSecurity As New THEMEPROCBS.SAM.ClsSecurity

    '--Object for DAL
    Dim ObjTHEMEPROCBS As New THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS

    '--Object for XMl Messages and Common Functions
    Dim objXmlMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Like the other fields created with New, these helpers are constructed with every page
    ''' instance, whether or not the request uses them.
    ''' </summary>
    Dim ObjOmMgr As New THEMEPROCBS.OM_MainPage

    '--Object for DAL
    Dim objOMan As New THEMEPROCBS.OM_CatgGLLink

    ''' <summary>
    ''' Left as Nothing until assigned. VB's = operator on strings treats Nothing as equal to "", so
    ''' ActionTag = "" is True before any assignment.
    ''' </summary>
    Dim ActionTag As String

    '--Object for implementing LogError
    Dim objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler

    Dim objTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip

    ''' <summary>
    ''' Starts False on every request, like the other Boolean flags here.
    ''' </summary>
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' Both page names are bare relative file names. If used as URLs, they resolve against this
    ''' page's own folder.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_CatgryGLHeadLink_View.aspx"
    Dim StrAddPageName As String = "UL_CatgryGLHeadLink_Add.aspx"

#Region " Web Form Designer Generated Code "
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
#End Region

End Class
