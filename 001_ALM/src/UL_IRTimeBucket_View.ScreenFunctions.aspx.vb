' Holds the page's helper routines for a screen that keeps its state in hidden fields, ViewState
' and Session, and sends its data to a server-side manager object. FnInitScrSessions rebuilds the
' pipe-separated page key in HdnPageQryStrVal. Later steps read that key, for example to find the
' Session keys that FnGetItAction uses. Other helpers convert checkbox and DBNull values, turn
' TBLOMTASK rows into client script, fill the dropdown from a list request, and restore key fields
' and toolbar mode from a separated string. The save, fetch and delete wrappers follow one fixed
' order: FnAssignToDataset, stamp evDateTime, call objOMan, reload dsFlds from the reply, then
' FnExecuteTask.
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBS

Partial Class UL_IRTimeBucket_View
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilds HdnPageQryStrVal as four pipe-separated parts in the order MID, SCR, MPT, ACR. Each
    ''' part comes from the query string when it is non-empty. Otherwise it comes from
    ''' FnRetPageHdnVal at the same position of the previous value. So a postback without query
    ''' parameters keeps the key it had before.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim hdIntr As String

            ' The old value is saved first because each step below overwrites the field. Without
            ' this copy, the fallbacks for positions 2 to 4 would read a string that is only
            ' partly rebuilt.
            hdIntr = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(hdIntr, 1) & "|"
            End If

            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(hdIntr, 2) & "|"
            End If

            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(hdIntr, 3) & "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                ' ACR is the last part, so no trailing pipe is added. The result has exactly four
                ' parts, for example "A|B|C|D".
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(hdIntr, 4)
            End If
            ' HdnStrTag changes only when the fourth part is non-empty. An empty ACR leaves the
            ' tag it already held.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads Checked through late binding, so any control with a Checked property works. An object
    ''' without that property throws at run time, and the Catch rethrows it.
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            If (Ctrl.Checked = True) Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the exact string "Y" checks the control. "y", "", "N" or Nothing all leave it
    ''' unchecked.
    ''' </summary>
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try

            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Converts a database value to a trimmed single-line string. The type name is trimmed and
    ''' compared without regard to case. A DBNull becomes "" for String and 0 for the four numeric
    ''' names, and a numeric 0 comes back as "0". Line breaks are then removed, so " 12" followed by
    ''' CR LF returns "12". Type names not listed leave the value as it came.
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Try
            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) Then
                        strValue = ""
                    End If
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then
                        strValue = 0
                    End If
            End Select

            ' CR LF pairs are removed first, then lone CR and lone LF characters. The text is
            ' joined with nothing in their place, so "a" CR LF "b" becomes "ab".
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")

            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' CHILD=YES sets the flag. A missing CHILD or CHILD=NO clears it. Any other value leaves
    ''' IsChildPage as it was. The resulting value is copied to ViewState so later postbacks can
    ''' read it.
    ''' </summary>
    Private Function FnVerifyChildPage()
        Try
            If Request.QueryString("CHILD") Is Nothing Then
                IsChildPage = False
            ElseIf Request.QueryString("CHILD") = "YES" Then
                IsChildPage = True
            ElseIf Request.QueryString("CHILD") = "NO" Then
                IsChildPage = False
            End If
            ViewState("IsChildPage") = IsChildPage
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' The Session keys are prefixed with the second part of HdnPageQryStrVal, so FnInitScrSessions
    ''' must run first. Both the parent toolbar action and the CALLED string must be present. The
    ''' action goes into evOprtnTag before the key fields and toolbar mode are restored.
    ''' </summary>
    Private Function FnGetItAction()
        Dim strHdnPgVal As String
        Try
            strHdnPgVal = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(strHdnPgVal & "PrntTlBarAXN") Is Nothing Then
                If Not Session(strHdnPgVal & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(strHdnPgVal & "PrntTlBarAXN"), False)
                    ProcRetKeyFldValFrmSes(Session(strHdnPgVal & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds one client script call per TBLOMTASK row whose CTLID is non-empty. The calls are
    ''' joined with CR LF, and the enable, visible, readonly, rowhide and clear flags are
    ''' lowercased. Rows with an empty CTLID are skipped entirely, including their focus target.
    ''' When no row qualifies, the string is never assigned and comes back as Nothing, which VB
    ''' string comparison treats as "".
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Dim strStmt, strEnable, strReadOnly, strRowHide As String
        Dim strClearCtl, strCtlID, strVisible As String
        Dim intCount As Integer

        Try
            For intCount = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim dRow As DataRow = dsFlds.Tables("TBLOMTASK").Rows(intCount)
                Dim strFocusToCtrl As String
                Dim strBrowseText As String

                strBrowseText = ""
                strCtlID = Trim(FnChkDBNull(dRow.Item("CTLID"), "String"))
                strEnable = LCase(Trim(FnChkDBNull(dRow.Item("ENABLE"), "String")))
                strVisible = LCase(Trim(FnChkDBNull(dRow.Item("VISIBLE"), "String")))
                strReadOnly = LCase(Trim(FnChkDBNull(dRow.Item("READONLY"), "String")))
                strRowHide = LCase(Trim(FnChkDBNull(dRow.Item("ROWHIDE"), "String")))
                strClearCtl = LCase(Trim(FnChkDBNull(dRow.Item("CLEARCTL"), "String")))
                strFocusToCtrl = Trim(FnChkDBNull(dRow.Item("FOCUSTOCTRL"), "String"))
                If Not (strCtlID = "") Then
                    ' Example: a row with CTLID TXTBrId, ENABLE "N", VISIBLE "Y" and the other
                    ' flags empty gives FnTaskGroupsProp('TXTBrId','n','y','','',''), followed by
                    ' a line break.
                    strStmt = strStmt & "FnTaskGroupsProp('" & strCtlID & "','" & strEnable & "','" & strVisible & "','" & strReadOnly & "','" & strRowHide & "','" & strClearCtl & "')" & vbCrLf
                    If Not strFocusToCtrl = "" Then
                        ' Every qualifying row that names a focus target overwrites ViewState and
                        ' calls SetFocus again. The last such row in table order decides where
                        ' focus lands.
                        ViewState("FocusToCtrl") = strFocusToCtrl
                        SetFocus(strFocusToCtrl)
                    End If
                End If
                dRow = Nothing
            Next
            Return strStmt

        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' ViewState("OMTaskGroup") gets the script in both branches. The second argument to
    ''' ProcRegStartOMTask is True only when a startup script named "OMTask" is already registered
    ''' on the page. An empty or Nothing result registers nothing and leaves the stored script
    ''' unchanged.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Dim strRetVal As String
        Try
            strRetVal = FnOMTaskGroupsProp(dsFlds)
            If strRetVal <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    ViewState("OMTaskGroup") = strRetVal
                    ProcRegStartOMTask(strRetVal, False)
                Else
                    ViewState("OMTaskGroup") = strRetVal
                    ProcRegStartOMTask(strRetVal, True)
                End If
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Looks up the DETAIL/Table element whose PageCtlName equals StrName. If found, it overwrites
    ''' the text of that element's first PageCtlCaption child with ResValue and returns ResValue.
    ''' The XmlDocument is changed in place. When ResValue is "" or Nothing, or no matching element
    ''' or caption exists, the document is untouched and strCaptn is returned.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Dim strXPath As String
        Dim objNode As XmlNode
        Dim objChildList As XmlNodeList
        Dim blnDetPresent As Boolean
        Try
            blnDetPresent = False

            If Not ResValue = Nothing Then
                strXPath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                objNode = xmlDoc.SelectSingleNode(strXPath)
                If Not IsNothing(objNode) Then
                    ' The lookup moves from PageCtlName up to its parent Table element, then down
                    ' to the caption, so only the caption of the same row is changed.
                    objChildList = objNode.ParentNode.SelectNodes("PageCtlCaption")
                    If objChildList.Count > 0 Then
                        objChildList.Item(0).InnerText = ResValue
                        blnDetPresent = True
                    End If
                End If
            End If

            If blnDetPresent Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Expects evOMSessionValue in the form "key|value,key|value" and writes each pair into
    ''' Session. For example, "BrId|01,Prd|X" sets Session("BrId") to "01" and Session("Prd") to
    ''' "X". Empty entries, such as the one after a trailing comma, are skipped. So are entries
    ''' whose key part is empty.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Dim strValueSplit() As String
        Dim intArrLen As Integer
        Dim intCount As Integer
        Dim strTitleDes() As String
        Try
            If Not FnRtnColValue("evOMSessionValue") = "" Then
                strValueSplit = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                intArrLen = strValueSplit.Length - 1
                For intCount = 0 To intArrLen
                    If Not strValueSplit(intCount) = "" Then
                        ReDim strTitleDes(2)
                        strTitleDes = FnSplit(strValueSplit(intCount), "|")
                        If Not strTitleDes(0) = "" Then
                            Session(strTitleDes(0)) = strTitleDes(1)
                        End If
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A thin wrapper over the VB Split function. Separators at either end give empty elements,
    ''' which is why the callers test each element for "".
    ''' </summary>
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Return Split(Value, Splitter)
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Only the CBOCatgPurpId dropdown has a control-specific task: it is refilled from the list
    ''' request for purpose "ALMBkt". Any other control ID does nothing here.
    ''' </summary>
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Select Case CtlID
                Case "CBOCatgPurpId"
                    FnFillcombo(CBOCatgPurpId, "ALMBkt")
            End Select
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Moves a pending dynamic-toolbar value between the hidden field and ViewState. The value's
    ''' first "#" part is an action code, and ToolTxt.Value holds the current mode.
    ''' </summary>
    Private Function FnRecModifyStatus(Optional ByVal IsFrmErrMsg As Boolean = False)
        Dim strArr() As String
        Try
            If Not IsFrmErrMsg Then
                ' In the normal path, a value whose action differs from the current mode is parked
                ' in ViewState and the hidden field is cleared. Example: the field holds "M#..."
                ' while ToolTxt is "A", so it is moved to ViewState("DynTlBar").
                If Not HdnDynTlBrChange.Value = "" Then
                    strArr = Split(HdnDynTlBrChange.Value, "#")
                    If Not strArr(0) = ToolTxt.Value Then
                        ViewState("DynTlBar") = HdnDynTlBrChange.Value
                        HdnDynTlBrChange.Value = ""
                    End If
                End If
            Else
                ' In the error path, a parked value is put back into the hidden field only if its
                ' action equals the current mode, and the ViewState slot is then emptied. A
                ' missing ViewState entry compares equal to "", so nothing happens.
                If ViewState("DynTlBar") <> "" Then
                    strArr = Split(ViewState("DynTlBar"), "#")
                    If strArr(0) = ToolTxt.Value Then
                        HdnDynTlBrChange.Value = ViewState("DynTlBar")
                        ViewState("DynTlBar") = ""
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnFillcombo(ByVal ctrlName As DropDownList, ByVal strPurpose As String)
        Dim ds As DataSet
        Dim dtTable As DataTable
        Dim intCount As Integer
        Dim intArrLen As Integer
        Dim strCboTxt As String = "<Select>"
        Dim strCboVal As String = ""
        Try
            ' The timestamp is set before the list request so that the serialized dsFlds message
            ' carries the current date and time.
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            ' The list for strPurpose comes back from objOMan as XML and is turned into a DataSet.
            ' The request is built from the same ColnEntVar and dsFlds that the save and fetch
            ' calls use.
            ds = objTdll.FnXMLToDS(objOMan.FnRtnListItem(strPurpose, objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)), "")
            ' The current selection is captured before Clear, because Clear drops it. A dropdown
            ' with no selection keeps the defaults "<Select>" and "".
            If Not IsNothing(ctrlName.SelectedItem) Then
                strCboTxt = ctrlName.SelectedItem.Text
                strCboVal = ctrlName.SelectedItem.Value
            End If
            ctrlName.Items.Clear()
            ctrlName.Items.Add(New ListItem("<Select>", ""))

            If ds.Tables.Count > 0 Then
                dtTable = ds.Tables(0)
                If dtTable.Rows.Count > 0 Then
                    intArrLen = dtTable.Rows.Count - 1
                    For intCount = 0 To intArrLen
                        ' With two or more columns, column 0 is the text and column 1 the value.
                        ' With a single column, column 0 serves as both, so text and value are the
                        ' same.
                        If dtTable.Columns.Count > 1 Then
                            ctrlName.Items.Add(New ListItem(dtTable.Rows(intCount).Item(0), dtTable.Rows(intCount).Item(1)))
                        Else
                            ctrlName.Items.Add(New ListItem(dtTable.Rows(intCount).Item(0), dtTable.Rows(intCount).Item(0)))
                        End If
                    Next
                End If
                dtTable = Nothing
            End If
            ' On the first fill the saved value is "" and the <Select> item is chosen. If the
            ' earlier value is missing from the new list, FindByValue returns Nothing and the
            ' <Select> item stays chosen; with duplicate values the first match is selected.
            Dim objCboItem As ListItem = ctrlName.Items.FindByValue(FnChkDBNull(strCboVal, "String"))
            If Not IsNothing(objCboItem) Then objCboItem.Selected = True
        Catch
            Throw
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' Project	 : ALM
    ''' Class	 : UL_IRTimeBucket_View
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Set Focus on the Key Fields after fetch Unauthorised records
    ''' </summary>
    ''' <param name="KeyWords">Names of the Key Fields concatenated with # separator </param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        ' KeyWords is split by StrSeperator into a fixed layout. Parts 0 and 1 are not read here,
        ' and part 2 is the toolbar action. Parts 3 to 7 go to the purpose dropdown (by value),
        ' then the TXTCataID, TXTBrId, TXTPrdId and TXTAsOnDate text boxes. The loop stops at the
        ' last part present, so a short string fills only the leading fields, and parts after 7
        ' are ignored.
        Dim strArrVal() As String
        Dim intCount As Integer
        Dim intArrLen As Integer
        Try
            strArrVal = Split(KeyWords, StrSeperator)
            intArrLen = strArrVal.Length - 1

            For intCount = 3 To intArrLen
                Select Case intCount
                    Case 3
                        CBOCatgPurpId.Items.FindByValue(strArrVal(3).ToString()).Selected = True
                    Case 4
                        TXTCataID.Text = strArrVal(4).ToString()
                    Case 5
                        TXTBrId.Text = strArrVal(5).ToString()
                    Case 6
                        TXTPrdId.Text = strArrVal(6).ToString()
                    Case 7
                        TXTAsOnDate.Text = strArrVal(7).ToString()
                End Select
            Next
            ' Action mapping: "C" keeps ToolTxt as "C" but runs toolbar action "M". An empty
            ' action becomes "Z" for both. Any other code is used as it stands, and every case
            ' passes True as the second argument.
            If strArrVal.Length > 2 Then
                Dim StrVal As String
                StrVal = strArrVal(2)
                Select Case StrVal
                    Case "C"
                        ToolTxt.Value = strArrVal(2)
                        FnToolbarActions("M", True)
                    Case ""
                        ToolTxt.Value = "Z"
                        FnToolbarActions("Z", True)
                    Case Else
                        ToolTxt.Value = strArrVal(2)
                        FnToolbarActions(ToolTxt.Value, True)
                End Select
            Else
                ' With two parts or fewer, ToolTxt becomes Z and no toolbar action is run.
                ToolTxt.Value = "Z"
            End If
        Catch
            Throw
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' Procedure	:	FnAsgnSessionVar
    ''' Purpose		:	Assigns to Session Variable
    ''' ----------------------------------------------------------------------------
    Public Function FnAsgnSessionVar()
        Try

            ' An empty string compares equal to Nothing here, so an empty OprtnTagTemp falls back
            ' to evOprtnTag. Only the first character is stored, and "G" is stored as "N". For
            ' example, "GX" gives "N" and "MX" gives "M".
            If ViewState("OprtnTagTemp") <> Nothing Then
                If Left(ViewState("OprtnTagTemp"), 1) = "G" Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = Left(ViewState("OprtnTagTemp"), 1)
                End If
            Else
                If Left(FnRtnColValue("evOprtnTag"), 1) = "G" Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = Left(FnRtnColValue("evOprtnTag"), 1)
                End If
            End If
        Catch
            Throw
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' Procedure	:	FnRetSessionVar
    ''' Purpose		:	Returns from Session Variable
    ''' ----------------------------------------------------------------------------
    Public Function FnRetSessionVar()
        Try
            ' A view-only screen type always forces mode "V". Otherwise the mode comes from the
            ' ParentPgAction that FnAsgnSessionVar stored. The mode is then written to evOprtnTag
            ' and moved into the dataset, so the next server request carries it.
            If StrScrType = "V" Then
                ToolTxt.Value = "V" 'if viewonly is true set "V" in tlbraction
            Else
                ToolTxt.Value = Session("ParentPgAction")
            End If

            FnChangeColValues("evOprtnTag", ToolTxt.Value, False)
            FnAssignToDataset()
        Catch
            Throw
        End Try
    End Function


    ''' -----------------------------------------------------------------------------
    ''' Procedure	:	FnSaveValues
    ''' Purpose		:	Calls OM For Insert Mode
    ''' Returns		:	Retuns String 
    ''' ----------------------------------------------------------------------------
    Public Function FnSaveValues()
        Dim strReturns() As String
        Try
            ' Form values are copied into dsFlds first, so the XML message built below holds what
            ' the user entered. Element 0 of the reply is returned as the result. Element 1 is the
            ' returned record, loaded back into dsFlds before FnExecuteTask runs on it. This save
            ' path alone calls FnSetToDB. Any exception reaches the caller unchanged.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            strReturns = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride) 'passing value to server (OMTier)
            objXmlMsg.FuncGetXMLString(strReturns(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema) 'Move the record from the message to the dataset
            FnSaveValues = strReturns(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' Procedure	:	FnRetValues
    ''' Purpose		:	Calls OM For View Mode
    ''' Returns		:	Retuns String 
    ''' ----------------------------------------------------------------------------
    Public Function FnRetValues() As String
        Dim strReturns() As String
        Try
            ' Follows the same steps as FnSaveValues but calls FnFetchFrmDB. The request differs
            ' from the unauthorised, history and draft fetches only through the dataset and
            ' operation tag in place before the call.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            strReturns = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride) 'passing value to server (OMTier)
            objXmlMsg.FuncGetXMLString(strReturns(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema) 'Move the record from the message to the dataset
            FnRetValues = strReturns(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' Procedure	:	FnGetUnauthorised
    ''' Purpose		:	Calls OM For Unauthorised Mode
    ''' Returns		:	Retuns String 
    ''' ----------------------------------------------------------------------------
    Public Function FnGetUnauthorised() As String
        Dim strReturns() As String
        Try
            ' The body is identical to FnRetValues. Any difference in what the server returns for
            ' unauthorised records comes from state such as evOprtnTag set before this call.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            strReturns = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride) 'passing value to server (OMTier)
            objXmlMsg.FuncGetXMLString(strReturns(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema) 'Move the record from the message to the dataset
            FnGetUnauthorised = strReturns(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' Procedure	:	FnGetHistoryValues
    ''' Purpose		:	Calls OM For History Values
    ''' Returns		:	Retuns String 
    ''' ----------------------------------------------------------------------------
    Public Function FnGetHistoryValues() As String
        Dim strReturns() As String
        Try
            ' The body is identical to the other fetch wrappers. The history request is
            ' distinguished only by the values already in dsFlds and ColnEntVar.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            strReturns = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride) 'passing value to server (OMTier)
            objXmlMsg.FuncGetXMLString(strReturns(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema) 'Move the record from the message to the dataset
            FnGetHistoryValues = strReturns(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' Procedure	:	FnGetDraftValues
    ''' Purpose		:	Calls OM For Draft Mode
    ''' Returns		:	Retuns String 
    ''' ----------------------------------------------------------------------------
    Public Function FnGetDraftValues() As String
        Dim strReturns() As String
        Try
            ' The body is identical to the other fetch wrappers. The reply replaces the dataset
            ' contents before FnExecuteTask, just as a normal fetch does.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            strReturns = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride) 'passing value to server (OMTier)
            objXmlMsg.FuncGetXMLString(strReturns(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema) 'Move the record from the message to the dataset
            FnGetDraftValues = strReturns(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' Procedure	:	FnDeleteValues
    ''' Purpose		:	Call OM in Delete Mode
    ''' Returns		:	Retuns String 
    ''' ----------------------------------------------------------------------------
    Public Function FnDeleteValues() As String
        Dim strReturns() As String
        Try
            ' Uses FnDeleteFrmDB with the same message-building order. The key fields must already
            ' be in the form, because FnAssignToDataset copies them into the message that
            ' identifies the record. The reply is still loaded back into dsFlds.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            strReturns = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride) 'passing value to server (OMTier)
            objXmlMsg.FuncGetXMLString(strReturns(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema) 'Move the record from the message to the dataset
            FnDeleteValues = strReturns(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

End Class
