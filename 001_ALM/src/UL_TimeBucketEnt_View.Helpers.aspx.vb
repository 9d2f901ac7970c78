Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports TTEXCEPTIONS


Partial Public Class UL_TimeBucketEnt_View
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs the Get Draft, Get History and Get Unauthorised toolbar actions, choosing the branch
    ''' from the trimmed ToolTxt value rather than the Action argument; any other toolbar value does
    ''' nothing. In view mode ("V" operation tag) the action is recorded and the user is redirected
    ''' to the add page. In any other mode the matching retrieval runs on this page. Both paths save
    ''' the entity collection and the dataset fields afterwards.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            Dim StrMnuId As String
            Dim StrScrId As String
            Dim StrMPath As String
            Dim StrAcs As String

            ' The hidden field holds "menu|screen|path|rights", so positions 1 to 4 give, for
            ' example, "M01", "S05", "Path", "RW" from "M01|S05|Path|RW".
            StrMnuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            StrMPath = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            StrAcs = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            Select Case ToolTxt.Value.Trim
                Case "G" ' Get Draft
                    ' The audit row is written only when the call does not come from the message
                    ' display path (blnFrmShowMsg False), so a repeated call does not log the
                    ' action twice.
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "GetDraft")
                    ' In view mode the action is not run here; it is stored under the screen id
                    ' plus "CALLED" for the add page to act on.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrScrId & "CALLED", "G")
                        ' The tag is changed before AsgnEntColintoStorage, so the stored
                        ' collection already carries the new mode when the redirect happens.
                        FnChangeColValues("evOprtnTag", "G")

                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            ' Passing False to Redirect does not end the request, so the code
                            ' after the Select still runs. CHILD=YES is appended only when this
                            ' page is a child page.
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcs & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcs & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMPath, False)
                        End If
                    Else
                        ' Outside view mode the draft is fetched in place, and only then are the
                        ' entity collection and dataset fields saved, so the saved state reflects
                        ' the fetched draft.
                        FnChangeColValues("evOprtnTag", "G")
                        Call ProcGetDraftAction()
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                    End If

                Case "H" ' Get History
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "History")
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Same deferral as Get Draft, with "H" stored as the pending action for
                        ' the add page.
                        Session.Add(StrScrId & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", "H")

                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcs & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcs & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMPath, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", "H")
                        ProcGetHistoryAction()
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                    End If

                Case "U" ' Get Unauthorized
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "GetUnauthorised")
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Same deferral as Get Draft, with "U" stored as the pending action.
                        Session.Add(StrScrId & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", "U")
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcs & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcs & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMPath, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", "U")
                        ProcGetUnauthorised()
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                    End If
            End Select
        Catch
            Throw
        End Try

    End Function
    ''
    Private Function FnGetIt()
        ' Resolves the upper-cased text typed into txtGetIt into a target screen and opens it. If
        ' the lookup returns Nothing, focus goes back to the input box.
        Try
            Dim StrItem As String = Request.Form("txtGetIt").ToUpper
            Dim ColGetItItems As Collection = New Collection
            ColGetItItems = objUIFunctions.FnGetItCommon(StrItem, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(ColGetItItems) Then
                SetFocus("txtGetIt")
            Else
                Session("BtnTriggered") = "btnGetIt"
                ' -1 is the numeric value of VB True, so this branch runs only when the lookup
                ' reported values.
                If ColGetItItems("HasValues") = -1 Then
                    ' The current hidden query values are kept so they can be put back at the end.
                    ' Meanwhile the field temporarily holds the target screen's menu, screen, path
                    ' and rights.
                    Dim StrPrnQryStrVal As String = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = ColGetItItems("MnuId") + "|"
                    HdnPageQryStrVal.Value += ColGetItItems("ScreenId") + "|"
                    HdnPageQryStrVal.Value += ColGetItItems("MenuPath") + "|"
                    HdnPageQryStrVal.Value += ColGetItItems("AccessRights")
                    ' The target screen's "CALLED" session entry is built as acronym, type, mode
                    ' and key fields joined by StrSeperator, and its toolbar action is set to the
                    ' mode.
                    Session(ColGetItItems("ScreenId") & "CALLED") = ColGetItItems("ScrAcronym") + StrSeperator
                    Session(ColGetItItems("ScreenId") & "CALLED") += ColGetItItems("ScrType") + StrSeperator
                    Session(ColGetItItems("ScreenId") & "CALLED") += ColGetItItems("Mode") + StrSeperator
                    Session(ColGetItItems("ScreenId") & "CALLED") += ColGetItItems("KeyFields")
                    Session(ColGetItItems("ScreenId") & "PrntTlBarAXN") = ColGetItItems("Mode")
                    ' When SplitLength is above 1, screen types "EV" and "N" register PageType as
                    ' a startup script. Every other case redirects to PageType.
                    If ColGetItItems("SplitLength") > 1 Then
                        Select Case UCase(ColGetItItems("ScrType"))
                            Case "EV"
                                Session("evScrType") = "EV"
                                RegisterStartupScript("OpenNewWindow", ColGetItItems("PageType"))
                            Case "N"
                                RegisterStartupScript("OpenNewWindow", ColGetItItems("PageType"))
                            Case Else
                                Response.Redirect(ColGetItItems("PageType"), False)
                        End Select
                    Else
                        Response.Redirect(ColGetItItems("PageType"), False)
                    End If
                    ' This restore runs even after a redirect, because Redirect was called with
                    ' False.
                    HdnPageQryStrVal.Value = StrPrnQryStrVal
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' ColnEntVar is an array of Collections, each keyed by "NAME" and "INNERTEXT". A Collection
    ''' item cannot be replaced in place, so the text is removed and added again under the same key.
    ''' Every entry with a matching name is updated, because the loop has no early exit. With Append
    ''' True, "AB" plus "C" gives "ABC".
    ''' </summary>
    Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Dim i As Integer
        Try
            For i = 0 To UBound(ColnEntVar, 1)
                If ColnEntVar(i)("NAME") = ItemName Then
                    Dim TempColVal
                    TempColVal = ColnEntVar(i)("INNERTEXT")
                    ColnEntVar(i).Remove("INNERTEXT")
                    If Append = True Then
                        ColnEntVar(i).Add(TempColVal + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(i).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the INNERTEXT of the first entry whose NAME matches. It returns "" when ColnEntVar
    ''' is Nothing or no entry matches.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Dim i As Integer
        Try
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                For i = 0 To UBound(ColnEntVar, 1)
                    If ColnEntVar(i)("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(i)("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Counts the children of the ERRMSG root that have the given element name. XML names are
    ''' case-sensitive, so callers upper-case both the XML and the type before calling. The result
    ''' stays False when none are found.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim SNL As XmlNodeList
            Dim SN As XmlNode
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrXML)
            SN = XDoc.SelectSingleNode("ERRMSG")

            'MsgType can be "Validations","BRexceptions","Warning","CheckForError" And "Process"
            SNL = SN.SelectNodes(MsgType)

            Dim IntCnt As Integer = SNL.Count
            If IntCnt > 0 Then
                FnIsMsgTypeExist = True
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fills the three ByRef outputs from the BTNTYPE, DEFFOCUS and DEFEVENT children of
    ''' ERRMSG/MSGBOXSET. It is called only after FnShowMsgPage has checked that MSGBOXSET exists.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As System.Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim XE As System.Xml.XmlElement
            'MsgBoxSet
            XE = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = XE.Item("BTNTYPE").InnerText ' Type of Button
            StrDefFocus = XE.Item("DEFFOCUS").InnerText ' Button to focus
            StrDefEvent = XE.Item("DEFEVENT").InnerText ' Event to call
            XE = Nothing
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Turns the XML in StrRtnErrMsg into a client-side FnDispMsg popup. Button settings come from
    ''' MSGBOXSET when present; otherwise they are chosen by action. After the popup, the script
    ''' either re-initialises the toolbar for process messages or rebuilds it for validation
    ''' failures.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim StrScrp As String
            Dim StrScrType As String
            Dim StrDefEve As String
            Dim StrDefFocus As String
            Dim StrBtnType As String
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            Dim XN As XmlNode
            XN = XDoc.SelectSingleNode("ERRMSG")

            If XN.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, StrBtnType, StrDefFocus, StrDefEve)
            Else
                Select Case Action
                    ' Action codes outside both lists leave the three button strings unset.
                    Case "F", "D", "V", "N", "M", "R", "H", "G", "U", "PB", "Z", "CN", "AP"
                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEve = "ok"
                    Case "C", "A", "E"
                        ' For create, amend and edit actions with business-rule exceptions, a
                        ' question is appended to the message. A yes/no box then opens with focus
                        ' on yes and "no" as the default event.
                        If FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("BRExceptions")) = True Then

                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", " Do You Want to Continue? ")
                            StrBtnType = "yesno"
                            StrDefFocus = "yes"
                            StrDefEve = "no"
                        Else
                            StrBtnType = "ok"
                            StrDefFocus = "ok"
                            StrDefEve = "ok"
                        End If
                End Select
            End If

            Dim blnRtnMsgCheck As Boolean
            ' An edit that produced an empty MSGVALUE shows no popup. The data is reloaded from
            ' the dataset instead, and neither the script nor the ViewState copy is written.
            blnRtnMsgCheck = (Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "")
            If blnRtnMsgCheck = True Then
                Call FnRetriveFromDs()
                Exit Function
            End If
            ' Every value is JavaScript-string-encoded so quotes in the message text cannot break
            ' the generated script literal.
            StrScrp = "<SCRIPT language='javascript'>" & _
                    "FnDispMsg('" & HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & HttpUtility.JavaScriptStringEncode(StrBtnType) & "', 'Alert',true,'" & HttpUtility.JavaScriptStringEncode(StrDefFocus) & "','" & HttpUtility.JavaScriptStringEncode(StrDefEve) & "');"

            ' When the screen type is not in ViewState, it falls back to "Y" if the page has a
            ' child page and "N" otherwise. The result is mirrored into HdnScrType for the client.
            If AfterTbAction = True And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) = True Then
                If ViewState("ScrType") <> Nothing Then
                    StrScrType = CStr(ViewState("ScrType"))
                Else
                    If blnHasChildPage = True Then
                        StrScrType = "Y"
                    Else
                        StrScrType = "N"
                    End If
                End If
                HdnScrType.Value = Trim(StrScrType)
                StrScrp = StrScrp + "FnAfterTBaction('" & HttpUtility.JavaScriptStringEncode(Trim(StrScrType)) & "');"
                '' -- To instantiate ToolBar Object after process before message popup javascript is called on 20081126
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) = True Then
                ' On validation errors the previous toolbar action is put back into ToolTxt, and
                ' the toolbar is rebuilt and its buttons switched for the screen type.
                ToolTxt.Value = CStr(ViewState("PreTBAction"))
                If ViewState("ScrType") <> Nothing Then
                    StrScrType = CStr(ViewState("ScrType"))
                Else
                    If blnHasChildPage = True Then
                        StrScrType = "Y"
                    Else
                        StrScrType = "N"
                    End If
                End If
                HdnScrType.Value = Trim(StrScrType)
                StrScrp = StrScrp + "objTB.Build('" & HttpUtility.JavaScriptStringEncode(Trim(StrScrType)) & "');" + "objTB.fnChangeTBBtn('" & HttpUtility.JavaScriptStringEncode(Trim(StrScrType)) & "');"
            End If

            StrScrp = StrScrp + "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", StrScrp)

            ' The final message, including any appended question, is kept in ViewState for later
            ' postbacks.
            ViewState("StrRtnErrMsg") = StrRtnErrMsg

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the inner XML of the first TagName element with the current MSGVALUE content
    ''' followed by value, then returns the whole document's XML. The existing text is always read
    ''' from MSGVALUE, whatever TagName is. For example, "Limit exceeded." becomes "Limit exceeded.
    ''' Do You Want to Continue? ".
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Try

            Dim XDoc As New XmlDocument
            XDoc.LoadXml(XMLStr)
            Dim XE As XmlElement
            XE = XDoc.GetElementsByTagName(TagName).Item(0)
            ' The value is assigned as InnerXml, so any markup in it is parsed rather than
            ' escaped.
            XE.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") + value
            FnSetTagValue = XDoc.InnerXml

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Searches the whole document, not just the root's children, and returns the inner XML of the
    ''' first element with the name. It returns "" when there is no such element.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Try
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(Str)

            Dim XNL As XmlNodeList
            XNL = XDoc.GetElementsByTagName(TagName)

            If XNL.Count > 0 Then
                FnGetTagValue = XNL(0).InnerXml
            Else
                FnGetTagValue = ""
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The position is 1-based: "M01|S05|Path|RW" with 2 gives "S05", and with 5 gives "". The
    ''' array sized here is replaced by the one Split returns.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrTmp() As String = New String(4) {}
            StrTmp = Split(Value, "|")
            If StrTmp.Length >= ForMenuOrScreenOrPathOrRights Then
                FnRetPageHdnVal = StrTmp(ForMenuOrScreenOrPathOrRights - 1)
            Else
                FnRetPageHdnVal = ""
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Passes the session's UNQID with the screen id and key fields to the shared UI functions
    ''' object. The array it gets back is returned unchanged.
    ''' </summary>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Try
            Dim StrVal() As String = New String(2) {}
            Dim strUIN As String = Session("UNQID")
            StrVal = objUIFunctions.FnGetUnAuthorizedId(strUIN, ScrId, KeyFields)
            Return StrVal
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the "menu|screen|path|rights" hidden value from the MID, SCR, MPT and ACR query
    ''' parameters. Each part falls back to the same position of the previous hidden value, so a
    ''' postback without a query string keeps the earlier values.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try

            Dim TmpStr As String
            TmpStr = HdnPageQryStrVal.Value

            ' A missing query parameter comes back as Nothing, and VB compares Nothing as equal to
            ' "". A missing parameter therefore takes the fallback branch just like an empty one.
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(TmpStr, 1) & "|"
            End If


            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(TmpStr, 2) & "|"
            End If


            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(TmpStr, 3) & "|"
            End If

            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(TmpStr, 4)
            End If

            ' HdnStrTag is overwritten only when the rebuilt rights part is non-empty; otherwise
            ' it keeps its earlier value.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

        Catch
            Throw
        End Try
    End Function

End Class
