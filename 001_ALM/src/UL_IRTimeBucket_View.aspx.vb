' Declares the server-side half of an ASP.NET web form: references to its buttons, hidden inputs,
' labels, text boxes, drop-down list and grid, plus a set of helper objects and settings built for
' each page instance. The control fields are `WithEvents`, so their events can be handled through
' `Handles` clauses. The framework fills them in for markup elements with matching IDs before page
' events run. Each helper is created by a field initializer when the page object is constructed.
' The helper that supplies the delimiter must exist before the delimiter field is set, so the
' declaration order of the fields matters.
#Region "Import NameSpaces"
Imports System.Xml
Imports System.Diagnostics
Imports System.Data

'import ALM Application Components
Imports THEMEPROCBS.BusinessObjects
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBS.SAM
Imports THEMEPROCBSFRW.FRW.TTCommon
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTAuditTrail
Imports THEMEPROCBS.DAL_Common


#End Region

Partial Public Class UL_IRTimeBucket_View
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These HTML buttons are plain `input` elements with `runat=server`, so server code can reach
    ''' them as objects. They only post back if client script or markup submits the form.
    ''' </summary>
    Protected WithEvents btnChildMnu As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnParent As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnGetIt As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Hidden inputs carry values between browser script and server code. Whatever the client
    ''' writes into them arrives in their `Value` on the next postback.
    ''' </summary>
    Protected WithEvents HDNCommon As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents PrevToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnMenuID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLCmpName As System.Web.UI.WebControls.Label
    Protected WithEvents tdMenuPath As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBankName As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPrdDesc As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBusDt As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbOprTag As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As System.Web.UI.WebControls.Label
    Protected WithEvents HdnStrTag As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_HDU_PK_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGrdRecStatus As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnAddToGRDGrdTimeBkt As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents CBOCatgPurpId As System.Web.UI.WebControls.DropDownList
    Protected WithEvents DTXTBrId As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTCataID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdId As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The grid is a custom control type, so its binding and rendering are set by that type, not by
    ''' this declaration.
    ''' </summary>
    Protected WithEvents GRDGrdTimeBkt As THEMEPROCBS.Grid
    Protected WithEvents HDNMnuID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNoprtnBranch As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TTFTXTAsOnDate As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrId As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTCataID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdId As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' These text fields use a custom control type. Each one is paired with a label and a button
    ''' declared with the same suffix elsewhere in this list.
    ''' </summary>
    Protected WithEvents TXTAsOnDate As TTtext.FRW.TTtext
    Protected WithEvents TXTBrId As TTtext.FRW.TTtext
    Protected WithEvents TXTCataID As TTtext.FRW.TTtext
    Protected WithEvents TXTPrdId As TTtext.FRW.TTtext
    Protected WithEvents VCBOCatgPurpId As System.Web.UI.WebControls.Label
    Protected WithEvents VGRDGrdTimeBkt As System.Web.UI.WebControls.Label
    Protected WithEvents VLBAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents VLBTimeBktID As System.Web.UI.WebControls.TextBox
    Protected WithEvents VLBType As System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTAsOnDate As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrId As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTCataID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdId As System.Web.UI.WebControls.Label
    Protected WithEvents VVLBAmount As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divDet As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Declarations"
    '/// Declare object varibale of Structure Manipulation Class Tdll /// 
    Private objTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Private objOMan As New THEMEPROCBS.OM_IRTimeALMBucket 'Object Declaration for Manager class
    Private objUIFunctions As New THEMEPROCBS.clsUIFunctions
    ''' <summary>
    ''' Field initializers run in declaration order, so `objUIFunctions` on the line above is
    ''' already constructed when this call runs. Moving this line above it would call the method on
    ''' `Nothing` and fail while the page is being created.
    ''' </summary>
    Private StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    ''' <summary>
    ''' An empty `DataSet` is created for every page instance, so nothing loaded into it lasts
    ''' beyond one request.
    ''' </summary>
    Private dsXML As New DataSet
    ''' <summary>
    ''' The error message starts as an empty `ERRMSG` element rather than an empty string. Code that
    ''' parses it as XML therefore gets a well-formed document even when no error was recorded.
    ''' </summary>
    Private StrErrMsg As String = "<ERRMSG></ERRMSG>"
    Private blnAllowOverride As Boolean = False
    Private StrRtnErrMsg As String
    Private StrXmlCaption As String 'This varibale is used for frame caption 
    Private StrDetXmlSchema As String
    Private objAudTrl As New DAL_AuditTrial 'Object Declaration for Audit TrailClass
    Private objSecurity As New ClsSecurity 'Object Declaration for Security Class
    Private ObjTHEMEPROCBS As New clsTHEMEPROCBS 'Object Declaration for Manager class
    Private objXmlMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Private ObjOmMgr As New THEMEPROCBS.OM_MainPage
    ''' <summary>
    ''' Only the array variable is declared. It stays `Nothing` until something assigns a sized
    ''' array, so indexing it first would throw.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim objErr As New ErrorHandler
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' The page names are kept as strings so they can be compared with or used to build navigation
    ''' URLs. Renaming the `.aspx` files requires changing these values too.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_IRTimeBucket_View.aspx"
    Dim StrAddPageName As String = "UL_IRTimeBucket_Add.aspx"

#End Region

    ''' <summary>
    ''' The body is empty, but Visual Basic inserts every field initializer above into this
    ''' constructor after the base `Page` constructor runs. Each request's page object therefore
    ''' builds all of these helpers anew.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
