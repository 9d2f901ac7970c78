Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Partial Public Class UL_TimeBucketEnt_Add
    Inherits System.Web.UI.Page

#Region "Page Events"
    ''' <summary>
    ''' Runs on every request in a fixed order: it registers the session-expiry script, checks for a
    ''' logged-in user, validates menu access, takes the one-shot screen type, restores the entity
    ''' collection, then either builds the screen (first load) or restores cached schema and caption
    ''' (postback). It ends by writing the entity collection and dataset back to storage. Any early
    ''' Exit Sub in between also skips those final storage writes.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Script As String
        Dim strInput() As String
        Dim Dom As System.Xml.XmlDocument
        Dim tmpStr As String

        Try
            ' Session.Timeout is in minutes, and setTimeout needs milliseconds. A 20-minute
            ' timeout gives 20 * 60 * 1000 = 1200000, so FnSessionEnded fires in the browser just
            ' as the server session would lapse.
            Script = "<script language=javascript> window.setTimeout('FnSessionEnded()'," + CStr(Session.Timeout * 60 * 1000) + ")</script>"
            RegisterStartupScript("SessionExp", Script)

            ' An empty evUsrId means nobody is logged in. Only the client-side redirect to the
            ' login page is registered, and none of the screen setup below runs.
            If Session("evUsrId") = "" Then
                Dim StrScr = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrScr)
            Else
                ' IsChildPage is an ordinary field and is lost between requests. The first load
                ' derives it from the query string and stores it in ViewState, and postbacks read
                ' it back from there.
                If Not IsPostBack Then
                    FnVerifyChildPage()
                    FnInitScrSessions()
                Else
                    IsChildPage = ViewState("IsChildPage")
                End If

                Session("UNQID") = Session.SessionID

                ' The access check is given the session id, user, the page value taken from the
                ' hidden query-string field, a timestamp built as the configured date format plus
                ' two spaces plus the time of day, and the branch and job role. Element 0 of the
                ' result equal to "-1" is treated as a pass. Any other value is a rejection whose
                ' message is element 1.
                strInput = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString), Session("evBrId"), Session("evJobRole"), StrErrMsg)

                ' On a rejection, IsFromPostBack works as a two-step switch. The first rejection
                ' sets it to "True" and shows the message. A later request that is still rejected
                ' while the flag is "True" goes straight up through ProcBtnUp.
                ' btnHdnErrMsg_ServerClick also reads the flag and resets it to "False".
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

                ' The screen type is passed in through the session and consumed once. It is copied
                ' into ViewState and the hidden field, then the session entry is blanked, so a
                ' later page load does not pick it up again.
                If Not Session("evScrType") = Nothing And Not Trim(Session("evScrType")) = "" Then
                    ViewState("ScrType") = Trim(Session("evScrType"))
                    Session("evScrType") = ""
                    HdnScrType.Value = Trim(ViewState("ScrType"))
                End If

                ' The entity collection has to be restored before anything reads it through
                ' FnRtnColValue, including the operation-tag checks below.
                GetEntColFrmStorage()
                ProcRefreshSessions()
                If Not IsPostBack Then

                    If Not IsChildPage Then
                        BtnParent.Visible = False
                    End If

                    BtnClose.Visible = False

                    ' An operation tag starting with "V" reuses the dataset held in session
                    ' instead of building a fresh one. Every other tag rebuilds the empty dataset
                    ' and initializes the entity variables.
                    If Not (Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1) = "V") Then
                        FnInitDataset()
                        procInitEntVar()
                    Else
                        GetDsfldsFrmSession()
                    End If

                    ProcAsgnEntValues()
                    ' The caption XML is adjusted through ProcAsgnValToCaptn and cached both on
                    ' objOMan and in ViewState. Postbacks then restore it without rebuilding it.
                    StrXmlCaption = FnXMLforCaption()
                    Dom = New System.Xml.XmlDocument
                    Dom.LoadXml(StrXmlCaption)
                    ProcAsgnValToCaptn(Dom)
                    StrXmlCaption = Dom.InnerXml
                    objOMan.ScrXmlCaption = StrXmlCaption
                    ViewState("StrXmlCaption") = StrXmlCaption

                    ' The schema is captured only after dsFlds exists in its final shape.
                    ' FuncGetXMLString later uses it to read the server's reply back into the
                    ' dataset.
                    StrDetXmlSchema = dsFlds.GetXmlSchema
                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    ViewState("StrDetXmlSchema") = StrDetXmlSchema

                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "PageLoad")

                    FnFillcombo(CBOPurpose, "ALMBkt")

                    If Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                        ProcViewPgOpenAction()
                    End If

                    ' BtnTriggered is a one-shot flag left in session by an earlier request, for
                    ' example by BtnParent_ServerClick or btnHdnErrMsg_ServerClick. It is removed
                    ' before acting so the action runs only once.
                    If Not Session("BtnTriggered") Is Nothing Then
                        If Session("BtnTriggered") = "btnGetIt" Then
                            Session.Remove("BtnTriggered")
                            FnGetItAction()
                        ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                            Session.Remove("BtnTriggered")
                            Session.Remove("PrntIDs")
                            ' The parent's toolbar action is kept under a key prefixed with this
                            ' page's name. When it is empty, Page_Load exits here, so the
                            ' remaining setup and the storage writes at the end do not run for
                            ' this request.
                            tmpStr = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                            If tmpStr = "" Then
                                Exit Sub
                            End If
                            FnChangeColValues("evOprtnTag", tmpStr, False)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            ' The page-scoped dataset is copied into the shared "Dsflds" entry for
                            ' the task and toolbar calls in between. It is then taken back into
                            ' dsFlds and the shared entry removed, which is why FnRetriveFromDs
                            ' runs a second time.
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

                    ' Outside view mode, a child page shows the parent button and rebuilds its
                    ' dataset from the parent's action. A standalone page shows the close button
                    ' and cancels when the toolbar holds "Z" or nothing.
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
                        ' FnPageInitFuncs returns "-1" on success. On anything else, the message
                        ' page is shown for the first letter of the operation tag, and
                        ' IsFromPostBack is set so dismissing the message goes up.
                        If Not FnPageInitFuncs() = "-1" Then
                            ViewState("IsFromPostBack") = "True"
                            FnShowMsgPage(Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1), False)
                            Exit Sub
                        End If
                        FnRetriveFromDs()
                        ' The current toolbar action is stored before a "#" so FnRecModifyStatus
                        ' can compare it later. For example, ToolTxt "M" and a hidden value "abc"
                        ' give "M#abc".
                        HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                        ViewState("DefaultOMTask") = ViewState("OMTaskGroup")
                    End If

                Else
                    ' Postbacks skip the build above and restore the schema and caption that the
                    ' first load cached in ViewState.
                    StrDetXmlSchema = ViewState("StrDetXmlSchema")
                    StrXmlCaption = ViewState("StrXmlCaption")
                    objOMan.ScrXmlCaption = StrXmlCaption
                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    GetEntColFrmStorage()
                    GetDsfldsFrmSession()
                End If
                ' Reached on every request that did not exit early. The entity collection and
                ' dataset as they stand now are written back for the next request.
                AsgnEntColintoStorage()
                AsgnDsfldsintoSession()
            End If
        Catch ex As Exception
            ' Every handler in this page reports errors the same way: publish the exception, put a
            ' user message in session, and redirect to the shared error page.
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after all event handlers. On a first load it clears the parent-action and CALLED keys
    ''' that Page_Load and FnGetItAction have already consumed. It then makes sure the execute-task,
    ''' OM task group and process-end scripts are registered.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim StrScript As String
        Dim StrPgName As String

        Try
            StrPgName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                If Not Session(StrPgName + "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(StrPgName + "PrntTlBarAXN")
                End If
                If Not Session(StrPgName + "CALLED") Is Nothing Then
                    Session.Remove(StrPgName + "CALLED")
                End If
            End If

            ' FnExecuteTask(True) runs only when nothing has registered a startup script under
            ' "ExecuteTask" earlier in this request.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            ' The OM task group script lives in ViewState and is registered again on every render.
            ' Control states it set therefore survive postbacks that do not recompute it.
            If Not ViewState("OMTaskGroup") = Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"), False)
            End If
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
    ''' The client writes a toolbar action code into ToolTxt and clicks this hidden button. The
    ''' trimmed code drives FnToolbarActions.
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
    ''' FnUIEventRtnFuncs returns "-1" on success. On failure, IsFromEvent is set to
    ''' "True#btnHidden", which btnHdnErrMsg_ServerClick uses to put focus back on this button. The
    ''' OM task group from dsFlds is also applied. On success, controls are refreshed, session
    ''' values from evOMSessionValue are assigned, and any script in evOMSplValue is registered.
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

    ''' <summary>
    ''' HdnErrMsgvalue equal to "1" resets both the current and previous toolbar actions to "Z" and
    ''' reverts the toolbar. Any other value passes the trimmed action to FnGHUToolBarAction.
    ''' </summary>
    Private Sub btnGHUHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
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

    ''' <summary>
    ''' ProcBtnUp runs before the flag is set. The flag is read on the next load by Page_Load, which
    ''' then restores the parent's action.
    ''' </summary>
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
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
    ''' Handles the reply to a message dialog, which the client puts into HdnErrMsgvalue. A "Y" to a
    ''' BRExceptions message turns on override and reruns the previous toolbar action. Otherwise it
    ''' either goes up (after a rejection flagged by IsFromPostBack) or restores the toolbar to its
    ''' state before the failed action.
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
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' This flag was set by Page_Load after a failed access check or page
                ' initialization. The page goes up, a child page leaves "BtnUp" for its parent,
                ' and the page-scoped entity collection and dataset entries are cleared.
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
                If Not IsNothing(ViewState("IsFromEvent")) Then
                    ' For "True#btnHidden" the split gives two parts, so IsFromEvent becomes
                    ' "True" and focus goes to btnHidden. A value with three or more parts matches
                    ' no case and stays unchanged, so it is not "True" and the restore path below
                    ' runs.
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
                If ViewState("IsFromEvent") <> "True" Then
                    ' Only for action "C" with a Process message. "N" cancels the record. Any
                    ' other reply on a page with a child page remembers the current operation tag
                    ' and makes "M" the action to return to.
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

                    If blnIsProcess Then
                        ' PreTBAction is set to "Z" before ProcCancelAction, so the lines that
                        ' follow restore the toolbar and operation tag to "Z" rather than the
                        ' failed action.
                        ViewState("PreTBAction") = "Z"
                        ProcCancelAction()
                    End If

                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)

                    ToolTxt.Value = ViewState("PreTBAction")
                    ' Passing True restores the dynamic-toolbar value saved in ViewState when its
                    ' prefix matches the action just restored into ToolTxt.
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
    ''' Releases the page's fields at the end of each request. None of them are read again after
    ''' this point in the request.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Try
            ActionTag = Nothing
            objErr = Nothing
            objTdll = Nothing
            objEncoder = Nothing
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

