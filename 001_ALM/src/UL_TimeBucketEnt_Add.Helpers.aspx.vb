Imports OM_ALM.Operational.ALM
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports TTDateWeb
Imports System.Xml
Imports THEMEPROCBS
Imports TTtext
Imports System.Web.SessionState

Partial Class UL_TimeBucketEnt_Add
    Inherits System.Web.UI.Page

#Region "GHU Code"

    ''' <summary>
    ''' Dispatches the toolbar actions G, H and U using the four pipe-separated fields in
    ''' HdnPageQryStrVal (menu id, screen id, menu path, access rights). Each branch writes an audit
    ''' row unless blnFrmShowMsg is True. When the entity's evOprtnTag is "V" it records the action
    ''' in session and redirects to StrAddPageName. Otherwise it runs the matching Proc action on
    ''' this page. Any other ToolTxt value does nothing.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try

            Dim StrMainMenuId As String
            Dim StrScreenId As String
            Dim StrMenuPath As String
            Dim StrAccessRights As String

            StrMainMenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrScreenId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            StrMenuPath = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            StrAccessRights = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            If ToolTxt.Value.Trim = "G" Then
                If blnFrmShowMsg = False Then
                    ' The audit call is skipped when this runs again from the message flow, so a
                    ' single user action is not audited twice.
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                End If
                ' A page in "V" mode does not run the action itself: it saves state and reloads
                ' the add page, which can read the "CALLED" session key to learn which action was
                ' asked for.
                If FnRtnColValue("evOprtnTag") = "V" Then

                    ' HttpSessionState.Add overwrites any existing item with the same key, so only
                    ' the latest action per screen id is kept.
                    Session.Add(StrScreenId & "CALLED", "G")

                    ' The tag is changed before the two Asgn calls, so the state they save already
                    ' carries the new action letter.
                    FnChangeColValues("evOprtnTag", "G")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage Then
                        ' Passing False to Response.Redirect does not end the request, so any code
                        ' after this call still runs. The CHILD=YES flag is added only when the
                        ' page is a child page.
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccessRights & "&MID=" + StrMainMenuId + "&SCR=" & StrScreenId & "&MPT=" & StrMenuPath & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccessRights & "&MID=" + StrMainMenuId + "&SCR=" & StrScreenId & "&MPT=" & StrMenuPath, False)
                    End If

                Else
                    FnChangeColValues("evOprtnTag", "G")
                    ProcGetDraftAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If

            ElseIf ToolTxt.Value.Trim = "H" Then
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                End If

                If FnRtnColValue("evOprtnTag") = "V" Then

                    Session.Add(StrScreenId & "CALLED", "H")

                    FnChangeColValues("evOprtnTag", "H")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccessRights & "&MID=" + StrMainMenuId + "&SCR=" & StrScreenId & "&MPT=" & StrMenuPath & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccessRights & "&MID=" + StrMainMenuId + "&SCR=" & StrScreenId & "&MPT=" & StrMenuPath, False)
                    End If

                Else
                    FnChangeColValues("evOprtnTag", "H")
                    ProcGetHistoryAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If

            ElseIf ToolTxt.Value.Trim = "U" Then
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                End If
                If FnRtnColValue("evOprtnTag") = "V" Then

                    Session.Add(StrScreenId & "CALLED", "U")

                    FnChangeColValues("evOprtnTag", "U")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccessRights & "&MID=" + StrMainMenuId + "&SCR=" & StrScreenId & "&MPT=" & StrMenuPath & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccessRights & "&MID=" + StrMainMenuId + "&SCR=" & StrScreenId & "&MPT=" & StrMenuPath, False)
                    End If

                Else
                    FnChangeColValues("evOprtnTag", "U")
                    ProcGetUnauthorised()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            End If


        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Handles the "Get It" quick-jump box. The typed value is upper-cased and resolved by
    ''' objUIFunctions for the current screen and the user's id and job role, and then either opens
    ''' a new window or redirects to the screen that was found.
    ''' </summary>
    Private Function FnGetIt()
        Try

            Dim StrItem As String
            Dim ColGetItItems As Collection

            StrItem = Request.Form("txtGetIt").ToUpper()
            ColGetItItems = New Collection
            ColGetItItems = objUIFunctions.FnGetItCommon(StrItem, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))

            ' A Nothing result means the entry could not be resolved, so focus goes back to the
            ' text box and nothing else happens.
            If IsNothing(ColGetItItems) Then
                SetFocus("txtGetIt")
                Exit Function
            End If

            Session("BtnTriggered") = "btnGetIt"
            ' -1 is the integer form of the Boolean True.
            If ColGetItItems("HasValues") = -1 Then

                'to avoid page refresh
                Dim PrvMnuPath As String
                ' HdnPageQryStrVal is pointed at the target screen's menu|screen|path|rights only
                ' while the jump is prepared, and it is restored at the end. The current page
                ' therefore keeps its own context if it stays loaded.
                PrvMnuPath = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = ColGetItItems("MnuId") + "|"
                HdnPageQryStrVal.Value += ColGetItItems("ScreenId") + "|"
                HdnPageQryStrVal.Value += ColGetItItems("MenuPath") + "|"
                HdnPageQryStrVal.Value += ColGetItItems("AccessRights")
                ' Builds the target's "CALLED" value as acronym, type, mode and key fields, joined
                ' by StrSeperator.
                Session(ColGetItItems("ScreenId") & "CALLED") = ColGetItItems("ScrAcronym") + StrSeperator

                Session(ColGetItItems("ScreenId") & "CALLED") += ColGetItItems("ScrType") + StrSeperator
                Session(ColGetItItems("ScreenId") & "CALLED") += ColGetItItems("Mode") + StrSeperator
                Session(ColGetItItems("ScreenId") & "CALLED") += ColGetItItems("KeyFields")

                Session(ColGetItItems("ScreenId") & "PrntTlBarAXN") = ColGetItItems("Mode")
                ' With SplitLength above 1, the screen types EV and N open through a registered
                ' startup script instead of redirecting. EV also sets evScrType in session.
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

                HdnPageQryStrVal.Value = PrvMnuPath

            End If

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "FUNCTIONS"
    ''' <summary>
    ''' ColnEntVar is an array of Collections, each keyed "NAME" and "INNERTEXT". A VB Collection
    ''' cannot replace an item in place, so the value is removed and then added again under the same
    ''' key. ColnEntVar must not be Nothing, because UBound is called on it with no check.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim intDSUpper As Integer
            Dim intDSCounter As Integer
            Dim InnOldValue As Object

            intDSUpper = UBound(ColnEntVar, 1)

            ' The loop does not stop at the first match, so every entry with this NAME gets
            ' updated.
            For intDSCounter = 0 To intDSUpper
                If ColnEntVar(intDSCounter).Item("NAME") = ItemName Then


                    InnOldValue = ColnEntVar(intDSCounter).Item("INNERTEXT")
                    ColnEntVar(intDSCounter).Remove("INNERTEXT")


                    If Append Then
                        ' With Append, the new text goes after the old, so "AB" with "C" gives
                        ' "ABC".
                        ColnEntVar(intDSCounter).Add(InnOldValue + ItemValue, "INNERTEXT")

                    Else
                        ColnEntVar(intDSCounter).Add(ItemValue, "INNERTEXT")
                    End If

                End If
            Next intDSCounter

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the INNERTEXT of the first entry whose NAME matches. It returns "" when there is no
    ''' match or when ColnEntVar is Nothing.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim intDSUpper As Integer
            Dim intDScounter As Integer

            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then

                intDSUpper = UBound(ColnEntVar, 1)
                For intDScounter = 0 To intDSUpper
                    If ColnEntVar(intDScounter).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(intDScounter).Item("INNERTEXT")
                        Exit For
                    End If
                Next intDScounter
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reports whether the ERRMSG root has at least one direct child element named MsgType. Callers
    ''' upper-case both the XML and the name, so "&lt;ErrMsg&gt;&lt;Validations/&gt;" matches
    ''' "VALIDATIONS". A document with no ERRMSG root throws when SelectNodes is called on Nothing.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Dim XMLDoc As New XmlDocument
        Dim XNdeErrMsg As XmlNode
        Dim IntLen As Integer

        Try
            ' Clearing XmlResolver stops the parser from fetching external DTDs or entities.
            XMLDoc.XmlResolver = Nothing
            XMLDoc.LoadXml(StrXML)
            XNdeErrMsg = XMLDoc.SelectSingleNode("ERRMSG")
            IntLen = XNdeErrMsg.SelectNodes(MsgType).Count
            If IntLen > 0 Then FnIsMsgTypeExist = True
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads the BTNTYPE, DEFFOCUS and DEFEVENT texts from ERRMSG/MSGBOXSET into the three ByRef
    ''' arguments, matched by position.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim XEle As XmlElement

            XEle = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = XEle.Item("BTNTYPE").InnerText
            StrDefFocus = XEle.Item("DEFFOCUS").InnerText
            StrDefEvent = XEle.Item("DEFEVENT").InnerText

            XEle = Nothing
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns the XML held in StrRtnErrMsg into a client-side FnDispMsg call, and chooses the
    ''' dialog's default event, focus and button type. Explicit MSGBOXSET settings come first.
    ''' Otherwise view-type actions get a plain OK dialog. Save-type actions C, A and E become a
    ''' yes/no question when business-rule exceptions are present.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Dim StrToExec As String
        Dim XMLDoc As New XmlDocument
        Dim XNdeErrMsg As XmlNode
        Dim StrBtnType As String
        Dim StrDefFocus As String
        Dim StrDefEvent As String
        Dim StrScrType As String
        Try
            XMLDoc.XmlResolver = Nothing
            XMLDoc.LoadXml(StrRtnErrMsg)
            XNdeErrMsg = XMLDoc.SelectSingleNode("ERRMSG")
            If XNdeErrMsg.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XMLDoc, StrDefEvent, StrDefFocus, StrBtnType)
            Else
                Select Case Action
                    Case "F", "V", "D", "N", "M", "R", "H", "G", "U", "PB", "Z", "CN", "AP"
                        StrDefEvent = "ok"
                        StrDefFocus = "ok"
                        StrBtnType = "ok"
                    Case "C", "A", "E"
                        If FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("BRExceptions")) Then
                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", " Do You Want to Continue? ")
                            StrDefEvent = "yesno"
                            StrDefFocus = "yes"
                            StrBtnType = "no"
                        Else
                            StrDefEvent = "ok"
                            StrDefFocus = "ok"
                            StrBtnType = "ok"
                        End If

                End Select
            End If
            ' An edit with no message text shows no dialog and reloads the data through
            ' FnRetriveFromDs instead.
            If (Action = "E") And (FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "") Then
                FnRetriveFromDs()
            Else
                ' JavaScriptStringEncode escapes quotes and line breaks, so the XML can sit inside
                ' a single-quoted JavaScript literal.
                StrToExec = "<SCRIPT language='javascript'>FnDispMsg('" & HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & StrDefEvent & "', 'Alert',true,'" & StrDefFocus & "','" & StrBtnType & "');"
                If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                    ' ViewState returns an Object, and comparing it with Nothing treats Nothing as
                    ' "". An empty stored ScrType therefore also falls back to Y or N, depending
                    ' on blnHasChildPage.
                    If Me.ViewState("ScrType") <> Nothing Then
                        StrScrType = Me.ViewState("ScrType")
                    Else
                        If blnHasChildPage Then
                            StrScrType = "Y"
                        Else
                            StrScrType = "N"
                        End If
                    End If
                    HdnScrType.Value = Trim(StrScrType)
                    StrToExec = StrToExec & "FnAfterTBaction('" & Trim(StrScrType) & "');"
                Else
                    If FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                        ' When validation messages are present, the toolbar state is rolled back
                        ' to the action saved before this one, and the toolbar is rebuilt on the
                        ' client.
                        ToolTxt.Value = Me.ViewState("PreTBAction")

                        If Me.ViewState("ScrType") <> Nothing Then
                            StrScrType = Me.ViewState("ScrType")
                        Else
                            If blnHasChildPage Then
                                StrScrType = "Y"
                            Else
                                StrScrType = "N"
                            End If
                        End If

                        HdnScrType.Value = Trim(StrScrType)
                        StrToExec = StrToExec & "objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');"
                    End If
                End If

                StrToExec = StrToExec & "</SCRIPT>"
                ' The key "ErrorMsg" is fixed, so only the first script registered under it in a
                ' request is emitted.
                RegisterStartupScript("ErrorMsg", StrToExec)
                Me.ViewState("StrRtnErrMsg") = StrRtnErrMsg
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the inner XML of the first TagName element anywhere in the document. The prefix is
    ''' always read from MSGVALUE, so with TagName "MSGVALUE" this appends. For example, "Rate
    ''' missing." becomes "Rate missing. Do You Want to Continue? ". A missing tag makes XEle
    ''' Nothing, and the call then throws.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Try
            Dim XMLDoc As New XmlDocument
            XMLDoc.XmlResolver = Nothing
            XMLDoc.LoadXml(XMLStr)
            Dim XEle As XmlElement = XMLDoc.GetElementsByTagName(TagName).Item(0)
            XEle.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") & value
            Return XMLDoc.InnerXml
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the inner XML of the first element with this tag name in document order, or "" if
    ''' there is none. Child markup and entity escapes are kept as they are.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Try
            Dim XMLDoc As New XmlDocument
            XMLDoc.XmlResolver = Nothing
            XMLDoc.LoadXml(Str)
            Dim XNdeList As XmlNodeList
            XNdeList = XMLDoc.GetElementsByTagName(TagName)
            If XNdeList.Count > 0 Then
                Return XNdeList.Item(0).InnerXml
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Takes a 1-based position from a pipe-separated string. For "M1|S2|P3|R4", position 2 gives
    ''' "S2". For "M1|S2", position 3 gives "" because there are only 2 parts. Position 0 or below
    ''' is outside the array and throws.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrSplitVal(4) As String

            StrSplitVal = Split(Value, "|")

            If StrSplitVal.Length < ForMenuOrScreenOrPathOrRights Then
                Return ""
            End If

            Return StrSplitVal(ForMenuOrScreenOrPathOrRights - 1)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Passes the session's UNQID along with the screen id and key fields to objUIFunctions, and
    ''' returns its result without change.
    ''' </summary>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Try
            Dim StrUnAuthorizedId(2) As String
            Dim StrUnqId As String
            StrUnqId = Session("UNQID")
            StrUnAuthorizedId = objUIFunctions.FnGetUnAuthorizedId(StrUnqId, ScrId, KeyFields)
            Return StrUnAuthorizedId
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds HdnPageQryStrVal field by field. Each query-string value (MID, SCR, MPT, ACR)
    ''' overrides the matching field from the previous posted value. For example, "M1|S1|P1|R1" with
    ''' ?SCR=S9 becomes "M1|S9|P1|R1".
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim Value As String
            Value = HdnPageQryStrVal.Value
            ' A missing query key gives Nothing, which VB compares equal to "", so a missing key
            ' and an empty key both keep the earlier value.
            If Not Request.QueryString("MID") = "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(Value, 1) & "|"
            End If
            If Not Request.QueryString("SCR") = "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(Value, 2) & "|"
            End If
            If Not Request.QueryString("MPT") = "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(Value, 3) & "|"
            End If
            If Not Request.QueryString("ACR") = "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(Value, 4)
            End If
            ' HdnStrTag is updated only when the access-rights field is not empty, so a blank
            ' value leaves the earlier tag in place.
            If Not FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) = "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
        Catch
            Throw
        End Try
    End Function

#End Region

End Class
