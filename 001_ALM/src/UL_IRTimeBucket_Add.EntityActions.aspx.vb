Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.xml
Imports Microsoft.VisualBasic
Imports THEMEPROCBS



Partial Public Class UL_IRTimeBucket_Add
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Rebuilds the page's entity-variable array from scratch, using ReDim without Preserve, so any
    ''' earlier contents are discarded. It holds 24 slots, indexes 0 to 23. Each slot is a
    ''' Collection that stores the value under the key "INNERTEXT" and the variable's name under the
    ''' key "NAME". Callers can therefore look up either part by key rather than by position.
    ''' </summary>
    Private Sub procInitEntVar()
        Try


            ReDim ColnEntVar(23)

            ColnEntVar(0) = New Collection
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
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
            ' Slots 4, 5 and 14 come from positions 1, 2 and 4 of the hidden page string, not from
            ' Session. In ProcBtnUp those positions carry the menu id, screen id and access
            ' rights, so these values follow the page that was opened.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection
            ' The operation tag starts as the literal "Z". The blank slots that follow start as
            ' empty strings; only their names are filled here.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection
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
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection
            ' The ASP.NET session id serves as the generated unique id, so it stays the same for
            ' every request in one browser session.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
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
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME")

            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evModifiedBy", "NAME")

            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedDate", "NAME")

        Catch

            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Looks up the parent menu entry and registers a client script that calls FnLinkUp with that
    ''' entry's address. The hidden page string is rewritten only for the time needed to build the
    ''' link, and is then restored.
    ''' </summary>
    Private Sub ProcBtnUp()
        Dim dsMenu As DataSet
        Dim dRow As DataRow
        Dim strUpMnu As String
        Dim strRcrdLink, strMenuStr, strMnuType As String

        Try

            dsMenu = New DataSet
            ' The first argument joins the screen id, the user id and the current time of day, so
            ' it differs on each call. The menu id, user and job role identify whose parent menu
            ' is wanted.
            dsMenu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            If dsMenu.Tables.Count > 0 Then
                ' Reads only the first row of the first table; any further rows are ignored.
                dRow = dsMenu.Tables(0).Rows(0)
                ' Keeps this page's own hidden string so it can be put back below. Session keys
                ' and entity variables elsewhere read positions 1 and 2 of that string, and they
                ' would otherwise pick up the parent menu's ids.
                strMenuStr = HdnPageQryStrVal.Value

                ' Builds "MId|ScrId|MenuPath|AccessRights", the layout that FnRetPageHdnVal
                ' positions 1 to 4 are read from. For example, a row with 12, S1, Home>Rates and
                ' RW gives "12|S1|Home>Rates|RW".
                HdnPageQryStrVal.Value = Trim(FnChkDBNull(dRow("MId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dRow("ScrId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dRow("MenuPath"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dRow("AccessRights"), "String"))

                strRcrdLink = Trim(FnChkDBNull(dRow("link"), "String"))
                strMnuType = Trim(FnChkDBNull(dRow("MnuType"), "String"))
                ' A menu of type "M" is linked as it is. Any other type gets the query string
                ' appended; with the example row, "x.aspx" becomes
                ' "x.aspx?ACR=RW&MID=12&SCR=S1&MPT=Home>Rates".
                If strMnuType = "M" Then
                    strUpMnu = strRcrdLink
                Else


                    strUpMnu = strRcrdLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = strMenuStr
                dRow = Nothing
                Dim strFunc As String = "<SCRIPT language='javascript'>" &
                      "FnLinkUp('" & strUpMnu & "')" &
                      "</SCRIPT>"
                ' The key "UpMenu" identifies this script block. A second registration under the
                ' same key in one request is not added again.
                Page.RegisterStartupScript("UpMenu", strFunc)
            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as ProcBtnUp, but takes the target from FnGetTopMenuDetl and registers under
    ''' the key "CloseMenu". Closing therefore goes to the top menu entry through the same FnLinkUp
    ''' client call.
    ''' </summary>
    Private Sub ProcBtnClose()
        Dim dsMenu As DataSet
        Dim dRow As DataRow
        Dim strUpMnu As String
        Dim strRcrdLink, strMenuStr, strMnuType As String

        Try

            dsMenu = New DataSet
            dsMenu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            If dsMenu.Tables.Count > 0 Then
                dRow = dsMenu.Tables(0).Rows(0)
                strMenuStr = HdnPageQryStrVal.Value

                HdnPageQryStrVal.Value = Trim(FnChkDBNull(dRow("MId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dRow("ScrId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dRow("MenuPath"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dRow("AccessRights"), "String"))

                strRcrdLink = Trim(FnChkDBNull(dRow("link"), "String"))
                strMnuType = Trim(FnChkDBNull(dRow("MnuType"), "String"))
                If strMnuType = "M" Then
                    strUpMnu = strRcrdLink
                Else


                    strUpMnu = strRcrdLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = strMenuStr
                dRow = Nothing
                Dim strFunc As String = "<SCRIPT language='javascript'>" &
                      "FnLinkUp('" & strUpMnu & "')" &
                      "</SCRIPT>"
                Page.RegisterStartupScript("CloseMenu", strFunc)
            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves the entity-variable array in Session under the screen id followed by "EntColl". Each
    ''' screen gets its own key, so two screens open in one session do not overwrite each other.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim strEntColSesNme As String

            strEntColSesNme = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(strEntColSesNme & "EntColl") Is Nothing Then
                Session.Add(strEntColSesNme & "EntColl", ColnEntVar)
            Else
                Session(strEntColSesNme & "EntColl") = ColnEntVar
            End If

        Catch

            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Reloads the entity-variable array for this screen from Session. If nothing has been stored
    ''' yet, it builds a fresh array with procInitEntVar instead, so ColnEntVar is always filled
    ''' when this returns without error.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Try
            Dim strEntColSesNme As String

            strEntColSesNme = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(strEntColSesNme & "EntColl") IsNot Nothing Then
                ' The stored object must be a Collection array, as written by
                ' AsgnEntColintoStorage; anything else makes CType throw.
                ColnEntVar = CType(Session(strEntColSesNme & "EntColl"), Collection())
            Else
                procInitEntVar()
            End If

        Catch

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves the field-definition DataSet under the screen id followed by "Dsflds", using the same
    ''' per-screen key scheme as the entity collection.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim strDsfldsSesNme As String

            strDsfldsSesNme = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(strDsfldsSesNme & "Dsflds") Is Nothing Then
                Session.Add(strDsfldsSesNme & "Dsflds", dsFlds)
            Else
                Session(strDsfldsSesNme & "Dsflds") = dsFlds
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' If nothing is stored for this screen, dsFlds is left as it was. Callers that read its
    ''' tables, such as ProcPrintAction, need it loaded beforehand.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim strDsfldsSesNme As String

            strDsfldsSesNme = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(strDsfldsSesNme & "Dsflds") IsNot Nothing Then
                dsFlds = CType(Session(strDsfldsSesNme & "Dsflds"), DataSet)
            End If

        Catch

            Throw
        End Try
    End Sub

    Private Sub ProcRefreshSessions()
        Try
            ' The browser language wins whenever the session holds any value for it. The branch
            ' default language is used only when that entry is Nothing.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If

            tdBusDt.InnerText = Session("evBusnsDt")
            sbDatePnl.InnerText = Now.Date
            FnRecModifyStatus(False)
            ' The screen type comes from the SCRTYP query-string value on every call, not from the
            ' hidden page string.
            StrScrType = Request.QueryString("SCRTYP")

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnEntValues()
        Try

            ' Copies the menu and screen ids into their own hidden fields and shows the menu path,
            ' all taken from positions 1 to 3 of the hidden page string.
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"

        Catch

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Every action handler below treats the string "-1" from its worker function as success. Any
    ''' other result shows the text held in ToolTxt and stops. Saving a draft, on success, reloads
    ''' the fields, prefixes the toolbar state with ToolTxt plus "#", sets both clear flags, and
    ''' shows the "F" message.
    ''' </summary>
    Private Sub ProcDraftAction()
        Dim strRes As Object

        Try

            strRes = FnSaveValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                ' The newest toolbar value goes in front of the existing one. For example, ToolTxt
                ' "AP" and a previous "F" give "AP#F".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("F", True)

            End If


        Catch

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Exit Try skips the rest of the block, and nothing follows End Try, so a failed lookup
    ''' returns right after its message. On success, the fields are reloaded with both clear flags
    ''' False, non-key fields are shown with arguments (False, True), buttons are enabled and focus
    ''' moves to txtGetIt.
    ''' </summary>
    Private Sub ProcGetHistoryAction()
        Dim strRes As Object

        Try

            strRes = FnGetHistoryValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Try
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(False, True)
            FnEnableBtnCtls(True)
            SetFocus("txtGetIt")

        Catch

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same flow as the history lookup, except that non-key fields are shown with (True,
    ''' True) and focus is not moved.
    ''' </summary>
    Private Sub ProcGetDraftAction()
        Dim strRes As Object

        Try

            strRes = FnGetDraftValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Try
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)


        Catch

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the history and draft lookups, this also disables the key and sub-key controls and
    ''' passes (False, False) to FnShowNonKeyFlds, so the fetched record's identifying fields cannot
    ''' be changed.
    ''' </summary>
    Private Sub ProcGetUnauthorised()
        Dim strRes As Object
        Try

            strRes = FnGetUnauthorised()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Try
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(False, False)
            FnEnableKeyCtls(False)
            FnEnableSubKeyCtls(False)
            FnEnableBtnCtls(True)
            SetFocus("txtGetIt")

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Approval, reject and confirm all save through FnSaveValues and follow the draft flow. They
    ''' differ only in the message code passed on success: "AP", "R" and "CN".
    ''' </summary>
    Private Sub ProcApprovalAction()
        Dim strRes As Object
        Try
            strRes = FnSaveValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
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

    Private Sub ProcRejectAction()
        Dim strRes As Object
        Try
            strRes = FnSaveValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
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

    Private Sub ProcConfirmAction()
        Dim strRes As Object


        Try
            strRes = FnSaveValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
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

    ''' <summary>
    ''' Execution does not reload fields, change the toolbar state or set the clear flags. On
    ''' success it only sets HdnErrMsgTxt to "-1" and shows the "E" message.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Dim strRes As Object


        Try

            strRes = FnExecuteValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Try

            End If

            HdnErrMsgTxt.Value = "-1"
            Call FnShowMsgPage("E", True)


        Catch

            Throw
        End Try
    End Sub

    Private Sub ProcPrintAction()
        Dim strRes As Object
        Dim drFind As DataRow
        Try
            strRes = FnPrintValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Try
            End If
            ' The report address is read from the URL column in the first row of TBLCONTROLDEF in
            ' dsFlds, so that table must exist and have at least one row.
            drFind = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            ProcGenerateRpt(CStr(drFind("URL")))
            drFind = Nothing
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the save actions, deletion leaves the ClrKeyFlds and ClrNonKeyFlds view-state flags
    ''' untouched. On success it reloads the fields, updates the toolbar and shows the "D" message.
    ''' </summary>
    Private Sub ProcDeleteAction()
        Dim strRes As Object


        Try

            strRes = FnDeleteValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)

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


End Class
