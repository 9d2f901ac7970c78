' Declares the server-side state of an ASP.NET page that captures one entry: a purpose choice, a
' description, a sequence number, an identifier with a button beside it, and lower and upper
' limits each split into day, month and year fields. Helper objects are created as field
' initializers, so each request's new page instance gets fresh ones before any page event runs.
' Controls are held as Protected WithEvents fields so that ASP.NET can bind them to the markup
' elements with matching IDs. Hidden inputs carry values through the form post between browser and
' server.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports TTUtils
Imports System.Drawing.Color
Imports TTExceptionManager

Partial Class UL_TimeBucketEnt_Add
    Inherits System.Web.UI.Page
  ''' <summary>
  ''' VB runs field initializers in textual order, so this must stay above StrSeperator; if it were
  ''' moved below, the call on the next line would run on Nothing and throw a NullReferenceException
  ''' while the page is being constructed.
  ''' </summary>
  Dim objUIFunctions As THEMEPROCBS.clsUIFunctions = New THEMEPROCBS.clsUIFunctions
    ''' <summary>
    ''' This is evaluated once per page instance, at construction, so every request re-reads the
    ''' delimiter instead of keeping a value across requests.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    'SetDelimiter
    Dim strlang As String
    ''' <summary>
    ''' This is created empty, unlike dsFlds below, so it can be filled or read without a Nothing
    ''' check.
    ''' </summary>
    Dim dsXML As New DataSet
    ''' <summary>
    ''' This starts as a well-formed XML element with no children, not as an empty string.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>" 'Used for Error Code and description handling
    ''' <summary>
    ''' This defaults to False until something assigns it.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    Dim StrRtnErrMsg As String 'Used to return Error message
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' This is declared without New, so it stays Nothing until a DataSet is assigned; calling
    ''' members on it before then throws.
    ''' </summary>
    Dim dsFlds As DataSet
    ''' <summary>
    ''' Each of these helpers is constructed for every request, because ASP.NET creates a new page
    ''' instance each time.
    ''' </summary>
    Dim objAudTrl As New THEMEPROCBSFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New THEMEPROCBS.SAM.ClsSecurity
    Dim ObjTHEMEPROCBS As New THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim objXmlMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New THEMEPROCBS.OM_MainPage
    ''' <summary>
    ''' This is an unsized array of Collection and holds Nothing until it is assigned or ReDim'd.
    ''' </summary>
    Dim ColnEntVar() As Collection

    Dim objOMan As New THEMEPROCBS.ALM.OM.OM_TimeBucketEnt
    ''' <summary>
    ''' This defaults to False and ActionTag to Nothing until they are set.
    ''' </summary>
    Dim IsChildPage As Boolean
    Dim ActionTag As String
    Dim objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler   'Instance of Error Handler

    Dim objTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objEncoder As New THEMEPROCBSFRW.FRW.TTDeveloper.Encoder
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' These literals name the paired .aspx files, so renaming either page requires updating the
    ''' matching string here.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_TimeBucketEnt_View.aspx"
    Dim StrAddPageName As String = "UL_TimeBucketEnt_Add.aspx"

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' For ASP.NET to assign these fields, their names must match the control IDs in the markup
    ''' exactly. WithEvents lets handlers attach to them with Handles clauses.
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
    Protected WithEvents Xml2 As System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' HtmlInputHidden values round-trip through the posted form, so the server sees whatever the
    ''' browser last wrote into them.
    ''' </summary>
    Protected WithEvents HDNCommon As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents ToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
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
    Protected WithEvents sbModifiedBy As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbOprTag As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As System.Web.UI.WebControls.Label
    Protected WithEvents HdnStrTag As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_HDU_PK_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnDynTlBrChange As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As System.Web.UI.HtmlControls.HtmlInputHidden

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub



#End Region
    ''' <summary>
    ''' The limits are split into three numeric parts each: lower days, months and years, and upper
    ''' days, months and years.
    ''' </summary>
    Protected WithEvents TTNLowerLmtDays As TTtext.FRW.TTtext
    Protected WithEvents TTNLowerLmtMns As TTtext.FRW.TTtext
    Protected WithEvents TTNLowerLmtYrs As TTtext.FRW.TTtext
    Protected WithEvents TTNSeqNo As TTtext.FRW.TTtext
    Protected WithEvents TTNUpperLmtDays As TTtext.FRW.TTtext
    Protected WithEvents TTNUpperLmtMns As TTtext.FRW.TTtext
    Protected WithEvents TTNUpperLmtYrs As TTtext.FRW.TTtext
    Protected WithEvents TXTTimeBktID As TTtext.FRW.TTtext
    ''' <summary>
    ''' This is a plain HTML button placed beside TXTTimeBktID rather than a TTtext input.
    ''' </summary>
    Protected WithEvents TTFTXTTimeBktID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' The posted selection is only matched against the items the list holds on postback.
    ''' </summary>
    Protected WithEvents CBOPurpose As System.Web.UI.WebControls.DropDownList

    ''' <summary>
    ''' Each input has an L-prefixed label here, including MULDescription.
    ''' </summary>
    Protected WithEvents LCBOPurpose As System.Web.UI.WebControls.Label
    Protected WithEvents LMULDescription As System.Web.UI.WebControls.Label
    Protected WithEvents LTTNLowerLmtDays As System.Web.UI.WebControls.Label
    Protected WithEvents LTTNLowerLmtMns As System.Web.UI.WebControls.Label
    Protected WithEvents LTTNLowerLmtYrs As System.Web.UI.WebControls.Label
    Protected WithEvents LTTNSeqNo As System.Web.UI.WebControls.Label
    Protected WithEvents LTTNUpperLmtDays As System.Web.UI.WebControls.Label
    Protected WithEvents LTTNUpperLmtMns As System.Web.UI.WebControls.Label
    Protected WithEvents LTTNUpperLmtYrs As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTTimeBktID As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Each input has a V-prefixed label here, in the same set as the L labels except that
    ''' MULDescription has none.
    ''' </summary>
    Protected WithEvents VCBOPurpose As System.Web.UI.WebControls.Label
    Protected WithEvents VTTNLowerLmtDays As System.Web.UI.WebControls.Label
    Protected WithEvents VTTNLowerLmtMns As System.Web.UI.WebControls.Label
    Protected WithEvents VTTNLowerLmtYrs As System.Web.UI.WebControls.Label
    Protected WithEvents VTTNSeqNo As System.Web.UI.WebControls.Label
    Protected WithEvents VTTNUpperLmtDays As System.Web.UI.WebControls.Label
    Protected WithEvents VTTNUpperLmtMns As System.Web.UI.WebControls.Label
    Protected WithEvents VTTNUpperLmtYrs As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTTimeBktID As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' This is a standard WebControls TextBox, unlike the TTtext inputs above, so its Text property
    ''' follows the ordinary ASP.NET postback rules.
    ''' </summary>
    Protected WithEvents MULDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTGN_Durations As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTGN_Description As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTGN_SequenceOrder As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Because these divs run at the server as HtmlGenericControl, code can switch their Visible
    ''' flag or attributes before rendering.
    ''' </summary>
    Protected WithEvents divDet As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl

End Class
