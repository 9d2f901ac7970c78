#Region " Imports "

Imports System.Web.UI

#End Region

Partial Public Class UL_CatgryGLHeadLink_Add
    Inherits System.Web.UI.Page

#Region " Variable Declaration for the Buttons Backend Functionality "


    ''' <summary>
    ''' Implements the toolbar, quick-navigation and message-display parts of a page, plus a store
    ''' of named entity values that these parts share. HdnPageQryStrVal carries menu id, screen id,
    ''' menu path and access rights joined by "|", and FnRetPageHdnVal reads them by position.
    ''' ColnEntVar is an array of Collections keyed "NAME" and "INNERTEXT"; FnRtnColValue reads it
    ''' and FnChangeColValues rewrites it. Toolbar actions G, H and U either save state and redirect
    ''' to StrAddPageName when the operation tag is "V", or run in place. Messages arrive as XML
    ''' text with root ERRMSG in StrRtnErrMsg, which FnShowMsgPage turns into a startup script.
    ''' </summary>
    Dim strlang As String
    ''' <summary>
    ''' Holds the ERRMSG XML. FnShowMsgPage may append resource text to its MSGVALUE element before
    ''' it is shown and saved in ViewState.
    ''' </summary>
    Dim StrRtnErrMsg As String
    ''' <summary>
    ''' Each element is a Collection with at least the keys "NAME" and "INNERTEXT". FnRtnColValue
    ''' accepts Nothing here, but FnChangeColValues calls UBound and so needs the array to exist.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim StrScrType As String
    Dim IsChildPage As Boolean
    Protected WithEvents btnGetIt As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Positions 1 to 4 are menu id, screen id, menu path and access rights, as read by
    ''' FnRetPageHdnVal and rebuilt in that order by FnGetIt.
    ''' </summary>
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    ''' <summary>
    ''' The toolbar action letter. FnGHUToolBarAction branches on this value, and FnShowMsgPage
    ''' restores it from ViewState("PreTBAction") when validation messages come back.
    ''' </summary>
    Protected WithEvents ToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden


#End Region

#Region " Toolbar Implementation - ToolBar Functions Starts Here"

    ''' <summary>
    ''' Chooses the branch by ToolTxt.Value, trimmed. Values other than G, H and U do nothing.
    ''' Passing blnFrmShowMsg as True skips the audit entry, so an action repeated from the message
    ''' flow is not recorded twice.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)

        Try
            ' The four parts are read by position; any part missing from the hidden value comes
            ' back as "".
            Dim StrMnuId As String = Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim StrScrId As String = Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim StrMnuPath As String = Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim StrAcrscreen As String = Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            Select Case ToolTxt.Value.Trim
                Case "G"
                    If Not blnFrmShowMsg Then
                        ' The audit row carries the menu id and today's date formatted with
                        ' Global_asax.DateFormat.
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, THEMEPROCBS.Global_asax.DateFormat), "GetDraft")
                    End If
                    ' In mode "V" the action cannot run on this page. The tag, the entity
                    ' collection and the dataset fields are saved first, and Session(screen id &
                    ' "CALLED") gets the action letter, so the page reached by the redirect finds
                    ' them.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrScrId & "CALLED", "G")
                        Me.FnChangeColValues("evOprtnTag", "G")
                        Me.AsgnEntColintoStorage()
                        Me.AsgnDsfldsintoSession()

                        If IsChildPage Then
                            ' Redirect with False does not end the request, so the code after the
                            ' Select still runs. For example, with "M1|S1|P|RW" the query string
                            ' becomes ?ACR=RW&MID=M1&SCR=S1&MPT=P&SCRTYP=..., with &CHILD=YES
                            ' added only on a child page.
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcrscreen & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMnuPath & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcrscreen & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMnuPath & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' The tag is changed before ProcGetDraftAction runs, so that procedure
                        ' already sees "G". State is saved only after the procedure has changed
                        ' it.
                        Me.FnChangeColValues("evOprtnTag", "G")
                        Me.ProcGetDraftAction()
                        Me.AsgnEntColintoStorage()
                        Me.AsgnDsfldsintoSession()
                    End If
                ' History follows the same pattern as "G", with the letter "H" and
                ' ProcGetHistoryAction.
                Case "H"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, THEMEPROCBS.Global_asax.DateFormat), "History")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrScrId & "CALLED", "H")
                        Me.FnChangeColValues("evOprtnTag", "H")
                        Me.AsgnEntColintoStorage()
                        Me.AsgnDsfldsintoSession()

                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcrscreen & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMnuPath & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcrscreen & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMnuPath & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        Me.FnChangeColValues("evOprtnTag", "H")
                        Me.ProcGetHistoryAction()
                        Me.AsgnEntColintoStorage()
                        Me.AsgnDsfldsintoSession()
                    End If
                ' Get-unauthorised follows the same pattern, with the letter "U" and
                ' ProcGetUnauthorised.
                Case "U"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, THEMEPROCBS.Global_asax.DateFormat), "GetUnauthorised")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrScrId & "CALLED", "U")
                        Me.FnChangeColValues("evOprtnTag", "U")
                        Me.AsgnEntColintoStorage()
                        Me.AsgnDsfldsintoSession()

                        If Me.IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcrscreen & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMnuPath & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrAcrscreen & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMnuPath & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        Me.FnChangeColValues("evOprtnTag", "U")
                        Me.ProcGetUnauthorised()
                        Me.AsgnEntColintoStorage()
                        Me.AsgnDsfldsintoSession()
                    End If
            End Select

        Catch
            ' A bare Throw rethrows with the original stack trace.
            Throw
        End Try

    End Function
