' Code-behind helpers for the time-bucket screen. FnInitScrSessions rebuilds HdnPageQryStrVal as
' four pipe-separated parts, which FnGetItAction and other helpers later read by position. Row,
' checkbox and session data are turned into control state and client script. FnOMTaskGroupsProp
' and FnGetOMTaskGroup turn TBLOMTASK rows into script calls, and ProcRetKeyFldValFrmSes loads key
' fields from a session string. The OM functions at the end all follow the same sequence. They
' copy the controls into dsFlds and stamp evDateTime, then serialize ColnEntVar and dsFlds for an
' objOMan call. The reply is parsed back into the same objects, and the last step is
' FnExecuteTask(False). State is shared through the hidden fields, ViewState keys ("IsChildPage",
' "FocusToCtrl", "OMTaskGroup", "DynTlBar", "OprtnTagTemp") and Session keys.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.Xml
Imports System.Math
Imports System.Web
Imports System.Exception
Imports System.Web.HttpContext

Imports THEMEPROCBSFRW.FRW

Imports THEMEPROCBS

#End Region

Partial Class UL_IRTimeBucket_Add
    Inherits System.Web.UI.Page

#Region " Variables Declaration "

#End Region

#Region "Page Events"

#Region "Page Buttons Code"
#End Region


#End Region


