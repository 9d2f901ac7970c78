' Runs the page lifecycle and server-side button events for this screen. Page_Load sends the
' browser to login when there is no user id in session. It then runs the menu access check,
' reloads the entered-value collection and the field dataset from session, and on first load
' builds the caption XML, the dataset schema, the audit entry and the combo list. Postbacks reuse
' the caption XML and schema saved in ViewState. Click handlers pass work to toolbar, navigation
' and message-page routines, using flags kept in Session and ViewState between requests. Every
' handler publishes exceptions and redirects to the shared error page.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports THEMEPROCBSFRW.FRW.TTCollection
Imports THEMEPROCBSFRW.FRW.TTUIFunctions.clsUIFunctions

Partial Public Class UL_IRTimeBucket_Add
    Inherits System.Web.UI.Page
    Dim strlang As String
    Dim StrRtnErrMsg As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Field dataset for the screen, loaded from session or initialised fresh, and written back to
    ''' session at the end of Page_Load.
    ''' </summary>
    Dim dsFlds As DataSet
    ''' <summary>
    ''' Collections of entered values, filled from session storage by GetEntColFrmStorage and saved
    ''' back by AsgnEntColintoStorage.
    ''' </summary>
    Dim ColnEntVar() As Microsoft.VisualBasic.Collection
    Dim StrScrType As String
    ''' <summary>
    ''' Page fields reset on each request, so Page_Load reads this value back from ViewState on
    ''' postbacks.
    ''' </summary>
    Dim IsChildPage As Boolean
    Dim ActionTag As String

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses of the click procedures below can bind to these
    ''' controls.
    ''' </summary>
    Protected WithEvents BtnParent As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnGetIt As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnDynTlBrChange As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Filled on first load with the "ALMBkt" list through FnFillcombo.
    ''' </summary>
    Protected WithEvents CBOCatgPurpId As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '------------------------------------------------------------------------
    '   Name of the Procedure      :   Page_Load
    '   Date of creation           :   13-Oct-2010
    '   Arguments                  :   sender, e
    '------------------------------------------------------------------------

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Script As String
        Dim strInput() As String
        Dim Dom As System.Xml.XmlDocument
        Dim tmpStr As String

        Try
            ' Session.Timeout is in minutes and setTimeout expects milliseconds. A 20-minute
            ' timeout gives 20 * 60 * 1000 = 1,200,000 ms before FnSessionEnded runs in the
            ' browser.
            Script = "<script language=javascript> window.setTimeout('FnSessionEnded()'," + CStr(Session.Timeout * 60 * 1000) + ")</script>"
            RegisterStartupScript("SessionExp", Script)

            ' In a VB string comparison a missing session entry equals "", so both an absent and
            ' an empty user id lead to the login script and none of the work below runs.
            If Session("evUsrId") = "" Then
                Dim StrScr = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrScr)
            Else
                If Not IsPostBack Then
                    ' Runs only on first load. On postbacks the child-page flag comes from
                    ' ViewState instead.
                    FnVerifyChildPage()     'Identify whether it is Child page or Parent page
                    FnInitScrSessions()     'Initialize/clear the session variables.
                Else
                    IsChildPage = ViewState("IsChildPage")
                End If

                ' The session id is used as the unique id for the access check and the audit call
                ' below.
                Session("UNQID") = Session.SessionID

                ' The access check receives the first value taken from the hidden query-string
                ' field, plus the current date in the application format followed by the time of
                ' day.
                strInput = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString), Session("evBrId"), Session("evJobRole"), StrErrMsg)

                ' Any first element other than "-1" stops normal loading. The first such request
                ' sets the IsFromPostBack flag and shows the message page with strInput(1). A
                ' later request that finds the flag already set calls ProcBtnUp instead.
                If Not (strInput(0) = "-1") Then
                    If ViewState("IsFromPostBack") = "True" Then
                        ProcBtnUp()
                        Exit Sub
                    Else
                        ViewState("IsFromPostBack") = "True"
                        StrRtnErrMsg = strInput(1)
                        FnShowMsgPage("PB", False)
                        Exit Sub
                    End If
                End If

                ' The screen type in session is used once: it is copied to ViewState and the
                ' hidden field, then cleared so later loads do not pick it up again.
                If Not Session("evScrType") = Nothing And Not Trim(Session("evScrType")) = "" Then
                    ViewState("ScrType") = Trim(Session("evScrType"))
                    Session("evScrType") = ""
                    HdnScrType.Value = Trim(ViewState("ScrType"))
                End If

                GetEntColFrmStorage()       'Get entered values into the collection which are stored in the session variables 
                ProcRefreshSessions()
                If Not IsPostBack Then

                    If Not IsChildPage Then 'As it is the Parent page, Btn Parent should not be visible whereas BtnClose should be visible
                        BtnParent.Visible = False
                    End If

                    BtnClose.Visible = False  'BtnClose would never be visible

                    ' An operation tag starting with "V" reuses the field dataset held in session.
                    ' Any other tag builds a fresh dataset and entered-value store.
                    If Not (Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1) = "V") Then
                        FnInitDataset()     ' Initialize the dataset
                        procInitEntVar()    ' Store the entered values in the collection of to storage and fields dataset
                    Else
                        GetDsfldsFrmSession()
                    End If

                    ProcAsgnEntValues()     ' Assign the entered values from controls to the entered values collection and dataset
                    ' The caption XML is loaded into a DOM so ProcAsgnValToCaptn can set values in
                    ' it, then serialised back. It is kept in ViewState so postbacks can restore
                    ' it without rebuilding.
                    StrXmlCaption = FnXMLforCaption()
                    Dom = New System.Xml.XmlDocument
                    Dom.LoadXml(StrXmlCaption)
                    ProcAsgnValToCaptn(Dom)
                    StrXmlCaption = Dom.InnerXml
                    objOMan.ScrXmlCaption = StrXmlCaption
                    ViewState("StrXmlCaption") = StrXmlCaption

                    ' dsFlds must already be set by one of the branches above, or GetXmlSchema
                    ' fails and control goes to the error page.
                    StrDetXmlSchema = dsFlds.GetXmlSchema
                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    ViewState("StrDetXmlSchema") = StrDetXmlSchema

                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "PageLoad")

                    FnFillcombo(CBOCatgPurpId, "ALMBkt")



                    If Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                        ProcViewPgOpenAction()
                    End If

                    ' BtnTriggered is set by the BtnParent click or by the message handler for
                    ' child pages. It is removed as soon as it is read, so it acts only on the
                    ' next first load.
                    If Not Session("BtnTriggered") Is Nothing Then
                        If Session("BtnTriggered") = "btnGetIt" Then
                            Session.Remove("BtnTriggered")
                            FnGetItAction()
                        ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                            Session.Remove("BtnTriggered")
                            Session.Remove("PrntIDs")
                            tmpStr = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                            ' With no stored toolbar action for this page, the Exit Sub also skips
                            ' saving the entered values and dataset to session at the end of this
                            ' method.
                            If tmpStr = "" Then
                                Exit Sub
                            End If
                            FnChangeColValues("evOprtnTag", tmpStr, False)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            ' The page-specific dataset is parked under the shared "Dsflds" key
                            ' while the task and toolbar action run. It is then restored into
                            ' dsFlds and the shared key is removed.
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "Dsflds")
                            FnExecuteTask(False)
                            FnRetriveFromDs()
                            ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                            FnToolbarActions(ToolTxt.Value, True)
                            dsFlds = Session("Dsflds")
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If

                    ' Non-"V" operations finish setup here. A child page reinitialises its dataset
                    ' and reads session values. A parent page shows BtnClose and runs a cancel
                    ' when the toolbar value is "Z" or empty.
                    If Not (Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1) = "V") Then
                        If IsChildPage = True Then
                            BtnParent.Visible = True
                            FnInitDataset()
                            FnRetSessionVar()
                        Else
                            BtnClose.Visible = True
                            If ToolTxt.Value = "Z" Or ToolTxt.Value = "" Then
                                ProcCancelAction()
                            End If
                        End If
                        ' A result other than "-1" shows the message page for the first letter of
                        ' the operation tag. It also sets IsFromPostBack, so the next load or the
                        ' message handler calls ProcBtnUp.
                        If Not FnPageInitFuncs() = "-1" Then
                            ViewState("IsFromPostBack") = "True"
                            FnShowMsgPage(Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1), False)
                            Exit Sub
                        End If
                        FnRetriveFromDs()
                        ' The current toolbar value is put in front of the existing hidden value
                        ' with a "#" between them. For example, toolbar "A" with an existing value
                        ' "X" gives "A#X".
                        HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                        ViewState("DefaultOMTask") = ViewState("OMTaskGroup")
                    End If

                Else
                    ' Postback path: the caption and schema saved on first load are reapplied to
                    ' objOMan before the session-held values are reloaded.
                    StrDetXmlSchema = ViewState("StrDetXmlSchema")
                    StrXmlCaption = ViewState("StrXmlCaption")
                    objOMan.ScrXmlCaption = StrXmlCaption
                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    GetEntColFrmStorage()       'Get entered values into the collection which are stored in the session variables 
                    GetDsfldsFrmSession()
                End If
                ' Both the first-load and postback paths end by saving the entered values and
                ' field dataset back to session. The early exits above skip this step.
                AsgnEntColintoStorage()     'Store the entered values in session variables
                AsgnDsfldsintoSession()
            End If
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            ' Builds the user message from the VB Err object, the language field and the
            ' exception, so the error page can show it after the redirect.
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    '------------------------------------------------------------------------
    '   Name of the Procedure      :   Page_PreRender
    '   Date of creation           :   13-Oct-2010
    '   Arguments                  :   sender, e
    '------------------------------------------------------------------------

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim StrScript As String
        Dim StrPgName As String

        Try
            StrPgName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' On first load, removes this page's stored toolbar action and CALLED keys, which
            ' Page_Load has already read, so they do not carry over to a later load.
            If Not IsPostBack Then
                If Not Session(StrPgName + "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(StrPgName + "PrntTlBarAXN")
                End If
                If Not Session(StrPgName + "CALLED") Is Nothing Then
                    Session.Remove(StrPgName + "CALLED")
                End If
            End If

            ' Calls FnExecuteTask only if no "ExecuteTask" startup script is registered yet in
            ' this request, which avoids registering it twice.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            ' Any OM task group saved in ViewState is registered again on every render.
            If Not ViewState("OMTaskGroup") = Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"), False)
            End If
            ' Every render ends with a call to fnOnProcessEnd in the browser.
            StrScript = "<script language=JavaScript>"
            StrScript = StrScript + "fnOnProcessEnd();"
            StrScript = StrScript + "<" & "/script>"
            RegisterStartupScript("OnProcessEnd", StrScript)
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    '------------------------------------------------------------------------
    '   Name of the Procedure      :   btnToolHidden_ServerClick
    '   Date of creation           :   13-Oct-2010
    '   Arguments                  :   sender, e
    '------------------------------------------------------------------------

    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' The trimmed toolbar value goes to the shared toolbar dispatcher with False.
            ' Page_Load calls the same dispatcher with True when replaying a stored parent action.
            FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    '------------------------------------------------------------------------
    '   Name of the Procedure      :   btnHidden_ServerClick
    '   Date of creation           :   13-Oct-2010
    '   Arguments                  :   sender, e
    '------------------------------------------------------------------------

    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Dim ReturnValue As Object
        Dim StrScript As String
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' A result other than "-1" shows the message page and tags IsFromEvent with
            ' "True#btnHidden". The message handler later splits this tag to restore the flag and
            ' return focus to this button.
            ReturnValue = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If Not ReturnValue = "-1" Then
                ViewState("IsFromEvent") = "True" + "#" + "btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            ' On success the data is refreshed from the dataset and session values are copied from
            ' OM. Any non-empty evOMSplValue is then registered as a startup script.
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()
            If Not FnRtnColValue("evOMSplValue") = "" Then
                StrScript = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", StrScript)
            End If
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    '------------------------------------------------------------------------
    '   Name of the Procedure      :   btnGHUHidden_ServerClick
    '   Date of creation           :   18-Oct-2010
    '   Arguments                  :   sender, e
    '------------------------------------------------------------------------

    Private Sub btnGHUHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
            ' An error-message value of "1" resets both the current and previous toolbar values to
            ' "Z" and returns to the previous toolbar state. Any other value runs the GHU toolbar
            ' action.
            If HdnErrMsgvalue.Value = "1" Then
                ToolTxt.Value = "Z"
                PrevToolTxt.Value = "Z"
                FnChangeToPreTBAction()
            Else
                FnGHUToolBarAction(ToolTxt.Value.Trim, False)
            End If

        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    '------------------------------------------------------------------------
    '   Name of the Procedure      :   BtnParent_ServerClick
    '   Date of creation           :   13-Oct-2010
    '   Arguments                  :   sender, e
    '------------------------------------------------------------------------

    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' After ProcBtnUp, the flag tells the next first load of this page to replay the
            ' stored parent toolbar action.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    '------------------------------------------------------------------------
    '   Name of the Procedure      :   BtnClose_ServerClick
    '   Date of creation           :   13-Oct-2010
    '   Arguments                  :   sender, e
    '------------------------------------------------------------------------

    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    '------------------------------------------------------------------------
    '   Name of the Procedure      :   btnGetIt_ServerClick
    '   Date of creation           :   13-Oct-2010
    '   Arguments                  :   sender, e
    '------------------------------------------------------------------------

    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    '------------------------------------------------------------------------
    '   Name of the Procedure      :   btnHdnErrMsg_ServerClick
    '   Date of creation           :   13-Oct-2010
    '   Arguments                  :   sender, e
    '------------------------------------------------------------------------

    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Dim blnIsProcess As Boolean
        Dim btnOKPressed As String
        Dim Arr() As String
        Dim StrPGName As String

        Try
            blnIsProcess = False
            ' HdnErrMsgvalue holds the user's answer from the message page, read here as "Y" or
            ' "N".
            btnOKPressed = HdnErrMsgvalue.Value
            ' A "Y" answer to a message of type BRExceptions allows an override: the operation tag
            ' goes back to the previous toolbar action and the toolbar action runs again with the
            ' override flag set.
            If btnOKPressed = "Y" And Me.FnIsMsgTypeExist(UCase(ViewState("StrRtnErrMsg")), UCase("BRExceptions")) Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' Set when loading stopped at the message page. Here the page navigates up, marks
                ' child pages so the next load replays the parent action, and clears this page's
                ' stored entered values and dataset.
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    If IsChildPage = True Then
                        Session("BtnTriggered") = "BtnUp"
                    End If
                    ViewState("IsFromPostBack") = "False"
                    StrPGName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
                    Session(StrPGName + "EntColl") = Nothing
                    Session(StrPGName + "Dsflds") = Nothing
                    Exit Sub
                End If
                ' The tag splits on "#". For example, "True#btnHidden" gives two parts: the flag
                ' becomes "True" and focus goes to btnHidden. A tag without "#" just keeps its
                ' single part.
                If Not IsNothing(ViewState("IsFromEvent")) Then
                    Arr = ViewState("IsFromEvent").Split("#")
                    Select Case Arr.Length
                        Case 0, Is = Nothing
                            ViewState("IsFromEvent") = "False"

                        Case 1
                            ViewState("IsFromEvent") = Arr(0)

                        Case 2
                            ViewState("IsFromEvent") = Arr(0)
                            SetFocus(Arr(1))

                    End Select
                End If
                ' A flag of "True" means the message came from a control event. In that case the
                ' flag is simply reset to "False" and no toolbar state is restored.
                If ViewState("IsFromEvent") <> "True" Then
                    If ToolTxt.Value = "C" Then
                        ' For toolbar "C" with a Process-type message, an "N" answer leads to a
                        ' cancel below. Any other answer on a page with a child page saves the
                        ' operation tag and makes "M" the previous action.
                        If Me.FnIsMsgTypeExist(UCase(ViewState("StrRtnErrMsg")), UCase("Process")) Then
                            If btnOKPressed = "N" Then
                                blnIsProcess = True
                            Else
                                If blnHasChildPage Then
                                    ViewState("OprtnTagTemp") = FnRtnColValue("evOprtnTag")
                                    ViewState("PreTBAction") = "M"
                                End If
                            End If
                        End If
                    End If

                    FnRetriveFromDs()

                    ' A cancel sets the previous action to "Z". When the screen type and the
                    ' previous action are both "V", the previous action is also reset to "Z" and
                    ' that toolbar action runs.
                    If blnIsProcess Then
                        ViewState("PreTBAction") = "Z"
                        ProcCancelAction()
                    ElseIf StrScrType = "V" And ViewState("PreTBAction") = "V" Then
                        ViewState("PreTBAction") = "Z"
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                        FnToolbarActions(ViewState("PreTBAction"), True)
                    End If

                    ' Whatever branch ran, the operation tag and toolbar value end up equal to the
                    ' previous action before the modify status and toolbar state are restored.
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)

                    ToolTxt.Value = ViewState("PreTBAction")
                    FnRecModifyStatus(True)
                    FnChangeToPreTBAction()
                Else
                    ViewState("IsFromEvent") = "False"
                End If
            End If
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    '------------------------------------------------------------------------
    '   Name of the Procedure      :   Page_Unload
    '   Date of creation           :   13-Oct-2010
    '   Arguments                  :   sender, e
    '------------------------------------------------------------------------

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Try
            ' Clears the page's fields and shared object references at the end of each request.
            ' Setting a Boolean to Nothing gives False.
            ActionTag = Nothing
            objErr = Nothing
            objTdll = Nothing
            objUIFunctions = Nothing
            StrSeperator = Nothing
            strlang = Nothing
            dsXML = Nothing
            StrErrMsg = Nothing
            blnAllowOverride = Nothing
            StrRtnErrMsg = Nothing
            StrXmlCaption = Nothing
            StrDetXmlSchema = Nothing
            dsFlds = Nothing
            objAudTrl = Nothing
            objSecurity = Nothing
            ObjTHEMEPROCBS = Nothing
            objXmlMsg = Nothing
            ObjOmMgr = Nothing
            ColnEntVar = Nothing
            objOMan = Nothing
            IsChildPage = Nothing
            blnHasChildPage = Nothing
            StrOpenPageName = Nothing
            StrAddPageName = Nothing
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


End Class
