' Runs one toolbar action for a view screen, chosen by a single letter, and writes an audit record
' first unless the caller asks to skip it. The current operation tag, read through
' FnRtnColValue("evOprtnTag"), decides the path. In view mode ("V"), most actions store the
' requested letter in session, persist entry and data-field state, and redirect to StrAddPageName
' with page parameters taken from HdnPageQryStrVal. In any other mode, the action's own Proc
' routine runs on this page. Print and Execute restore the tag saved in ViewState at the start,
' and state is persisted again after every path that does not exit early.
#Region "Imports"

Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Globalization 'Format Date Function is clashing between VB and .NET

Imports System.Data.SqlClient

Imports TTHRF
Imports TTHRP
Imports TTexttype
Imports TTText
Imports TTDropdown
Imports TTConstants
Imports TTGridView
Imports TTFramework
Imports TTTypes
Imports THEMEPROCBS
Imports THEMEPROCBSFRW
Imports ALMDAL.DbConnection
Imports SQLHelper
Imports System.Net.Mail
Imports System.Web.HttpServerUtility

#End Region

Partial Class UL_IRTimeBucket_View
    Inherits System.Web.UI.Page

#Region "Toolbar and PageNav Functions for View Screens"

    ''' ***************************************************************************************************
    ''' Procedure           :   Function to perform ToolBar Actions
    ''' Parameters          :   [ByVal Action As String], [ByVal blnFrmShowMsg As Boolean = False]
    ''' Returns             :   None
    ''' Date                :   20080306
    ''' Change History      :
    '''     Changed By      :   
    '''     Changed On      :   
    '''     Procedure Name  :   
    '''     Function        :
    ''' Changes Since Relsease - V1.0
    ''' N/A    
    ''' ***************************************************************************************************

    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        ' All four values are read from the hidden field before the Select, so every branch builds
        ' its redirect from the same parameter set.
        Dim StrMID, StrSCR, StrMPT, StrACR As String
        ' Everything up to the final persistence calls is inside one Try, and the Catch only
        ' rethrows. A failure in an audit call, a Proc routine or a redirect therefore skips all
        ' later steps, including restoring the previous tag and the final persistence.
        Try


            'SET options to show messages for the ToolBar Actions
            'To handel if Form Already Opened in V/A/E.     
            If blnFrmShowMsg = False And Right(Me.FnRtnColValue("evOprtnTag"), 1) = Action Then
            End If

            'Store the Previous Tool BarAction
            Me.ViewState("PreTBAction") = Right(Me.FnRtnColValue("evOprtnTag"), 1)

            'Get page parameters
            StrMID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            ' Position 1 of the hidden field is the menu id (MID), which each audit call also reads
            ' again directly. Positions 2 to 4 supply the SCR, MPT and ACR values of every
            ' redirect query string.
            StrSCR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            StrMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            ' ACR is read last but written first in each redirect string; ASP.NET reads query
            ' values by name, so their order in the URL does not matter to the receiving page.
            StrACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            '---------------------

            Select Case Action

                '================================================================================'
                'Draft
                '================================================================================'
                Case "F"
                    ' The audit record is written before any state change, so it is logged even if
                    ' the handler that follows fails. Passing blnFrmShowMsg = True suppresses only
                    ' this record, not the action itself; the same holds in every branch below.
                    If blnFrmShowMsg = False Then
                        'Audit Trial Unique id
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Draft")
                    End If
                    'To handel if Form Already Opened in Add/Modify/Execute.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The session key is the screen id followed by "CALLED", so each screen
                        ' id has its own entry holding the requested action letter.
                        Session.Add(StrSCR & "CALLED", "F")
                        ' The tag is switched to the requested letter before the state is
                        ' persisted, so the stored state carries the new operation to the page
                        ' reached by the redirect.
                        FnChangeColValues("evOprtnTag", Action)
                        ' State is saved here, before the redirect, and saved again after End
                        ' Select, because Redirect with False does not stop this method.
                        AsgnEntColintoStorage()
                        ' Data fields are stored in session so the target page can read them after
                        ' the redirect.
                        AsgnDsfldsintoSession()
                        ' The child and non-child URLs are identical except for the trailing
                        ' CHILD=YES parameter.
                        If IsChildPage Then
                            ' Example: ACR "A1", MID "10", SCR "S5", MPT "P2" and StrScrType "T"
                            ' give StrAddPageName &
                            ' "?ACR=A1&MID=10&SCR=S5&MPT=P2&SCRTYP=T&CHILD=YES". False tells
                            ' ASP.NET not to end the response here, so control returns and
                            ' continues past End Select.
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            ' Same URL without CHILD; the closing & "" appends nothing.
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        ' Draft and Confirm are the only branches that pass True as the third
                        ' argument to FnChangeColValues when staying on this page; every other
                        ' branch uses the two-argument form.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ' Runs only when the screen was not in view mode, with the tag already set
                        ' to "F".
                        ProcDraftAction()
                    End If

                    '================================================================================'
                    'View
                    '================================================================================'
                Case "V"
                    ' View has no view-mode check: it never redirects and always reopens on this
                    ' page.
                    If blnFrmShowMsg = False Then
                        'Audit Trial Unique id
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "View")
                    End If
                    ' Setting the tag to "V" here means a later toolbar press on this screen takes
                    ' the redirect path in the branches that test for view mode.
                    FnChangeColValues("evOprtnTag", Action)
                    ' Runs after the tag change, so the reopen sees view mode.
                    ProcMainPgOpenAction()
                    '================================================================================'
                    'Delete
                    '================================================================================'
                Case "D"
                    ' Delete follows the same two paths as Draft: redirect when in view mode,
                    ' otherwise handle on this page.
                    If blnFrmShowMsg = False Then
                        'Audit Trial Unique id
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Delete")
                    End If
                    'To handel if Form Already Opened in Add/Modify/Execute.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' HttpSessionState.Add replaces an existing value, so repeated requests
                        ' for the same screen leave only the latest letter. Example: SCR "S5"
                        ' stores "D" under the key "S5CALLED".
                        Session.Add(StrSCR & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        ' When already outside view mode, the tag becomes "D" before the delete
                        ' handler runs.
                        FnChangeColValues("evOprtnTag", Action)
                        ' Delete runs on this page; no redirect happens on this path.
                        ProcDeleteAction()
                    End If

                    '================================================================================'
                    'ADD
                    '================================================================================'

                Case "N"
                    ' Add uses the same audit-then-dispatch pattern, logged as "Add".
                    If blnFrmShowMsg = False Then
                        'Audit Trial Unique id
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Add")
                    End If
                    'To handel if Form Already Opened in Modify/Execute/Delete.

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter "N" stored under the screen's CALLED key is what
                        ' distinguishes an Add request from the other redirected actions.
                        Session.Add(StrSCR & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        ' Outside view mode the tag becomes "N" before ProcAddAction runs.
                        FnChangeColValues("evOprtnTag", Action)
                        ' Add handling stays on this page when the screen is not in view mode.
                        ProcAddAction()

                    End If

                    '================================================================================'
                    'Modify
                    '================================================================================'

                Case "M"
                    'Audit Trial Unique id
                    If blnFrmShowMsg = False Then
                        ' Modify is logged as "Modify" before the mode check.
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Modify")
                    End If
                    'To handel if Form Already Opened in Add/Execute/Delete.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter "M" records the Modify request for the target page.
                        Session.Add(StrSCR & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        ' Outside view mode the tag becomes "M" before ProcEditAction.
                        FnChangeColValues("evOprtnTag", Action)
                        ProcEditAction()
                    End If

                    '================================================================================'
                    'Cancel
                    '================================================================================'

                Case "Z"
                    'Audit Trial Unique id
                    If blnFrmShowMsg = False Then
                        ' Cancel is audited like the others, but its dispatch differs for child
                        ' pages.
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Cancel")
                    End If

                    'To handel if Form Already Opened in Add/Modify/Execute.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' In view mode both child and non-child pages store "Z" and persist state.
                        ' Only a non-child page then redirects; a child page falls through to the
                        ' child handling below.
                        Session.Add(StrSCR & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        ' A child page in view mode does not redirect for Cancel, unlike every
                        ' other redirected action.
                        If Not IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                            ' Exiting here skips the persistence after End Select; that state was
                            ' already saved just above.
                            Exit Function
                        End If
                    End If

                    ' Traced paths: child in view mode reaches here with tag "Z"; a child page in
                    ' any other mode reaches here with its tag unchanged. A non-child page outside
                    ' view mode goes to the Else branch.
                    If IsChildPage Then
                        ' On a child page, Cancel runs ProcBtnUp instead of ProcCancelAction.
                        ProcBtnUp()
                        ' The "BtnUp" marker in session is set after ProcBtnUp returns, so it is
                        ' not set if ProcBtnUp throws.
                        Session("BtnTriggered") = "BtnUp"
                        ' Exiting skips the final AsgnEntColintoStorage and AsgnDsfldsintoSession.
                        ' On the child path outside view mode, state is therefore not persisted by
                        ' this method.
                        Exit Function
                    Else
                        ' Only non-child pages outside view mode reach this, with the tag set to
                        ' "Z".
                        FnChangeColValues("evOprtnTag", Action)
                        ProcCancelAction()
                    End If

                    '================================================================================'
                    'Confirm
                    '================================================================================'
                Case "C"
                    'Audit Trial Unique id
                    If blnFrmShowMsg = False Then
                        ' Confirm is logged as "Confirm".
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Confirm")
                    End If
                    'To handel if Form Already Opened in V/A/E.     
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter "C" is stored under the screen's CALLED key.
                        Session.Add(StrSCR & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        ' Like Draft, Confirm passes True as the third argument before running its
                        ' handler.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcConfirmAction()
                    End If

                    '================================================================================'
                    'Approval
                    '================================================================================'
                Case "A"
                    ' Approval is audited under the label "Approval".
                    If blnFrmShowMsg = False Then
                        'Audit Trial Unique id
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Approval")
                    End If
                    'To handel if Form Already Opened in V/A/E.     
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter "A" marks an Approval request for the target page.
                        Session.Add(StrSCR & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' Outside view mode, approval is handled on this page with the tag set to
                        ' "A".
                        ProcApprovalAction()
                    End If


                    '================================================================================'
                    'Reject
                    '================================================================================'

                Case "R"

                    ' Reject is audited under "Reject".
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Reject")
                    End If
                    'To handel if Form Already Opened in Add/Modify/Execute/Delete.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter "R" marks a Reject request.
                        Session.Add(StrSCR & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' Runs after the tag is changed to "R".
                        ProcRejectAction()
                    End If

                    '================================================================================'
                    'Clear
                    '================================================================================'

                Case "L"
                    ' Clear is audited under "Clear".
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    'To handel if Form Already Opened in V/A/E.     
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter "L" marks a Clear request.
                        Session.Add(StrSCR & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        ' Clear is the only branch that does not call FnChangeColValues when
                        ' outside view mode, so the tag keeps its previous value while
                        ' ProcClearAction runs.
                        ProcClearAction()
                    End If

                    '================================================================================'
                    'Print
                    '================================================================================'

                Case "P"
                    ' Print has no view-mode check and never redirects.
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    ' The tag is set to "P" only for the duration of ProcPrintAction.
                    FnChangeColValues("evOprtnTag", Action)
                    ' If ProcPrintAction throws, the restore on the next line is skipped and the
                    ' tag stays "P".
                    ProcPrintAction()
                    ' The tag is restored to the last character saved at the start. Example: a tag
                    ' of "V" before Print is "V" again afterwards, so Print leaves the screen mode
                    ' unchanged.
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))

                    '================================================================================'
                    'GetHistory
                    '================================================================================'

                Case "H"
                    ' GetHistory is audited under "History".
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                    End If
                    'To handel if Form Already Opened in V/A/E.     
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter "H" marks a history request for the target page.
                        Session.Add(StrSCR & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' History is fetched on this page with the tag set to "H".
                        ProcGetHistoryAction()
                    End If

                    '================================================================================'
                    'GetDraft
                    '================================================================================'

                Case "G"

                    ' GetDraft is audited under "GetDraft".
                    If blnFrmShowMsg = False Then
                        'Audit Trial Unique id
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If

                    'To handel if Form Already Opened in V/A/E.     
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter "G" marks a GetDraft request.
                        Session.Add(StrSCR & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' Runs only outside view mode, with the tag set to "G".
                        ProcGetDraftAction()

                    End If

                    '================================================================================'
                    'GetUnAuthorised
                    '================================================================================'

                Case "U"

                    ' GetUnAuthorised is audited under "GetUnauthorised".
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    End If
                    'To handel if Form Already Opened in V/A/E.      
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter "U" marks this request for the target page.
                        Session.Add(StrSCR & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' Runs on this page with the tag set to "U".
                        ProcGetUnauthorised()
                    End If

                    '================================================================================'
                    'execute
                    '================================================================================'

                Case "E"

                    ' Execute is audited under "Execute".
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    'To handel if Form Already Opened in Add/Modify/Delete.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter "E" marks an Execute request.
                        Session.Add(StrSCR & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=" & "YES" & "", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "", False)
                        End If
                    Else
                        ' Outside view mode, the tag is "E" only while ProcExecuteAction runs.
                        FnChangeColValues("evOprtnTag", Action)
                        ' If this handler throws, the restore on the next line is skipped.
                        ProcExecuteAction()
                        ' As with Print, the tag goes back to the value saved at the start. On the
                        ' view-mode redirect path there is no restore, so the tag stays "E" there.
                        ' A letter matching no case runs no handler and reaches only the
                        ' persistence below.
                        FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                    End If
            End Select


            'Persist the Combo Values, Text Values and DataCall Fld Values 
            'in Object Collection as Stack, as when the Screen is hidden 
            'because of processing of Form on another layer
            AsgnEntColintoStorage()

            'Persist the Data Fields and Value in Array
            AsgnDsfldsintoSession()

        Catch


            ' A bare Throw rethrows the original exception with its stack trace intact; no cleanup
            ' or logging happens here.
            Throw
        End Try
    End Function

#End Region

End Class
