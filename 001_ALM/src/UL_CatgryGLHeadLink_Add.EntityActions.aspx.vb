Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web

Partial Class UL_CatgryGLHeadLink_Add
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Builds the 24 entity values, each a Collection with an "INNERTEXT" and a "NAME" key, the
    ''' shape that clsXMLMessage.FuncSetXMLString turns into &lt;ENTVAR&gt; elements. Sign-in values
    ''' come from Session, the menu, screen and access values come from HdnPageQryStrVal, and the
    ''' rest start as fixed values.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ' ReDim without Preserve gives slots 0..23 and drops any earlier array, so a new
            ' entity value means raising this bound and filling the new slot.
            ReDim ColnEntVar(23)
            ColnEntVar(0) = New Collection()
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(0).Add("evUsrId", "NAME", Nothing, Nothing)

            ColnEntVar(1) = New Collection()
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(1).Add("evJobRole", "NAME", Nothing, Nothing)

            ColnEntVar(2) = New Collection()
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(2).Add("evLogDt", "NAME", Nothing, Nothing)

            ColnEntVar(3) = New Collection()
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(3).Add("evLogTime", "NAME", Nothing, Nothing)

            ColnEntVar(4) = New Collection()
            ' HdnPageQryStrVal holds MId|ScrId|MenuPath|AccessRights, and index 1 reads the menu
            ' id; index 2 (screen id) and index 4 (access rights) are used below.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(4).Add("evMnuId", "NAME", Nothing, Nothing)

            ColnEntVar(5) = New Collection()
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(5).Add("evScrId", "NAME", Nothing, Nothing)

            ColnEntVar(6) = New Collection()
            ColnEntVar(6).Add("Z", "INNERTEXT", Nothing, Nothing)
            ColnEntVar(6).Add("evOprtnTag", "NAME", Nothing, Nothing)

            ColnEntVar(7) = New Collection()
            ColnEntVar(7).Add("", "INNERTEXT", Nothing, Nothing)
            ColnEntVar(7).Add("evRecStatus", "NAME", Nothing, Nothing)

            ColnEntVar(8) = New Collection()
            ColnEntVar(8).Add("", "INNERTEXT", Nothing, Nothing)
            ColnEntVar(8).Add("evTaskName", "NAME", Nothing, Nothing)

            ColnEntVar(9) = New Collection()
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(9).Add("evBrId", "NAME", Nothing, Nothing)

            ColnEntVar(10) = New Collection()
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(10).Add("evBrName", "NAME", Nothing, Nothing)

            ColnEntVar(11) = New Collection()
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(11).Add("evBusnsDt", "NAME", Nothing, Nothing)

            ColnEntVar(12) = New Collection()
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(12).Add("evBrCyId", "NAME", Nothing, Nothing)

            ColnEntVar(13) = New Collection()
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(13).Add("evBrDefLangId", "NAME", Nothing, Nothing)

            ColnEntVar(14) = New Collection()
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(14).Add("evAccessRights", "NAME", Nothing, Nothing)

            ColnEntVar(15) = New Collection()
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(15).Add("evDateTime", "NAME", Nothing, Nothing)

            ColnEntVar(16) = New Collection()
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(16).Add("evUsrBrwLang", "NAME", Nothing, Nothing)

            ColnEntVar(17) = New Collection()
            ' The ASP.NET session id travels as evGenUniqueID.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT", Nothing, Nothing)
            ColnEntVar(17).Add("evGenUniqueID", "NAME", Nothing, Nothing)

            ColnEntVar(18) = New Collection()
            ColnEntVar(18).Add("", "INNERTEXT", Nothing, Nothing)
            ColnEntVar(18).Add("evOMSplValue", "NAME", Nothing, Nothing)

            ColnEntVar(19) = New Collection()
            ColnEntVar(19).Add("", "INNERTEXT", Nothing, Nothing)
            ColnEntVar(19).Add("evOMSessionValue", "NAME", Nothing, Nothing)

            ColnEntVar(20) = New Collection()
            ColnEntVar(20).Add(Session("evCmpName"), "INNERTEXT", Nothing, Nothing)
            ColnEntVar(20).Add("evCmpName", "NAME", Nothing, Nothing)

            ColnEntVar(21) = New Collection()
            ColnEntVar(21).Add("", "INNERTEXT", Nothing, Nothing)
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME", Nothing, Nothing)

            ColnEntVar(22) = New Collection()
            ColnEntVar(22).Add("", "INNERTEXT", Nothing, Nothing)
            ColnEntVar(22).Add("evModifiedBy", "NAME", Nothing, Nothing)

            ColnEntVar(23) = New Collection()
            ColnEntVar(23).Add("", "INNERTEXT", Nothing, Nothing)
            ColnEntVar(23).Add("evModifiedDate", "NAME", Nothing, Nothing)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Asks the OM for the menu above the current one, builds the link to it from the first
    ''' returned row, and has the browser open it through the script FnLinkUp.
    ''' </summary>
    Private Sub ProcBtnUp()
        Dim dsUpMenu As DataSet
        Dim dr As DataRow
        Dim strLink As String
        Dim strMnuTyp As String
        Dim strMnuPageNm As String
        Dim strScript As String
        Dim OrgHdnPageMenuVal As String
        Try
            dsUpMenu = New DataSet()
            ' The first argument joins screen id, user id and time of day, e.g. "S2" + "U1" +
            ' "10:15:02.1234567" gives "S2U110:15:02.1234567", so it differs on each call.
            dsUpMenu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + DateAndTime.Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            ' When no table comes back, no script is registered and the page stays as it is.
            ' Otherwise the first table must hold at least one row.
            If dsUpMenu.Tables.Count > 0 Then
                dr = dsUpMenu.Tables(0).Rows(0)
                ' The page's own value is kept so it can be put back after the link is built; the
                ' session keys that depend on the screen id read it later.
                OrgHdnPageMenuVal = HdnPageQryStrVal.Value
                ' The row is packed in the same order as HdnPageQryStrVal, so FnRetPageHdnVal can
                ' read its fields by index 1 to 4.
                HdnPageQryStrVal.Value = Trim(FnChkDBNull(dr("MId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dr("ScrId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dr("MenuPath"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dr("AccessRights"), "String"))
                strLink = Trim(FnChkDBNull(dr("link"), "String"))
                strMnuTyp = Trim(FnChkDBNull(dr("MnuType"), "String"))
                'If the Menu is not Mnemonic then we need to Add the Menu ID,Screen ID to querystring 
                If strMnuTyp = "M" Then
                    strMnuPageNm = strLink
                Else
                    ' For example, link "UI_X.aspx", MId "10", ScrId "S2", MenuPath "A>B" and
                    ' rights "111" give "UI_X.aspx?ACR=111&MID=10&SCR=S2&MPT=A>B", the same four
                    ' keys the menu page builds.
                    strMnuPageNm = strLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                ' Restores this page's menu, screen, path and access values.
                HdnPageQryStrVal.Value = OrgHdnPageMenuVal
                dr = Nothing
                ' The script runs when the browser loads the returned page. Under the key "UpMenu"
                ' only the first registration in a request takes effect.
                strScript = "<SCRIPT language='javascript'>FnLinkUp('" & strMnuPageNm & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strScript)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The same steps as ProcBtnUp, but the OM is asked for the top menu, and the script is
    ''' registered under "CloseMenu".
    ''' </summary>
    Private Sub ProcBtnClose()
        Dim dsTopMenu As DataSet
        Dim dr As DataRow
        Dim strLink As String
        Dim strMnuTyp As String
        Dim strMnuPageNm As String
        Dim strScript As String
        Dim OrgHdnPageMenuVal As String
        Try
            dsTopMenu = New DataSet()
            dsTopMenu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + DateAndTime.Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsTopMenu.Tables.Count > 0 Then
                dr = dsTopMenu.Tables(0).Rows(0)
                ' Saved for the same reason as in ProcBtnUp and put back once the link is built.
                OrgHdnPageMenuVal = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = Trim(FnChkDBNull(dr("MId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dr("ScrId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dr("MenuPath"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(dr("AccessRights"), "String"))
                strLink = Trim(FnChkDBNull(dr("link"), "String"))
                strMnuTyp = Trim(FnChkDBNull(dr("MnuType"), "String"))
                'If the Menu is not Mnemonic then we need to Add the Menu ID,Screen ID to querystring 
                If strMnuTyp = "M" Then
                    strMnuPageNm = strLink
                Else
                    strMnuPageNm = strLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = OrgHdnPageMenuVal

                dr = Nothing
                strScript = "<SCRIPT language='javascript'>FnLinkUp('" & strMnuPageNm & "')</SCRIPT>"
                ' Because "CloseMenu" differs from "UpMenu", both scripts could be registered in
                ' the same request.
                RegisterStartupScript("CloseMenu", strScript)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the entity array in Session under the screen id plus "EntColl", e.g. "S2EntColl", so
    ''' screens open in the same session each keep their own values.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Dim strScrId As String
        Try
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session((strScrId) + "EntColl") Is Nothing Then
                ' Either branch leaves ColnEntVar under the key.
                Session.Add((strScrId) + "EntColl", ColnEntVar)
            Else
                Session((strScrId) + "EntColl") = ColnEntVar
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reuses the array stored for this screen, so values set by earlier requests carry over;
    ''' procInitEntVar builds a fresh array only when none is stored.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Dim strScrId As String
        Try
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session((strScrId) + "EntColl") Is Nothing Then
                procInitEntVar()
            Else
                ColnEntVar = Session((strScrId) + "EntColl")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Stores dsFlds under the screen id plus "Dsflds", e.g. "S2Dsflds", next to the entity values.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Dim strScrId As String
        Try
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session((strScrId) + "Dsflds") Is Nothing Then
                Session.Add((strScrId) + "Dsflds", dsFlds)
            Else
                Session((strScrId) + "Dsflds") = dsFlds
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub GetDsfldsFrmSession()
        Dim strScrId As String
        Try
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' When nothing is stored for the screen, dsFlds keeps whatever it already held.
            If (Not Session((strScrId) + "Dsflds") Is Nothing) Then
                dsFlds = Session((strScrId) + "Dsflds")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub ProcRefreshSessions()
        Try
            ' IsNothing is true only when the key is missing. The sign-in page always stores
            ' evUsrBrwLang as a string, even "", so after sign-in evBrDefLangId is used only if
            ' that key was never set.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            ' The server's current date; its time part is midnight, so the text shows the date
            ' only.
            sbDatePnl.InnerText = Date.Now.Date
            FnRecModifyStatus(False)
            ' Nothing when the query string has no SCRTYP.
            StrScrType = Request.QueryString.Item("SCRTYP")
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub ProcAsgnEntValues()
        Try
            ' Copies the menu and screen ids from the packed hidden value into their own hidden
            ' fields, and the menu path (index 3) into the header.
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            ' Bank and branch names are shown joined by "-".
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Every action below follows one rule: the Fn...Values call returns "-1" on success. Any other
    ''' value, including Nothing (which compares as ""), shows the message page with the toolbar
    ''' code in ToolTxt and stops.
    ''' </summary>
    Private Sub ProcDraftAction()
        Dim retMsg As Object
        Try
            retMsg = FnSaveValues()
            If retMsg <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                ' On success the fields are filled again from dsFlds, both ViewState flags ask for
                ' the fields to be cleared, and the message page gets code "F".
                FnRetriveFromDs()
                ' The newest toolbar code goes in front: ToolTxt "F" with HdnDynTlBrChange "AP#E"
                ' gives "F#AP#E".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("F", True)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' A successful history read refills the fields but clears none, shows the non-key fields with
    ''' (False, True), enables the buttons and puts the focus on "txtGetIt".
    ''' </summary>
    Private Sub ProcGetHistoryAction()
        Dim dsHistory As Object
        Try
            dsHistory = FnGetHistoryValues()
            If dsHistory <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(False, True)
                FnEnableBtnCtls(True)
                SetFocus("txtGetIt")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Differs from ProcGetHistoryAction only in the arguments FnShowNonKeyFlds gets (True, True)
    ''' and in leaving the focus where it is.
    ''' </summary>
    Private Sub ProcGetDraftAction()
        Dim dsDraft As Object
        Try
            dsDraft = FnGetDraftValues()
            If dsDraft <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(True, True)
                FnEnableBtnCtls(True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Like the history read, but FnShowNonKeyFlds gets (False, False), and the key and sub-key
    ''' controls are also disabled, so the record shown cannot be switched from its keys.
    ''' </summary>
    Private Sub ProcGetUnauthorised()
        Dim dsunauthorised As Object
        Try
            dsunauthorised = FnGetUnauthorised()
            If dsunauthorised <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(False, False)
                FnEnableKeyCtls(False)
                FnEnableSubKeyCtls(False)
                FnEnableBtnCtls(True)
                SetFocus("txtGetIt")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same FnSaveValues call and success steps as ProcDraftAction; only the message code
    ''' differs: "AP" here, "R" for reject, "CN" for confirm.
    ''' </summary>
    Private Sub ProcApprovalAction()
        Dim retMsg As Object
        Try
            retMsg = FnSaveValues()
            If retMsg <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("AP", True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Differs from ProcApprovalAction only in the message code "R".
    ''' </summary>
    Private Sub ProcRejectAction()
        Dim retMsg As Object
        Try
            retMsg = FnSaveValues()
            If retMsg <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("R", True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Differs from ProcApprovalAction only in the message code "CN".
    ''' </summary>
    Private Sub ProcConfirmAction()
        Dim retMsg As Object
        Try
            retMsg = FnSaveValues()
            If retMsg <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("CN", True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Execute does not refill the fields, change the toolbar history or touch the ViewState flags;
    ''' it only sets HdnErrMsgTxt and shows code "E".
    ''' </summary>
    Private Sub ProcExecuteAction()
        Dim retMsg As Object
        Try
            retMsg = FnExecuteValues()
            If retMsg <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("E", True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Print shows no message page on success. The report URL is taken from the first row of the
    ''' TBLCONTROLDEF table in dsFlds, so FnPrintValues must have left that table with a row.
    ''' </summary>
    Private Sub ProcPrintAction()
        Dim retMsg As Object
        Dim drControlDef As DataRow
        Try
            retMsg = FnPrintValues()
            If retMsg <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                drControlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(drControlDef("URL"))
                drControlDef = Nothing
                FnFocusToFirstCtl()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Delete refills the fields and records the toolbar code but leaves the ViewState clear flags
    ''' as earlier requests set them, then shows code "D".
    ''' </summary>
    Private Sub ProcDeleteAction()
        Dim retMsg As Object
        Try
            retMsg = FnDeleteValues()
            If retMsg <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("D", True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
