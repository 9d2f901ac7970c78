#Region "Namespace"
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports THEMEPROCBSFRW.FRW
Imports System.Web.HttpContext
Imports OM_ALM = ALM.OM_ALM.clsUL_IRTimeBucket
Imports System.Web.Services
Imports System.Web
#End Region
#Region "UL_IRTimeBucket_View"

Partial Public Class UL_IRTimeBucket_View
    Inherits System.Web.UI.Page

#Region "Global Declarations"


#End Region

#Region "GetHistory GetDraft GetUnauthorised SubMod.. ApplicableForHO.. Inquiry"

    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            ' The Action argument is not read; the branch comes from the trimmed ToolTxt value (G
            ' draft, H history, U unauthorised), and any other value does nothing. blnFrmShowMsg
            ' set to True skips the audit insert.
            Dim StrMID As String = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1)
            Dim StrSCR As String = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 2)
            Dim StrMPT As String = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 3)
            Dim StrACR As String = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 4)

            If Me.ToolTxt.Value.Trim = "G" Then
                If Not blnFrmShowMsg Then objAudTrl.FnCallFrmUIInsertAudit(CType(Session.Item("UNQID"), String), "Screen", CType(Session.Item("evUsrId"), String), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "GetDraft")
                ' In view mode (V) the chosen mode is handed to the add page through a redirect.
                ' In any other mode the fetch runs on this page.
                If FnRtnColValue("evOprtnTag") = "V" Then
                    ' The target page reads this entry, keyed by SCR plus "CALLED", to learn which
                    ' mode it was opened in.
                    Session.Add(StrSCR & "CALLED", "G")
                    FnChangeColValues("evOprtnTag", "G")
                    ' The collections and dataset fields are stored before the redirect is issued,
                    ' so the target page can restore the current record.
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage = True Then
                        ' Passing False to Redirect lets this method and the page finish instead
                        ' of ending the response at once. CHILD=YES keeps the target page marked
                        ' as a child page.
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    ' The tag is changed before the fetch so that the request sent by
                    ' ProcGetDraftAction carries operation G.
                    FnChangeColValues("evOprtnTag", "G")
                    ProcGetDraftAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf Me.ToolTxt.Value.Trim = "H" Then
                If Not blnFrmShowMsg Then objAudTrl.FnCallFrmUIInsertAudit(CType(Session.Item("UNQID"), String), "Screen", CType(Session.Item("evUsrId"), String), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "History")
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrSCR & "CALLED", "H")
                    FnChangeColValues("evOprtnTag", "H")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage = True Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "H")
                    ProcGetHistoryAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If

            ElseIf Me.ToolTxt.Value.Trim = "U" Then
                If Not blnFrmShowMsg Then objAudTrl.FnCallFrmUIInsertAudit(CType(Session.Item("UNQID"), String), "Screen", CType(Session.Item("evUsrId"), String), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat), "GetUnauthorised")
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrSCR & "CALLED", "U")
                    FnChangeColValues("evOprtnTag", "U")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage = True Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "U")
                    ProcGetUnauthorised()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            End If
        Catch
            ' Any failure is rethrown unchanged to the caller.
            Throw
        End Try
    End Function
#End Region

