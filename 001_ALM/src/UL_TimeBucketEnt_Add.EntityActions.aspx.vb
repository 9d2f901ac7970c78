Imports System.Web.HttpContext
Imports System.Web.HttpRequest
Imports System.Web.HttpApplication
Imports System.Web.HttpApplicationState
Imports System.Net.UdpClient
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls

Imports System.Data
Imports System.Math
Imports System.String
Imports Microsoft.VisualBasic
Imports TTDateWeb

Partial Public Class UL_TimeBucketEnt_Add
    Inherits System.Web.UI.Page

#Region "Procedures"
    '/**********************************************************************************************
    '*Procedure Name : procInitEntVar
    '*Purpose        : This Procedure is used to initializing Entity Variable Values 
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub procInitEntVar()
        Try
            ' ReDim gives 24 slots, indices 0 to 23. Each slot gets a Collection holding two keyed
            ' items: the value under "INNERTEXT" and the entity variable name under "NAME". Adding
            ' a new entry means raising the bound here as well.
            ReDim ColnEntVar(23)
            ColnEntVar(0) = New Collection
            ' Collection keys must be unique within one collection, so each slot holds one
            ' INNERTEXT and one NAME item. Adding either key twice to the same slot throws an
            ' ArgumentException.
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ' The NAME strings are the names passed to FnRtnColValue and FnChangeColValues
            ' elsewhere in this class, such as evTaskName, evRecStatus and evDateTime, so a rename
            ' here must be matched there.
            ColnEntVar(0).Add("evUsrId", "NAME")

            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")

            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")

            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New Collection
            ' HdnPageQryStrVal holds fields joined by "|" in the order ProcBtnUp builds them: MId,
            ' ScrId, MenuPath, AccessRights. Going by that order, position 1 is the menu id, 2 the
            ' screen id, 3 the menu path and 4 the access rights.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection
            ' evOprtnTag starts as the fixed value "Z" rather than a session value, so it is the
            ' same for every user when the entries are first built.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection
            ' The blank entries, such as evRecStatus, evTaskName and the three modified entries,
            ' start empty. FnExecuteTask emits no script while evTaskName is still empty.
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")

            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")

            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")

            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")

            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")

            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")

            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")


            ColnEntVar(14) = New Collection
            ' Access rights come from position 4 of the page value, the same field ProcBtnUp sends
            ' as ACR.
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New Collection
            ' This session value is only a starting point. Each server round trip overwrites
            ' evDateTime through FnChangeColValues before the entries are sent.
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")


            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection
            ' SessionID is the same for every request in one session, so evGenUniqueID identifies
            ' the session, not a single request.
            ColnEntVar(17).Add(Session.SessionID(), "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New Collection
            ColnEntVar(18).Add("", "INNERTEXT")
            ColnEntVar(18).Add("evOMSplValue", "NAME")

            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSessionValue", "NAME")

            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(20).Add("evCmpName", "NAME")

            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add("", "INNERTEXT")
            ' These three modified entries, with evRecStatus, are what FnRetriveFromDs shows in
            ' the status cells.
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME")

            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evModifiedBy", "NAME")

            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedDate", "NAME")
        Catch
            ' A bare Catch followed by Throw rethrows the same exception with its stack intact, so
            ' any failure here reaches the caller unchanged.
            Throw
        End Try
    End Sub

    '/**********************************************************************************************
    '*Procedure Name : ProcBtnUp
    '*Purpose        : This Procedure is used in UpLink Action to navigate the control in Up Hierarchy 
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcBtnUp()
        Dim dsUpMenu As DataSet
        Dim lastUpLink As String
        Dim strMnuType As String
        Dim CompleteString As String
        Dim OrgHdnPageMenuVal As String
        Dim ErrString As String
        Try
            dsUpMenu = New DataSet
            ' The first argument joins screen id, user id and time of day with no separator. For
            ' screen "S1" and user "U1" at 14:05:09.1234567 it is "S1U114:05:09.1234567". The
            ' other arguments are menu id, user id and job role.
            dsUpMenu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            ' With no table in the result, nothing is registered and the page stays as it is.
            ' Rows(0) needs the first table to have a row; an empty table throws, and the
            ' exception reaches the caller.
            If dsUpMenu.Tables.Count > 0 Then
                Dim dr As DataRow
                dr = dsUpMenu.Tables(0).Rows(0)
                ' The page value is saved and then rebuilt from the returned row in the same
                ' MId|ScrId|MenuPath|AccessRights order. This lets FnRetPageHdnVal read the
                ' target's fields with the usual positions. It is restored afterwards.
                OrgHdnPageMenuVal = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String").Trim + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String").Trim + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String").Trim + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String").Trim
                lastUpLink = FnChkDBNull(dr("link"), "String").Trim
                strMnuType = FnChkDBNull(dr("MnuType"), "String").Trim
                ' Menu type "M" uses the bare link. Any other type appends the target's fields.
                ' For example, link "X.aspx" with rights "A", menu "10", screen "20" and path "P"
                ' gives "X.aspx?ACR=A&MID=10&SCR=20&MPT=P".
                If strMnuType = "M" Then
                    CompleteString = lastUpLink
                Else
                    CompleteString = lastUpLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                ' The value is restored before the script is built, so the rest of this request
                ' still sees this page's own menu values.
                HdnPageQryStrVal.Value = OrgHdnPageMenuVal
                dr = Nothing
                ' The link is placed inside single quotes as the argument of the client function
                ' FnLinkUp.
                ErrString = "<SCRIPT language='javascript'>FnLinkUp('" & CompleteString & "')</SCRIPT>"
                ' RegisterStartupScript keeps only the first script for a given key. "UpMenu"
                ' differs from the "CloseMenu" key used by ProcBtnClose.
                RegisterStartupScript("UpMenu", ErrString)

            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
    '*Procedure Name : ProcBtnClose
    '*Purpose        : This Procedure is used in Top Link Action to navigate the control in Top Hierarchy 
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcBtnClose()
        Dim dsTopMenu As DataSet
        Dim lastTopLink As String
        Dim strMnuType As String
        Dim CompleteString As String
        Dim OrgHdnPageMenuVal As String
        Dim ErrString As String
        Try
            dsTopMenu = New DataSet
            ' Same flow as ProcBtnUp, but the row comes from FnGetTopMenuDetl, called with the
            ' same four arguments.
            dsTopMenu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsTopMenu.Tables.Count > 0 Then
                Dim dr As DataRow
                ' As in ProcBtnUp, an empty first table makes Rows(0) throw.
                dr = dsTopMenu.Tables(0).Rows(0)
                OrgHdnPageMenuVal = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String").Trim + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String").Trim + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String").Trim + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String").Trim
                lastTopLink = FnChkDBNull(dr("link"), "String").Trim
                strMnuType = FnChkDBNull(dr("MnuType"), "String").Trim
                ' The link is built the same way: bare for type "M", and with ACR, MID, SCR and
                ' MPT appended for any other type.
                If strMnuType = "M" Then
                    CompleteString = lastTopLink
                Else
                    CompleteString = lastTopLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = OrgHdnPageMenuVal
                dr = Nothing
                ' The top link is also sent through FnLinkUp, the same client function the up link
                ' uses.
                ErrString = "<SCRIPT language='javascript'>FnLinkUp('" & CompleteString & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", ErrString)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '/**********************************************************************************************
    '*Procedure Name : AsgnEntColintoStorage
    '*Purpose        : This Procedure is used in to assign Collection Values in storage
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub AsgnEntColintoStorage()

        Try
            Dim strScrId As String
            ' The session key is the screen id plus "EntColl". Screen "20" stores under
            ' "20EntColl", so each screen keeps its own entity values within one session.
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If (Session(strScrId & "EntColl") Is Nothing) Then
                ' Add is used only when the key is absent. Otherwise the existing entry is
                ' replaced.
                Session.Add(strScrId & "EntColl", ColnEntVar)
            Else
                Session(strScrId & "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
    '*Procedure Name : GetEntColFrmStorage
    '*Purpose        : This Procedure is used to get Collection Values from storage
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub GetEntColFrmStorage()
        Try
            Dim strScrId As String
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' When nothing is stored for this screen, procInitEntVar rebuilds the entries from the
            ' session. A stored value that is not a Collection array makes CType throw.
            If Not Session(strScrId & "EntColl") Is Nothing Then
                ColnEntVar = CType(Session(strScrId & "EntColl"), Collection())
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
    '*Procedure Name : AsgnDsfldsintoSession
    '*Purpose        : This Procedure is used to assign Collection Values to storage
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub AsgnDsfldsintoSession()

        Try
            Dim strScrId As String
            ' The dataset is stored under the screen id plus "Dsflds", apart from the "EntColl"
            ' key, so the dataset and the entity values are kept and read separately.
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If (Session(strScrId & "Dsflds") Is Nothing) Then
                Session.Add(strScrId & "Dsflds", dsFlds)
            Else
                Session(strScrId & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
    '*Procedure Name : GetDsfldsFrmSession
    '*Purpose        : This Procedure is used to get Collection Values from storage
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub GetDsfldsFrmSession()
        Try
            Dim strScrId As String
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Unlike GetEntColFrmStorage, there is no fallback here. With nothing stored, dsFlds
            ' keeps whatever it already holds.
            If Not Session(strScrId & "Dsflds") Is Nothing Then
                dsFlds = CType(Session(strScrId & "Dsflds"), DataSet)
            End If
        Catch
            Throw
        End Try
    End Sub

    '/**********************************************************************************************
    '*Procedure Name : ProcRefreshSessions
    '*Purpose        : This Procedure is used to refresh the Session Values
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcRefreshSessions()
        Try
            ' The browser language takes priority. The branch default language is used only when
            ' the session holds no browser language.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = CType(Session("evUsrBrwLang"), String)
            Else
                strlang = CType(Session("evBrDefLangId"), String)
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            ' Assigning a Date to a String uses VB's conversion, which leaves out a midnight time,
            ' so only today's date shows.
            sbDatePnl.InnerText = Now.Date
            FnRecModifyStatus(False)
        Catch
            Throw
        End Try
    End Sub

    '/**********************************************************************************************
    '*Procedure Name : ProcAsgnEntValues
    '*Purpose        : This Procedure is used to display Entity values
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcAsgnEntValues()
        Try
            ' Positions 1 and 2 of the page value go to hidden fields, and position 3, the menu
            ' path, is shown as text.
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            ' Bank and branch names are joined with a hyphen. The user panel shows the user id
            ' followed by the job role in square brackets.
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch
            Throw
        End Try
    End Sub

    '/**********************************************************************************************
    '*Procedure Name : ProcDraftAction
    '*Purpose        : This Procedure is used to control in Proceed State 
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcDraftAction()
        Try
            Dim ErrChk As Object
            ' ErrChk is an Object compared with the string "-1", which counts as success. Any
            ' other value shows the message for ToolTxt with False and leaves the controls as they
            ' were.
            ErrChk = FnSaveValues()
            If ErrChk <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                ' On success, the reply already loaded into dsFlds is copied back to the controls
                ' before the message shows.
                FnRetriveFromDs()
                ' ToolTxt and a "#" are put in front of the previous value, so tool text "T" with
                ' an old value "X" gives "T#X". Repeated successes keep adding to the front until
                ' FnClearCtls empties the field.
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ' Both clear flags are set True after a save-type action, while the Get actions
                ' set them False.
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                ' Each action passes its own code to FnShowMsgPage with True: "F" here, and "AP",
                ' "R", "CN", "E" and "D" in the others.
                FnShowMsgPage("F", True)
            End If
        Catch
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
    '*Procedure Name : ProcGetHistoryAction
    '*Purpose        : This Procedure is used to control in Proceed State 
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcGetHistoryAction()
        Try
            Dim ErrChk As Object
            ' Uses the same success test as the save actions, but the values come from
            ' FnGetHistoryValues and the fields are not flagged for clearing.
            ErrChk = FnGetHistoryValues()
            If ErrChk <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
                ' Details are disabled and the key is enabled, with focus on the key. The SetFocus
                ' call after it replaces that focus, since the page keeps only the last control
                ' set.
                FnShowNonKeyFlds(False, True)
                FnEnableBtnCtls(True)
                SetFocus("txtGetIt")
            End If

        Catch
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
   '*Procedure Name : ProcGetDraftAction
    '*Purpose        : This Procedure is used to control in Retrival State 
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcGetDraftAction()
        Try
            Dim ErrChk As Object
            ' Draft retrieval enables the detail controls and disables the key, so the loaded
            ' draft can be edited.
            ErrChk = FnGetDraftValues()
            If ErrChk <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(True, True)
                FnEnableBtnCtls(True)
            End If
        Catch
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
    '*Procedure Name : ProcGetUnauthorised
    '*Purpose        : This Procedure is used to control in Retrieval State (Unauthorized)
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcGetUnauthorised()
        Try
            Dim ErrChk As Object
            ErrChk = FnGetUnauthorised()

            If ErrChk <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
                ' FnShowNonKeyFlds(False, False) enables the key group and sets no focus. The two
                ' calls after it disable the key group again, so key and detail controls all end
                ' disabled.
                FnShowNonKeyFlds(False, False)
                FnEnableKeyCtls(False)
                FnEnableSubKeyCtls(False)
                FnEnableBtnCtls(True)
                SetFocus("txtGetIt")
            End If
        Catch
            Throw
        End Try
    End Sub

    '/**********************************************************************************************
    '*Procedure Name : ProcApprovalAction
    '*Purpose        : This Procedure is used to control in Save state
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcApprovalAction()
        Try
            Dim ErrChk As Object
            ' Approval uses the same FnSaveValues call and success path as ProcDraftAction; only
            ' the message code differs.
            ErrChk = FnSaveValues()
            If ErrChk <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("AP", True)
            End If
        Catch
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
    '*Procedure Name : ProcRejectAction
    '*Purpose        : This Procedure is used to control in Reject state
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcRejectAction()
        Try
            Dim ErrChk As Object
            ' Reject follows the same save path and ends with code "R".
            ErrChk = FnSaveValues()
            If ErrChk <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("R", True)
            End If
        Catch
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
    '*Procedure Name : ProcConfirmAction
    '*Purpose        : This Procedure is used to control in Confirm state
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcConfirmAction()
        Try
            Dim ErrChk As Object
            ' Confirm follows the same save path and ends with code "CN".
            ErrChk = FnSaveValues()
            If ErrChk <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("CN", True)
            End If
        Catch
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
    '*Procedure Name : ProcExecuteAction
    '*Purpose        : This Procedure is used to control in Execute state
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcExecuteAction()
        Try
            Dim ErrChk As Object
            ' FnExecuteValues fills the dataset from the page, sends it and loads the reply. The
            ' controls are not refreshed here, and the clear flags stay as they were.
            ErrChk = FnExecuteValues()
            If ErrChk <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("E", True)
            End If
        Catch
            Throw
        End Try
    End Sub
    '/**********************************************************************************************
    '*Procedure Name : ProcPrintAction
    '*Purpose        : This Procedure is used to control in Print state
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcPrintAction()
        Try
            Dim ErrChk As Object
            Dim dr As DataRow
            ' FnPrintValues makes the same round trip as execute, so its reply is loaded into
            ' dsFlds before the URL is read.
            ErrChk = FnPrintValues()
            If ErrChk <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                ' The URL is read with CType rather than FnChkDBNull, so row 0 must exist and its
                ' URL must not be DBNull.
                dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(CType(dr("URL"), String))
                dr = Nothing
                ' Focus returns to the first detail control, but only if that control is enabled.
                FnFocusToFirstCtl()
            End If
        Catch
            Throw
        End Try
    End Sub

    '/**********************************************************************************************
    '*Procedure Name : ProcDeleteAction
    '*Purpose        : This Procedure is used to control in Delete state
    '*Created Date   : 11/01/2004
    '************************************************************************************************/
    Private Sub ProcDeleteAction()
        Try
            Dim ErrChk As Object
            ' Delete refreshes the controls from the reply and shows code "D", but leaves the
            ' ClrKeyFlds and ClrNonKeyFlds values as they were.
            ErrChk = FnDeleteValues()
            If ErrChk <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("D", True)
            End If
        Catch
            Throw
        End Try

    End Sub
#End Region

End Class
