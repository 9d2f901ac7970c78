' Dispatches the page's toolbar commands, each identified by a single letter, to the matching
' processing routine, and writes an audit entry first unless the caller suppresses it. When the
' page is in view mode (operation tag "V"), most commands do not run in place. Instead they record
' the requested letter in session under a screen-specific key, switch the tag, save the page's
' entity columns and dataset fields, and redirect to the add page with screen parameters read from
' a hidden field. Otherwise the tag is switched and the command's own routine runs on this page.
' After the dispatch, the entity columns and dataset fields are saved again so the next request
' sees the final state.
Imports System.Web
Imports System.Data.SqlTypes
Imports THEMEPROCBS.Global_asax

Partial Public Class UL_CatgryGLHeadLink_Add
    Inherits System.Web.UI.Page

#Region "Functions-ToolBar"
    ''' <summary>
    ''' Action is one toolbar letter, and passing True for blnFrmShowMsg skips the audit write in
    ''' every branch. The function is declared with no return type and has no Return statement, so
    ''' callers receive Nothing; all its work is side effects on view state, session, the operation
    ''' tag and the response.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        ' The Catch only rethrows, so any exception from the audit, storage or action routines
        ' reaches the caller with its original stack. Nothing set before the failure, such as the
        ' session key or a changed tag, is undone.
        Try
            '''''toolbar handling'''
            If blnFrmShowMsg = False And Right(FnRtnColValue("evOprtnTag"), 1) = Action Then
            End If
            ' Keeps the last character of the current operation tag, the mode before this command,
            ' so Print and Execute can put the tag back after their routine runs; being in view
            ' state, it also survives to the next postback.
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            Dim MID As String = ""
            Dim SCR As String = ""
            Dim MPT As String = ""
            Dim ACR As String = ""
            ' The hidden field carries the screen's parameters, and positions 1 to 4 are read into
            ' MID, SCR, MPT and ACR for rebuilding the redirect URL below. Position 1 is also read
            ' again directly in each audit call.
            MID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            SCR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            MPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            ACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            ' A letter not listed here matches no case, so there is no audit and no tag change,
            ' but the two save calls at the end still run.
            Select Case Action
                Case "F"
                    ' The audit row records the session's unique id, the user id, the screen id
                    ' from hidden position 1, today's date in DateFormat and a label naming the
                    ' command; the branches differ only in that label.
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Draft")
                    End If
                    ' From view mode the command is handed to the add page instead of running
                    ' here. The letter is kept in session under SCR followed by CALLED (for
                    ' example SCR "S1" gives key "S1CALLED" holding "F"), and the tag is switched
                    ' and page state saved before redirecting, so the add page can pick up both.
                    ' Session.Add overwrites an existing key, so only the latest command per
                    ' screen is kept.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        ' Child pages get CHILD=YES appended to the URL; otherwise the query
                        ' string is identical, carrying ACR, MID, SCR, MPT and the screen type.
                        If IsChildPage = True Then
                            ' Passing False to Redirect does not end the response, so execution
                            ' continues past the Select and the final save calls run once more
                            ' after the redirect is queued.
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)

                        End If
                    Else
                        ' Draft and Confirm are the only branches that pass True as the third
                        ' argument when changing the tag; the others use the two-argument form.
                        FnChangeColValues("evOprtnTag", Action, True)

                        Call ProcDraftAction()
                    End If

                ' View never redirects: it sets the tag to V and reopens the main page data here,
                ' which puts the page into the mode the other branches test for.
                Case "V"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "View")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcMainPgOpenAction()
                Case "D"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Delete")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        Call ProcDeleteAction()
                    End If
                ' Add from view mode reaches the add page with N stored under the screen's CALLED
                ' key; outside view mode ProcAddAction runs on this page.
                Case "N"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Add")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        Call ProcAddAction()
                    End If
                Case "M" 'Modify 
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Modify")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        Call ProcEditAction()
                    End If
                Case "Z" 'Cancel
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Cancel")
                    End If
                    ' Cancel differs from the other commands. From view mode on a top-level page
                    ' it redirects and exits at once, skipping the final save calls. On a child
                    ' page in view mode it sets the tag and saves, then drops into the child
                    ' handling below rather than redirecting.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = False Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                            Exit Function
                        End If
                    End If

                    ' On a child page, Cancel never runs ProcCancelAction; it calls ProcBtnUp,
                    ' marks BtnTriggered as BtnUp in session and exits, so the final save calls
                    ' are skipped on this path.
                    If IsChildPage = True Then
                        Call ProcBtnUp()
                        Session("BtnTriggered") = "BtnUp"
                        Exit Function
                    Else
                        ' Only a top-level page that was not in view mode reaches the normal
                        ' cancel routine.
                        FnChangeColValues("evOprtnTag", Action)
                        Call ProcCancelAction()
                    End If

                Case "C" 'Confirm 
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Confirm")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' As with Draft, the tag is changed with True as the third argument before
                        ' the confirm routine runs.
                        FnChangeColValues("evOprtnTag", Action, True)
                        Call ProcConfirmAction()
                    End If

                Case "A" 'Approval 
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Approval")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)

                        Call ProcApprovalAction()
                    End If
                Case "R" 'Reject 
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Reject")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)

                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        Call ProcRejectAction()
                    End If
                Case "L" 'Clear 
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Clear")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' Unlike most branches outside view mode, Clear does not change the tag
                        ' before its routine runs, so the page keeps its current mode.
                        Call ProcClearAction()
                    End If
                ' Print runs in whatever mode the page is in, with no view-mode redirect. The tag
                ' is P only while the print routine runs and is then restored from PreTBAction;
                ' for example, with the tag at M it becomes P for printing and returns to M.
                Case "P" 'Print
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Print")
                    End If

                    FnChangeColValues("evOprtnTag", Action)
                    Call ProcPrintAction()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                ' History, GetDraft and GetUnauthorised follow the common pattern: audit, redirect
                ' from view mode, otherwise set the tag and run their routine here.
                Case "H" 'GetHistory
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "History")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)

                        Call ProcGetHistoryAction()
                    End If
                Case "G" 'GetDraft
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "GetDraft")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)

                        Call ProcGetDraftAction()

                    End If
                Case "U" 'GetUnauthorised
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "GetUnauthorised")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)

                        Call ProcGetUnauthorised()
                    End If
                Case "E" 'Execute
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Execute")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(SCR & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & ACR & "&MID=" & MID & "&SCR=" & SCR & "&MPT=" & MPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)

                        Call ProcExecuteAction()
                        ' Execute restores the earlier mode the same way Print does, but only when
                        ' it runs on this page; after a view-mode redirect the tag stays E.
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                    End If

            End Select

            ' Saves the entity columns and dataset fields after every branch that does not exit
            ' early, so the tag change and any results of the action routine are in storage for
            ' the next request. Branches that redirected already saved once and save again here
            ' because Redirect was told not to end the response.
            Call AsgnEntColintoStorage()
            Call AsgnDsfldsintoSession()
        Catch
            Throw
        End Try
    End Function

#End Region
End Class