#Region "Screen Fucntions"


    ''' <summary>
    ''' Builds HdnPageQryStrVal as MID|SCR|MPT|ACR. Each part comes from its query-string parameter
    ''' when that is non-empty. Otherwise it comes from FnRetPageHdnVal over the old hidden value at
    ''' positions 1 to 4, so a postback whose URL lacks a parameter keeps the earlier part.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try

            'writing code for storing Page_query_string value to Hidden Field

            Dim strTempPageQryVal As String

            ' The old value is copied before the field is overwritten, because every fallback
            ' below must read the previous string, not the partly rebuilt one.
            strTempPageQryVal = HdnPageQryStrVal.Value

            If Not Request.QueryString("MID") = "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") + "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(strTempPageQryVal, 1) + "|"
            End If

            If Not Request.QueryString("SCR") = "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("SCR") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(strTempPageQryVal, 2) + "|"
            End If

            If Not Request.QueryString("MPT") = "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("MPT") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(strTempPageQryVal, 3) + "|"
            End If

            If Not Request.QueryString("ACR") = "" Then
                ' ACR is the last part, so unlike the three above no trailing "|" is appended.
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(strTempPageQryVal, 4)
            End If

            ' HdnStrTag is updated only when the fourth part is non-empty; an empty part leaves
            ' its earlier value in place.
            If Not FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) = "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Ctrl is typed Object, so Checked is resolved late-bound at run time; a control without that
    ''' property raises, and the Catch rethrows it.
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only a value equal to "Y" checks the control; anything else, including "" or "N", unchecks
    ''' it.
    ''' </summary>
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            If CtrlValue = "Y" Then
                Ctrl.Checked = True

            Else
                Ctrl.Checked = False
            End If
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Normalises a field value to a trimmed string with no line breaks. DBNull becomes "" when
    ''' StrType is String, or 0 for Int16, Int32, Int64 and Double. The type name is trimmed and
    ''' compared case-insensitively, so " int32" matches.
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue, ByVal StrType)
        Try

            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then strValue = 0
            End Select

            ' CRLF pairs are removed before lone CR and LF so that no half of a pair is left
            ' behind. For example "ab" CRLF "cd " becomes "abcd", since the joined text gets no
            ' space.
            strValue = Replace(strValue, Chr(13) & Chr(10), "")
            strValue = Replace(strValue, Chr(13), "")
            strValue = Replace(strValue, Chr(10), "")

            Return Trim(strValue)
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A missing CHILD parameter or "NO" gives False, and "YES" gives True. Any other value leaves
    ''' IsChildPage as it was. The result is saved in ViewState so later postbacks can read it.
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
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The SCR part of HdnPageQryStrVal is used as a session-key prefix. The parent's toolbar
    ''' action and the CALLED key string are applied only when both prefixed session entries exist.
    ''' </summary>
    Private Function FnGetItAction()
        Try
            Dim StrAction As String

            StrAction = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not Session(StrAction + "PrntTlBarAXN") Is Nothing Then
                If Not Session(StrAction + "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(StrAction + "PrntTlBarAXN"), False)
                    ProcRetKeyFldValFrmSes(Session(StrAction + "CALLED"))
                End If
            End If
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Emits one FnTaskGroupsProp call per TBLOMTASK row with a non-empty CTLID, each followed by
    ''' CRLF. The enable, visible, read-only, row-hide and clear flags are lower-cased. For example,
    ''' a row with CTLID TXTBrId and ENABLE "N", with the other flags empty, gives
    ''' FnTaskGroupsProp('TXTBrId','n','','','',''). Rows with a blank CTLID are skipped along with
    ''' their focus control.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String

        Try
            Dim strTempOM As String

            Dim inCnt As Integer
            Dim StrTaskgroupName, CtlId, strFocusCtl As String
            Dim CtlVisible, CtlEnabled, CtlReadOnly, ClrCtls As String
            Dim CtlRowHide As String

            For inCnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1

                StrTaskgroupName = ""

                With dsFlds.Tables("TBLOMTASK").Rows(inCnt)

                    CtlId = Trim(FnChkDBNull(.Item("CTLID"), "String"))
                    CtlEnabled = LCase(Trim(FnChkDBNull(.Item("ENABLE"), "String")))
                    CtlVisible = LCase(Trim(FnChkDBNull(.Item("VISIBLE"), "String")))
                    CtlReadOnly = LCase(Trim(FnChkDBNull(.Item("READONLY"), "String")))
                    CtlRowHide = LCase(Trim(FnChkDBNull(.Item("ROWHIDE"), "String")))
                    ClrCtls = LCase(Trim(FnChkDBNull(.Item("CLEARCTL"), "String")))
                    strFocusCtl = Trim(FnChkDBNull(.Item("FOCUSTOCTRL"), "String"))

                    If CtlId <> "" Then

                        strTempOM = strTempOM + "FnTaskGroupsProp('" & CtlId & "','" & CtlEnabled & "','" & CtlVisible & "','" & CtlReadOnly & "','" & CtlRowHide & "','" & ClrCtls & "')" + vbCrLf
                        ' Later rows overwrite FocusToCtrl, so the last qualifying row with a
                        ' non-empty focus control wins.
                        If strFocusCtl <> "" Then
                            ViewState("FocusToCtrl") = strFocusCtl
                        End If

                    End If

                End With

            Next

            ' With no qualifying rows the string is never assigned and Nothing is returned, which
            ' callers comparing with "" treat as empty.
            Return strTempOM

        Catch Exp As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Caches the generated script in ViewState("OMTaskGroup") and passes it to ProcRegStartOMTask.
    ''' The second argument tells whether an "OMTask" startup script is already registered. An empty
    ''' script skips registration and focus.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)

        Try
            Dim strTempOM As String

            strTempOM = FnOMTaskGroupsProp(dsFlds)

            If strTempOM <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then

                    ViewState("OMTaskGroup") = strTempOM
                    ProcRegStartOMTask(strTempOM, False)
                Else

                    ViewState("OMTaskGroup") = strTempOM
                    ProcRegStartOMTask(strTempOM, True)

                End If

                ' ViewState keeps FocusToCtrl across postbacks, so a focus target saved by an
                ' earlier request is still applied here when the current rows set none.
                If ViewState("FocusToCtrl") <> Nothing Then
                    SetFocus(CStr(ViewState("FocusToCtrl")))
                End If

            End If

        Catch Exp As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Overrides a control caption in xmlDoc, which is changed in place. When ResValue is non-empty
    ''' and a DETAIL/Table row has PageCtlName equal to StrName, the first PageCtlCaption of that
    ''' row is set to ResValue and ResValue is returned. In every other case strCaptn is returned
    ''' and the document is left unchanged.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim lbnlFlag As Boolean
            Dim SearchPath As String
            Dim xmlnode As System.Xml.XmlNode
            Dim ChildNodes As System.Xml.XmlNodeList

            lbnlFlag = False
            If ResValue <> Nothing Then
                SearchPath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                xmlnode = xmlDoc.SelectSingleNode(SearchPath)
                If Not IsNothing(xmlnode) Then
                    ChildNodes = xmlnode.ParentNode.SelectNodes("PageCtlCaption")
                    If ChildNodes.Count > 0 Then
                        ChildNodes.Item(0).InnerText = ResValue
                        lbnlFlag = True
                    End If
                End If
            End If

            If lbnlFlag = True Then
                Return ResValue
            Else
                Return strCaptn
            End If

        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies evOMSessionValue entries of the form name|value, separated by commas, into Session.
    ''' For example "A|1,,B|2" sets Session("A") = "1" and Session("B") = "2". Empty entries and
    ''' entries with an empty name are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            If Not FnRtnColValue("evOMSessionValue") = "" Then

                Dim strSessionVal() As String
                Dim TmpCntr As Integer
                strSessionVal = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For TmpCntr = 0 To strSessionVal.Length - 1
                    If Not strSessionVal(TmpCntr) = "" Then
                        Dim strSessionFldnVal(2) As String
                        ' Split replaces the two-element array declared above. A non-empty entry
                        ' with no "|" leaves no index 1, so the assignment below raises and the
                        ' exception is rethrown.
                        strSessionFldnVal = FnSplit(strSessionVal(TmpCntr), "|")
                        If Not strSessionFldnVal(0) = "" Then
                            Session(strSessionFldnVal(0)) = strSessionFldnVal(1)                        'SETS THE SESSION WITH THE FIELD NAME AND VALUE RECIEVED FRM THE OM. [ALSO IN CASE OF CHILD PAGE RETURN]
                        End If
                    End If
                Next

            End If
        Catch Exp As Exception
            Throw
        End Try
    End Function

    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Return Split(Value, Splitter)
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs control-specific work by ID. Only CBOCatgPurpId is handled, refilled with the "ALMBkt"
    ''' list; any other ID does nothing.
    ''' </summary>
    Private Function FnCtlSpecTasks(ByVal CtlID As String)

        Try
            Select Case CtlID
                Case "CBOCatgPurpId"
                    FnFillCombo(CBOCatgPurpId, "ALMBkt")


            End Select

        Catch Exp As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Moves a dynamic-toolbar change string between HdnDynTlBrChange and ViewState("DynTlBar"),
    ''' using the part before the first "#" as its mode. Normally a pending change whose mode
    ''' differs from ToolTxt is parked in ViewState and the hidden field is cleared. On the error
    ''' path, a parked value whose mode equals ToolTxt is put back into the field. For example,
    ''' "A#..." with ToolTxt "M" is parked, and a later error call with ToolTxt "A" restores it.
    ''' </summary>
    Private Function FnRecModifyStatus(Optional ByVal IsFrmErrMsg As Boolean = False)
        Try
            Dim StrTempTBSplit() As String
            Dim DynTlBarArr() As String
            If Not IsFrmErrMsg Then
                If Not HdnDynTlBrChange.Value = "" Then
                    StrTempTBSplit = Split(HdnDynTlBrChange.Value, "#")
                    If Not StrTempTBSplit(0) = ToolTxt.Value Then
                        ViewState("DynTlBar") = HdnDynTlBrChange.Value
                        HdnDynTlBrChange.Value = ""
                    End If
                End If
            Else

                If ViewState("DynTlBar") <> "" Then
                    DynTlBarArr = Split(ViewState("DynTlBar"), "#")
                    If DynTlBarArr(0) = ToolTxt.Value Then
                        HdnDynTlBrChange.Value = ViewState("DynTlBar")
                        ViewState("DynTlBar") = ""
                    End If
                End If
            End If
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reloads a dropdown from the OM list for strPurpose. The serialized ColnEntVar and dsFlds,
    ''' stamped with the current date and time, are sent to FnRtnListItem, and the XML reply is
    ''' turned into a DataSet. Items come from the first table. With two or more columns, column 0
    ''' is the text and column 1 the value; with one column, column 0 is both.
    ''' </summary>
    Private Function FnFillcombo(ByVal ctrlName As DropDownList, ByVal strPurpose As String)
        Try
            Dim dsTemp As DataSet
            Dim strDispText As String = "<Select>"
            Dim strdispvalue As String = ""
            Dim inCntr As Integer
            Dim objwltbl As DataTable

            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            dsTemp = objTdll.FnXMLToDS(objOMan.FnRtnListItem(strPurpose, objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)), "")

            ' The current selection is read before Items.Clear discards it, so that it can be
            ' selected again after the refill.
            If Not IsNothing(ctrlName.SelectedItem) Then
                strDispText = ctrlName.SelectedItem.Text
                strdispvalue = ctrlName.SelectedItem.Value
            End If
            ctrlName.Items.Clear()
            ' "<Select>" with value "" is always the first entry, even when the reply has no
            ' tables or rows.
            ctrlName.Items.Add(New ListItem("<Select>", ""))

            If dsTemp.Tables.Count > 0 Then
                objwltbl = dsTemp.Tables(0)
                If objwltbl.Rows.Count > 0 Then
                    For inCntr = 0 To objwltbl.Rows.Count - 1
                        If objwltbl.Columns.Count > 1 Then
                            ctrlName.Items.Add(New ListItem(objwltbl.Rows(inCntr).Item(0), objwltbl.Rows(inCntr).Item(1)))
                        Else
                            ctrlName.Items.Add(New ListItem(objwltbl.Rows(inCntr).Item(0), objwltbl.Rows(inCntr).Item(0)))
                        End If
                    Next
                End If
                objwltbl = Nothing
            End If
            ' The value selected before the refill is selected again when it is still in the new
            ' list; otherwise the first entry stays selected. With no earlier selection the value
            ' is "", which matches the "<Select>" entry.
            Dim liPrevItem As ListItem = ctrlName.Items.FindByValue(FnChkDBNull(strdispvalue, "String"))
            If Not IsNothing(liPrevItem) Then liPrevItem.Selected = True
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Splits KeyWords by StrSeperator and loads parts 3 to 7 into the category combo, the
    ''' TXTCataID, TXTBrId and TXTPrdId text boxes and TXTAsOnDate, in that order. Controls for
    ''' parts that are not present keep their values. Part 2 is the operation tag. For example,
    ''' parts [a, b, "C", x] select x in the combo, set ToolTxt to "C" and run the toolbar actions
    ''' as "M".
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim SesSplitArr() As String
            Dim intCtr As Integer
            Dim intSesSize As Integer
            SesSplitArr = Split(KeyWords, StrSeperator)
            intSesSize = SesSplitArr.Length - 1

            For intCtr = 3 To intSesSize
                Select Case intCtr
                    Case 3
                        ' FindByValue returns Nothing when the value is not in the combo list, and
                        ' setting Selected on it then raises an exception that is rethrown.
                        CBOCatgPurpId.Items.FindByValue(SesSplitArr(3).ToString).Selected = True
                    Case 4
                        TXTCataID.Text = SesSplitArr(4).ToString
                    Case 5
                        TXTBrId.Text = SesSplitArr(5).ToString
                    Case 6
                        TXTPrdId.Text = SesSplitArr(6).ToString
                    Case 7
                        TXTAsOnDate.Text = SesSplitArr(7).ToString
                End Select
            Next
            If SesSplitArr.Length > 2 Then
                Dim strTagValue As String
                strTagValue = SesSplitArr(2)
                If strTagValue = "C" Then
                    ToolTxt.Value = SesSplitArr(2)
                    FnToolbarActions("M", True)
                ElseIf strTagValue = "" Then
                    ToolTxt.Value = "Z"
                    FnToolbarActions("Z", True)
                Else
                    ToolTxt.Value = SesSplitArr(2)
                    FnToolbarActions(ToolTxt.Value, True)
                End If
            Else
                ' A string without a third part sets "Z" without running toolbar actions.
                ToolTxt.Value = "Z"
            End If
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the first character of the operation tag is passed back, and "G" is sent as "N".
    ''' ViewState("OprtnTagTemp") takes priority over evOprtnTag when it is set.
    ''' </summary>
    Public Function FnAsgnSessionVar()
        ' RETURNS value of the HDNFLD to the page on which Page return is being done.
        Try
            If Not ViewState("OprtnTagTemp") = Nothing Then
                If (Left(ViewState("OprtnTagTemp"), 1) = "G") Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = Left(ViewState("OprtnTagTemp"), 1)

                End If
            Else
                If (Left(FnRtnColValue("evOprtnTag"), 1) = "G") Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = Left(FnRtnColValue("evOprtnTag"), 1)
                End If
            End If


        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' View screens (StrScrType "V") are forced to "V"; otherwise the action left by
    ''' FnAsgnSessionVar in Session("ParentPgAction") is used.
    ''' </summary>
    Public Function FnRetSessionVar()
        ' To be done specific to the screen when returning from comman or specific pages
        Try
            'This line is written to make the page readonly in case of view mode
            If StrScrType = "V" Then
                ToolTxt.Value = "V"
            Else
                'This is done to refresh the page in add mode.
                ToolTxt.Value = Session("ParentPgAction")
            End If
            ' ToolTxt is set first because its value is what goes into evOprtnTag before the
            ' controls are copied into the dataset.
            FnChangeColValues("evOprtnTag", ToolTxt.Value, False)
            FnAssignToDataset()
        Catch Exp As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Om Fucntions"

    ''' <summary>
    ''' Saves through objOMan.FnSetToDB. Element 0 of the reply is returned as the result, and
    ''' element 1 is parsed back into ColnEntVar, dsFlds and StrRtnErrMsg.
    ''' </summary>
    Public Function FnSaveValues()
        Try
            Dim StrReturn() As String

            ' Control values must be in dsFlds before serialization, or the call would send stale
            ' data.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturn = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnSaveValues = StrReturn(0)
            ' Runs after the reply is parsed, so FnExecuteTask sees the refreshed ColnEntVar and
            ' dsFlds.
            FnExecuteTask(False)

        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fetch through FnFetchFrmDB. This body matches FnGetUnauthorised, FnGetHistoryValues and
    ''' FnGetDraftValues line for line, so any difference in what they return comes only from the
    ''' state in ColnEntVar and dsFlds when they are called.
    ''' </summary>
    Public Function FnRetValues() As String
        Try
            Dim StrReturnXML() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturnXML = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturnXML(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnRetValues = StrReturnXML(0)
            FnExecuteTask(False)

        Catch Exp As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Same fetch sequence as FnRetValues; element 0 of the reply is returned and element 1
    ''' refreshes the page data.
    ''' </summary>
    Public Function FnGetUnauthorised() As String
        Try
            Dim StrReturnXML() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturnXML = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturnXML(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetUnauthorised = StrReturnXML(0)
            FnExecuteTask(False)
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same fetch sequence as FnRetValues, with the reply applied to ColnEntVar and dsFlds before
    ''' FnExecuteTask runs.
    ''' </summary>
    Public Function FnGetHistoryValues() As String
        Try
            Dim StrReturnXML() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturnXML = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturnXML(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetHistoryValues = StrReturnXML(0)
            FnExecuteTask(False)
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same fetch sequence as FnRetValues; the current controls are serialized and the reply is
    ''' parsed back before the task step.
    ''' </summary>
    Public Function FnGetDraftValues() As String
        Try
            Dim StrReturnXML() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturnXML = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturnXML(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetDraftValues = StrReturnXML(0)
            FnExecuteTask(False)
        Catch Exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Delete through objOMan.FnDeleteFrmDB. It uses the same serialize, call, parse and
    ''' FnExecuteTask order as the save and fetch functions.
    ''' </summary>
    Public Function FnDeleteValues() As String
        Try
            Dim StrReturnXML() As String

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrReturnXML = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrReturnXML(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnDeleteValues = StrReturnXML(0)
            FnExecuteTask(False)
        Catch Exp As Exception
            Throw
        End Try

    End Function

#End Region

End Class