#Region "Dataset"
    ''' <summary>
    ''' Builds the empty "DETAIL" dataset with four tables: the time bucket record, control data,
    ''' control definitions, and OM task instructions. Each table gets exactly one row before its
    ''' columns are added, and the added columns hold DBNull in that row. DataSetName becomes the
    ''' root element of the schema taken in Page_Load.
    ''' </summary>
    Public Function FnInitDataset()
        Try
            Dim drowALM_tTimeBktEnt As DataRow
            Dim drowTBLCONTROL As DataRow
            Dim drowTBLCONTROLDEF As DataRow
            Dim drowTBLOMTASK As DataRow

            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"

            dsFlds.Tables.Add("ALM_tTimeBktEnt")
            drowALM_tTimeBktEnt = dsFlds.Tables("ALM_tTimeBktEnt").NewRow()
            dsFlds.Tables("ALM_tTimeBktEnt").Rows.Add(drowALM_tTimeBktEnt)
            With dsFlds.Tables("ALM_tTimeBktEnt").Columns
                .Add("TimeBktID", Type.GetType("System.String"))
                .Add("Purpose", Type.GetType("System.String"))
                .Add("LowerLmtYrs", Type.GetType("System.Double"))
                .Add("UpperLmtYrs", Type.GetType("System.Double"))
                .Add("LowerLmtMns", Type.GetType("System.Double"))
                .Add("UpperLmtMns", Type.GetType("System.Double"))
                .Add("LowerLmtDays", Type.GetType("System.Double"))
                .Add("UpperLmtDays", Type.GetType("System.Double"))
                .Add("Description", Type.GetType("System.String"))
                .Add("SeqNo", Type.GetType("System.Double"))
            End With

            dsFlds.Tables.Add("TBLCONTROL")
            drowTBLCONTROL = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(drowTBLCONTROL)
            With dsFlds.Tables("TBLCONTROL").Columns
                .Add("OprBrID", Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLCONTROLDEF")
            drowTBLCONTROLDEF = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowTBLCONTROLDEF)
            With dsFlds.Tables("TBLCONTROLDEF").Columns
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLOMTASK")
            drowTBLOMTASK = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(drowTBLOMTASK)
            With dsFlds.Tables("TBLOMTASK").Columns
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Screen Functions"
    ''' <summary>
    ''' DBNull becomes "" for the type name "String" and 0 for the listed numeric names, matched
    ''' case-insensitively. Line breaks are then removed and the result trimmed. The return value is
    ''' always text: a DBNull Double yields "0", and " a" &amp; vbCrLf &amp; "b " yields "ab".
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
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnVerifyChildPage()
        Try
            ' A missing CHILD value or "NO" means standalone, and "YES" means child. Any other
            ' value leaves IsChildPage as it was, and that value is what gets stored.
            If Request.QueryString("CHILD") Is Nothing Then
                IsChildPage = False
            ElseIf Request.QueryString("CHILD") = "YES" Then
                IsChildPage = True
            ElseIf Request.QueryString("CHILD") = "NO" Then
                IsChildPage = False
            End If
            ViewState("IsChildPage") = IsChildPage
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Acts only when both the parent action and the CALLED key string are in session. The
    ''' operation tag takes the parent's action, and the key fields are filled from the CALLED
    ''' string.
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
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds one client call per TBLOMTASK row with a non-empty CTLID, with the flags lowercased
    ''' and the calls separated by CRLF. A row with CTLID "TXTA" and ENABLE "True" gives
    ''' FnTaskGroupsProp('TXTA','true','','','',''). When several rows name a focus control, the
    ''' last one wins.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim strTempOM As String
            Dim inCnt As Integer
            Dim CtlId, strFocusCtl As String
            Dim CtlVisible, CtlEnabled, CtlReadOnly, ClrCtls As String
            Dim CtlRowHide As String

            For inCnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(inCnt)
                    CtlId = Trim(FnChkDBNull(.Item("CTLID"), "String"))
                    CtlEnabled = LCase(Trim(FnChkDBNull(.Item("ENABLE"), "String")))
                    CtlVisible = LCase(Trim(FnChkDBNull(.Item("VISIBLE"), "String")))
                    CtlReadOnly = LCase(Trim(FnChkDBNull(.Item("READONLY"), "String")))
                    CtlRowHide = LCase(Trim(FnChkDBNull(.Item("ROWHIDE"), "String")))
                    ClrCtls = LCase(Trim(FnChkDBNull(.Item("CLEARCTL"), "String")))
                    strFocusCtl = Trim(FnChkDBNull(.Item("FOCUSTOCTRL"), "String"))

                    If CtlId <> "" Then
                        strTempOM = strTempOM + "FnTaskGroupsProp('" & CtlId & "','" & CtlEnabled & "','" & CtlVisible & "','" & CtlReadOnly & "','" & CtlRowHide & "','" & ClrCtls & "')" + vbCrLf
                        If strFocusCtl <> "" Then
                            ViewState("FocusToCtrl") = strFocusCtl
                        End If
                    End If
                End With
            Next

            ' With no qualifying row, strTempOM is still Nothing. VB string comparison treats that
            ' as equal to "", so FnGetOMTaskGroup registers nothing.
            Return strTempOM
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The script is cached in ViewState so Page_PreRender can register it again. The second
    ''' argument to ProcRegStartOMTask tells it whether a script under "OMTask" is already
    ''' registered in this request.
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
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Looks for the DETAIL/Table entry whose PageCtlName equals StrName and replaces the text of
    ''' its first PageCtlCaption. ResValue is returned only when a caption was actually replaced;
    ''' otherwise strCaptn comes back unchanged. A ResValue of "" compares equal to Nothing, so it
    ''' is skipped.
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
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' evOMSessionValue holds comma-separated name|value pairs. "A|1,B|2" sets Session("A") to "1"
    ''' and Session("B") to "2". Empty entries and pairs with an empty name are skipped.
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
                            Session(strSessionFldnVal(0)) = strSessionFldnVal(1)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Return Split(Value, Splitter)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Moves the dynamic-toolbar value between the hidden field and ViewState. Without the flag, a
    ''' hidden value whose prefix differs from ToolTxt is parked in ViewState and cleared. With the
    ''' flag, a parked value whose prefix equals ToolTxt is put back. For example, "M#x" is parked
    ''' while ToolTxt is "A" and restored once ToolTxt is "M" again.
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
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Stamps evDateTime, then asks objOMan for the list named by strPurpose. The request is the
    ''' entity collection and dataset serialized to XML, and the reply is read into a dataset. The
    ''' list is rebuilt under a "&lt;Select&gt;" entry with an empty value. The first column is the
    ''' text, and the second column is the value when present, otherwise the text again. The earlier
    ''' selection is re-selected by value if it still exists.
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
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' KeyWords is split on StrSeperator. Part 3 is the time bucket id and part 2 the toolbar
    ''' action. "C" keeps ToolTxt at "C" but runs action "M". An empty action becomes "Z". Fewer
    ''' than three parts set ToolTxt to "Z" without running any toolbar action.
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
                        TXTTimeBktID.Text = SesSplitArr(3).ToString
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
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies the parent page's action into both the toolbar and the operation tag, then loads the
    ''' controls into the dataset.
    ''' </summary>
    Public Function FnRetSessionVar()
        Try
            ToolTxt.Value = Session("ParentPgAction")
            FnChangeColValues("evOprtnTag", ToolTxt.Value, False)
            FnAssignToDataset()
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Om Functions"
    ''' <summary>
    ''' Every OM function here follows one pattern. Controls go into the dataset, the time is
    ''' stamped, and the entity collection and dataset are sent as XML. Element 1 of the reply is
    ''' read back into the collection, dataset and error message using the cached schema. Element 0
    ''' is returned, and FnExecuteTask(False) runs. This one sends the request to FnSetToDB with the
    ''' override flag.
    ''' </summary>
    Public Function FnSaveValues()
        Try
            Dim StrRtn(1) As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtn = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnSaveValues = StrRtn(0)
            FnExecuteTask(False)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sends the request to FnFetchFrmDB with the same pattern as FnSaveValues. The result is read
    ''' back into the controls' dataset and element 0 is returned.
    ''' </summary>
    Public Function FnRetValues() As String
        Try
            Dim StrRtn(1) As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtn = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnRetValues = StrRtn(0)
            FnExecuteTask(False)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The request is built exactly as in FnRetValues. Any difference in what comes back can only
    ''' come from what the entity collection already holds, such as evOprtnTag.
    ''' </summary>
    Public Function FnGetUnauthorised() As String
        Try
            Dim StrRtn(1) As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtn = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetUnauthorised = StrRtn(0)
            FnExecuteTask(False)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same request and call as FnRetValues. The entity collection set up by the caller is all that
    ''' distinguishes a history fetch.
    ''' </summary>
    Public Function FnGetHistoryValues() As String
        Try
            Dim StrRtn(1) As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtn = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetHistoryValues = StrRtn(0)
            FnExecuteTask(False)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same request and call as FnRetValues. The entity collection set up by the caller is all that
    ''' distinguishes a draft fetch.
    ''' </summary>
    Public Function FnGetDraftValues() As String
        Try
            Dim StrRtn(1) As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtn = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetDraftValues = StrRtn(0)
            FnExecuteTask(False)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sends the request to FnDeleteFrmDB with the override flag. The reply is read back in the
    ''' same way as in the other OM functions.
    ''' </summary>
    Public Function FnDeleteValues() As String
        Try
            Dim StrRtn(1) As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtn = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnDeleteValues = StrRtn(0)
            FnExecuteTask(False)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

End Class
