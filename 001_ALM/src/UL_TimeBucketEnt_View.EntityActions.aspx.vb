Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports TTDateWeb.BANCS_AccessRight
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports OM_ALM


Partial Public Class UL_TimeBucketEnt_View
    Inherits System.Web.UI.Page

    'IID changes starts here


#Region "Page Variables"

#End Region


#Region "Procedure for Initialising the Entity Variables"

    Private Sub procInitEntVar()
        Try
            ' Sets up 24 slots, indices 0 to 23. Each slot is a Collection that holds the value
            ' under key "INNERTEXT" and the variable name under key "NAME". ReDim without Preserve
            ' throws away any earlier array, so calling this after GetEntColFrmStorage replaces
            ' the stored values instead of merging with them.
            ReDim ColnEntVar(23)
            ColnEntVar(0) = New Collection     'evUsrId
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")

            ColnEntVar(1) = New Collection    ' evJobRole
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")

            ColnEntVar(2) = New Collection  ' evLogDt 
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")

            ColnEntVar(3) = New Collection   ' evLogTime
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New Collection  'evMnuId
            ' The menu id, screen id and access rights are read by position (1, 2 and 4) from the
            ' pipe-separated HdnPageQryStrVal. ProcBtnUp writes the same layout as
            ' MId|ScrId|MenuPath|AccessRights.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection  'evScrId
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection  'evOprtnTag
            ' The operation tag starts as "Z". Page_Load checks whether its first letter is "V" to
            ' choose between reusing the stored dataset and building a new one, so a fresh
            ' collection never counts as a view-mode open.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection  'evRecStatus
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")

            ColnEntVar(8) = New Collection  'evTaskName
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")

            ColnEntVar(9) = New Collection  'evBrId
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")

            ColnEntVar(10) = New Collection  'evBrName
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")

            ColnEntVar(11) = New Collection  'evBusnsDt
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")

            ColnEntVar(12) = New Collection   'evBrCyId
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")

            ColnEntVar(13) = New Collection  'evBrDefLangId
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")

            ColnEntVar(14) = New Collection  'evAccessRights
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New Collection  'evDateTime
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection  'evUsrBrwLang
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection 'evGenUniqueID
            ' The session id fills the unique id slot for this collection.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New Collection   ' evOMSplValue
            ColnEntVar(18).Add("", "INNERTEXT")
            ColnEntVar(18).Add("evOMSplValue", "NAME")

            ColnEntVar(19) = New Collection   ' evOMSessionValue
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSessionValue", "NAME")

            ColnEntVar(20) = New Collection  'evCmpName
            ColnEntVar(20).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(20).Add("evCmpName", "NAME")

            ColnEntVar(21) = New Collection  'evRecModifiedStatus
            ColnEntVar(21).Add("", "INNERTEXT")
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME")

            ColnEntVar(22) = New Collection   'evModifiedBy
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evModifiedBy", "NAME")

            ColnEntVar(23) = New Collection   'evModifiedDate
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedDate", "NAME")

        Catch
            ' Bare Throw rethrows the exception with its original stack, so the handler in the
            ' calling page event can still publish it.
            Throw
        End Try
    End Sub

#End Region