#Region "Get_It"
    ' GetIt

    Private Function FnGetIt()
        ' Request.Form returns Nothing when txtGetIt is not posted, and ToUpper then throws. The
        ' text is upper-cased before the lookup.
        Try
            Dim StrGetItFromFld As String = Request.Form("txtGetIt").ToUpper
            Dim ColGetItItems As New Collection
            ColGetItItems = objUIFunctions.FnGetItCommon(StrGetItFromFld, FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 2), CType(Session.Item("evUsrId"), String), CType(Session.Item("evJobRole"), String))

            ' A Nothing result means the lookup found no screen, so focus goes back to the GetIt
            ' box and nothing else changes.
            If IsNothing(ColGetItItems) Then
                SetFocus("txtGetIt")
                Exit Function
            End If

            Session("BtnTriggered") = "btnGetIt"

            ''''If any value returned from Common GetIt Retrieval, Set and Open that particular Screen
            If ColGetItItems.Item("HasValues") = -1 Then
                ' The page's own MID|SCR|MPT|ACR is saved here and written back once the target is
                ' opened. The rewritten value exists only while the target is being set up.
                Dim strCompPageMnuPath As String = Me.HdnPageQryStrVal.Value
                Me.HdnPageQryStrVal.Value = ColGetItItems.Item("MnuId") + "|"
                Me.HdnPageQryStrVal.Value += ColGetItItems.Item("ScreenId") + "|"
                Me.HdnPageQryStrVal.Value += ColGetItItems.Item("MenuPath") + "|"
                Me.HdnPageQryStrVal.Value += ColGetItItems.Item("AccessRights")
                ' The target's CALLED entry is acronym, type, mode and then the key fields, joined
                ' by StrSeperator. ProcRetKeyFldValFrmSes reads it back, taking index 2 as the
                ' toolbar action and index 3 onward as the key fields.
                Session.Item(ColGetItItems.Item("ScreenId") & "CALLED") = ColGetItItems.Item("ScrAcronym") + StrSeperator
                Session.Item(ColGetItItems.Item("ScreenId") & "CALLED") += ColGetItItems.Item("ScrType") + StrSeperator
                Session.Item(ColGetItItems.Item("ScreenId") & "CALLED") += ColGetItItems.Item("Mode") + StrSeperator
                Session.Item(ColGetItItems.Item("ScreenId") & "CALLED") += ColGetItItems.Item("KeyFields")
                Session.Item(ColGetItItems.Item("ScreenId") & "PrntTlBarAXN") = ColGetItItems.Item("Mode")

                ' With more than one part, EV and N screens are opened through a startup script
                ' built from PageType. Every other case redirects to PageType.
                If ColGetItItems.Item("SplitLength") > 1 Then
                    Select Case UCase(ColGetItItems.Item("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", ColGetItItems.Item("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", ColGetItItems.Item("PageType"))
                        Case Else
                            Response.Redirect(ColGetItItems.Item("PageType"), False)
                    End Select
                Else
                    Response.Redirect(ColGetItItems.Item("PageType"), False)
                End If
                Me.HdnPageQryStrVal.Value = strCompPageMnuPath
            End If
        Catch
            Throw
        End Try
    End Function
#End Region


#Region "Common Functions.., ShowMessage Function, Mandatory Operations.. "

    ''' <summary>
    ''' Every entry whose NAME matches is updated, not only the first. Items in a VB Collection
    ''' cannot be reassigned, so INNERTEXT is removed and added again. With Append, "ab" plus "c"
    ''' gives "abc". A name with no match changes nothing. UBound throws if ColnEntVar is Nothing.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim IDx As Integer, ODx As Integer
            Dim TmpTxt As Object
            ODx = UBound(ColnEntVar)
            For IDx = 0 To ODx
                If ColnEntVar(IDx).Item("NAME") = ItemName Then
                    TmpTxt = ColnEntVar(IDx).Item("INNERTEXT")
                    ColnEntVar(IDx).Remove("INNERTEXT")
                    If Append = True Then
                        ColnEntVar(IDx).Add((TmpTxt + ItemValue), "INNERTEXT")
                    Else
                        ColnEntVar(IDx).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the INNERTEXT of the first matching entry. It returns "" when no entry matches or
    ''' when ColnEntVar is Nothing.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                Dim IDx As Integer, ODx As Integer
                ODx = UBound(ColnEntVar)
                For IDx = 0 To ODx
                    If ColnEntVar(IDx).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(IDx).Item("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Counts the direct children named MsgType under the root ERRMSG element. Callers upper-case
    ''' both the XML and the name, so the match ignores case. A missing ERRMSG root throws, and when
    ''' no child matches the result stays False.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim xdoc As New XmlDocument, ChildNodes As XmlNode, subChildNode As XmlNode, LngCnt As Integer
            ' With no resolver, external entities and DTD references in the message are not
            ' fetched.
            xdoc.XmlResolver = Nothing
            xdoc.LoadXml(StrXML)
            ChildNodes = xdoc.SelectSingleNode("ERRMSG")
            LngCnt = ChildNodes.SelectNodes(MsgType).Count
            If LngCnt > 0 Then FnIsMsgTypeExist = True
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads the button type, default focus and default event from ERRMSG/MSGBOXSET into the ByRef
    ''' arguments. A missing element throws.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim ChildNodes As XmlElement
            ChildNodes = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = ChildNodes.Item("BTNTYPE").InnerText
            StrDefFocus = ChildNodes.Item("DEFFOCUS").InnerText
            StrDefEvent = ChildNodes.Item("DEFEVENT").InnerText
            ChildNodes = Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Shows StrRtnErrMsg through the client FnDispMsg call. The dialog settings come from
    ''' MSGBOXSET when the message supplies them; otherwise they are chosen by Action.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim xdoc As New XmlDocument, ChildNodes As XmlNode
            Dim StrScript As String, StrBtnType As String, StrDefFocus As String, StrDefEvent As String, StrScrType As String, StrConfMsgText As String
            xdoc.XmlResolver = Nothing
            xdoc.LoadXml(StrRtnErrMsg)
            ChildNodes = xdoc.SelectSingleNode("ERRMSG")
            If ChildNodes.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(xdoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "F", "V", "D", "N", "M", "R", "H", "G", "U", "PB", "Z", "AP", "P"
                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                    Case "C", "A", "E"
                        Dim blnBRExceptionExist As Boolean
                        ' For C, A or E with BRExceptions present, resource P038 is appended to
                        ' MSGVALUE and a yes/no dialog is shown. Its focus is on yes and its
                        ' default event is no.
                        blnBRExceptionExist = FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("BRExceptions"))
                        If blnBRExceptionExist Then
                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", objTdll.FNReadResource("P038", strlang, "MSG"))
                            StrBtnType = "yesno"
                            StrDefFocus = "yes"
                            StrDefEvent = "no"
                        Else
                            StrBtnType = "ok"
                            StrDefFocus = "ok"
                            StrDefEvent = "ok"
                        End If
                    Case "CN"
                        ' CN asks for confirmation, with text P039, only when the page has a child
                        ' page.
                        If blnHasChildPage Then
                            StrConfMsgText = objTdll.FNReadResource("P039", strlang, "MSG")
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
            ' An E action with an empty MSGVALUE shows nothing. The screen is refilled from the
            ' dataset instead, and no script is registered. With And rather than AndAlso,
            ' FnGetTagValue runs whatever the Action is.
            If Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                Call FnRetriveFromDs()
                Exit Function
            Else
                ' Both texts are JavaScript-encoded because they are placed inside single-quoted
                ' script literals.
                StrScript = "<SCRIPT language='javascript'>FnDispMsg('" & HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & StrBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "','" & HttpUtility.JavaScriptStringEncode(StrConfMsgText) & "');"
            End If
            ' After a toolbar action that returned a Process message, FnAfterTBaction is appended.
            ' The screen type is taken from ViewState when set; otherwise it is Y for a page with
            ' a child page and N for one without.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                If Not (Me.ViewState("ScrType") = Nothing) Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    If blnHasChildPage Then
                        StrScrType = "Y"
                    Else
                        StrScrType = "N"
                    End If
                End If
                Me.HdnScrType.Value = Trim(StrScrType)
                StrScript = StrScript & "FnAfterTBaction('" & Trim(StrScrType) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ' On Validations the previous toolbar action is restored and the client toolbar is
                ' rebuilt for it.
                Me.ToolTxt.Value = Me.ViewState("PreTBAction")
                If Not (Me.ViewState("ScrType") = Nothing) Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    If blnHasChildPage Then
                        StrScrType = "Y"
                    Else
                        StrScrType = "N"
                    End If
                End If
                Me.HdnScrType.Value = Trim(StrScrType)

                StrScript = StrScript & "objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');"
            End If
            StrScript = StrScript & "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", StrScript)
            ' The message is kept in ViewState so that it is still available on the next postback.
            Me.ViewState("StrRtnErrMsg") = StrRtnErrMsg
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Always prefixes the current MSGVALUE text, whatever TagName is given. The only caller passes
    ''' MSGVALUE, so "abc" plus "xyz" gives "abcxyz". Assigning to InnerXml parses the result as
    ''' markup, and a missing tag throws.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Try
            Dim XDoc As New XmlDocument, xeltag As XmlElement
            XDoc.XmlResolver = Nothing
            XDoc.LoadXml(XMLStr)
            xeltag = XDoc.GetElementsByTagName(TagName).Item(0)
            xeltag.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") + value
            Return XDoc.InnerXml
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the inner XML of the first element with that name, or "" when there is none.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Try
            Dim XDoc As New XmlDocument, xNl As XmlNodeList
            XDoc.XmlResolver = Nothing
            XDoc.LoadXml(Str)
            xNl = XDoc.GetElementsByTagName(TagName)
            If xNl.Count > 0 Then
                Return xNl.Item(0).InnerXml
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The position counts from 1. For "M1|S2|P3|R4", position 2 gives "S2", while "M1|S2" asked
    ''' for position 3 gives "". A position of 0 or less throws. The Arr(4) size is replaced by
    ''' whatever Split returns.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim Arr(4) As String
            Arr = Split(Value, "|")
            If Arr.Length >= ForMenuOrScreenOrPathOrRights Then
                FnRetPageHdnVal = Arr(ForMenuOrScreenOrPathOrRights - 1)
            Else
                FnRetPageHdnVal = ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Hands the session's UNQID to the shared lookup and returns its result as it comes back,
    ''' typed as Object.
    ''' </summary>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Try
            Dim StrAuthorize(2) As String
            Dim StrUNQID As String = CType(Session.Item("UNQID"), String)
            StrAuthorize = objUIFunctions.FnGetUnAuthorizedId(StrUNQID, ScrId, KeyFields)
            Return StrAuthorize
        Catch
            Throw
        End Try
    End Function


#End Region


End Class
#End Region
