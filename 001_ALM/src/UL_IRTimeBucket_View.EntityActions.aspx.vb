Imports System.Data
Imports System.Data.SqlClient
Imports TTDateClass

Partial Public Class UL_IRTimeBucket_View
    Inherits System.Web.UI.Page

#Region "Event Declaration"

    ''' <summary>
    ''' Builds the entity-variable array that travels with every server call. Each slot is a
    ''' Collection holding a value under the key "INNERTEXT" and the variable name under the key
    ''' "NAME". FnRtnColValue and FnChangeColValues are later called with these NAME strings. Values
    ''' come from the session, from fields of the page hidden value, from the session id, or are
    ''' fixed text that later calls fill in.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ' ReDim without Preserve discards any earlier contents and creates slots 0 to 23,
            ' which is 24 entries. A new entity variable needs this bound raised as well as a new
            ' block below.
            ReDim ColnEntVar(23)

            ColnEntVar(0) = New Collection
            ColnEntVar(0).Add(Session.Item("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")

            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session.Item("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")

            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session.Item("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")

            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session.Item("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New Collection
            ' Field 1 of the pipe-separated page value is the menu id. ProcBtnUp builds that value
            ' in the order MId|ScrId|MenuPath|AccessRights, so field 2 is the screen id and field
            ' 4 is the access rights.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection
            ' The operation tag starts as "Z". Page_Load tests its first character against "V" to
            ' choose between the view-mode path and the normal path.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection
            ' Blank entries are placeholders that later calls to FnChangeColValues or server
            ' replies fill in.
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")

            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")

            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session.Item("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")

            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session.Item("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")

            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session.Item("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")

            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session.Item("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")

            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session.Item("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")

            ColnEntVar(14) = New Collection
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session.Item("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session.Item("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection
            ' The ASP.NET session id is used as the unique id for this user's requests.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New Collection
            ColnEntVar(18).Add("", "INNERTEXT")
            ColnEntVar(18).Add("evOMSplValue", "NAME")

            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSessionValue", "NAME")

            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add(Session.Item("evCmpName"), "INNERTEXT")
            ColnEntVar(20).Add("evCmpName", "NAME")

            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add("", "INNERTEXT")
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME")

            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evModifiedBy", "NAME")

            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedDate", "NAME")

        Catch
            ' The bare Throw rethrows with the original stack. The event handlers that reach this
            ' method publish the error and redirect to the error page.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Navigates to the parent menu entry. It asks ObjOmMgr for the up-menu row, builds the target
    ''' URL from that row and emits a client script that performs the jump. The first argument to
    ''' FnGetUpMenuDetl joins the screen id, the user id and the time of day into one string. Only
    ''' row 0 of table 0 is read, so the result must hold at least one row whenever a table is
    ''' returned.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim DsMenu As New DataSet
            Dim DrMenu As DataRow
            Dim StrLink As String
            Dim lnkCap As String
            Dim strMnuType As String
            DsMenu = ObjOmMgr.FnGetUpMenuDetl(CType(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session.Item("evUsrId"), Session.Item("evJobRole"))
            If DsMenu.Tables.Count > 0 Then
                DrMenu = DsMenu.Tables(0).Rows(0)

                '***Add the page parameters into the Stack
                Dim StrAppend As String
                ' The current page value is saved here. The hidden field is then refilled from the
                ' menu row so that FnRetPageHdnVal reads the target's fields. It is restored
                ' below, because leaving it changed would make the rest of this request use the
                ' target screen's ids.
                StrAppend = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = Trim(FnChkDBNull(DrMenu.Item("MId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(DrMenu.Item("ScrId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(DrMenu.Item("MenuPath"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(DrMenu.Item("AccessRights"), "String"))

                StrLink = Trim(FnChkDBNull(DrMenu.Item("link"), "String"))
                strMnuType = Trim(FnChkDBNull(DrMenu.Item("MnuType"), "String"))
                ' Menu type "M" uses the link as given. Any other type gets the target's fields
                ' appended. For example, a row with MId 10, ScrId S1, MenuPath P and AccessRights
                ' R gives link?ACR=R&MID=10&SCR=S1&MPT=P.
                If strMnuType = "M" Then
                    lnkCap = StrLink
                Else
                    lnkCap = StrLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = StrAppend
                DrMenu = Nothing
                Dim StrScr As String
                ' The jump happens in the browser: FnLinkUp runs once the response loads, so the
                ' server code after this point still completes.
                StrScr = "<SCRIPT language='javascript'>" & "FnLinkUp('" & lnkCap & "')" & "</SCRIPT>"
                RegisterStartupScript("UpMenu", StrScr)
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Works the same way as ProcBtnUp, but uses the top-menu lookup from FnGetTopMenuDetl. The
    ''' script is registered under its own key "CloseMenu", so it does not collide with "UpMenu" in
    ''' the same response.
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim DsMenu As New DataSet
            Dim DrMenu As DataRow
            Dim StrLink As String
            Dim lnkCap As String
            Dim strMnuType As String

            DsMenu = ObjOmMgr.FnGetTopMenuDetl(CType(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session.Item("evUsrId"), Session.Item("evJobRole"))

            If DsMenu.Tables.Count > 0 Then
                DrMenu = DsMenu.Tables(0).Rows(0)

                '***Add the page parameters into the Stack
                Dim StrAppend As String
                StrAppend = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = Trim(FnChkDBNull(DrMenu.Item("MId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(DrMenu.Item("ScrId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(DrMenu.Item("MenuPath"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(DrMenu.Item("AccessRights"), "String"))


                StrLink = Trim(FnChkDBNull(DrMenu.Item("link"), "String"))
                strMnuType = Trim(FnChkDBNull(DrMenu.Item("MnuType"), "String"))
                If strMnuType = "M" Then
                    lnkCap = StrLink
                Else
                    lnkCap = StrLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                HdnPageQryStrVal.Value = StrAppend
                DrMenu = Nothing
                Dim StrScr As String
                StrScr = "<SCRIPT language='javascript'>" & "FnLinkUp('" & lnkCap & "')" & "</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrScr)
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Sub
#End Region
#Region "\\ SUBROUTINES SECTIONS \\"
    'SUBROUTINE TO STORE ENTITY VARIABLES VALUES IN SESSION COLLECTION
    '*****************************************************************
    Private Sub AsgnEntColintoStorage()
        ' Saves the entity-variable array under a session key made of the screen id plus
        ' "EntColl". Scoping the key by screen keeps the state of different screens in the same
        ' session apart. Both branches end with the key holding ColnEntVar.
        Try
            Dim strPageCd As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(strPageCd + "EntColl") Is Nothing Then
                Session.Add(strPageCd + "EntColl", ColnEntVar)
            Else
                Session.Item(strPageCd + "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub
    'SUBROUTINE TO GET ENTITY VARIABLES VALUES FROM SESSION COLLECTION
    '*****************************************************************
    Private Sub GetEntColFrmStorage()
        ' Reloads the entity-variable array for this screen. If nothing is stored, for example on
        ' a first visit or after btnHdnErrMsg_ServerClick set the key to Nothing, it falls back to
        ' a fresh procInitEntVar.
        Try
            Dim strPageCd As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(strPageCd + "EntColl") IsNot Nothing Then
                ColnEntVar = Session.Item(strPageCd + "EntColl")
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub
    'SUBROUTINE TO STORE UIXML COLLECTION IN SESSION
    '***********************************************
    Private Sub AsgnDsfldsintoSession()
        ' Stores the page dataset dsFlds under the screen id plus "Dsflds". Page_Load calls this
        ' at the end of each completed load.
        Try
            Dim strPageCd As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strPageCd + "Dsflds") Is Nothing Then
                Session.Add(strPageCd + "Dsflds", dsFlds)
            Else
                Session.Item(strPageCd + "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub
    'SUBROUTINE TO GET UIXML FROM SESSION
    '************************************
    Private Sub GetDsfldsFrmSession()
        ' Unlike GetEntColFrmStorage, this has no fallback. When nothing is stored, dsFlds keeps
        ' whatever value it already had in this request.
        Try
            Dim strPageCd As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session.Item(strPageCd + "Dsflds") IsNot Nothing Then
                dsFlds = Session.Item(strPageCd + "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub

    'SUBROUTINE TO REFRESH SESSIONS
    '******************************
    Private Sub ProcRefreshSessions()
        ' The user's browser language is preferred, and the branch default language is used only
        ' when no browser language is stored. The SCRTYP query value read here is what
        ' btnHdnErrMsg_ServerClick compares with "V".
        Try
            If Not IsNothing(Session.Item("evUsrBrwLang")) Then
                strlang = Session.Item("evUsrBrwLang")
            Else
                strlang = Session.Item("evBrDefLangId")
            End If
            tdBusDt.InnerText = CType(Session.Item("evBusnsDt"), String)
            sbDatePnl.InnerText = Now.Date
            FnRecModifyStatus(False)
            StrScrType = Request.QueryString("SCRTYP")
        Catch
            Throw
        End Try
    End Sub


    'SUBROUTINE TO POPULATE GLOBAL USER CONTROLS(HDN,DISPLAY) WITH
    'ENTITY VALUES, CALLED WHILE PAGE LOAD 

    Private Sub ProcAsgnEntValues()
        ' Fills the header and status-bar labels. The menu id, screen id and menu path come from
        ' fields 1, 2 and 3 of the page hidden value, and the rest comes from session values.
        Try
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            tdBankName.InnerText = Session.Item("evBnkName") & "-" & Session.Item("evBrName")
            LBLCmpName.Text = Session.Item("evCmpName")
            tdPrdDesc.InnerText = Session.Item("evPrdDesc")
            sbUsrPnl.InnerText = Session.Item("evUsrId") & "[" & Session.Item("evJobRole") & "]"

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Shared result pattern: a return of "-1" means success, and anything else shows the message
    ''' for the current toolbar code. On success the controls are refilled from the reply dataset,
    ''' the key and non-key clear flags are set, and the message page is shown with code "F".
    ''' </summary>
    Private Sub ProcDraftAction()
        Try
            Dim strResult
            strResult = FnSaveValues()
            If strResult <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                ' Prepends the toolbar code to the change history. For example, code "F" and an
                ' existing value of "A#" give "F#A#".
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState.Item("ClrKeyFlds") = True
                ViewState.Item("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("F", True)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads history values without clearing any fields. FnShowNonKeyFlds(False, True) enables the
    ''' key controls and disables the non-key ones. The later SetFocus call then moves focus to
    ''' txtGetIt, because the last SetFocus in a request is the one applied.
    ''' </summary>
    Private Sub ProcGetHistoryAction()
        Try
            Dim strResult
            strResult = FnGetHistoryValues()
            If strResult <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState.Item("ClrKeyFlds") = False
                ViewState.Item("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(False, True)
                FnEnableBtnCtls(True)
                SetFocus("txtGetIt")
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads a saved draft. FnShowNonKeyFlds(True, True) enables the non-key fields, locks the key
    ''' fields and focuses the first non-key control.
    ''' </summary>
    Private Sub ProcGetDraftAction()
        Try
            Dim strResult
            strResult = FnGetDraftValues()

            If strResult <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState.Item("ClrKeyFlds") = False
                ViewState.Item("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(True, True)
                FnEnableBtnCtls(True)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Shows an unauthorised record read-only. FnShowNonKeyFlds(False, False) enables the key
    ''' controls, and the two calls after it disable them again. The order matters: with those calls
    ''' moved before it, the key fields would remain editable.
    ''' </summary>
    Private Sub ProcGetUnauthorised()
        Try
            Dim strResult
            strResult = FnGetUnauthorised()
            If strResult <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState.Item("ClrKeyFlds") = False
                ViewState.Item("ClrNonKeyFlds") = False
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

    ''' <summary>
    ''' Same flow as ProcDraftAction, but the success message code is "AP".
    ''' </summary>
    Private Sub ProcApprovalAction()
        Try
            Dim strResult
            strResult = FnSaveValues()
            If strResult <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState.Item("ClrKeyFlds") = True
                ViewState.Item("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("AP", True)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ProcDraftAction, but the success message code is "R".
    ''' </summary>
    Private Sub ProcRejectAction()
        Try
            Dim strResult
            strResult = FnSaveValues()
            If strResult <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState.Item("ClrKeyFlds") = True
                ViewState.Item("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("R", True)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ProcDraftAction, but the success message code is "CN".
    ''' </summary>
    Private Sub ProcConfirmAction()
        Try
            Dim strResult
            strResult = FnSaveValues()
            If strResult <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState.Item("ClrKeyFlds") = True
                ViewState.Item("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("CN", True)

            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' On success this only shows the "E" message. The controls are not refilled from the reply,
    ''' unlike the save actions.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim strResult
            strResult = FnExecuteValues()
            If strResult <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("E", True)

            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' On success the report URL is read from row 0 of TBLCONTROLDEF. FnPrintValues fills that row
    ''' from HDN_URL and then replaces it with the server reply, so the report runs against the
    ''' returned URL.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try
            Dim strResult
            strResult = FnPrintValues()
            If strResult <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else

                Dim drCTLD As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)

                'Run Report
                ProcGenerateRpt(drCTLD("URL"))

                drCTLD = Nothing
                FnFocusToFirstCtl()

            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' On success the controls are refilled and the "D" message is shown. No clear flags are set
    ''' here, unlike the save actions.
    ''' </summary>
    Private Sub ProcDeleteAction()
        Try
            Dim strResult
            strResult = FnDeleteValues()
            If strResult <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else 'case for delete success decided by database 
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("D", True)
            End If

        Catch
            Throw
        End Try
    End Sub
#End Region

End Class
