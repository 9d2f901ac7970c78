' Defines the server-side class of an ASP.NET web form that displays a time bucket record, with
' lower and upper limits split into days, months and years, plus purpose, sequence number and
' description. The page framework binds each WithEvents field to the markup control whose ID
' matches its name, so renaming a field without renaming its markup ID leaves that field unbound.
' The other fields are helper objects and state for one instance. ASP.NET builds a new page object
' for each request, so none of this state carries across postbacks except values that round-trip
' through the hidden inputs. Field initializers run in declaration order when the constructor is
' called.
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports System.Xml
Imports System.Data.SqlClient
Imports System.Data
Imports TTtext
Imports THEMEPROCBS.ALM.OM
Imports THEMEPROCBS
Imports THEMEPROCBSFRW.FRW

Partial Public Class UL_TimeBucketEnt_View
    Inherits System.Web.UI.Page
#Region " Web Form Designer Generated Code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' HtmlInputButton controls raise ServerClick on postback, and WithEvents lets a Handles clause
    ''' subscribe to that event.
    ''' </summary>
    Protected WithEvents btnChildMnu As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnParent As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnGetIt As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Xml web controls render an XML document, optionally through an XSLT transform, into the page
    ''' output.
    ''' </summary>
    Protected WithEvents Xml1 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents Xml2 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Hidden inputs keep their values across postbacks because the browser posts each Value back
    ''' with the form; every field further down is rebuilt with the page object on each request.
    ''' </summary>
    Protected WithEvents HDNCommon As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents ToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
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
    Protected WithEvents HDNOprBrID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Each of lower and upper limit days, months and years, purpose and sequence number is
    ''' declared as a TextBox with two Labels, one prefixed L and one prefixed V; the time bucket ID
    ''' uses the TTtext control in place of a TextBox, and the description has an L label but no V
    ''' label.
    ''' </summary>
    Protected WithEvents LMULDescription As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTTimeBktID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBLowerLmtDays As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBLowerLmtMns As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBLowerLmtYrs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBPurpose As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBSeqNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBUpperLmtDays As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBUpperLmtMns As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBUpperLmtYrs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents MULDescription As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TTFTXTTimeBktID As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' TXTTimeBktID is a control from the TTtext assembly, not a standard TextBox, so its members
    ''' come from that library rather than from System.Web.
    ''' </summary>
    Protected WithEvents TXTTimeBktID As Global.TTtext.FRW.TTtext
    Protected WithEvents VLBLowerLmtDays As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VLBLowerLmtMns As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VLBLowerLmtYrs As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VLBPurpose As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VLBSeqNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VLBUpperLmtDays As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VLBUpperLmtMns As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VLBUpperLmtYrs As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTTimeBktID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VVLBLowerLmtDays As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VVLBLowerLmtMns As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VVLBLowerLmtYrs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VVLBPurpose As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VVLBSeqNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VVLBUpperLmtDays As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VVLBUpperLmtMns As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VVLBUpperLmtYrs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTGN_Durations As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTGN_Description As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTGN_SequenceOrder As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divDet As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' These helpers are created once per page instance, which means once per request, before any
    ''' page event runs.
    ''' </summary>
    Dim objTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objOMan As New THEMEPROCBS.ALM.OM.OM_TimeBucketEnt
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Relies on objUIFunctions being declared, and therefore initialized, just above it; VB runs
    ''' field initializers top to bottom, so moving this line above that declaration would call
    ''' FnGetDelimiter on Nothing and throw a NullReferenceException while the page is being
    ''' constructed.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Starts as an empty ERRMSG element rather than Nothing, so it is well-formed XML with a
    ''' single root even before any error text is recorded.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Defaults to False, as do IsChildPage and blnHasChildPage, until something assigns them.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' These strings, like strlang above, have no initializer and are Nothing, not empty strings,
    ''' until assigned.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Unlike dsXML, dsFlds is not created here and stays Nothing until assigned, so any member
    ''' access on it before then throws.
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As New THEMEPROCBSFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New THEMEPROCBS.SAM.ClsSecurity
    Dim ObjTHEMEPROCBS As New THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim objXmlMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New THEMEPROCBS.OM_MainPage        'om reference
    ''' <summary>
    ''' Declared with no bounds, so the array reference is Nothing; it must be sized with ReDim
    ''' before elements are read or written, for example ReDim ColnEntVar(2) gives three slots,
    ''' indexes 0 to 2, each initially Nothing.
    ''' </summary>
    Dim ColnEntVar() As Collection  ' colln entity array containing coll entities 
    Dim objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler

    Dim IsChildPage As Boolean
    Dim objEncoder As New THEMEPROCBSFRW.FRW.TTDeveloper.Encoder

#End Region
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' Holds the file names of this view page and of its add page as plain strings, so each page
    ''' instance carries its own copy.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_TimeBucketEnt_View.aspx"
    Dim StrAddPageName As String = "UL_TimeBucketEnt_Add.aspx"

    ''' <summary>
    ''' The empty body still runs the base Page constructor and then every field initializer above
    ''' in order, so an exception in any initializer, such as FnGetDelimiter throwing, surfaces
    ''' while the page is being constructed.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "Page Events"

#End Region

#Region "Pagination And Search"

#End Region

#Region "Page Methods "

#End Region

End Class
