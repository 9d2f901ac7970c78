Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports TTextbox
Imports TTGrid2
Imports System.Security.Cryptography
Imports TTDateWeb

Imports OM_ALM.ALM


Imports THEMEPROCBSFRW.FRW


Imports THEMEPROCBS
Imports THEMEPROCBS.DBO
Imports THEMEPROCBS.Global_asax

Partial Public Class UL_IRTimeBucket_Add
     Inherits System.Web.UI.Page
#Region "Functions/Procedures"
#Region "Toolbar"
    ''' <summary>
    ''' Handles one toolbar action code (F, V, D, N, M, Z, C, A, R, L, P, H, G, U, E) for this
    ''' screen. When blnFrmShowMsg is True the call is a re-entry after a message box. In that case
    ''' the audit row is skipped so the same action is not logged twice, but the action itself still
    ''' runs. A code that matches no Case only reaches the two storage calls after End Select.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            '''~~~~~~~~~~~~~~~~~~~~~CONTROL MANIPULATION STARTS HERE ONLY  for VERIFY ACTION'''~~~~~~~~~~~~~~~~~~~~~~~~~~~

            '**** To prevent Executing screen level actions and AUDIT TRAIL again when it is already called by  MSG BOX and all validations fine. *** 

            If Not blnFrmShowMsg And Right(FnRtnColValue("evOprtnTag"), 1) = Action Then
                ' PutMSGBOX here for Retain control
            End If

            ' This is read before any branch changes the tag, so Print and Execute can put the
            ' screen back into its earlier mode afterwards. Only the last character of the tag is
            ' kept.
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)

            '--Manipulating the paramaeters from HIDDEN VALUE
            Dim strMID As String
            Dim strSCR As String
            Dim strMPT As String
            Dim strAcr As String

            ' Parts 1 to 4 of the hidden field feed the MID, SCR, MPT and ACR parameters of the
            ' redirect URL. That URL has the shape
            ' StrAddPageName?ACR=part4&MID=part1&SCR=part2&MPT=part3&SCRTYP=StrScrType, with
            ' &CHILD=YES added on child pages.
            strMID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            strSCR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            strAcr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            ' Most branches follow one shape. First, an audit row is written unless this is a
            ' message-box re-entry. If the tag is exactly "V", the action is recorded in session,
            ' the tag is switched, entry columns and dataset fields are saved, and the browser is
            ' redirected to the add page. Otherwise the tag is switched and the action runs on
            ' this page.
            Select Case Action

                Case "F"  ' when the event is tigerred from draft trigger then it will go here 
                    ' The audit row records only the date part of Now, formatted with the global
                    ' DateFormat, so two actions on the same day carry the same date. The module
                    ' argument is read again from hidden part 1, which is the same value as
                    ' strMID.
                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Draft")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If
                    ' The whole tag is compared with "V" here, not just its last character as when
                    ' PreTBAction is captured.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The session key is the screen name followed by "CALLED"; a screen name
                        ' "S1" gives the key "S1CALLED". It records which toolbar action started
                        ' the redirect. Session.Add replaces any earlier value under the same key.
                        Session.Add(strSCR & "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action)
                        ' Values are saved before redirecting because the next request builds a
                        ' new page instance, and this page's ViewState does not follow a redirect.
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            ' Passing False lets the response keep running, so no
                            ' ThreadAbortException is raised. Execution continues past End Select,
                            ' and the storage calls at the end of the method run a second time.
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' Draft and Confirm pass True as the third argument. The other non-view
                        ' branches pass False or omit it, and Modify and History use the
                        ' two-argument form.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcDraftAction()
                    End If

                Case "V"  ' when the event is tigerred from verify trigger then it will go here 
                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "View")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If
                    ' View has no redirect path. It always switches the tag and reopens the main
                    ' page, even when the screen is already in view mode.
                    FnChangeColValues("evOprtnTag", Action)
                    ProcMainPgOpenAction()

                Case "D" ' when the event is tigerred from delete trigger then it will go here 
                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Delete")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If


                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcDeleteAction()
                    End If
                Case "N" ' when the event is tigerred from New trigger then it will go here 
                    If Not blnFrmShowMsg Then
                        ' ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Add")
                        ' ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcAddAction()
                    End If

                Case "M"
                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Modify")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If

                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcEditAction()
                    End If
                Case "Z" ' when the event is triggered from cancel trigger then it will go here 
                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Cancel")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If

                    ' Cancel differs from the other actions. In view mode only a non-child page
                    ' redirects, and it exits at once, so the storage calls at the end are not
                    ' repeated.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If Not IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                            Exit Function
                        End If
                    End If

                    ' Child pages never reach ProcCancelAction. They go through ProcBtnUp, set
                    ' BtnUp in session and exit before the final storage calls. If the screen was
                    ' in view mode, the tag has already been switched to Z at this point;
                    ' otherwise it keeps its earlier value.
                    If IsChildPage Then
                        ProcBtnUp()
                        Session("BtnTriggered") = "BtnUp"
                        Exit Function
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcCancelAction()
                Case "C"
                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Confirm")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' Confirm, like Draft, passes True when switching the tag.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcConfirmAction()
                    End If

                Case "A"
                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Approval")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcApprovalAction()
                    End If

                Case "R"
                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Reject")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcRejectAction()
                    End If
                Case "L"
                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Clear")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' Clear leaves the tag unchanged, so the screen stays in whatever mode it
                        ' was in.
                        ProcClearAction()
                    End If
                Case "P"
                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Print")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If
                    ' Print has no view-mode redirect. The tag is set to P only while printing and
                    ' is then restored from the value captured at the top. If ProcPrintAction
                    ' throws, the restore is skipped and the tag stays P.
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    ' Only the single character saved in PreTBAction is written back, not the full
                    ' earlier tag.
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))

                Case "H"

                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "History")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcGetHistoryAction()
                    End If

                Case "G"

                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "GetDraft")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If
                    ' Get Draft and Get Unauthorised follow the same view-mode redirect pattern as
                    ' the edit actions, even though they only load records.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetDraftAction()
                    End If

                Case "U"

                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "GetUnauthorised")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetUnauthorised()
                    End If

                Case "E"

                    If Not blnFrmShowMsg Then
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) STARTS HERE ONLY
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "Execute")
                        ''~~~~~~~~~~~~~~~~~~~~~AUDIT TRAIL Function Writer ( ADDITION , DELETION , MODIFICATION ) ENDS HERE ONLY
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcExecuteAction()
                        ' The earlier mode is restored only on this page. After a view-mode
                        ' redirect the tag stays E. If ProcExecuteAction throws, the restore is
                        ' skipped.
                        FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                    End If

            End Select

            ' These calls run after every branch except the Cancel exits. That includes the
            ' redirect branches, where they repeat the save made just before the redirect.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch
            ' The exception is rethrown unchanged, keeping its original stack trace; nothing is
            ' handled or logged here.
            Throw
        End Try
    End Function
#End Region
#End Region
End Class