#Region "Procedures for UP and CLOSE button clcik action"
    ''' <summary>
    ''' Looks up the menu entry one level above this screen and has the browser go there through the
    ''' client function FnLinkUp.
    ''' </summary>
    Private Sub ProcBtnUp()
        Dim dsGetUpMenu As New DataSet
        Dim LinkT As String
        Dim drRow As DataRow
        Dim ScrToActivate As String
        Dim MnuType As String
        Dim StrXML As String
        Dim LinkF As String

        Try

            ' The first argument joins the screen id, the user id and the current time of day into
            ' a per-call key. The menu id, user and job role select the parent entry.
            dsGetUpMenu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString() _
                                                            , FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            ' Only the first row of the first table is used. When no table comes back, no script
            ' is registered and the page stays where it is.
            If dsGetUpMenu.Tables.Count > 0 Then

                drRow = dsGetUpMenu.Tables(0).Rows(0)

                ' HdnPageQryStrVal is overwritten with the parent's four fields only so that
                ' FnRetPageHdnVal can read them back by position. It is restored from LinkF
                ' afterwards, so this page keeps its own menu context on the next postback.
                LinkF = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = Trim(FnChkDBNull(drRow("MId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(drRow("ScrId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(drRow("MenuPath"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(drRow("AccessRights"), "String"))

                LinkT = Trim(FnChkDBNull(drRow("link"), "String"))
                MnuType = Trim(FnChkDBNull(drRow("MnuType"), "String"))


                ' Example: take a parent row with link "P.aspx", MId "M1", ScrId "S1", MenuPath
                ' "Root" and AccessRights "R". Any type other than "M" gives
                ' "P.aspx?ACR=R&MID=M1&SCR=S1&MPT=Root". Type "M" gives just "P.aspx".
                If MnuType = "M" Then
                    ScrToActivate = LinkT
                Else
                    ScrToActivate = LinkT + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                HdnPageQryStrVal.Value = LinkF
                drRow = Nothing
                StrXML = "<SCRIPT language='javascript'>FnLinkUp('" & ScrToActivate & "')</SCRIPT>"
                ' The navigation is registered as a startup script, so it runs in the browser
                ' after this response loads; no server redirect is involved.
                RegisterStartupScript("UpMenu", StrXML)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Does the same steps as ProcBtnUp, but asks FnGetTopMenuDetl for the top-level entry. It
    ''' registers under the key "CloseMenu", so its script does not share a key with the "UpMenu"
    ''' one.
    ''' </summary>
    Private Sub ProcBtnClose()
        Dim dsGetUpMenu As New DataSet
        Dim LinkT As String
        Dim drRow As DataRow
        Dim ScrToActivate As String
        Dim MnuType As String
        Dim StrXML As String
        Dim LinkF As String
        Try
            dsGetUpMenu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString() _
                                                           , FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            If dsGetUpMenu.Tables.Count > 0 Then

                drRow = dsGetUpMenu.Tables(0).Rows(0)

                LinkF = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = Trim(FnChkDBNull(drRow("MId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(drRow("ScrId"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(drRow("MenuPath"), "String")) + "|"
                HdnPageQryStrVal.Value += Trim(FnChkDBNull(drRow("AccessRights"), "String"))

                LinkT = Trim(FnChkDBNull(drRow("link"), "String"))
                MnuType = Trim(FnChkDBNull(drRow("MnuType"), "String"))


                If MnuType = "M" Then
                    ScrToActivate = LinkT
                Else
                    ScrToActivate = LinkT + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                HdnPageQryStrVal.Value = LinkF
                drRow = Nothing
                StrXML = "<SCRIPT language='javascript'>FnLinkUp('" & ScrToActivate & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrXML)

            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub


#End Region

#Region "Procedure for Getting and Setting Values of Entity Var into Session On Page Load"

    ''' <summary>
    ''' Saves the entity variable array in session under the screen id plus "EntColl", where
    ''' GetEntColFrmStorage finds it on the next request for this screen. Page_Load calls this at
    ''' the end of each pass that does not exit early.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Dim NewEntKey As String
        Try
            NewEntKey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If IsNothing(Session(NewEntKey + "EntColl")) Then
                Session.Add(NewEntKey + "EntColl", ColnEntVar)
            Else
                Session(NewEntKey + "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub
    ' Getting the entity variable collection array from the session

    Private Sub GetEntColFrmStorage()
        ' Restores the array that AsgnEntColintoStorage saved for this screen id. When none is
        ' stored, a fresh array is built with procInitEntVar, so ColnEntVar is always populated
        ' after this call.
        Dim EntKey As String
        Try
            EntKey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsNothing(Session(EntKey + "EntColl")) Then
                ColnEntVar = CType(Session(EntKey + "EntColl"), Collection())
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Procedure for setting and getting values of Dsflds()"
    ' Putting the Dsflds() into session

    Private Sub AsgnDsfldsintoSession()
        ' Stores the form dataset in session under the screen id plus "Dsflds". Because the key
        ' includes the screen id, each screen keeps its own dataset. btnHdnErrMsg_ServerClick
        ' clears this key to force a fresh start.
        Dim NewKey As String
        Try
            NewKey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If IsNothing(Session(NewKey + "Dsflds")) Then
                Session.Add(NewKey + "Dsflds", dsFlds)
            Else
                Session(NewKey + "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    'Getting the Dsflds() from the session
    Private Sub GetDsfldsFrmSession()
        ' Restores dsFlds from this screen's session key. If nothing is stored, dsFlds keeps
        ' whatever it already holds; unlike GetEntColFrmStorage, nothing is rebuilt.
        Dim Key As String
        Try
            Key = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsNothing(Session(Key + "Dsflds")) Then
                dsFlds = CType(Session(Key + "Dsflds"), DataSet)
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Procedure for Refresh Button on Page Load"

    ''' <summary>
    ''' Runs on every load. It picks the message language (the browser language when set, otherwise
    ''' the branch default) and refreshes the business date and today's date on screen. It then
    ''' calls FnRecModifyStatus(False), which moves a dynamic toolbar string whose action no longer
    ''' matches ToolTxt into view state.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        Try
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            sbDatePnl.InnerText = Now.Date
            FnRecModifyStatus(False)
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Procedure for Assigning Record Key Values if any to the page entity variables"
    ''' <summary>
    ''' Copies the menu id and screen id from HdnPageQryStrVal into their own hidden fields and
    ''' fills the header labels from the login session. It is called only on the first load.
    ''' </summary>
    Private Sub ProcAsgnEntValues()
        Try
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
#End Region


#Region "IID Actions"

    ''' <summary>
    ''' Saves a draft. FnSaveValues returns "-1" on success. Any other value means the reply carried
    ''' a message, which is shown with the current toolbar action as its type.
    ''' </summary>
    Private Sub ProcDraftAction()

        Dim RetVal As Object
        Try
            RetVal = FnSaveValues()

            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                ' On success: the returned dataset is put back on the form; the current action is
                ' prefixed to HdnDynTlBrChange as "action#…" so FnRecModifyStatus can later match
                ' it against ToolTxt; both clear flags are set; and the "F" message is shown.
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("F", True)
            End If
        Catch
            Throw
        End Try
    End Sub

    'Procedure for History Button Click Action. Gives the detail of the history of an approved or authorised record
    'Input arguments to this procedure are Nil
    'Return Values are the detail of the record 
    'This procedure will assign the record entity variable values to the fields of the page and will set the fields to ReadOnly
    Private Sub ProcGetHistoryAction()
        ' Unlike the save actions, a successful fetch keeps both clear flags False, so the fetched
        ' values stay on screen. It then shows the non-key fields, enables the buttons and puts
        ' focus on txtGetIt for the next lookup.
        Dim RetVal As Object
        Try
            RetVal = FnGetHistoryValues()

            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(False, True)
                FnEnableBtnCtls(True)
                SetFocus("txtGetIt")
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as ProcGetHistoryAction, except that FnShowNonKeyFlds gets True as its
    ''' first argument and focus is not moved.
    ''' </summary>
    Private Sub ProcGetDraftAction()
        Dim RetVal As Object
        Try
            RetVal = FnGetDraftValues()

            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(True, True)
                FnEnableBtnCtls(True)
            End If
        Catch
            Throw
        End Try
    End Sub

    'Procedure for GetUnauthorised Button click action. Gives the detail of an unauthorised record
    'Input arguments to this procedure is Nil
    'Return Values is the detail of an unauthorised record
    'This procedure will assign the record entity variables values to the fields of the page
    Private Sub ProcGetUnauthorised()
        ' After a successful fetch the key and sub-key controls are disabled, so the loaded
        ' record's identity cannot be edited while it is on screen.
        Dim RetVal As Object
        Try
            RetVal = FnGetUnauthorised()

            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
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
    ''' Uses the same FnSaveValues call as the draft, reject and confirm actions. In this file they
    ''' differ only in the success message code, here "AP".
    ''' </summary>
    Private Sub ProcApprovalAction()
        Dim RetVal As Object
        Try
            RetVal = FnSaveValues()

            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("AP", True)
            End If
        Catch
            Throw
        End Try
    End Sub

    'Procedure for Reject Button click action
    'Input argument to this procedure is nil
    'No return value is expected from this procedure
    Private Sub ProcRejectAction()
        ' Success shows message code "R". Failure shows the returned message typed by the current
        ' toolbar action.
        Dim RetVal As Object
        Try
            RetVal = FnSaveValues()

            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("R", True)
            End If
        Catch
            Throw
        End Try
    End Sub

    'Procedure for Confirm Button click action
    'Input argument to this procedure is nill
    'No return value is expected from this procedure
    Private Sub ProcConfirmAction()
        ' Success shows "CN". Key and non-key fields are flagged for clearing, as in the other
        ' save actions.
        Dim RetVal As Object
        Try
            RetVal = FnSaveValues()

            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ViewState("ClrKeyFlds") = True
                ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("CN", True)
            End If
        Catch
            Throw
        End Try
    End Sub

    'Procedure for Execute Button Click Action
    'Input Parameter to this procedure is nil
    'Return type to this procedure is nil
    'This Procedure will call FnExecuteValues() for save a record
    'Executed Action for that record will be saved to the database
    Private Sub ProcExecuteAction()
        ' Unlike the save actions, success neither reloads the form from the dataset nor touches
        ' the dynamic toolbar string. It only sets the error flag to "-1" and shows "E".
        Dim RetVal As Object
        Try
            RetVal = FnExecuteValues()
            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("E", True)
            End If
        Catch
            Throw
        End Try
    End Sub

    'Procedure for Print Button Click Action
    'Input Argument to this Procedure is nil
    'Return Type to this Procedure is nil
    Private Sub ProcPrintAction()
        ' After a successful print call, the report URL is taken from the first TBLCONTROLDEF row
        ' and passed to ProcGenerateRpt. FnAssignToDataset fills that row from HDN_URL before the
        ' call, and the reply is parsed back into it.
        Dim RetVal As Object
        Try
            RetVal = FnPrintValues()

            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                Dim DRow As DataRow
                DRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(DRow("URL"))
                DRow = Nothing
                FnFocusToFirstCtl()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' On success the form is refreshed and "D" is shown. Unlike the save actions, the clear flags
    ''' are left as they were.
    ''' </summary>
    Private Sub ProcDeleteAction()
        Dim RetVal As Object
        Try
            RetVal = FnDeleteValues()
            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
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
