' Dispatches a toolbar button, given as a one-letter action code, for this page class. Each call
' first saves the last letter of the current operation tag. For a recognised letter it then writes
' a screen audit entry, unless blnFrmShowMsg is True. It then either runs the matching Proc
' handler on this page or, when the page is in view mode, hands the action to the add page by
' putting the letter in session and redirecting. The operation tag, read through FnRtnColValue and
' written through FnChangeColValues, is the shared state that picks the path. On most paths the
' entity columns and data source fields are then pushed to storage and session, so the next
' request can restore them.
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Web.UI
Imports System.Web
Imports System.Web.Services
Imports THEMEPROCBS

Partial Class UL_TimeBucketEnt_Add
    Inherits System.Web.UI.Page


#Region "Button Actions"

    ''' <summary>
    ''' Action is one of the letters handled in the Select below. When blnFrmShowMsg is True, every
    ''' audit call is skipped but the action itself still runs. A letter matching no case writes no
    ''' audit and calls no handler; it only reaches the storage and session assignments at the end.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            If blnFrmShowMsg = False And Microsoft.VisualBasic.Right(FnRtnColValue("evOprtnTag"), 1) = Action Then
            End If

            ' Keeps the mode the page was in before this action changes the tag. Print and execute
            ' later write it back. For example, if the tag ends in "M" when print is pressed, "M"
            ' is stored here, and the tag is set back to "M" once ProcPrintAction returns.
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)

            ' Fields 1 to 4 of the hidden query-string value go back out as MID, SCR, MPT and ACR,
            ' so the redirected page receives the same menu id, screen id, menu path and acronym.
            Dim strMID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim strSCR As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim strMPT As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim strACR As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)


            ' There is no Case Else, so an unrecognised letter falls straight through to the
            ' assignments after the Select.
            Select Case Action
                Case "F"
                    ' The audit's last argument names the action in words. Field 1 of the hidden
                    ' query-string value is passed as the menu id, the same value later sent out
                    ' as MID.
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Draft")
                    ' Every action except view and print follows this pattern. From view mode it
                    ' records the action letter under strSCR + "CALLED", sets the tag, stores
                    ' page state and redirects to the add page. From any other mode it runs the
                    ' action here. Session.Add overwrites an earlier value under the same key.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        ' A child page keeps CHILD=YES on the redirect, so the add page opens
                        ' again as a child.
                        If IsChildPage = True Then
                            ' The False argument lets the request carry on after the redirect is
                            ' queued. Execution therefore continues past the Select, and the
                            ' storage and session assignments run a second time.
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        ' This and the confirm branch are the only ones that pass True as the
                        ' third argument when setting the tag.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcDraftAction()
                    End If
                ' View never redirects and does not check the current mode. It sets the tag to "V"
                ' and reloads the main page data through ProcMainPgOpenAction.
                Case "V"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "View")
                    FnChangeColValues("evOprtnTag", Action)
                    ProcMainPgOpenAction()
                Case "D"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Delete")
                    ' Delete from view mode is handed to the add page; otherwise ProcDeleteAction
                    ' runs here with the tag set to "D".
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcDeleteAction()
                    End If
                Case "N"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Add")
                    ' Add is handled the same way, with ProcAddAction run in place on a page that
                    ' is not in view mode.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcAddAction()
                    End If
                Case "M"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Modify")
                    ' Modify from any mode other than view sets the tag to "M" and runs
                    ' ProcEditAction on this page.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcEditAction()
                    End If
                ' Cancel branches on both mode and child status. In view mode on a normal page, it
                ' redirects and leaves at once. In view mode on a child page, it records "Z" and
                ' stores state, then falls through to the child handling below. Outside view mode,
                ' a child page also takes the child handling, while a normal page sets the tag and
                ' runs ProcCancelAction.
                Case "Z"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Cancel")
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        ' Only the normal page redirects here; the condition is the reverse of the
                        ' other branches, so no CHILD=YES form is needed.
                        If IsChildPage = False Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                            ' Leaving here skips the trailing storage and session calls, which
                            ' already ran just above.
                            Exit Function
                        End If
                    End If

                    ' A child page never reaches ProcCancelAction. It calls ProcBtnUp, marks BtnUp
                    ' in session, and exits before the trailing storage and session calls. If it
                    ' was not in view mode, its tag is left unchanged.
                    If IsChildPage = True Then
                        ProcBtnUp()
                        Session("BtnTriggered") = "BtnUp"
                        Exit Function
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcCancelAction()
                Case "C"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Confirm")
                    ' Confirm from view mode is passed to the add page like the others; on the add
                    ' page it sets the tag and runs ProcConfirmAction.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, True) 'True need to be passed to expire the Record and Handle During Confirmation
                        ProcConfirmAction()
                    End If
                Case "A"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Approval")
                    ' Approval sets the tag to "A" before ProcApprovalAction, so that handler sees
                    ' the page in approval mode.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcApprovalAction()
                    End If
                Case "R"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Reject")
                    ' Reject follows the same two-way split, running ProcRejectAction only when
                    ' the page is not in view mode.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcRejectAction()
                    End If
                Case "L"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    ' Clear is handed to the add page from view mode. Otherwise it calls
                    ' ProcClearAction without setting the tag to "L", so the page stays in its
                    ' current mode.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        ProcClearAction()
                    End If
                ' Print never redirects, whatever the mode. The tag reads "P" only while
                ' ProcPrintAction runs and is then set back to the saved letter. The tag field
                ' itself is not marked dirty by this step.
                Case "P"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                Case "H"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                    ' History from view mode goes to the add page; otherwise the tag becomes "H"
                    ' and ProcGetHistoryAction loads the history here.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcGetHistoryAction()
                    End If
                Case "G"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    ' Fetching a draft follows the same split, calling ProcGetDraftAction when the
                    ' page is not in view mode.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcGetDraftAction()
                    End If
                Case "U"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    ' Fetching unauthorised records follows the same split, calling
                    ' ProcGetUnauthorised when the page is not in view mode.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcGetUnauthorised()
                    End If
                Case "E"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    ' Execute from view mode is redirected like the other actions. Outside view
                    ' mode it works like print: the tag reads "E" only while ProcExecuteAction
                    ' runs and then goes back to the saved letter.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR + "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
                        End If

                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcExecuteAction()
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                    End If
            End Select

            ' Runs after every branch that does not exit early, so the tag and field values set
            ' above are carried to the next request. That includes the branches that have just
            ' queued a redirect.
            AsgnEntColintoStorage() 'Enterprise footer storage assign
            AsgnDsfldsintoSession()  ' Datasource assign to hidden field

        Catch ex As Exception
            Throw
        End Try

    End Function


#End Region


End Class
