' Page-side helpers for an add screen. They handle the Get Draft, History and Get Unauthorised
' toolbar actions, "Get It" jumps to other screens, reads and writes of the entity variable
' collection, and the display of XML error messages returned by the business layer. Much of the
' code shares HdnPageQryStrVal, a pipe-separated string holding menu id, screen id, menu path and
' access rights, which FnRetPageHdnVal splits. Toolbar actions change the "evOprtnTag" entry in
' ColnEntVar and then save it with AsgnEntColintoStorage and AsgnDsfldsintoSession before any
' redirect. FnShowMsgPage parses StrRtnErrMsg and writes a startup script that shows the message
' in the browser.
Imports System.Configuration.ConfigurationManager
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports TTLogWeb
Imports THEMEPROCBS
Imports THEMEPROCBSFRW
Imports System.Xml

Partial Class UL_IRTimeBucket_Add
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs one of three toolbar actions chosen by the trimmed ToolTxt value: "G" (draft), "H"
    ''' (history) or "U" (unauthorised). When the operation tag is "V", the action is recorded in
    ''' session and the page reloads itself in that mode. Otherwise the matching Proc routine runs
    ''' in place on this request. When blnFrmShowMsg is True, no audit row is written, so a re-entry
    ''' from the message flow is not audited twice.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try

            ' The four context values come from HdnPageQryStrVal by 1-based position and are
            ' reused to rebuild the query string for the redirect.
            Dim StrMnuId As String = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1)
            Dim StrScrId As String = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 2)
            Dim StrMenuPath As String = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 3)
            Dim StrAcr As String = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 4)

            If Me.ToolTxt.Value.Trim = "G" Then
                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                End If
                ' In view mode ("V") the action cannot run on the current page state, so the tag
                ' is switched, the collection is saved and the page is reloaded through
                ' StrAddPageName. The new request reads the session key ScreenId & "CALLED" to
                ' learn which action was asked for.
                If FnRtnColValue("evOprtnTag") = "V" Then
                    'Set session to called action
                    Session.Add(StrScrId & "CALLED", "G")
                    FnChangeColValues("evOprtnTag", "G")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage = True Then
                        ' Passing False to Redirect lets the rest of the request finish rather
                        ' than ending it at once. CHILD=YES is added only when this page is a
                        ' child page.
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    'Function Call to develop the Get Draft 
                    FnChangeColValues("evOprtnTag", "G")
                    ' The tag is set to "G" before ProcGetDraftAction runs, and the collection is
                    ' saved only after it, so the stored state includes whatever the draft load
                    ' changed.
                    ProcGetDraftAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If

            ElseIf Me.ToolTxt.Value.Trim = "H" Then
                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                End If
                If FnRtnColValue("evOprtnTag") = "V" Then
                    'Set session to called action
                    Session.Add(StrScrId & "CALLED", "H")
                    FnChangeColValues("evOprtnTag", "H")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage = True Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    'Function Call to develop the Get History 
                    FnChangeColValues("evOprtnTag", "H")
                    ' This follows the same order as the draft branch: set the tag, load the
                    ' history, then save the collection and the dataset fields.
                    ProcGetHistoryAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If


            ElseIf Me.ToolTxt.Value.Trim = "U" Then
                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                End If
                If FnRtnColValue("evOprtnTag") = "V" Then
                    'Set session to called action
                    Session.Add(StrScrId & "CALLED", "U")
                    FnChangeColValues("evOprtnTag", "U")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage = True Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    'Function Call to develop the Get Unauthorised
                    FnChangeColValues("evOprtnTag", "U")
                    ' This follows the same order again, for unauthorised records.
                    ProcGetUnauthorised()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    'This function retrieves the Get It Page value.

    Private Function FnGetIt()
        Try
            ' Upper-cases the screen acronym typed in the Get It box, then resolves it against the
            ' current screen id and the user's id and job role.
            Dim StrGetScrAcr As String = Request.Form("txtGetIt").ToUpper
            Dim strMnuId As String

            Dim objCol As New Collection
            objCol = objUIFunctions.FnGetItCommon(StrGetScrAcr, FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))

            ' Nothing means the acronym could not be resolved, so the focus goes back to the input
            ' and nothing else changes.
            If IsNothing(objCol) = True Then
                SetFocus("txtGetIt")
                Exit Function

            End If

            Session("BtnTriggered") = "btnGetIt"

            ' -1 is the integer form of VB True, so this branch runs only when the lookup found a
            ' target screen.
            If objCol("HasValues") = -1 Then
                ' Saves the current context so it can be put back after the target's context has
                ' been used for navigation.
                strMnuId = Me.HdnPageQryStrVal.Value

                ' Builds the target's context in the same order FnRetPageHdnVal expects: menu id,
                ' screen id, menu path, access rights.
                Me.HdnPageQryStrVal.Value = objCol("MnuId") + "|"
                Me.HdnPageQryStrVal.Value += objCol("ScreenId") + "|"
                Me.HdnPageQryStrVal.Value += objCol("MenuPath") + "|"
                Me.HdnPageQryStrVal.Value += objCol("AccessRights")

                ' The target screen reads this session entry after navigation. It holds acronym,
                ' screen type, mode and key fields, joined by StrSeperator, so the target can open
                ' directly in the requested mode with the given keys.
                Session.Item(objCol("ScreenId") & "CALLED") = objCol("ScrAcronym") + StrSeperator
                Session.Item(objCol("ScreenId") & "CALLED") += objCol("ScrType") + StrSeperator
                Session.Item(objCol("ScreenId") & "CALLED") += objCol("Mode") + StrSeperator
                Session.Item(objCol("ScreenId") & "CALLED") += objCol("KeyFields")
                Session(objCol("ScreenId") & "PrntTlBarAXN") = objCol("Mode")

                ' When SplitLength is above 1, screen types "EV" and "N" open in a new window
                ' through a startup script, and "EV" also sets evScrType. Any other type, or a
                ' SplitLength of 1 or less, redirects this window.
                If objCol("SplitLength") > 1 Then
                    Select Case UCase(objCol("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", objCol("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", objCol("PageType"))
                        Case Else
                            Response.Redirect(objCol("PageType"), False)
                    End Select
                Else
                    Response.Redirect(objCol("PageType"), False)
                End If

                ' Because the redirects pass False, execution reaches this line, and the page's
                ' own context is restored in the hidden field.
                Me.HdnPageQryStrVal.Value = strMnuId

            End If


        Catch
            Throw
        End Try
    End Function
    'This Function Adds the value of a particular item into the NewEntVarColn
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        '-----------------------------------------------------------------------
        Dim ColnLoopCount As Integer
        Dim strTmp
        Try
            ' ColnEntVar is an array of Collections, each keyed by "NAME" and "INNERTEXT". There
            ' is no Nothing check here, unlike FnRtnColValue, so the array must already be filled
            ' before this is called.
            For ColnLoopCount = 0 To UBound(ColnEntVar)
                If ColnEntVar(ColnLoopCount).Item("NAME") = ItemName Then

                    ' A VB Collection item cannot be replaced in place, so the old text is kept,
                    ' removed, and a new item is added under the same "INNERTEXT" key. Every entry
                    ' whose name matches is updated, and a name with no match leaves the array
                    ' unchanged.
                    strTmp = ColnEntVar(ColnLoopCount).Item("INNERTEXT")
                    ColnEntVar(ColnLoopCount).Remove("INNERTEXT")
                    If Append Then
                        ' With Append, the new value is added after the old text. For example,
                        ' "AB" with ItemValue "C" becomes "ABC".
                        ColnEntVar(ColnLoopCount).Add(strTmp + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(ColnLoopCount).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the INNERTEXT of the first entry whose NAME matches. It returns "" when the array is
    ''' Nothing or when no entry matches.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        '-----------------------------------------------------------------------
        Dim ColnLoopCount As Integer
        Try
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                For ColnLoopCount = 0 To UBound(ColnEntVar)
                    If ColnEntVar(ColnLoopCount).Item("NAME") = ItemName Then
                        'Item value retrieved has to be returned from here
                        Return ColnEntVar(ColnLoopCount).Item("INNERTEXT")
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

    'This function simple check's whether the Error Message Type is present in the string or not.
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        ' Reports whether the ERRMSG root has at least one child element named MsgType. XML names
        ' are case-sensitive, which is why callers upper-case both the XML and the type name
        ' before calling. The XML must have an ERRMSG root, otherwise NdErrMsg is Nothing and
        ' SelectNodes raises an exception. The result stays False when no such child exists.
        Dim XNdList As XmlNodeList
        Dim IntNdListCnt As Integer
        Dim NdErrMsg As XmlNode
        Try

            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrXML)
            NdErrMsg = XDoc.SelectSingleNode("ERRMSG")
            XNdList = NdErrMsg.SelectNodes(MsgType)
            IntNdListCnt = XNdList.Count
            If IntNdListCnt > 0 Then
                FnIsMsgTypeExist = True
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)

        ' Reads the three MSGBOXSET children BTNTYPE, DEFFOCUS and DEFEVENT into the ByRef
        ' arguments, in that parameter order. All three elements must be present, because
        ' .InnerText is read directly from each.
        Dim XNd As XmlNode
        Dim NdErrMsg As XmlElement

        Try
            NdErrMsg = XDoc.SelectSingleNode("ERRMSG")
            XNd = NdErrMsg.Item("MSGBOXSET")

            StrBtnType = XNd.Item("BTNTYPE").InnerText
            StrDefFocus = XNd.Item("DEFFOCUS").InnerText
            StrDefEvent = XNd.Item("DEFEVENT").InnerText

            NdErrMsg = Nothing
        Catch
            Throw
        End Try

    End Function

    'This function will be called in case of Error Messages to be thrown from the Business logic layer
    'It will use a MsgBox, in MsgBox you can specify buttons as well.
    'There are cases where you want to handle the next action like Delete, Authorize, Reverse and Close this is because 
    'for these functions you can get an error message from the BL and still you have to do some processing say.
    'Eg: In case of an Unathorised it wants confirmation yes or no and if the answer is yes, the BL is again called to Authorize 
    'based on this you can decide upon 2 things, show the MSGBOX with buttonset text to Yes or No or call some other function 
    '                                       in case of Yes.
    'Possible Values of Action
    'Get, Find
    'Add, Enter, Modify
    'Delete
    'Authorize, Close, Reverse
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)

        ' Shows the business-layer message held in StrRtnErrMsg. The button set, default event and
        ' button type come from MSGBOXSET when it exists, or else from defaults picked by Action.
        ' An action missing from every Case leaves the three values as Nothing.
        Dim StrMsgFuncDefn As String
        Dim strReturnVal As String
        Dim NdErrMsg As XmlNode
        Dim StrBtnType As String
        Dim StrDefFocus As String
        Dim StrDefEvent As String
        Dim XDoc As XmlDocument
        Dim StrCurFocus As String
        Dim blnRetVal As Boolean
        Dim StrScrTyp As String
        Dim StrXsn As String
        Dim strDynMsg As String
        Try
            XDoc = New XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            NdErrMsg = XDoc.SelectSingleNode("ERRMSG")
            'Since there needs to be default values where the message box settings 
            If NdErrMsg.SelectNodes("MSGBOXSET").Count > 0 Then
                ' The arguments are matched by position: BTNTYPE goes into strReturnVal (the
                ' button set passed to FnDispMsg), DEFFOCUS into StrDefEvent and DEFEVENT into
                ' StrBtnType.
                FnMsgBoxSettings(XDoc, strReturnVal, StrDefEvent, StrBtnType)
            Else
                Select Case Action
                    Case "F", "V", "D", "N", "M", "R", "H", "G", "U", "PB", "Z", "AP", "P"
                        strReturnVal = "ok"
                        StrDefEvent = "ok"
                        StrBtnType = "ok"
                    Case "C", "A", "E"
                        ' For "C", "A" and "E", a BREXCEPTIONS element turns the message into a
                        ' yes/no question. The P038 resource text is appended to MSGVALUE. For
                        ' example, action "A" with one BREXCEPTIONS child gives "yesno", with
                        ' default "yes".
                        blnRetVal = FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("BRExceptions"))
                        If blnRetVal Then
                            'Get the PageType Value and append it here
                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", objTdll.FNReadResource("P038", strlang, "MSG"))
                            strReturnVal = "yesno"
                            StrDefEvent = "yes"
                            StrBtnType = "no"
                        Else
                            strReturnVal = "ok"
                            StrDefEvent = "ok"
                            StrBtnType = "ok"
                        End If
                    Case "CN"
                        ' On "CN", a page with child pages gets a yes/no box. The P039 resource
                        ' text is passed as the extra dynamic message argument to FnDispMsg.
                        If blnHasChildPage = True Then
                            strDynMsg = objTdll.FNReadResource("P039", strlang, "MSG")
                            strReturnVal = "yesno"
                            StrDefEvent = "yes"
                            StrBtnType = "yes"
                        Else

                            strReturnVal = "ok"
                            StrDefEvent = "ok"
                            StrBtnType = "ok"
                        End If
                End Select
            End If
            ' An "E" action with an empty MSGVALUE shows no box at all. Instead the page is filled
            ' again through FnRetriveFromDs.
            If Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                FnRetriveFromDs()
            Else
                ' Each argument is JavaScript-string-encoded before being placed in single quotes,
                ' so quotes or line breaks in the XML message cannot end the script string early.
                StrMsgFuncDefn = "<SCRIPT language='javascript'>FnDispMsg('" & System.Web.HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & System.Web.HttpUtility.JavaScriptStringEncode(strReturnVal) & "', 'Alert',true,'" & System.Web.HttpUtility.JavaScriptStringEncode(StrDefEvent) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(StrBtnType) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(strDynMsg) & "');"
                ' After a toolbar action, a PROCESS message adds a FnAfterTBaction call. A
                ' VALIDATIONS message instead puts back the previous toolbar action and rebuilds
                ' the toolbar. The screen type comes from ViewState, or else "Y"/"N" depending on
                ' whether the page has child pages.
                If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                    If Me.ViewState("ScrType") <> Nothing Then
                        StrScrTyp = Me.ViewState("ScrType")
                    Else
                        If blnHasChildPage = True Then
                            StrScrTyp = "Y"
                        Else
                            StrScrTyp = "N"
                        End If
                    End If
                    HdnScrType.Value = Trim(StrScrTyp)
                    StrMsgFuncDefn += "FnAfterTBaction('" + Trim(StrScrTyp) + "');"
                ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                    Me.ToolTxt.Value = Me.ViewState("PreTBAction")
                    If Me.ViewState("ScrType") <> Nothing Then
                        StrScrTyp = Me.ViewState("ScrType")
                    Else
                        If blnHasChildPage = True Then
                            StrScrTyp = "Y"
                        Else
                            StrScrTyp = "N"
                        End If
                    End If
                    HdnScrType.Value = Trim(StrScrTyp)
                    StrMsgFuncDefn += "objTB.Build('" + Trim(StrScrTyp) + "');objTB.fnChangeTBBtn('" + Trim(StrScrTyp) + "');"
                End If
                StrMsgFuncDefn += "</SCRIPT>"

                ' The script is registered under the key "ErrorMsg", and the message is kept in
                ' ViewState so a later postback can read what was shown.
                RegisterStartupScript("ErrorMsg", StrMsgFuncDefn)
                Me.ViewState("StrRtnErrMsg") = StrRtnErrMsg
            End If
        Catch
            Throw
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------------------
    'Purpose	: Set the Value to the given tag passed
    'Parameters	: XMLStr - String
    '		: TagName - String - Name of the Tag within which value is set
    '		: Value - String - Value to be set
    'Returns	: XMLStr - String
    '----------------------------------------------------------------------------------------------------------------
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        ' Replaces the content of the first element named TagName with the current MSGVALUE
        ' content followed by value. With TagName "MSGVALUE", which is how it is called here, the
        ' result is an append: "Saved" plus " More" gives "Saved More". Value is assigned as
        ' InnerXml, so markup inside it is parsed as XML. A missing tag leaves TagEle as Nothing
        ' and raises an exception.
        Dim XDoc As XmlDocument
        Dim TagEle As XmlElement

        Try
            XDoc = New XmlDocument
            XDoc.LoadXml(XMLStr)
            TagEle = XDoc.GetElementsByTagName(TagName).Item(0)
            TagEle.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") + value
            Return XDoc.InnerXml
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the inner XML of the first element named TagName anywhere in the document, or ""
    ''' when there is none. Child markup is returned as well as text.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim XDoc As XmlDocument
        Dim NtL As XmlNodeList

        Try
            XDoc = New XmlDocument
            XDoc.LoadXml(Str)

            NtL = XDoc.GetElementsByTagName(TagName)
            If NtL.Count > 0 Then

                Return NtL.Item(0).InnerXml
            Else

                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the 1-based field ForMenuOrScreenOrPathOrRights of a pipe-separated string. For
    ''' example, "M01|S22|Path|RW" with 2 gives "S22", and with 5 gives "". Split replaces the
    ''' declared array, so its size of 4 plays no part. An index of 0 would address element -1 and
    ''' raise an exception, so callers pass 1 to 4.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Dim StrArr(4) As String

        Try
            FnRetPageHdnVal = ""
            StrArr = Split(Value, "|")

            If StrArr.Length < ForMenuOrScreenOrPathOrRights Then
                'No Values to be returned
            Else
                FnRetPageHdnVal = StrArr(ForMenuOrScreenOrPathOrRights - 1)
            End If

        Catch
            Throw
        End Try
    End Function

    'Retrieves the Unauthorised Id
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        ' Passes the session's UNQID together with the screen id and key fields to the shared UI
        ' functions, and returns their three-element result unchanged.
        Try
            Dim StrRtrVal(2) As String
            Dim strUnqId As String = Session("UNQID")

            StrRtrVal = objUIFunctions.FnGetUnAuthorizedId(strUnqId, ScrId, KeyFields)
            '0 - TSYSTemp.IMTransRecAuth.RecId 
            '1 - TSYSTemp.IMTransRecAuth.TrnId 
            '2 - TSYSTemp.IMTransRecAuth.FrmMdlInd

            Return StrRtrVal
        Catch
            Throw
        End Try
    End Function

End Class
