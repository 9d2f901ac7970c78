' Declares the server-side controls and per-instance helper objects of an ASP.NET web form that
' works with time buckets: text inputs for branch, category, product, as-on date and amount, a
' grid, and hidden fields. The only behaviour shown is construction: the field initializers create
' the helper objects and read a delimiter string, which ties their order to declaration order.
' Because ASP.NET builds a new page object for each request, every helper and flag here is created
' fresh per request and nothing is shared between requests.
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports TTDateWeb.clsWebDate
Imports TTDateWeb
Imports TTtext
Imports TTtext.FRW
Imports TTDeveloper.StrManip
Imports TTHProperties
Imports ErrorHandler.ErrorHandler
Imports THEMEPROCBS.FlxGridClient

Partial Public Class UL_IRTimeBucket_Add
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' ASP.NET binds each of these fields to the markup control whose ID matches the field name,
    ''' and WithEvents lets handlers attach to them through Handles clauses; renaming a field
    ''' without renaming the control breaks that binding.
    ''' </summary>
    Protected WithEvents btnChildMnu As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents Xml2 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Hidden inputs keep their values in the posted form, so anything stored in them survives a
    ''' round trip through the browser, unlike plain fields of this class.
    ''' </summary>
    Protected WithEvents HDNCommon As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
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
    Protected WithEvents HDN_URL As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGrdRecStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Client-side button paired with the grid declared below; its ID carries the grid's name.
    ''' </summary>
    Protected WithEvents btnAddToGRDGrdTimeBkt As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents DLBLTimeBktID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrId As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTCataID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdId As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The grid uses the Grid type from the THEMEPROCBS library rather than a standard ASP.NET grid
    ''' control.
    ''' </summary>
    Protected WithEvents GRDGrdTimeBkt As Global.THEMEPROCBS.Grid
    Protected WithEvents HDNMnuID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNoprtnBranch As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLTimeBktID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LBLType As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LCBOCatgPurpId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LLBLTimeBktID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LLBLType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTTNAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAsOnDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTCataID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TTFTXTAsOnDate As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrId As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTCataID As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdId As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' These inputs use the TTtext control type instead of standard text boxes, so their properties
    ''' and validation come from that library.
    ''' </summary>
    Protected WithEvents TTNAmount As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTAsOnDate As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTBrId As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTCataID As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTPrdId As Global.TTtext.FRW.TTtext
    ''' <summary>
    ''' Labels that share the suffix of an input above, one per input or grid.
    ''' </summary>
    Protected WithEvents VCBOCatgPurpId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VGRDGrdTimeBkt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTTNAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAsOnDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTCataID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTGN_BucketDetails As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divDet As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' VB runs instance field initializers in textual order after MyBase.New, so this object must
    ''' be declared above StrSeperator, whose initializer calls it; moving it below would leave it
    ''' Nothing and that call would fail with a NullReferenceException.
    ''' </summary>
    Dim objUIFunctions As New THEMEPROCBS.clsUIFunctions
    ''' <summary>
    ''' Fetched once when each page instance is constructed, by passing the key "GetIt" to the UI
    ''' helper; the value stays fixed for the rest of that request.
    ''' </summary>
    Private StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    ''' <summary>
    ''' Starts as an empty DataSet with no tables.
    ''' </summary>
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Starts as an empty ERRMSG element.
    ''' </summary>
    Private StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Starts False for every page instance; no member shown here changes it.
    ''' </summary>
    Private blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Like each helper below, a new instance is created per page object and therefore per request.
    ''' </summary>
    Private objAudTrl As New THEMEPROCBSFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New THEMEPROCBS.SAM.ClsSecurity
    Dim ObjTHEMEPROCBS As New THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim objXmlMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New THEMEPROCBS.OM_MainPage
    Dim objOMan As New THEMEPROCBS.OM_IRTimeALMBucket
    Dim objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Starts False for every page instance.
    ''' </summary>
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' Page file names held as plain relative names without a path.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_IRTimeBucket_View.aspx"
    Dim StrAddPageName As String = "UL_IRTimeBucket_Add.aspx"

    ''' <summary>
    ''' The field initializers above run inside this constructor, just after MyBase.New returns.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
End Class
