Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Partial Public Class UL_IRTimeBucket_View
    Inherits System.Web.UI.Page

#Region "Page Events"
    ''' <summary>
    ''' Runs on every request. Each load returns to any stored state for this screen, checks menu
    ''' access, and sets up either a first visit or a postback. It writes the entity array and the
    ''' dataset back to the session only when it reaches the end without an early exit.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Script As String
        Dim strInput() As String
        Dim Dom As System.Xml.XmlDocument
        Dim tmpStr As String

        Try
            ' The session timeout in minutes is converted to milliseconds for setTimeout. For
            ' example, 20 minutes gives 20*60*1000 = 1,200,000.
            Script = "<script language=javascript> window.setTimeout('FnSessionEnded()'," + CStr(Session.Timeout * 60 * 1000) + ")</script>"
            RegisterStartupScript("SessionExp", Script)

            ' A missing user id also counts as empty here, because VB compares Nothing as equal to
            ' "". Either case sends the browser to the login page.
            If Session("evUsrId") = "" Then
                Dim StrScr = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrScr)
            Else
                If Not IsPostBack Then
                    FnVerifyChildPage()
                    FnInitScrSessions()
                Else
                    ' On postbacks, whether this is a child page comes back from ViewState instead
                    ' of being checked again.
                    IsChildPage = ViewState("IsChildPage")
                End If

                Session("UNQID") = Session.SessionID

                ' Any first element other than "-1" means the menu is not allowed, and the second
                ' element carries the message text.
                strInput = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString), Session("evBrId"), Session("evJobRole"), StrErrMsg)

                If Not (strInput(0) = "-1") Then
                    ' The first refusal shows the message with code "PB" and sets the flag. A
                    ' later load with the flag still set goes straight up a menu level, as does
                    ' the message-box handler.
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

                ' The screen type is taken once from the session into ViewState and the hidden
                ' field. It is then blanked so the next screen does not inherit it.
                If Not Session("evScrType") = Nothing And Not Trim(Session("evScrType")) = "" Then
                    ViewState("ScrType") = Trim(Session("evScrType"))
                    Session("evScrType") = ""
                    HdnScrType.Value = Trim(ViewState("ScrType"))
                End If

                ' The entity array must be restored before FnRtnColValue reads evOprtnTag below.
                GetEntColFrmStorage()
                ProcRefreshSessions()
                If Not IsPostBack Then

                    If Not IsChildPage Then
                        BtnParent.Visible = False
                    End If

                    BtnClose.Visible = False

                    ' Outside view mode, the dataset and entity variables start fresh, which
                    ' replaces what was just restored. In view mode, the stored dataset is kept.
                    If Not (Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1) = "V") Then
                        FnInitDataset()
                        procInitEntVar()
                    Else
                        GetDsfldsFrmSession()
                    End If

                    ProcAsgnEntValues()
                    ' The caption XML is filled with values, then kept in objOMan and in
                    ' ViewState. Postbacks read it back from ViewState in the Else branch below.
                    StrXmlCaption = FnXMLforCaption()
                    Dom = New System.Xml.XmlDocument
                    Dom.LoadXml(StrXmlCaption)
                    ProcAsgnValToCaptn(Dom)
                    StrXmlCaption = Dom.InnerXml
                    objOMan.ScrXmlCaption = StrXmlCaption
                    ViewState("StrXmlCaption") = StrXmlCaption

                    ' The schema comes from whichever dsFlds is current at this point, either new
                    ' or restored. It is kept in ViewState for the reply parsing in
                    ' FnUIEventRtnFuncs.
                    StrDetXmlSchema = dsFlds.GetXmlSchema
                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    ViewState("StrDetXmlSchema") = StrDetXmlSchema

                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "PageLoad")

                    ' The combo must be filled before any FnRetriveFromDs call, because that
                    ' method selects the stored value by FindByValue.
                    FnFillcombo(CBOCatgPurpId, "ALMBkt")

                    If Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                        ProcViewPgOpenAction()
                    End If

                    ' BtnTriggered is set before a navigation, by BtnParent_ServerClick or by the
                    ' message handler on a child page. It is consumed here once and removed.
                    If Not Session("BtnTriggered") Is Nothing Then
                        If Session("BtnTriggered") = "btnGetIt" Then
                            Session.Remove("BtnTriggered")
                            FnGetItAction()
                        ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                            Session.Remove("BtnTriggered")
                            Session.Remove("PrntIDs")
                            tmpStr = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                            ' An empty value, or a missing one, which compares equal to "", ends
                            ' the load early. That skips the session write-back at the end.
                            If tmpStr = "" Then
                                Exit Sub
                            End If
                            FnChangeColValues("evOprtnTag", tmpStr, False)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            ' Session("Dsflds") holds a temporary copy of the stored dataset while
                            ' FnExecuteTask and the toolbar action run. That copy is then put back
                            ' into dsFlds and the slot is removed.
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

                    If Not (Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1) = "V") Then
                        ' A child page shows the parent button and reloads its dataset and session
                        ' values. A top-level page shows the close button and runs a cancel when
                        ' the toolbar holds "Z" or nothing.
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
                        ' Any result other than "-1" shows the message for the first letter of the
                        ' operation tag and stops the load.
                        If Not FnPageInitFuncs() = "-1" Then
                            ViewState("IsFromPostBack") = "True"
                            FnShowMsgPage(Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1), False)
                            Exit Sub
                        End If
                        FnRetriveFromDs()
                        HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                        ViewState("DefaultOMTask") = ViewState("OMTaskGroup")
                    End If

                Else
                    ' Postback path: the caption and schema come back from ViewState, and the
                    ' entity array and dataset come back from the session.
                    StrDetXmlSchema = ViewState("StrDetXmlSchema")
                    StrXmlCaption = ViewState("StrXmlCaption")
                    objOMan.ScrXmlCaption = StrXmlCaption
                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    GetEntColFrmStorage()
                    GetDsfldsFrmSession()
                End If
                ' These writes are reached only when the load did not exit early, so state from an
                ' early exit is not stored.
                AsgnEntColintoStorage()
                AsgnDsfldsintoSession()
            End If
        Catch ex As Exception
            ' Every handler in this class ends the same way: publish the exception, put a
            ' language-specific message in the session, and redirect to the shared error page.
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim StrScript As String
        Dim StrPgName As String

        Try
            ' On a first load, the one-time hand-off keys for this screen are removed. Page_Load
            ' has already read PrntTlBarAXN earlier in the same request.
            StrPgName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                If Not Session(StrPgName + "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(StrPgName + "PrntTlBarAXN")
                End If
                If Not Session(StrPgName + "CALLED") Is Nothing Then
                    Session.Remove(StrPgName + "CALLED")
                End If
            End If

            ' FnExecuteTask(True) is skipped when a startup script under the key ExecuteTask is
            ' already registered in this response.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            If Not ViewState("OMTaskGroup") = Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"), False)
            End If
            ' fnOnProcessEnd is emitted on every response. The closing tag is built from two
            ' pieces.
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

    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' Toolbar dispatcher: the browser puts the chosen action code in ToolTxt before
            ' posting through this hidden button.
            FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch ex As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Sends this control and event to the server layer. On failure it records "True#btnHidden" so
    ''' that the message-box handler can restore focus. On success it refreshes the controls and
    ''' session values and runs any script the server returned.
    ''' </summary>
    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Dim ReturnValue As Object
        Dim StrScript As String
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ReturnValue = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If Not ReturnValue = "-1" Then
                ' The message handler splits this value at "#". "True#btnHidden" gives two parts,
                ' so focus goes to btnHidden and the flag becomes "True", which skips that
                ' handler's toolbar restore.
                ViewState("IsFromEvent") = "True" + "#" + "btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()
            ' The server can return client script in evOMSplValue, and that script is registered
            ' to run on load.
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
            ' A value of "1" resets both toolbar fields to "Z" and restores the previous toolbar
            ' state. Any other value runs the action named in ToolTxt.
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
            ' The navigation script is registered first. The flag set after it tells the next
            ' fresh load which button caused the jump.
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
    ''' Handles the answer from the message box. It decides between an override retry, a navigation
    ''' away after a refused menu, returning focus after an event, or restoring the previous toolbar
    ''' action.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Dim blnIsProcess As Boolean
        Dim btnOKPressed As String
        Dim Arr() As String
        Dim StrPGName As String

        Try
            blnIsProcess = False
            btnOKPressed = HdnErrMsgvalue.Value
            ' "Y" on a BRExceptions message retries the action with overrides allowed, using the
            ' operation tag that was saved before the attempt.
            If btnOKPressed = "Y" And Me.FnIsMsgTypeExist(UCase(ViewState("StrRtnErrMsg")), UCase("BRExceptions")) Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' Follows a menu refusal: it goes up a level and clears this screen's stored
                ' state. The next visit then starts fresh, because GetEntColFrmStorage falls back
                ' to procInitEntVar.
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
                    Arr = ViewState("IsFromEvent").Split("#")
                    ' The value was stored as "True" or "True#control". One part just copies the
                    ' flag. Two parts copy the flag and set focus to the named control.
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
                    ' After a "C" action with a Process message, "N" leads to a cancel. Any other
                    ' answer, on a page with child pages, keeps the current tag and marks the
                    ' previous action as "M".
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
                        ViewState("PreTBAction") = "Z"
                        ProcCancelAction()
                    ElseIf StrScrType = "V" And ViewState("PreTBAction") = "V" Then
                        ViewState("PreTBAction") = "Z"
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                        FnToolbarActions(ViewState("PreTBAction"), True)
                    End If

                    ' The operation tag and the toolbar are always put back to the previous
                    ' action, whichever branch ran above.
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
    ''' Drops the page's object references. Anything needed across requests was already saved in the
    ''' session or ViewState during Page_Load.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Try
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

#Region "Dataset and Controls"
    ''' <summary>
    ''' Builds an empty DETAIL dataset with five tables, each given exactly one row. The table and
    ''' column names must match those used by FnAssignToDataset, FnRetriveFromDs and FnClearDataset.
    ''' Columns are added after the row exists, so that row holds DBNull until it is written, which
    ''' is why reads go through FnChkDBNull.
    ''' </summary>
    Public Function FnInitDataset()
        Try
            Dim rRow As DataRow
            Dim rColumn As DataColumnCollection
            Dim cols As System.Type

            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"

            dsFlds.Tables.Add("FAS_tGLCatgMst") '//HEADER01
            rRow = dsFlds.Tables("FAS_tGLCatgMst").NewRow()
            dsFlds.Tables("FAS_tGLCatgMst").Rows.Add(rRow)
            rColumn = dsFlds.Tables("FAS_tGLCatgMst").Columns
            With rColumn
                .Add("CatgPurpId", Type.GetType("System.String")) '(*)
            End With

            dsFlds.Tables.Add("ALM_tTimeBktData") '//GROUPGRID
            rRow = dsFlds.Tables("ALM_tTimeBktData").NewRow()
            dsFlds.Tables("ALM_tTimeBktData").Rows.Add(rRow)
            rColumn = dsFlds.Tables("ALM_tTimeBktData").Columns
            With rColumn
                .Add("DCataID", Type.GetType("System.String")) '(*)
                .Add("CataID", Type.GetType("System.String")) '(*)
                .Add("DBrId", Type.GetType("System.String")) '(*)
                .Add("BrId", Type.GetType("System.String")) '(*)
                .Add("DPrdId", Type.GetType("System.String")) '(*)
                .Add("PrdId", Type.GetType("System.String")) '(*)
                .Add("AsOnDate", Type.GetType("System.String")) '(*)
                .Add("DTimeBktID", Type.GetType("System.String")) '(*)
                .Add("TimeBktID", Type.GetType("System.String")) '(*)
                .Add("Type", Type.GetType("System.String")) '(*)
                ' Amount is the only Double column, and the grid record count is the only Int32
                ' column. The clear routine sets both to 0 instead of "".
                .Add("Amount", Type.GetType("System.Double")) '(*)
            End With

            dsFlds.Tables.Add("TBLCONTROL") '//HIDDENDATA
            rRow = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(rRow)
            rColumn = dsFlds.Tables("TBLCONTROL").Columns
            With rColumn
                .Add("oprtnBranch", Type.GetType("System.String")) '(*)
                .Add("MnuID", Type.GetType("System.String")) '(*)
                .Add("GrdTimeBkt_GrdXml", Type.GetType("System.String"))
                .Add("GrdTimeBkt_TotXml", Type.GetType("System.String"))
                .Add("GrdTimeBkt_DelRows", Type.GetType("System.String"))
                .Add("GrdTimeBkt_GridRecCnt", Type.GetType("System.Int32"))
            End With

            dsFlds.Tables.Add("TBLCONTROLDEF") '//HIDDENDATA
            rRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRow)
            rColumn = dsFlds.Tables("TBLCONTROLDEF").Columns
            With rColumn
                .Add("HDU_PK_ID", Type.GetType("System.String")) '(*)
                .Add("URL", Type.GetType("System.String")) '(*)
                .Add("DynTlBrChange", Type.GetType("System.String")) '(*)
                .Add("DisableAll", Type.GetType("System.String")) '(*)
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
    ''' Copies control values into row 0 of each table, first adding a row where a table is empty.
    ''' DTimeBktID is not written here, so it keeps whatever the dataset already holds.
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
                .Item("CatgPurpId") = CBOCatgPurpId.SelectedItem.Value.ToString  '(*)it val
            End With

            If Not dsFlds.Tables("ALM_tTimeBktData").Rows.Count > 0 Then '//GROUPGRID
                rRowGGrid = dsFlds.Tables("ALM_tTimeBktData").NewRow()
                dsFlds.Tables("ALM_tTimeBktData").Rows.Add(rRowGGrid)
            End If

            With dsFlds.Tables("ALM_tTimeBktData").Rows(0) '//GROUPGRID
                .Item("DCataID") = DTXTCataID.Text.ToString '(*)
                .Item("CataID") = TXTCataID.Text.ToString '(*)
                .Item("DBrId") = DTXTBrId.Text.ToString '(*)
                .Item("BrId") = TXTBrId.Text.ToString '(*)
                .Item("DPrdId") = DTXTPrdId.Text.ToString '(*)
                .Item("PrdId") = TXTPrdId.Text.ToString '(*)
                .Item("AsOnDate") = TXTAsOnDate.Text.ToString '(*)
                .Item("TimeBktID") = VLBTimeBktID.Text.ToString '(*)
                .Item("Type") = VLBType.Text.ToString '(*)
                ' Val reads the leading number, so "12.5x" gives 12.5 and an empty or non-numeric
                ' text gives 0.
                .Item("Amount") = Val(VLBAmount.Text) '(*)
            End With

            If Not dsFlds.Tables("TBLCONTROL").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01Cntl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rRowHidden01Cntl)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("oprtnBranch") = HDNoprtnBranch.Value.ToString '(*)
                .Item("MnuID") = HDNMnuID.Value.ToString '(*)
                ' The grid's state goes to the server as XML strings, a list of deleted rows and a
                ' record count.
                .Item("GrdTimeBkt_GrdXml") = GRDGrdTimeBkt.GetGridXml
                .Item("GrdTimeBkt_TotXml") = GRDGrdTimeBkt.GetTotXml
                .Item("GrdTimeBkt_DelRows") = GRDGrdTimeBkt.GetDelRows
                .Item("GrdTimeBkt_GridRecCnt") = GRDGrdTimeBkt.GetRecCnt
            End With

            If Not dsFlds.Tables("TBLCONTROLDEF").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01CntlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRowHidden01CntlDef)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString '(*)
                .Item("URL") = HDN_URL.Value.ToString '(*)
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString '(*)
                .Item("DisableAll") = HDNDisableAll.Value.ToString '(*)
            End With

            If Not dsFlds.Tables("TBLOMTASK").Rows.Count > 0 Then
                rRowOMTaskGroup = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rRowOMTaskGroup)
            End If
            ' The OM task table is cleared before sending. FnRetriveFromDs later reads the tasks
            ' the server returned.
            Call ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reverse of FnAssignToDataset: it fills the status bar from entity variables, then fills
    ''' every control from row 0 of each table, adding a row where needed.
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
                CBOCatgPurpId.ClearSelection()
                ' FindByValue returns Nothing for a value not in the list. The stored CatgPurpId
                ' must therefore be one of the values FnFillcombo loaded.
                CBOCatgPurpId.Items.FindByValue(FnChkDBNull(.Item("CatgPurpId"), "String")).Selected = True '(*)
            End With

            If Not dsFlds.Tables("ALM_tTimeBktData").Rows.Count > 0 Then '//GROUPGRID
                rRowGGrid = dsFlds.Tables("ALM_tTimeBktData").NewRow()
                dsFlds.Tables("ALM_tTimeBktData").Rows.Add(rRowGGrid)
            End If

            With dsFlds.Tables("ALM_tTimeBktData").Rows(0) '//GROUPGRID
                DTXTCataID.Text = FnChkDBNull(.Item("DCataID"), "String") '(*)
                TXTCataID.Text = FnChkDBNull(.Item("CataID"), "String") '(*)
                DTXTBrId.Text = FnChkDBNull(.Item("DBrId"), "String") '(*)
                TXTBrId.Text = FnChkDBNull(.Item("BrId"), "String") '(*)
                DTXTPrdId.Text = FnChkDBNull(.Item("DPrdId"), "String") '(*)
                TXTPrdId.Text = FnChkDBNull(.Item("PrdId"), "String") '(*)
                TXTAsOnDate.Text = FnChkDBNull(.Item("AsOnDate"), "String") '(*)
                VLBTimeBktID.Text = FnChkDBNull(.Item("TimeBktID"), "String") '(*)
                VLBType.Text = FnChkDBNull(.Item("Type"), "String") '(*)
                VLBAmount.Text = FnChkDBNull(.Item("Amount"), "Double") '(*)
            End With

            If Not dsFlds.Tables("TBLCONTROL").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01Cntl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rRowHidden01Cntl)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                HDNoprtnBranch.Value = FnChkDBNull(.Item("oprtnBranch"), "String") '(*)
                HDNMnuID.Value = FnChkDBNull(.Item("MnuID"), "String") '(*)
                GRDGrdTimeBkt.GetGridXml = FnChkDBNull(.Item("GrdTimeBkt_GrdXml"), "String")
                GRDGrdTimeBkt.GetTotXml = FnChkDBNull(.Item("GrdTimeBkt_TotXml"), "String")
                GRDGrdTimeBkt.GetDelRows = FnChkDBNull(.Item("GrdTimeBkt_DelRows"), "String")
                GRDGrdTimeBkt.GetRecCnt = FnChkDBNull(.Item("GrdTimeBkt_GridRecCnt"), "Int32")
            End With

            If Not dsFlds.Tables("TBLCONTROLDEF").Rows.Count > 0 Then '//HIDDENDATA
                rRowHidden01CntlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRowHidden01CntlDef)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0) '//HIDDENDATA
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String") '(*)
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String") '(*)
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String") '(*)
                HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String") '(*)
            End With

            If Not dsFlds.Tables("TBLOMTASK").Rows.Count > 0 Then
                rRowOMTaskGroup = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rRowOMTaskGroup)
            End If
            ' FnGetOMTaskGroup is passed the whole dataset, after the task table has been given a
            ' row if it was empty.
            Call FnGetOMTaskGroup(dsFlds)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The body is empty, so calling it changes nothing.
    ''' </summary>
    Public Function FnClearParentFrmCtls()
        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Clears only the non-key inputs and the grid. Key fields are cleared separately by
    ''' FnClearKeyCtls, so a caller can keep the key while blanking the body.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            GRDGrdTimeBkt.ClearGrid()
            VLBTimeBktID.Text = ""  '(*)
            VLBType.Text = ""  '(*)
            VLBAmount.Text = ""  '(*)
            HDN_HDU_PK_ID.Value = ""  '(*)
            HDN_URL.Value = ""  '(*)
            HdnDynTlBrChange.Value = ""  '(*)
            HDNDisableAll.Value = ""  '(*)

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
    ''' Clears the key inputs, including the D-prefixed text boxes that the enable routines do not
    ''' toggle.
    ''' </summary>
    Public Function FnClearKeyCtls()
        Try

            CBOCatgPurpId.ClearSelection() '(*)
            DTXTCataID.Text = ""  '(*)
            TXTCataID.Text = ""  '(*)
            DTXTBrId.Text = ""  '(*)
            TXTBrId.Text = ""  '(*)
            DTXTPrdId.Text = ""  '(*)
            TXTPrdId.Text = ""  '(*)
            TXTAsOnDate.Text = ""  '(*)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Focus goes to VLBAmount whether or not this is a child page, and only when that control is
    ''' enabled.
    ''' </summary>
    Public Function FnFocusToFirstCtl()
        Try

            If IsChildPage Then
                If VLBAmount.Enabled Then
                    SetFocus("VLBAmount")
                End If
            Else
                If VLBAmount.Enabled Then
                    SetFocus("VLBAmount")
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

    Public Function FnEnableCtls(ByVal Enabled As Boolean)
        Try
            ' HTML controls use Disabled, so their value is the opposite of Enabled.
            GRDGrdTimeBkt.Enabled = Enabled
            btnAddToGRDGrdTimeBkt.Disabled = Not Enabled
            VLBTimeBktID.Enabled = Enabled  '(*)
            VLBType.Enabled = Enabled  '(*)
            VLBAmount.Enabled = Enabled  '(*)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The body is empty, so the calls from the Get actions have no effect here.
    ''' </summary>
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
    ''' Toggles only the editable key inputs. The D-prefixed boxes filled by FnRetriveFromDs stay as
    ''' they are.
    ''' </summary>
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        Try

            CBOCatgPurpId.Enabled = Enabled '(*)'
            TXTCataID.Enabled = Enabled  '(*)
            TXTBrId.Enabled = Enabled  '(*)
            TXTPrdId.Enabled = Enabled  '(*)
            TXTAsOnDate.Enabled = Enabled  '(*)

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

    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        Try
            ' The find buttons follow the key fields. The class is removed before it is added, so
            ' each button ends with exactly "find" or "finddisabled".
            TTFTXTCataID.Disabled = Not Enabled  '(*)
            TTFTXTPrdId.Disabled = Not Enabled  '(*)
            TTFTXTBrId.Disabled = Not Enabled  '(*)
            TTFTXTAsOnDate.Disabled = Not Enabled  '(*)
            TTFTXTCataID.Attributes.Remove("Class")
            TTFTXTPrdId.Attributes.Remove("Class")
            TTFTXTBrId.Attributes.Remove("Class")
            TTFTXTAsOnDate.Attributes.Remove("Class")

            If Enabled Then
                TTFTXTCataID.Attributes.Add("Class", "find")
                TTFTXTPrdId.Attributes.Add("Class", "find")
                TTFTXTBrId.Attributes.Add("Class", "find")
                TTFTXTAsOnDate.Attributes.Add("Class", "find")
            Else
                TTFTXTCataID.Attributes.Add("Class", "finddisabled")
                TTFTXTPrdId.Attributes.Add("Class", "finddisabled")
                TTFTXTBrId.Attributes.Add("Class", "finddisabled")
                TTFTXTAsOnDate.Attributes.Add("Class", "finddisabled")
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

    Public Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try


        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Blanks row 0 of each table with "" and 0 instead of DBNull, adding a row where needed, and
    ''' clears the task table.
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
                .Item("CatgPurpId") = ""  '(*)
            End With

            If Not dsFlds.Tables("ALM_tTimeBktData").Rows.Count > 0 Then '//GROUPGRID
                rRowGGrid = dsFlds.Tables("ALM_tTimeBktData").NewRow()
                dsFlds.Tables("ALM_tTimeBktData").Rows.Add(rRowGGrid)
            End If

            With dsFlds.Tables("ALM_tTimeBktData").Rows(0) '//GROUPGRID
                .Item("DCataID") = ""  '(*)
                .Item("CataID") = ""  '(*)
                .Item("DBrId") = ""  '(*)
                .Item("BrId") = ""  '(*)
                .Item("DPrdId") = ""  '(*)
                .Item("PrdId") = ""  '(*)
                .Item("AsOnDate") = ""  '(*)
                .Item("DTimeBktID") = ""  '(*)
                .Item("TimeBktID") = ""  '(*)
                .Item("Type") = ""  '(*)
                .Item("Amount") = 0  '(*)
            End With

            If Not dsFlds.Tables("TBLCONTROL").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01Cntl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rRowHidden01Cntl)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("oprtnBranch") = ""  '(*)
                .Item("MnuID") = ""  '(*)
                .Item("GrdTimeBkt_GrdXml") = ""
                .Item("GrdTimeBkt_TotXml") = ""
                .Item("GrdTimeBkt_DelRows") = ""
                .Item("GrdTimeBkt_GridRecCnt") = 0
            End With

            If Not dsFlds.Tables("TBLCONTROLDEF").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01CntlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRowHidden01CntlDef)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""  '(*)
                .Item("URL") = ""  '(*)
                .Item("DynTlBrChange") = ""  '(*)
                .Item("DisableAll") = ""  '(*)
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
    ''' Key and non-key controls are always set to opposite states. On a child page, the parent-form
    ''' controls stay disabled. For example, True on a top-level page enables the body, locks the
    ''' key and focuses VLBAmount.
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

    ''' <summary>
    ''' Focuses the first key control, and only when it is enabled.
    ''' </summary>
    Public Function FnFocusToFirstKCtl()

        Try
            If IsChildPage Then
                If CBOCatgPurpId.Enabled Then
                    SetFocus("CBOCatgPurpId")
                End If
            Else
                If CBOCatgPurpId.Enabled Then
                    SetFocus("CBOCatgPurpId")
                End If
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Send sequence: copy the controls into dsFlds, stamp evDateTime, and send the entity
    ''' variables and dataset as XML with the override flag. The reply's second element is then
    ''' parsed back into both. The first element is returned, and callers treat "-1" as success.
    ''' </summary>
    Public Function FnExecuteValues()
        Try

            FnAssignToDataset()
            Dim StrRtnInfo As String()

            ' The timestamp is the date in the global format, two spaces, then the time of day.
            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtnInfo = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnInfo(1), ColnEntVar, dsFlds, StrRtnErrMsg)

            FnExecuteValues = StrRtnInfo(0)

            Call FnExecuteTask()

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same round trip as FnExecuteValues. ProcPrintAction then reads the report URL from the
    ''' dataset returned here.
    ''' </summary>
    Public Function FnPrintValues()
        Try

            FnAssignToDataset()
            Dim StrRtnInfo As String()

            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtnInfo = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnInfo(1), ColnEntVar, dsFlds, StrRtnErrMsg)

            FnPrintValues = StrRtnInfo(0)
            Call FnExecuteTask()

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Like FnExecuteValues, but it names the control and event for the server. It parses the reply
    ''' using the schema captured on first load.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            Dim AryTmp() As String
            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            AryTmp = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(AryTmp(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            FnUIEventRtnFuncs = AryTmp(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

End Class