#End Region

#Region " GetIt Functionality "

    ''' <summary>
    ''' Sends the upper-cased search text to FnGetItCommon for this screen and user role. When the
    ''' result is Nothing, focus goes back to the search box and nothing else happens.
    ''' </summary>
    Private Function FnGetIt()
        Try

            Dim StrSearch As String
            Dim StrPrnQryStrVal As String
            ' The posted form must contain txtGetIt, since ToUpper is called on the value
            ' directly.
            StrSearch = Request.Form("txtGetIt").ToUpper
            Dim ObjColRtnGtIt As New Collection
            ObjColRtnGtIt = objUIFunctions.FnGetItCommon(StrSearch, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(ObjColRtnGtIt) Then
                SetFocus("txtGetIt")
                Exit Function
            End If
            Session("BtnTriggered") = "btnGetIt"
            ' -1 is the numeric value of True in Visual Basic, so this block runs only when a
            ' target screen was found.
            If ObjColRtnGtIt("HasValues") = -1 Then

                ' The page's own value is kept aside and restored after the redirect or script is
                ' set up. In between, the hidden field holds the target's menu id, screen id, menu
                ' path and access rights.
                StrPrnQryStrVal = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = ObjColRtnGtIt("MnuId") + "|"
                HdnPageQryStrVal.Value += ObjColRtnGtIt("ScreenId") + "|"
                HdnPageQryStrVal.Value += ObjColRtnGtIt("MenuPath") + "|"
                HdnPageQryStrVal.Value += ObjColRtnGtIt("AccessRights")
                ' The target's call data is the screen acronym, screen type, mode and key fields
                ' joined by StrSeperator. The mode is also kept under screen id & "PrntTlBarAXN".
                Session.Item(ObjColRtnGtIt("ScreenId") & "CALLED") = ObjColRtnGtIt("ScrAcronym") + StrSeperator
                Session.Item(ObjColRtnGtIt("ScreenId") & "CALLED") += ObjColRtnGtIt("ScrType") + StrSeperator
                Session.Item(ObjColRtnGtIt("ScreenId") & "CALLED") += ObjColRtnGtIt("Mode") + StrSeperator
                Session.Item(ObjColRtnGtIt("ScreenId") & "CALLED") += ObjColRtnGtIt("KeyFields")
                Session.Item(ObjColRtnGtIt("ScreenId") & "PrntTlBarAXN") = ObjColRtnGtIt("Mode")
                ' With SplitLength above 1, screen types "EV" and "N" get PageType registered as a
                ' startup script to open a new window, and "EV" also sets evScrType. Any other
                ' type, or SplitLength of 1 or less, redirects to PageType.
                If ObjColRtnGtIt("SplitLength") > 1 Then

                    Select Case UCase(ObjColRtnGtIt("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            Me.RegisterStartupScript("OpenNewWindow", ObjColRtnGtIt("PageType"))
                        Case "N"
                            Me.RegisterStartupScript("OpenNewWindow", ObjColRtnGtIt("PageType"))
                        Case Else
                            Response.Redirect(ObjColRtnGtIt("PageType"), False)
                    End Select
                Else
                    Response.Redirect(ObjColRtnGtIt("PageType"), False)
                End If

                HdnPageQryStrVal.Value = StrPrnQryStrVal
            End If

        Catch
            Throw
        End Try
    End Function

#End Region

#Region " Collection for Internal Entity Variables - Functions Starts Here"

    ''' <summary>
    ''' Rewrites INNERTEXT on every element whose NAME matches, not only the first. A name with no
    ''' match changes nothing and raises no error. With Append, the old and new values are joined;
    ''' for example "AB" plus "C" gives "ABC".
    ''' </summary>
    Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Dim IntCnt As Integer
        Try
            Dim intEofArray As Integer = UBound(Me.ColnEntVar)
            For IntCnt = 0 To intEofArray
                If Me.ColnEntVar(IntCnt)("NAME") = ItemName Then
                    Dim ObjRetVal As Object = Me.ColnEntVar(IntCnt)("INNERTEXT")
                    ' A keyed Collection item cannot be assigned in place, so it is removed and
                    ' added again under the same key; lookups by key are unaffected.
                    Me.ColnEntVar(IntCnt).Remove("INNERTEXT")
                    If Append Then
                        Me.ColnEntVar(IntCnt).Add(ObjRetVal + ItemValue, "INNERTEXT")
                    Else
                        Me.ColnEntVar(IntCnt).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next IntCnt
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the INNERTEXT of the first element whose NAME matches. It returns "" when the array
    ''' is Nothing or no element matches.
    ''' </summary>
    Function FnRtnColValue(ByVal ItemName As String) As String
        Dim IntCnt As Integer
        Dim IntGetLength As Integer
        FnRtnColValue = ""
        Try
            If Not IsNothing(Me.ColnEntVar) Then
                IntGetLength = UBound(Me.ColnEntVar)
                For IntCnt = 0 To IntGetLength
                    If Me.ColnEntVar(IntCnt)("NAME") = ItemName Then
                        FnRtnColValue = Me.ColnEntVar(IntCnt)("INNERTEXT")
                        Exit Function
                    End If
                Next IntCnt
            End If
        Catch
            Throw
        End Try
    End Function

#End Region

#Region " Function to Show Error Mesaages on the Front Page - Starts Here "

    ''' <summary>
    ''' Returns True only when the ERRMSG root has at least one direct child named MsgType;
    ''' otherwise it ends with the default False. Callers upper-case both the XML and the name, so
    ''' both sides compare in upper case.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Dim objXdoc As System.Xml.XmlDocument
        Dim objXn As System.Xml.XmlNode
        Dim IntNodeCnt As Integer
        Try
            objXdoc = New System.Xml.XmlDocument
            objXdoc.LoadXml(StrXML)
            objXn = objXdoc.SelectSingleNode("ERRMSG")
            IntNodeCnt = objXn.SelectNodes(MsgType).Count
            If IntNodeCnt > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies BTNTYPE, DEFFOCUS and DEFEVENT from ERRMSG/MSGBOXSET into the ByRef arguments. Any
    ''' missing child element throws.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As System.Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Dim objxelemtn As System.Xml.XmlElement
        Try
            objxelemtn = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = objxelemtn("BTNTYPE").InnerText
            StrDefFocus = objxelemtn("DEFFOCUS").InnerText
            StrDefEvent = objxelemtn("DEFEVENT").InnerText
            objxelemtn = Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Button settings come from MSGBOXSET when the message has one, otherwise from Action. For an
    ''' action not listed, the settings stay Nothing and are inserted into the script as empty text.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Dim objXn As System.Xml.XmlNode
        Dim ObjExit As String
        Dim StrSubFunc As String
        Dim objxdoc As System.Xml.XmlDocument
        Dim ErrScript As String
        Dim StrBtnType As String, StrDefFocus As String, StrDefEvent As String


        Try
            objxdoc = New System.Xml.XmlDocument
            objxdoc.LoadXml(StrRtnErrMsg)
            objXn = objxdoc.SelectSingleNode("ERRMSG")

            If objXn.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(objxdoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action

                    Case "F", "V", "D", "N", "M", "R", "H", "G", "U", "PB", "Z", "AP", "P"

                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"

                    Case "C", "A", "E"
                        ' For actions C, A and E, business-rule exceptions turn the message into a
                        ' yes/no question. Resource P038 is appended to MSGVALUE, and the default
                        ' event is "no".
                        If FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("BRExceptions")) = True Then
                            StrRtnErrMsg = Me.FnSetTagValue(StrRtnErrMsg, "MSGVALUE", objTdll.FNReadResource("P038", strlang, "MSG"))
                            StrBtnType = "yesno"
                            StrDefFocus = "yes"
                            StrDefEvent = "no"
                        Else
                            StrBtnType = "ok"
                            StrDefFocus = "ok"
                            StrDefEvent = "ok"
                        End If

                    Case "CN"
                        ' Only a page with a child page gets resource P039 as the sub-function and
                        ' yes/no buttons.
                        If blnHasChildPage Then
                            StrSubFunc = objTdll.FNReadResource("P039", strlang, "MSG")
                            StrBtnType = "yesno"
                            StrDefFocus = "yes"
                            StrDefEvent = "yes"
                        Else
                            StrBtnType = "ok"
                            StrDefFocus = "ok"
                            StrDefEvent = "ok"
                        End If
                End Select

            End If
            ' An "E" action whose MSGVALUE is empty shows nothing. The screen is refilled from the
            ' dataset, and no script or ViewState entry is written.
            If Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                Me.FnRetriveFromDs()
                Exit Function
            End If

            ' The message and the sub-function are JavaScript-encoded because they sit inside
            ' single-quoted script arguments.
            ErrScript = ("<SCRIPT language='javascript'>FnDispMsg('" & HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & StrBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "','" & HttpUtility.JavaScriptStringEncode(StrSubFunc) & "');")

            ' The exit flag is ViewState("ScrType") when set, otherwise "Y" for a page with a
            ' child page and "N" for one without. After a toolbar action, a Process message hands
            ' the flag to FnAfterTBaction; otherwise a Validations message rebuilds the toolbar
            ' with it.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                If Me.ViewState("ScrType") <> Nothing Then
                    ObjExit = Me.ViewState("ScrType")
                Else
                    If blnHasChildPage Then
                        ObjExit = "Y"
                    Else
                        ObjExit = "N"
                    End If
                End If
                Me.HdnScrType.Value = Trim(ObjExit)
                ErrScript += "FnAfterTBaction('" & Trim(ObjExit) & "');"
            Else
                If FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                    Me.ToolTxt.Value = Me.ViewState("PreTBAction")
                    If Me.ViewState("ScrType") <> Nothing Then
                        ObjExit = Me.ViewState("ScrType")
                    Else
                        If blnHasChildPage Then
                            ObjExit = "Y"
                        Else
                            ObjExit = "N"
                        End If
                    End If
                    Me.HdnScrType.Value = Trim(ObjExit)
                    ErrScript += "objTB.Build('" & Trim(ObjExit) & "');objTB.fnChangeTBBtn('" & Trim(ObjExit) & "');"
                End If
            End If

            ErrScript += "</SCRIPT>"

            RegisterStartupScript("ErrorMsg", ErrScript)
            ' Saves the final text, including any appended resource text, for the following
            ' postbacks.
            ViewState("StrRtnErrMsg") = StrRtnErrMsg
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Sets the inner XML of the first element named TagName to the current MSGVALUE text followed
    ''' by value. It therefore appends when TagName is "MSGVALUE", and it throws when no such
    ''' element exists. Because value is set as XML, any markup in it is parsed.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Try
            Dim objxdoc As System.Xml.XmlDocument
            Dim objXelm As System.Xml.XmlElement
            Dim objSeqNodes As System.Xml.XmlNodeList
            objxdoc = New System.Xml.XmlDocument
            objxdoc.LoadXml(XMLStr)
            objSeqNodes = objxdoc.GetElementsByTagName(TagName)
            objXelm = objSeqNodes.Item(0)
            objXelm.InnerXml = Me.FnGetTagValue(XMLStr, "MSGVALUE") & value
            Return objxdoc.InnerXml
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the inner XML of the first element with that name found anywhere in the document, or
    ''' "" when there is none.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Try
            Dim objxdoc As System.Xml.XmlDocument
            objxdoc = New System.Xml.XmlDocument
            objxdoc.LoadXml(Str)
            Dim objXnl As System.Xml.XmlNodeList
            objXnl = objxdoc.GetElementsByTagName(TagName)
            If objXnl.Count > 0 Then
                Return objXnl(0).InnerXml
            Else
                Return ("")
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The position is 1-based. For "M1|S1|P|RW", position 2 gives "S1" and position 5 gives "". An
    ''' empty Value splits into one empty element, so every position gives "". Position 0 would
    ''' index -1 and throw.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrSplitRA() As String
            ReDim StrSplitRA(4)
            StrSplitRA = Split(Value, "|")
            If StrSplitRA.Length >= ForMenuOrScreenOrPathOrRights Then
                FnRetPageHdnVal = StrSplitRA(ForMenuOrScreenOrPathOrRights - 1)
            Else
                FnRetPageHdnVal = ""
            End If
        Catch
            Throw
        End Try
    End Function


#End Region

#Region " Function to get UnAuthorized Action by performing Get UnAuthorized  "

    ''' <summary>
    ''' Passes the session's UNQID, the screen id and the key fields to objUIFunctions and returns
    ''' the array it gives back.
    ''' </summary>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Dim ArrStr(2) As String
        Try
            Dim UnqId As String = Session("UNQID")
            ArrStr = objUIFunctions.FnGetUnAuthorizedId(UnqId, ScrId, KeyFields)
            Return ArrStr
        Catch
            Throw
        End Try
    End Function

#End Region

End Class
