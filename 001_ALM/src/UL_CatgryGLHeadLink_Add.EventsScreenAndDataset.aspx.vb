Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Partial Public Class UL_CatgryGLHeadLink_Add
    Inherits System.Web.UI.Page

#Region "Page Events"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Script As String
        Dim strInput() As String
        Dim Dom As System.Xml.XmlDocument
        Dim tmpStr As String

        Try
            ' Session.Timeout is in minutes, so it is converted to milliseconds for setTimeout. A
            ' 20-minute timeout gives 20 * 60 * 1000 = 1200000 ms before FnSessionEnded runs in
            ' the browser. The script is registered on each request, so every response starts a
            ' new countdown.
            Script = "<script language=javascript> window.setTimeout('FnSessionEnded()'," + CStr(Session.Timeout * 60 * 1000) + ")</script>"
            RegisterStartupScript("SessionExp", Script)

            ' A late-bound comparison treats a missing session value (Nothing) as equal to "", so
            ' a session without a user id also takes the login-redirect path. In that case nothing
            ' else in Page_Load runs.
            If Session("evUsrId") = "" Then
                Dim StrScr = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrScr)
            Else
                ' Child status is read from the CHILD query parameter on the first load only and
                ' kept in ViewState; postbacks read that copy. FnInitScrSessions also rebuilds
                ' HdnPageQryStrVal here, and the lines below read it segment by segment.
                If Not IsPostBack Then
                    FnVerifyChildPage()
                    FnInitScrSessions()
                Else
                    IsChildPage = ViewState("IsChildPage")
                End If

                ' UNQID is refreshed from the ASP.NET session id on every authenticated request.
                ' The menu check and the audit call pass it as their first argument.
                Session("UNQID") = Session.SessionID

                ' Menu access is checked on every request. The check uses segment 1 of
                ' HdnPageQryStrVal (the MID part written by FnInitScrSessions), a timestamp made
                ' of the formatted date, two spaces and the time of day, and the branch and job
                ' role held in session. Element 0 of the returned array is read as the status and
                ' element 1 as the message text.
                strInput = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString), Session("evBrId"), Session("evJobRole"), StrErrMsg)

                ' Any status other than "-1" stops normal processing, in two steps. The first
                ' time, the message in element 1 is shown through FnShowMsgPage with "PB" and
                ' IsFromPostBack is set to "True". If a later request fails the check while the
                ' flag is still "True", ProcBtnUp runs at once instead of showing the message
                ' again.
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

                ' evScrType is consumed once: it is copied into ViewState and HdnScrType, then
                ' blanked in session. FnChangeToPreTBAction later takes the toolbar screen type
                ' from this ViewState entry.
                If Not Session("evScrType") = Nothing And Not Trim(Session("evScrType")) = "" Then
                    ViewState("ScrType") = Trim(Session("evScrType"))
                    Session("evScrType") = ""
                    HdnScrType.Value = Trim(ViewState("ScrType"))
                End If

                ' The entity columns are restored here, before the FnRtnColValue reads of
                ' evOprtnTag further down.
                GetEntColFrmStorage()
                ProcRefreshSessions()
                If Not IsPostBack Then

                    If Not IsChildPage Then
                        BtnParent.Visible = False
                    End If

                    BtnClose.Visible = False

                    ' An operation tag starting with "V" opens the page for viewing. The dataset
                    ' is then restored from session by GetDsfldsFrmSession, and
                    ' ProcViewPgOpenAction runs further down. Any other tag builds a fresh
                    ' five-table dataset through FnInitDataset and sets the initial entity values.
                    If Not (Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1) = "V") Then
                        FnInitDataset()
                        procInitEntVar()
                    Else
                        GetDsfldsFrmSession()
                    End If

                    ProcAsgnEntValues()
                    ' ProcAsgnValToCaptn localizes the caption XML by overwriting PageCtlCaption
                    ' nodes with resource text. The updated XML goes to objOMan and into
                    ' ViewState, and the Else branch below restores it on postbacks instead of
                    ' rebuilding it.
                    StrXmlCaption = FnXMLforCaption()
                    Dom = New System.Xml.XmlDocument
                    Dom.LoadXml(StrXmlCaption)
                    ProcAsgnValToCaptn(Dom)
                    StrXmlCaption = Dom.InnerXml
                    objOMan.ScrXmlCaption = StrXmlCaption
                    ViewState("StrXmlCaption") = StrXmlCaption

                    ' The schema of dsFlds, as it stands after initialization or restore, is kept
                    ' the same way. The Om functions pass StrDetXmlSchema to FuncGetXMLString when
                    ' they read a reply back into dsFlds.
                    StrDetXmlSchema = dsFlds.GetXmlSchema
                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    ViewState("StrDetXmlSchema") = StrDetXmlSchema

                    ' The page-load audit entry is written on the first load, not on postbacks.
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "PageLoad")

                    ' FnRetriveFromDs selects the stored PurpType in this list with FindByValue,
                    ' so the list is filled before any call to it below.
                    FnFillcombo(CBOPurpType, "PurpType")

                    If Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                        ProcViewPgOpenAction()
                    End If

                    ' BtnTriggered is a one-shot flag set during an earlier request, for example
                    ' by BtnParent_ServerClick or btnHdnErrMsg_ServerClick. Each branch removes it
                    ' as soon as it is recognised, so the replay happens once.
                    If Not Session("BtnTriggered") Is Nothing Then
                        If Session("BtnTriggered") = "btnGetIt" Then
                            Session.Remove("BtnTriggered")
                            FnGetItAction()
                        ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                            Session.Remove("BtnTriggered")
                            Session.Remove("PrntIDs")
                            tmpStr = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                            If tmpStr = "" Then
                                Exit Sub
                            End If
                            FnChangeColValues("evOprtnTag", tmpStr, False)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "Dsflds")
                            FnExecuteTask(False)
                            FnRetriveFromDs()
                            ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                            FnToolbarActions(ToolTxt.Value, True)
                            ' Session("Dsflds") is removed as soon as it has been taken back into
                            ' dsFlds, so a later request cannot pick it up.
                            dsFlds = Session("Dsflds")
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If

                    ' Outside view mode, a child page shows BtnParent, starts from an empty
                    ' dataset and takes its operation tag from FnRetSessionVar. A top-level page
                    ' shows BtnClose and, when ToolTxt is "Z" or empty, resets itself with
                    ' ProcCancelAction.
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
                        ' A result other than "-1" from FnPageInitFuncs is shown as a message
                        ' keyed by the first letter of the operation tag. IsFromPostBack is also
                        ' set, so the next btnHdnErrMsg_ServerClick takes its ProcBtnUp path.
                        If Not FnPageInitFuncs() = "-1" Then
                            ViewState("IsFromPostBack") = "True"
                            FnShowMsgPage(Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1), False)
                            Exit Sub
                        End If
                        FnRetriveFromDs()
                        ' The current toolbar code is put in front of the pending toolbar change
                        ' string with "#": ToolTxt "A" and an existing value "X" give "A#X".
                        ' FnRecModifyStatus later compares the text before the first "#" with
                        ' ToolTxt.
                        HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                        ' DefaultOMTask keeps the OM task script of the initial state, while
                        ' OMTaskGroup is replaced whenever FnGetOMTaskGroup finds task rows.
                        ViewState("DefaultOMTask") = ViewState("OMTaskGroup")
                    End If

                Else
                    ' Postbacks restore the schema and captions from the ViewState copies made on
                    ' the first load, and objOMan receives them again on every postback.
                    StrDetXmlSchema = ViewState("StrDetXmlSchema")
                    StrXmlCaption = ViewState("StrXmlCaption")
                    objOMan.ScrXmlCaption = StrXmlCaption
                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    GetEntColFrmStorage()
                    GetDsfldsFrmSession()
                End If
                ' Both branches reach these lines, so the entity columns and the dataset are
                ' written back to storage at the end of each authenticated Page_Load that does not
                ' exit early.
                AsgnEntColintoStorage()
                AsgnDsfldsintoSession()
            End If
        Catch ex As Exception
            ' Errors are published, turned into a user message in Session("TTErrMsg"), and the
            ' browser is redirected to the shared error page. The handlers below follow the same
            ' pattern.
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim StrScript As String
        Dim StrPgName As String

        Try
            StrPgName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' On a first load, this page's one-shot hand-off entries (the SCR segment plus
            ' "PrntTlBarAXN" and plus "CALLED") are removed after Page_Load had its chance to use
            ' them. A later fresh load therefore does not replay them.
            If Not IsPostBack Then
                If Not Session(StrPgName + "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(StrPgName + "PrntTlBarAXN")
                End If
                If Not Session(StrPgName + "CALLED") Is Nothing Then
                    Session.Remove(StrPgName + "CALLED")
                End If
            End If

            ' FnExecuteTask(True) runs only when no "ExecuteTask" script was registered earlier in
            ' this request, so the task script is not emitted twice.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            ' Startup scripts belong to a single response, so the stored OM task script is
            ' registered again on every render. This keeps the client-side control states after a
            ' postback.
            If Not ViewState("OMTaskGroup") = Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"), False)
            End If
            ' fnOnProcessEnd is emitted on every response that reaches this point without an
            ' error.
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

    ''' <summary>
    ''' The trimmed action code in ToolTxt is passed to FnToolbarActions with the second argument
    ''' False. The replays elsewhere in this page pass True.
    ''' </summary>
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the configured UI event routine for btnHidden. A result other than "-1" shows the
    ''' message, applies the returned OM task group and stores "True#btnHidden" in IsFromEvent.
    ''' btnHdnErrMsg_ServerClick later splits that value into "True" and "btnHidden", returns focus
    ''' to btnHidden and resets the flag to "False".
    ''' </summary>
    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Dim ReturnValue As Object
        Dim StrScript As String
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ReturnValue = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If Not ReturnValue = "-1" Then
                ViewState("IsFromEvent") = "True" + "#" + "btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            ' On success the controls are refilled from the updated dataset and the session values
            ' returned in evOMSessionValue are copied into session. evOMSplValue, when present, is
            ' emitted unchanged as a startup script, so it must carry its own script tags.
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

    Private Sub btnGHUHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
            ' HdnErrMsgvalue "1" resets ToolTxt and PrevToolTxt to "Z" and rebuilds the toolbar.
            ' Any other value passes the trimmed ToolTxt code to FnGHUToolBarAction.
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

    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' After ProcBtnUp, BtnTriggered is set to "BtnParent", so the next first load with
            ' this flag replays the stored parent action in the BtnParent branch of Page_Load.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the value posted in HdnErrMsgvalue after a message. "Y" on a BRExceptions message
    ''' retries the previous action with the override flag. A pending IsFromPostBack failure moves
    ''' up a level and clears this page's stored data. A message raised by an event only restores
    ''' focus. The remaining case restores the toolbar state saved in PreTBAction.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Dim blnIsProcess As Boolean
        Dim btnOKPressed As String
        Dim Arr() As String
        Dim StrPGName As String

        Try
            blnIsProcess = False
            btnOKPressed = HdnErrMsgvalue.Value
            If btnOKPressed = "Y" And Me.FnIsMsgTypeExist(UCase(ViewState("StrRtnErrMsg")), UCase("BRExceptions")) Then
                ' The override flag is set before the toolbar action is replayed with the
                ' PreTBAction tag, so the Om call it triggers passes blnAllowOverride as True to
                ' objOMan. HdnErrMsgvalue is then cleared so the same answer is not reused.
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' IsFromPostBack is "True" after a failed menu check or page-init check in
                ' Page_Load. ProcBtnUp runs, and a child page also flags BtnUp. The flag is reset,
                ' and this page's EntColl and Dsflds session entries are set to Nothing so the
                ' next visit starts fresh.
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
                ' IsFromEvent holds "True#controlId" when btnHidden_ServerClick set it. Split
                ' returns at least one element, so Case 1 keeps a plain value such as "False", and
                ' Case 2 keeps "True" and gives focus to the control named after "#".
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
                ' This branch covers messages not raised by an event. For toolbar code "C" with a
                ' Process message, "N" marks the record for cancelling. Otherwise, when the page
                ' has child pages, the current tag is saved in OprtnTagTemp and the restore target
                ' becomes "M".
                If ViewState("IsFromEvent") <> "True" Then
                    If ToolTxt.Value = "C" Then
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

                    ' Cancelling sets the restore target to "Z". On a view screen (StrScrType "V")
                    ' whose saved action is "V", the target also becomes "Z" and that action is
                    ' replayed.
                    If blnIsProcess Then
                        ViewState("PreTBAction") = "Z"
                        ProcCancelAction()
                    ElseIf StrScrType = "V" And ViewState("PreTBAction") = "V" Then
                        ViewState("PreTBAction") = "Z"
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                        FnToolbarActions(ViewState("PreTBAction"), True)
                    End If

                    ' After either branch, the operation tag and ToolTxt are set to PreTBAction.
                    ' FnRecModifyStatus(True) brings back a parked toolbar change string whose
                    ' code matches, and the toolbar is rebuilt for the screen type.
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

    ''' <summary>
    ''' Page-level references are released at the end of the request. Assigning Nothing to the
    ''' Boolean fields blnAllowOverride, IsChildPage and blnHasChildPage sets them to False.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Try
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
#End Region

#Region "User Define Function"
    ''' <summary>
    ''' Returns the screen to an empty key-entry state. Status texts and their entity columns are
    ''' blanked, both clear flags are set for ProcClearAction, the parent toolbar action and the OM
    ''' task group are dropped, and controls and dataset are emptied. FnShowNonKeyFlds(False, True)
    ''' then enables the key group, disables the detail group and focuses the first key control.
    ''' </summary>
    Private Sub ProcCancelAction()
        Try
            If Not IsChildPage Then
                FnClearParentFrmCtls()
                FnClearParentFrmKeyCtls()
            End If

            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""
            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)

            Xml2.Visible = False
            Me.ViewState("ClrKeyFlds") = True
            Me.ViewState("ClrNonKeyFlds") = True
            Me.ViewState("FocusToCtrl") = Nothing
            ' Dropping this page's PrntTlBarAXN entry stops a later load or PreRender from acting
            ' on a parent action after a cancel.
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN") = Nothing '''''''parent purpose

            Me.ViewState("OMTaskGroup") = Nothing
            FnChangeColValues("evTaskName", "", False)
            FnClearCtls()

            FnClearDataset()
            FnClearKeyCtls()

            FnShowNonKeyFlds(False, True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Clears the groups that the last action flagged. ProcEditAction and ProcViewPgOpenAction set
    ''' both flags False, ProcAddAction clears only non-key fields, and ProcCancelAction sets both
    ''' True. Focus goes to the cleared group unless a script under the key "focus" is already
    ''' registered, and the dataset is emptied regardless of the flags.
    ''' </summary>
    Private Sub ProcClearAction()
        Try
            If Me.ViewState("ClrKeyFlds") = True Then
                FnClearKeyCtls()
                If Not IsChildPage Then FnClearParentFrmKeyCtls()
                If Not IsStartupScriptRegistered("focus") Then
                    FnFocusToFirstKCtl()
                End If
            End If
            If Me.ViewState("ClrNonKeyFlds") = True Then
                FnClearCtls()
                If Not IsChildPage Then FnClearParentFrmCtls()
                If Not IsStartupScriptRegistered("focus") Then
                    FnFocusToFirstCtl()
                End If
            End If

            FnClearDataset()

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the record for the keys on screen. A status other than "-1" shows the message for
    ''' the current toolbar code. Otherwise the controls are filled and the toolbar change string is
    ''' prefixed: with ToolTxt "M" and an existing "X", it becomes "M#D|Y:X" when
    ''' evRecModifiedStatus is "Y" and "M#X" when not. The detail fields become editable, and
    ''' HDNDisableAll "Y" disables them again.
    ''' </summary>
    Private Sub ProcEditAction()
        Try
            Dim strRetVal
            strRetVal = FnRetValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(CStr(ToolTxt.Value.Trim), False)
            Else
                FnRetriveFromDs()
                If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#D|Y:" & HdnDynTlBrChange.Value 'Send Delete Toolbar to TL
                Else
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value 'Send Edit Toolbar to TL & #9
                End If

                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = False

                FnShowNonKeyFlds(True, True) 'Show NonKey Fields
                FnEnableBtnCtls(True)

                If HDNDisableAll.Value = "Y" Then
                    FnEnableCtls(False)
                    FnEnableSubCtls(False)
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same fetch as the edit action. The non-key controls are cleared, keeping the keys,
    ''' and then every control is refilled from the returned dataset. ClrNonKeyFlds stays True, so a
    ''' later ProcClearAction empties only the non-key group.
    ''' </summary>
    Private Sub ProcAddAction()
        Try
            Dim strRetVal
            strRetVal = FnRetValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(CStr(ToolTxt.Value.Trim), False)
            Else
                If Not IsChildPage Then FnClearParentFrmCtls() 'Clear KeyFlds
                FnClearCtls()


                FnRetriveFromDs()

                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value 'Send Add Toolbar to TL & #9 

                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = True

                FnShowNonKeyFlds(True, True)  'Show NonKey Fields
                FnEnableBtnCtls(True)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' After a successful fetch, opens the page named in StrOpenPageName. The query string is
    ''' rebuilt from the stored segments (ACR from 4, MID from 1, SCR from 2, MPT from 3) plus
    ''' SCRTYP, with CHILD=YES for child pages. Entity columns and dataset are written to storage
    ''' before the redirect, and DoLdCMenu records whether the fetch succeeded.
    ''' </summary>
    Private Sub ProcMainPgOpenAction()
        Try
            Dim strMID As String
            Dim strMPT As String
            Dim StrScr As String
            Dim StatusRtnVal
            Dim strACR As String

            strMID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrScr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            strACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            StatusRtnVal = FnRetValues()

            If StatusRtnVal <> "-1" Then
                FnShowMsgPage(CStr(ToolTxt.Value.Trim), False)
                Me.ViewState("DoLdCMenu") = "N"
            Else
                AsgnEntColintoStorage()
                AsgnDsfldsintoSession()
                Me.ViewState("DoLdCMenu") = "Y"

                If IsChildPage Then
                    ' Redirecting with endResponse False lets the current request run to its end
                    ' instead of stopping here, so PreRender still runs.
                    Response.Redirect(StrOpenPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & StrScr & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                Else
                    Response.Redirect(StrOpenPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & StrScr & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                End If

            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Puts the page into read-only view. Toolbar code "V" is set and the toolbar rebuilt, and the
    ''' controls are filled. FnShowNonKeyFlds(True, False) disables the key group, and the detail
    ''' group and its lookups are then disabled explicitly. Both clear flags are False, so
    ''' ProcClearAction leaves the values, and focus goes to txtGetIt.
    ''' </summary>
    Private Sub ProcViewPgOpenAction()
        Try
            ToolTxt.Value = "V"
            FnChangeToPreTBAction()  'Change Toolbar to the PreRunning State 

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value 'Send View Toolbar to TL & #9

            Me.ViewState("ClrKeyFlds") = False
            Me.ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, False)  'Show NonKey Fields
            FnEnableCtls(False)
            FnEnableSubCtls(False)
            FnEnableBtnCtls(True)
            SetFocus("txtGetIt")
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the toolbar screen type: the ViewState value taken from evScrType, otherwise "Y"
    ''' when the page has child pages and "N" when it does not. The type is written to HdnScrType
    ''' and passed to objTB.Build and objTB.fnChangeTBBtn in a startup script.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Dim strBStr As String
        Dim strCurScrType As String

        Try
            If ViewState("ScrType") <> Nothing Then
                strCurScrType = ViewState("ScrType")
            Else
                If blnHasChildPage Then
                    strCurScrType = "Y"
                Else
                    strCurScrType = "N"
                End If
            End If

            HdnScrType.Value = Trim(strCurScrType)
            strBStr = "<SCRIPT language='javascript'>objTB.Build('" & Trim(strCurScrType) & "')" & ";objTB.fnChangeTBBtn('" & Trim(strCurScrType) & "')" & ";</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strBStr)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the task calls in a script block. Two keys are used because a key registered twice in
    ''' one response is emitted once, so IsFromPB True registers under DefaultOMTask and does not
    ''' clash with an earlier OMTask script.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim strLateChk As String
            strLateChk = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"

            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strLateChk)
            Else
                RegisterStartupScript("DefaultOMTask", strLateChk)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Blanks each column of each TBLOMTASK row, keeping the rows, so instructions from an earlier
    ''' reply are neither sent back nor applied again.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim intRow As Integer
            For intRow = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(intRow)
                    .Item("CTLID") = ""
                    .Item("ENABLE") = ""
                    .Item("VISIBLE") = ""
                    .Item("READONLY") = ""
                    .Item("ROWHIDE") = ""
                    .Item("CLEARCTL") = ""
                    .Item("FOCUSTOCTRL") = ""
                End With
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Backslashes are doubled because the path sits inside a JavaScript string literal:
    ''' D:\Rpt\A.pdf is written as D:\\Rpt\\A.pdf and read back by the browser as the original path.
    ''' The window is named OpenReport, so a second report reuses the same window.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try

            StrReportPath = StrReportPath.Replace("\", "\\")

            Dim strScript As String
            strScript = "<script language='javascript'>window.open('" & StrReportPath & "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenReport", strScript)

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Sets each label through FnAsgnCaptn. The resource looked up is the MID segment plus "_" plus
    ''' the control name (with MID "M1" this gives "M1_CatgId") in the current language, and the
    ''' fixed text is the fallback.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim strVal As String

            strVal = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "GL Category Entity", "PGCaption", objTdll.FNReadResource(strVal & "_PGCaption", strlang, "CAPTION"))
            LCBOPurpType.Text = FnAsgnCaptn(xmlDoc, "Category Type", "PurpType", objTdll.FNReadResource(strVal & "_PurpType", strlang, "CAPTION"))
            LTXTCatgId.Text = FnAsgnCaptn(xmlDoc, "Category ID", "CatgId", objTdll.FNReadResource(strVal & "_CatgId", strlang, "CAPTION"))
            LTXTCatgName.Text = FnAsgnCaptn(xmlDoc, "Category Name", "CatgName", objTdll.FNReadResource(strVal & "_CatgName", strlang, "CAPTION"))
            LTXTCatgPurpId.Text = FnAsgnCaptn(xmlDoc, "Purpose ", "CatgPurpId", objTdll.FNReadResource(strVal & "_CatgPurpId", strlang, "CAPTION"))
            LTXTPrdId.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdId", objTdll.FNReadResource(strVal & "_PrdId", strlang, "CAPTION"))
            LTXTType.Text = FnAsgnCaptn(xmlDoc, "Type", "Type", objTdll.FNReadResource(strVal & "_Type", strlang, "CAPTION"))
            LTXTSeqNo.Text = FnAsgnCaptn(xmlDoc, "Sequence No", "SeqNo", objTdll.FNReadResource(strVal & "_SeqNo", strlang, "CAPTION"))
            LTXTCatgId_FAS_tGLCatgHeadlnk.Text = FnAsgnCaptn(xmlDoc, "Category ID", "CatgId_FAS_tGLCatgHeadlnk", objTdll.FNReadResource(strVal & "_CatgId_FAS_tGLCatgHeadlnk", strlang, "CAPTION"))
            LTXTGLHeadId.Text = FnAsgnCaptn(xmlDoc, "GLHeadID", "GLHeadId", objTdll.FNReadResource(strVal & "_GLHeadId", strlang, "CAPTION"))

        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Screen Functions"
    ''' <summary>
    ''' Builds HdnPageQryStrVal as "MID|SCR|MPT|ACR". Each part comes from the query string, falling
    ''' back to the same part of the previous hidden value. With the query MID=10&amp;SCR=Pg and a
    ''' previous value "9|Old|7|X", the result is "10|Pg|7|X". The fourth part is also copied to
    ''' HdnStrTag when it is not empty.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try


            Dim strTempPageQryVal As String

            strTempPageQryVal = HdnPageQryStrVal.Value

            If Not Request.QueryString("MID") = "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") + "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(strTempPageQryVal, 1) + "|"
            End If

            If Not Request.QueryString("SCR") = "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("SCR") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(strTempPageQryVal, 2) + "|"
            End If

            If Not Request.QueryString("MPT") = "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("MPT") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(strTempPageQryVal, 3) + "|"
            End If

            If Not Request.QueryString("ACR") = "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(strTempPageQryVal, 4)
            End If

            If Not FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) = "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Normalizes a data value for display. DBNull becomes "" for "String" and 0 for Int16, Int32,
    ''' Int64 and Double, with type names compared case-insensitively. CR and LF characters are then
    ''' removed and the result trimmed. Replace returns a string, so DBNull with "Int32" comes back
    ''' as "0", and "ab" &amp; vbCrLf &amp; "c " comes back as "abc".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue, ByVal StrType)
        Try

            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then strValue = 0
            End Select

            strValue = Replace(strValue, Chr(13) & Chr(10), "")
            strValue = Replace(strValue, Chr(13), "")
            strValue = Replace(strValue, Chr(10), "")

            Return Trim(strValue)
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' CHILD=YES marks a child page, and a missing parameter or NO marks a top-level page. Any
    ''' other value leaves IsChildPage as it was. The result is saved in ViewState for postbacks.
    ''' </summary>
    Private Function FnVerifyChildPage()
        Try

            If Request.QueryString("CHILD") Is Nothing Then

                IsChildPage = False

            ElseIf Request.QueryString("CHILD") = "YES" Then

                IsChildPage = True

            ElseIf Request.QueryString("CHILD") = "NO" Then

                IsChildPage = False

            End If

            ViewState("IsChildPage") = IsChildPage
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Loads keys handed over in session. Both this page's PrntTlBarAXN and CALLED entries must
    ''' exist: the first becomes the operation tag, and the second is split into key values by
    ''' ProcRetKeyFldValFrmSes. PreRender removes both entries after the first load.
    ''' </summary>
    Private Function FnGetItAction()
        Try
            Dim StrAction As String

            StrAction = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not Session(StrAction + "PrntTlBarAXN") Is Nothing Then
                If Not Session(StrAction + "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(StrAction + "PrntTlBarAXN"), False)
                    ProcRetKeyFldValFrmSes(Session(StrAction + "CALLED"))
                End If
            End If
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns TBLOMTASK rows into client calls. Each row with a non-empty CTLID adds one
    ''' FnTaskGroupsProp line with lower-cased flags: CTLID "TXTSeqNo" with ENABLE "N" gives
    ''' FnTaskGroupsProp('TXTSeqNo','n','','','',''). The last non-empty FOCUSTOCTRL is kept in
    ''' ViewState. With no qualifying row the result is Nothing, which callers compare as "".
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String

        Try
            Dim strTempOM As String

            Dim inCnt As Integer
            Dim StrTaskgroupName, CtlId, strFocusCtl As String
            Dim CtlVisible, CtlEnabled, CtlReadOnly, ClrCtls As String
            Dim CtlRowHide As String

            For inCnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1

                StrTaskgroupName = ""

                With dsFlds.Tables("TBLOMTASK").Rows(inCnt)

                    CtlId = Trim(FnChkDBNull(.Item("CTLID"), "String"))
                    CtlEnabled = LCase(Trim(FnChkDBNull(.Item("ENABLE"), "String")))
                    CtlVisible = LCase(Trim(FnChkDBNull(.Item("VISIBLE"), "String")))
                    CtlReadOnly = LCase(Trim(FnChkDBNull(.Item("READONLY"), "String")))
                    CtlRowHide = LCase(Trim(FnChkDBNull(.Item("ROWHIDE"), "String")))
                    ClrCtls = LCase(Trim(FnChkDBNull(.Item("CLEARCTL"), "String")))
                    strFocusCtl = Trim(FnChkDBNull(.Item("FOCUSTOCTRL"), "String"))

                    If CtlId <> "" Then

                        ' vbCrLf separates the calls, so each runs as its own statement in the
                        ' script block.
                        strTempOM = strTempOM + "FnTaskGroupsProp('" & CtlId & "','" & CtlEnabled & "','" & CtlVisible & "','" & CtlReadOnly & "','" & CtlRowHide & "','" & ClrCtls & "')" + vbCrLf
                        If strFocusCtl <> "" Then
                            ViewState("FocusToCtrl") = strFocusCtl
                        End If

                    End If

                End With

            Next

            Return strTempOM

        Catch Exp As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Registers the task script when there is one and keeps it in ViewState("OMTaskGroup"), so
    ''' PreRender can emit it again on later responses. The DefaultOMTask key is used when OMTask is
    ''' already taken in this response. Focus goes to FOCUSTOCTRL, which stays in ViewState until
    ''' ProcCancelAction clears it, so it may come from an earlier reply.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)

        Try
            Dim strTempOM As String

            strTempOM = FnOMTaskGroupsProp(dsFlds)

            If strTempOM <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then

                    ViewState("OMTaskGroup") = strTempOM
                    ProcRegStartOMTask(strTempOM, False)
                Else

                    ViewState("OMTaskGroup") = strTempOM
                    ProcRegStartOMTask(strTempOM, True)

                End If

                If ViewState("FocusToCtrl") <> Nothing Then
                    SetFocus(CStr(ViewState("FocusToCtrl")))
                End If

            End If

        Catch Exp As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Finds the Table element under DETAIL whose PageCtlName equals StrName and overwrites its
    ''' first PageCtlCaption with the resource text. The resource is returned only when it was
    ''' written. An empty or missing resource (Nothing compares equal to "" here) or a missing node
    ''' returns strCaptn unchanged.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim lbnlFlag As Boolean
            Dim SearchPath As String
            Dim xmlnode As System.Xml.XmlNode
            Dim ChildNodes As System.Xml.XmlNodeList

            lbnlFlag = False
            If ResValue <> Nothing Then
                SearchPath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                xmlnode = xmlDoc.SelectSingleNode(SearchPath)
                If Not IsNothing(xmlnode) Then
                    ChildNodes = xmlnode.ParentNode.SelectNodes("PageCtlCaption")
                    If ChildNodes.Count > 0 Then
                        ChildNodes.Item(0).InnerText = ResValue
                        lbnlFlag = True
                    End If
                End If
            End If

            If lbnlFlag = True Then
                Return ResValue
            Else
                Return strCaptn
            End If

        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' evOMSessionValue carries comma-separated name|value pairs: "A|1,B|2" sets Session("A") to
    ''' "1" and Session("B") to "2". Empty entries and entries with an empty name are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            If Not FnRtnColValue("evOMSessionValue") = "" Then

                Dim strSessionVal() As String
                Dim TmpCntr As Integer
                strSessionVal = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For TmpCntr = 0 To strSessionVal.Length - 1
                    If Not strSessionVal(TmpCntr) = "" Then
                        Dim strSessionFldnVal(2) As String
                        strSessionFldnVal = FnSplit(strSessionVal(TmpCntr), "|")
                        If Not strSessionFldnVal(0) = "" Then
                            Session(strSessionFldnVal(0)) = strSessionFldnVal(1)                        'SETS THE SESSION WITH THE FIELD NAME AND VALUE RECIEVED FRM THE OM. [ALSO IN CASE OF CHILD PAGE RETURN]
                        End If
                    End If
                Next

            End If
        Catch Exp As Exception
            Throw
        End Try
    End Function

    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Return Split(Value, Splitter)
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parks or restores the dynamic toolbar string. A normal call moves HdnDynTlBrChange into
    ''' ViewState("DynTlBar") and blanks the field when its code (the text before the first "#")
    ''' differs from ToolTxt. The IsFrmErrMsg call puts it back when the codes match: "M#X" parked
    ''' while ToolTxt was "Z" returns to the field once ToolTxt is "M".
    ''' </summary>
    Private Function FnRecModifyStatus(Optional ByVal IsFrmErrMsg As Boolean = False)
        Try
            Dim StrTempTBSplit() As String
            Dim DynTlBarArr() As String
            If Not IsFrmErrMsg Then
                If Not HdnDynTlBrChange.Value = "" Then
                    StrTempTBSplit = Split(HdnDynTlBrChange.Value, "#")
                    If Not StrTempTBSplit(0) = ToolTxt.Value Then
                        ViewState("DynTlBar") = HdnDynTlBrChange.Value
                        HdnDynTlBrChange.Value = ""
                    End If
                End If
            Else

                If ViewState("DynTlBar") <> "" Then
                    DynTlBarArr = Split(ViewState("DynTlBar"), "#")
                    If DynTlBarArr(0) = ToolTxt.Value Then
                        HdnDynTlBrChange.Value = ViewState("DynTlBar")
                        ViewState("DynTlBar") = ""
                    End If
                End If
            End If
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Refills a drop-down from the server list for strPurpose, sending the serialized entity
    ''' columns and dataset with a fresh evDateTime. The list starts with "&lt;Select&gt;" and an
    ''' empty value. A two-column table supplies text and value, and a one-column table uses its
    ''' column for both. The previous selection is chosen again by value if it is still present.
    ''' </summary>
    Private Function FnFillcombo(ByVal ctrlName As DropDownList, ByVal strPurpose As String)
        Try
            Dim dsTemp As DataSet
            Dim strDispText As String = "<Select>"
            Dim strdispvalue As String = ""
            Dim inCntr As Integer
            Dim objwltbl As DataTable

            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            dsTemp = objTdll.FnXMLToDS(objOMan.FnRtnListItem(strPurpose, objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)), "")

            If Not IsNothing(ctrlName.SelectedItem) Then
                strDispText = ctrlName.SelectedItem.Text
                strdispvalue = ctrlName.SelectedItem.Value
            End If
            ctrlName.Items.Clear()
            ctrlName.Items.Add(New ListItem("<Select>", ""))

            If dsTemp.Tables.Count > 0 Then
                objwltbl = dsTemp.Tables(0)
                If objwltbl.Rows.Count > 0 Then
                    For inCntr = 0 To objwltbl.Rows.Count - 1
                        If objwltbl.Columns.Count > 1 Then
                            ctrlName.Items.Add(New ListItem(objwltbl.Rows(inCntr).Item(0), objwltbl.Rows(inCntr).Item(1)))
                        Else
                            ctrlName.Items.Add(New ListItem(objwltbl.Rows(inCntr).Item(0), objwltbl.Rows(inCntr).Item(0)))
                        End If
                    Next
                End If
                objwltbl = Nothing
            End If
            Dim liPrevItem As ListItem = ctrlName.Items.FindByValue(FnChkDBNull(strdispvalue, "String"))
            If Not IsNothing(liPrevItem) Then liPrevItem.Selected = True
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' KeyWords is split on StrSeperator: index 2 holds the toolbar code, index 3 the PurpType
    ''' value and index 4 the category id. Code "C" is stored in ToolTxt but replayed as "M", an
    ''' empty code replays "Z", and any other code replays itself. With fewer than three parts,
    ''' ToolTxt becomes "Z" without a replay.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim SesSplitArr() As String
            Dim intCtr As Integer
            Dim intSesSize As Integer
            SesSplitArr = Split(KeyWords, StrSeperator)
            intSesSize = SesSplitArr.Length - 1

            For intCtr = 3 To intSesSize
                Select Case intCtr
                    Case 3
                        CBOPurpType.Items.FindByValue(SesSplitArr(3).ToString).Selected = True
                    Case 4
                        TXTCatgId.Text = SesSplitArr(4).ToString
                End Select
            Next
            If SesSplitArr.Length > 2 Then
                Dim strTagValue As String
                strTagValue = SesSplitArr(2)
                If strTagValue = "C" Then
                    ToolTxt.Value = SesSplitArr(2)
                    FnToolbarActions("M", True)
                ElseIf strTagValue = "" Then
                    ToolTxt.Value = "Z"
                    FnToolbarActions("Z", True)
                Else
                    ToolTxt.Value = SesSplitArr(2)
                    FnToolbarActions(ToolTxt.Value, True)
                End If
            Else
                ToolTxt.Value = "Z"
            End If
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' On a view screen the toolbar code is "V"; otherwise it is the parent's action from
    ''' Session("ParentPgAction"). The code becomes the operation tag, and the controls are copied
    ''' into dsFlds.
    ''' </summary>
    Public Function FnRetSessionVar()
        Try
            If StrScrType = "V" Then
                ToolTxt.Value = "V"
            Else
                ToolTxt.Value = Session("ParentPgAction")
            End If
            FnChangeColValues("evOprtnTag", ToolTxt.Value, False)
            FnAssignToDataset()
        Catch Exp As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Om Functions"
    ''' <summary>
    ''' Saves the screen. The Om functions share one sequence: copy the controls into dsFlds, stamp
    ''' evDateTime, serialize entity columns and dataset, call objOMan, and read element 1 of the
    ''' reply back into the entity columns, dsFlds and StrRtnErrMsg using StrDetXmlSchema. Element 0
    ''' is returned as the status, where callers treat "-1" as no message, and FnExecuteTask(False)
    ''' then runs.
    ''' </summary>
    Public Function FnSaveValues()
        Try
            Dim StrReturn() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturn = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnSaveValues = StrReturn(0)
            ' FnExecuteTask runs after the reply has been read back, so it works on the returned
            ' values.
            FnExecuteTask(False)

        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The fetch form of the shared sequence, calling FnFetchFrmDB. The edit, add and
    ''' main-page-open actions use it.
    ''' </summary>
    Public Function FnRetValues() As String
        Try
            Dim StrReturnXML() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturnXML = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturnXML(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnRetValues = StrReturnXML(0)
            FnExecuteTask(False)

        Catch Exp As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Repeats FnRetValues step for step with the same FnFetchFrmDB call, so the request carries
    ''' whatever entity values are set when it is called.
    ''' </summary>
    Public Function FnGetUnauthorised() As String
        Try
            Dim StrReturnXML() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturnXML = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturnXML(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetUnauthorised = StrReturnXML(0)
            FnExecuteTask(False)
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Repeats FnRetValues step for step with the same FnFetchFrmDB call and the entity values
    ''' current at call time.
    ''' </summary>
    Public Function FnGetHistoryValues() As String
        Try
            Dim StrReturnXML() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturnXML = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturnXML(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetHistoryValues = StrReturnXML(0)
            FnExecuteTask(False)
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Repeats FnRetValues step for step with the same FnFetchFrmDB call and the entity values
    ''' current at call time.
    ''' </summary>
    Public Function FnGetDraftValues() As String
        Try
            Dim StrReturnXML() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturnXML = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturnXML(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetDraftValues = StrReturnXML(0)
            FnExecuteTask(False)
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The delete form of the shared sequence: FnDeleteFrmDB receives the same serialized request
    ''' as the save and fetch calls.
    ''' </summary>
    Public Function FnDeleteValues() As String
        Try
            Dim StrReturnXML() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturnXML = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturnXML(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnDeleteValues = StrReturnXML(0)
            FnExecuteTask(False)
        Catch Exp As Exception
            Throw
        End Try

    End Function
#End Region

#Region "Dataset and Controls"
    ''' <summary>
    ''' Builds dsFlds, named DETAIL, with five tables of one row each: header FAS_tGLCatgMst, link
    ''' table FAS_tGLCatgHeadlnk, TBLCONTROL for branch and grid state, TBLCONTROLDEF for hidden
    ''' values, and TBLOMTASK for control instructions. Each row is added before its columns, so its
    ''' values start as DBNull, which is why reads go through FnChkDBNull.
    ''' </summary>
    Public Function FnInitDataset()
        Try
            Dim rRow As DataRow
            Dim rColumn As DataColumnCollection

            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"

            dsFlds.Tables.Add("FAS_tGLCatgMst") '//HEADER01
            rRow = dsFlds.Tables("FAS_tGLCatgMst").NewRow()
            dsFlds.Tables("FAS_tGLCatgMst").Rows.Add(rRow)
            rColumn = dsFlds.Tables("FAS_tGLCatgMst").Columns
            With rColumn
                .Add("PurpType", Type.GetType("System.String")) '(*)
                .Add("CatgId", Type.GetType("System.String")) '(*)
                .Add("CatgName", Type.GetType("System.String")) '(*)
                .Add("DCatgPurpId", Type.GetType("System.String"))
                .Add("CatgPurpId", Type.GetType("System.String")) '(*)
                .Add("PrdId", Type.GetType("System.String"))
                .Add("Type", Type.GetType("System.String"))
                .Add("SeqNo", Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("FAS_tGLCatgHeadlnk") '//GROUPGRID
            rRow = dsFlds.Tables("FAS_tGLCatgHeadlnk").NewRow()
            dsFlds.Tables("FAS_tGLCatgHeadlnk").Rows.Add(rRow)
            rColumn = dsFlds.Tables("FAS_tGLCatgHeadlnk").Columns
            With rColumn
                .Add("DCatgId", Type.GetType("System.String"))
                .Add("CatgId", Type.GetType("System.String"))
                .Add("DGLHeadId", Type.GetType("System.String"))
                .Add("GLHeadId", Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLCONTROL") '//HIDDENDATA
            rRow = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(rRow)
            rColumn = dsFlds.Tables("TBLCONTROL").Columns
            With rColumn
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("CatgHeadLnk_GrdXml", Type.GetType("System.String"))
                .Add("CatgHeadLnk_TotXml", Type.GetType("System.String"))
                .Add("CatgHeadLnk_DelRows", Type.GetType("System.String"))
                ' GridRecCnt is the only non-string column: FnClearDataset writes 0 to it, and
                ' FnRetriveFromDs reads it through FnChkDBNull with "Int32".
                .Add("CatgHeadLnk_GridRecCnt", Type.GetType("System.Int32"))
            End With

            dsFlds.Tables.Add("TBLCONTROLDEF") '//HIDDENDATA
            rRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRow)
            rColumn = dsFlds.Tables("TBLCONTROLDEF").Columns
            With rColumn
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLOMTASK") '//GROUPGRID
            rRow = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(rRow)
            rColumn = dsFlds.Tables("TBLOMTASK").Columns
            With rColumn
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies the controls into row 0 of each table, first adding a row if a table has been
    ''' emptied. TBLOMTASK is blanked last, so stale instructions are not sent with the request.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try
            Dim rRowHead01 As DataRow
            Dim rRowGGrid As DataRow
            Dim rRowHidden01Cntl As DataRow
            Dim rRowHidden01CntlDef As DataRow
            Dim rRowOMTaskGroup As DataRow

            If Not dsFlds.Tables("FAS_tGLCatgMst").Rows.Count > 0 Then '//HEADER01
                rRowHead01 = dsFlds.Tables("FAS_tGLCatgMst").NewRow()
                dsFlds.Tables("FAS_tGLCatgMst").Rows.Add(rRowHead01)
            End If

            With dsFlds.Tables("FAS_tGLCatgMst").Rows(0) '//HEADER01
                ' A DropDownList with items reports its first entry as SelectedItem when nothing
                ' was chosen, so an untouched combo stores the empty value of "<Select>".
                .Item("PurpType") = CBOPurpType.SelectedItem.Value.ToString '(*)
                .Item("CatgId") = TXTCatgId.Text.ToString '(*)
                .Item("CatgName") = TXTCatgName.Text.ToString '(*)
                .Item("DCatgPurpId") = DTXTCatgPurpId.Text.ToString
                .Item("CatgPurpId") = TXTCatgPurpId.Text.ToString '(*)
                .Item("PrdId") = TXTPrdId.Text.ToString
                .Item("Type") = TXTType.Text.ToString
                .Item("SeqNo") = TXTSeqNo.Text.ToString
            End With

            If Not dsFlds.Tables("FAS_tGLCatgHeadlnk").Rows.Count > 0 Then '//GROUPGRID
                rRowGGrid = dsFlds.Tables("FAS_tGLCatgHeadlnk").NewRow()
                dsFlds.Tables("FAS_tGLCatgHeadlnk").Rows.Add(rRowGGrid)
            End If

            With dsFlds.Tables("FAS_tGLCatgHeadlnk").Rows(0) '//GROUPGRID
                .Item("DCatgId") = DTXTCatgId_FAS_tGLCatgHeadlnk.Text.ToString
                .Item("CatgId") = TXTCatgId_FAS_tGLCatgHeadlnk.Text.ToString
                .Item("DGLHeadId") = DTXTGLHeadId.Text.ToString
                .Item("GLHeadId") = TXTGLHeadId.Text.ToString
            End With

            If Not dsFlds.Tables("TBLCONTROL").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01Cntl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rRowHidden01Cntl)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("OprBrID") = HDNOprBrID.Value.ToString
                ' The grid's XML, totals, deleted rows and record count are stored as produced by
                ' GRDCatgHeadLnk, and FnRetriveFromDs writes them back to the same properties.
                .Item("CatgHeadLnk_GrdXml") = GRDCatgHeadLnk.GetGridXml
                .Item("CatgHeadLnk_TotXml") = GRDCatgHeadLnk.GetTotXml
                .Item("CatgHeadLnk_DelRows") = GRDCatgHeadLnk.GetDelRows
                .Item("CatgHeadLnk_GridRecCnt") = GRDCatgHeadLnk.GetRecCnt
            End With

            If Not dsFlds.Tables("TBLCONTROLDEF").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01CntlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRowHidden01CntlDef)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
                .Item("URL") = HDN_URL.Value.ToString
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
                .Item("DisableAll") = HDNDisableAll.Value.ToString
            End With

            If Not dsFlds.Tables("TBLOMTASK").Rows.Count > 0 Then
                rRowOMTaskGroup = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rRowOMTaskGroup)
            End If
            Call ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reverses FnAssignToDataset. Status texts come from the entity columns, and row 0 of each
    ''' table fills its controls. FnGetOMTaskGroup finally turns any TBLOMTASK rows from the reply
    ''' into the client task script.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            Dim rRowHead01 As DataRow
            Dim rRowGGrid As DataRow
            Dim rRowHidden01Cntl As DataRow
            Dim rRowHidden01CntlDef As DataRow
            Dim rRowOMTaskGroup As DataRow

            If Not dsFlds.Tables("FAS_tGLCatgMst").Rows.Count > 0 Then '//HEADER01
                rRowHead01 = dsFlds.Tables("FAS_tGLCatgMst").NewRow()
                dsFlds.Tables("FAS_tGLCatgMst").Rows.Add(rRowHead01)
            End If

            With dsFlds.Tables("FAS_tGLCatgMst").Rows(0) '//HEADER01
                ' ClearSelection comes first because a DropDownList raises an error when more than
                ' one item is marked selected. FindByValue must find the stored PurpType, which is
                ' why Page_Load fills the list first.
                CBOPurpType.ClearSelection()
                CBOPurpType.Items.FindByValue(FnChkDBNull(.Item("PurpType"), "String")).Selected = True '(*)
                TXTCatgId.Text = FnChkDBNull(.Item("CatgId"), "String") '(*)
                TXTCatgName.Text = FnChkDBNull(.Item("CatgName"), "String") '(*)
                DTXTCatgPurpId.Text = FnChkDBNull(.Item("DCatgPurpId"), "String")
                TXTCatgPurpId.Text = FnChkDBNull(.Item("CatgPurpId"), "String") '(*)
                TXTPrdId.Text = FnChkDBNull(.Item("PrdId"), "String")
                TXTType.Text = FnChkDBNull(.Item("Type"), "String")
                TXTSeqNo.Text = FnChkDBNull(.Item("SeqNo"), "String")
            End With

            If Not dsFlds.Tables("FAS_tGLCatgHeadlnk").Rows.Count > 0 Then '//GROUPGRID
                rRowGGrid = dsFlds.Tables("FAS_tGLCatgHeadlnk").NewRow()
                dsFlds.Tables("FAS_tGLCatgHeadlnk").Rows.Add(rRowGGrid)
            End If

            With dsFlds.Tables("FAS_tGLCatgHeadlnk").Rows(0) '//GROUPGRID
                DTXTCatgId_FAS_tGLCatgHeadlnk.Text = FnChkDBNull(.Item("DCatgId"), "String")
                TXTCatgId_FAS_tGLCatgHeadlnk.Text = FnChkDBNull(.Item("CatgId"), "String")
                DTXTGLHeadId.Text = FnChkDBNull(.Item("DGLHeadId"), "String")
                TXTGLHeadId.Text = FnChkDBNull(.Item("GLHeadId"), "String")
            End With

            If Not dsFlds.Tables("TBLCONTROL").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01Cntl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rRowHidden01Cntl)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")
                GRDCatgHeadLnk.GetGridXml = FnChkDBNull(.Item("CatgHeadLnk_GrdXml"), "String")
                GRDCatgHeadLnk.GetTotXml = FnChkDBNull(.Item("CatgHeadLnk_TotXml"), "String")
                GRDCatgHeadLnk.GetDelRows = FnChkDBNull(.Item("CatgHeadLnk_DelRows"), "String")
                ' The record count is read through FnChkDBNull, so an unset count arrives as "0".
                GRDCatgHeadLnk.GetRecCnt = FnChkDBNull(.Item("CatgHeadLnk_GridRecCnt"), "Int32")
            End With

            If Not dsFlds.Tables("TBLCONTROLDEF").Rows.Count > 0 Then '//HIDDENDATA
                rRowHidden01CntlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRowHidden01CntlDef)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0) '//HIDDENDATA
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
                HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String")
            End With

            If Not dsFlds.Tables("TBLOMTASK").Rows.Count > 0 Then
                rRowOMTaskGroup = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rRowOMTaskGroup)
            End If
            Call FnGetOMTaskGroup(dsFlds)

        Catch
            Throw
        End Try
    End Function

    Public Function FnClearParentFrmCtls()
        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Clears the non-key controls, the hidden values and the link grid. The key fields CBOPurpType
    ''' and TXTCatgId are cleared separately by FnClearKeyCtls.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            GRDCatgHeadLnk.ClearGrid()
            TXTCatgName.Text = ""  '(*)
            DTXTCatgPurpId.Text = ""
            TXTCatgPurpId.Text = ""  '(*)
            TXTPrdId.Text = ""
            TXTType.Text = ""
            TXTSeqNo.Text = ""
            DTXTCatgId_FAS_tGLCatgHeadlnk.Text = ""
            TXTCatgId_FAS_tGLCatgHeadlnk.Text = ""
            DTXTGLHeadId.Text = ""
            TXTGLHeadId.Text = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""

        Catch
            Throw
        End Try
    End Function

    Public Function FnClearParentFrmKeyCtls()
        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Clears the key group. ProcClearAction calls this when ClrKeyFlds is True, and
    ''' ProcCancelAction calls it directly.
    ''' </summary>
    Public Function FnClearKeyCtls()
        Try

            CBOPurpType.ClearSelection() '(*)
            TXTCatgId.Text = ""  '(*)

        Catch
            Throw
        End Try
    End Function

    Public Function FnFocusToFirstCtl()
        Try

            ' Focus is set only when TXTCatgName is enabled, so a read-only screen leaves focus
            ' where it was.
            If IsChildPage Then
                If TXTCatgName.Enabled Then
                    SetFocus("TXTCatgName")
                End If
            Else
                If TXTCatgName.Enabled Then
                    SetFocus("TXTCatgName")
                End If
            End If

        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Enables or disables the non-key inputs, the link grid and its add button. The button uses
    ''' Disabled, so the flag is inverted for it.
    ''' </summary>
    Public Function FnEnableCtls(ByVal Enabled As Boolean)
        Try
            TXTCatgName.Enabled = Enabled  '(*)
            TXTCatgPurpId.Enabled = Enabled  '(*)
            TXTPrdId.Enabled = Enabled
            TXTType.Enabled = Enabled
            TXTSeqNo.Enabled = Enabled
            GRDCatgHeadLnk.Enabled = Enabled
            btnAddToGRDCatgHeadLnk.Disabled = Not Enabled
            TXTCatgId_FAS_tGLCatgHeadlnk.Enabled = Enabled
            TXTGLHeadId.Enabled = Enabled
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableBtnCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Toggles the key inputs. FnShowNonKeyFlds passes the opposite of the detail flag, so keys are
    ''' editable only while the detail fields are not.
    ''' </summary>
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        Try

            CBOPurpType.Enabled = Enabled '(*)
            TXTCatgId.Enabled = Enabled  '(*)

        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The lookup beside the key field follows the key group, and its class is reset to find or
    ''' finddisabled to match its state.
    ''' </summary>
    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        Try
            TTFTXTCatgId.Disabled = Not Enabled  '(*)
            TTFTXTCatgId.Attributes.Remove("Class")

            If Enabled Then
                TTFTXTCatgId.Attributes.Add("Class", "find")
            Else
                TTFTXTCatgId.Attributes.Add("Class", "finddisabled")
            End If

        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The lookups for the detail fields follow the detail group, each class switched between find
    ''' and finddisabled to match.
    ''' </summary>
    Public Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try
            TTFTXTCatgPurpId.Disabled = Not Enabled
            TTFTXTPrdId.Disabled = Not Enabled
            TTFTXTCatgId_FAS_tGLCatgHeadlnk.Disabled = Not Enabled
            TTFTXTGLHeadId.Disabled = Not Enabled
            TTFTXTCatgPurpId.Attributes.Remove("Class")
            TTFTXTPrdId.Attributes.Remove("Class")
            TTFTXTCatgId_FAS_tGLCatgHeadlnk.Attributes.Remove("Class")
            TTFTXTGLHeadId.Attributes.Remove("Class")

            If Enabled Then
                TTFTXTCatgPurpId.Attributes.Add("Class", "find")
                TTFTXTPrdId.Attributes.Add("Class", "find")
                TTFTXTCatgId_FAS_tGLCatgHeadlnk.Attributes.Add("Class", "find")
                TTFTXTGLHeadId.Attributes.Add("Class", "find")
            Else
                TTFTXTCatgPurpId.Attributes.Add("Class", "finddisabled")
                TTFTXTPrdId.Attributes.Add("Class", "finddisabled")
                TTFTXTCatgId_FAS_tGLCatgHeadlnk.Attributes.Add("Class", "finddisabled")
                TTFTXTGLHeadId.Attributes.Add("Class", "finddisabled")
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Empties every value in row 0 of each table without dropping tables or columns. The record
    ''' count gets 0 because that column is Int32.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            Dim rRowHead01 As DataRow
            Dim rRowGGrid As DataRow
            Dim rRowHidden01Cntl As DataRow
            Dim rRowHidden01CntlDef As DataRow
            Dim rRowOMTaskGroup As DataRow

            If Not dsFlds.Tables("FAS_tGLCatgMst").Rows.Count > 0 Then '//HEADER01
                rRowHead01 = dsFlds.Tables("FAS_tGLCatgMst").NewRow()
                dsFlds.Tables("FAS_tGLCatgMst").Rows.Add(rRowHead01)
            End If

            With dsFlds.Tables("FAS_tGLCatgMst").Rows(0) '//HEADER01
                .Item("PurpType") = ""  '(*)
                .Item("CatgId") = ""  '(*)
                .Item("CatgName") = ""  '(*)
                .Item("DCatgPurpId") = ""
                .Item("CatgPurpId") = ""  '(*)
                .Item("PrdId") = ""
                .Item("Type") = ""
                .Item("SeqNo") = ""
            End With

            If Not dsFlds.Tables("FAS_tGLCatgHeadlnk").Rows.Count > 0 Then '//GROUPGRID
                rRowGGrid = dsFlds.Tables("FAS_tGLCatgHeadlnk").NewRow()
                dsFlds.Tables("FAS_tGLCatgHeadlnk").Rows.Add(rRowGGrid)
            End If

            With dsFlds.Tables("FAS_tGLCatgHeadlnk").Rows(0) '//GROUPGRID
                .Item("DCatgId") = ""
                .Item("CatgId") = ""
                .Item("DGLHeadId") = ""
                .Item("GLHeadId") = ""
            End With

            If Not dsFlds.Tables("TBLCONTROL").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01Cntl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rRowHidden01Cntl)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("OprBrID") = ""
                .Item("CatgHeadLnk_GrdXml") = ""
                .Item("CatgHeadLnk_TotXml") = ""
                .Item("CatgHeadLnk_DelRows") = ""
                .Item("CatgHeadLnk_GridRecCnt") = 0
            End With

            If Not dsFlds.Tables("TBLCONTROLDEF").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01CntlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRowHidden01CntlDef)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
                .Item("DisableAll") = ""
            End With

            If Not dsFlds.Tables("TBLOMTASK").Rows.Count > 0 Then
                rRowOMTaskGroup = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rRowOMTaskGroup)
            End If
            Call ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Switches between key entry and detail entry. ShwNonKeyflds True enables the detail fields
    ''' and their lookups and disables the key ones; False does the reverse. On a child page the
    ''' parent-frame groups stay disabled in both modes. With IsSetFocus, focus goes to the first
    ''' control of the group just enabled.
    ''' </summary>
    Public Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)

        Try
            If IsChildPage Then
                FnEnableParentFrmCtls(False)
                FnEnableParentFrmSubCtls(False)
                FnEnableParentFrmKeyCtls(False)
                FnEnableParentFrmSubKeyCtls(False)
            Else
                FnEnableParentFrmCtls(ShwNonKeyflds)
                FnEnableParentFrmSubCtls(ShwNonKeyflds)
                FnEnableParentFrmKeyCtls(Not ShwNonKeyflds)
                FnEnableParentFrmSubKeyCtls(Not ShwNonKeyflds)
            End If
            FnEnableCtls(ShwNonKeyflds)
            FnEnableSubCtls(ShwNonKeyflds)
            FnEnableKeyCtls(Not ShwNonKeyflds)
            FnEnableSubKeyCtls(Not ShwNonKeyflds)
            If IsSetFocus Then
                If ShwNonKeyflds Then
                    FnFocusToFirstCtl()
                Else
                    FnFocusToFirstKCtl()
                End If
            End If
        Catch
            Throw
        End Try

    End Function

    Public Function FnFocusToFirstKCtl()
        Try
            ' Focus goes to CBOPurpType only when it is enabled.
            If IsChildPage Then
                If CBOPurpType.Enabled Then
                    SetFocus("CBOPurpType")
                End If
            Else
                If CBOPurpType.Enabled Then
                    SetFocus("CBOPurpType")
                End If
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' A save like FnSaveValues, except that the reply is read without StrDetXmlSchema and
    ''' FnExecuteTask is called with its default argument.
    ''' </summary>
    Public Function FnExecuteValues()
        Try

            FnAssignToDataset()
            Dim StrRtnInfo As String()

            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtnInfo = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnInfo(1), ColnEntVar, dsFlds, StrRtnErrMsg)

            FnExecuteValues = StrRtnInfo(0)

            Call FnExecuteTask()

        Catch
            Throw
        End Try
    End Function
#End Region

End Class
