' Toolbar actions for a page that edits one record (an ID, description, purpose, sequence number
' and lower and upper limits in days, months and years). The handlers cancel, clear, add, edit and
' open the main or view page, and helpers build client scripts, blank the OM task table, fill
' captions and open a report window. Cancel, Add and Edit set the ViewState flags ClrKeyFlds and
' ClrNonKeyFlds, and ProcClearAction reads them to decide which fields to reset. Add, Edit and
' main-page open first call FnRetValues and stop with a message unless it returns "-1". Several
' scripts are registered under the fixed key "focus", so the first focus request in a postback
' decides where focus goes.
Imports System.Web.UI
Imports System.Web.Configuration
Imports System.Xml
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBS
Imports OM_ALM
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class UL_TimeBucketEnt_View
    Inherits System.Web.UI.Page



    ''' <summary>
    ''' Resets the record's status data in two places: the hidden status elements and the matching
    ''' dataset columns. It then clears controls, dataset and keys, and sets both clear flags to
    ''' True so a later ProcClearAction resets key and non-key fields.
    ''' </summary>
    Private Sub ProcCancelAction()
        Try
            ' Parent-frame controls are only cleared when this page is not hosted as a child page.
            If IsChildPage = False Then
                FnClearParentFrmCtls()
                FnClearParentFrmKeyCtls()
            End If
            'Set the hidden fields 'RecStatus','ModifiedStatus','ModifiedBy' and 'ModifiedDate' to ""
            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""


            'Set the columns 'evRecStatus','evRecModifiedStatus','evModifiedBy' and 'evModifiedDate' to ""
            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)

            'Set the visibility of label AuthoriseStatus to false.
            Xml2.Visible = False
            'Set the ViewState of "ClrKeyFlds", "ClrNonKeyFlds" to true
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True

            'Set the ViewState of "FocusToCtrl" to null
            ViewState("FocusToCtrl") = Nothing
            ' The session key is the second segment of the hidden query-string value plus
            ' "PrntTlBarAXN", so only this screen's stored parent toolbar action is dropped.
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN") = Nothing

            ' Restores the task group to the default task script saved in ViewState, discarding
            ' any task group set by an earlier action.
            ViewState("OMTaskGroup") = ViewState("DefaultOMTask")
            'If the ViewState "OMTaskGroup" contains default om tasks, register them as startup script
            If ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(CStr(ViewState("OMTaskGroup")), True)
            End If
            FnChangeColValues("evTaskName", "", False)

            'Clear all the controls in the web page
            FnClearCtls()

            'Clear the dataset.
            FnClearDataset()

            'Clear the key fields
            FnClearKeyCtls()

            'Show all the non key controls.
            FnShowNonKeyFlds(False, True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Acts on the flags left by the last Cancel, Add or Edit. After Edit both flags are False, so
    ''' only the dataset is cleared and the loaded fields stay on screen.
    ''' </summary>
    Private Sub ProcClearAction()
        Try
            If ViewState("ClrKeyFlds") = True Then
                FnClearKeyCtls()
                If IsChildPage = False Then
                    FnClearParentFrmKeyCtls()
                End If
                ' A focus script already registered in this request, for example by SetFocus,
                ' takes precedence over moving to the first key control.
                If Not IsStartupScriptRegistered("focus") Then
                    FnFocusToFirstKCtl()
                End If
            End If
            If ViewState("ClrNonKeyFlds") = True Then
                FnClearCtls()
                If IsChildPage = False Then
                    FnClearParentFrmCtls()
                End If
                If Not IsStartupScriptRegistered("focus") Then
                    FnFocusToFirstCtl()
                End If
            End If
            'Clear the dataset.
            FnClearDataset()
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcEditAction()
        Try
            ' Any result other than "-1" is treated as failure: the trimmed toolbar mode is shown
            ' as a message and nothing is loaded.
            Dim retVal = FnRetValues()
            If retVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()

            ' The current mode is prepended with a "#" separator. A record whose modified status
            ' is "Y" also gets a "D|Y:" marker, so with ToolTxt "E" and an existing value "abc"
            ' the field becomes "E#D|Y:abc".
            If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                HdnDynTlBrChange.Value = ToolTxt.Value + "#D|Y:" + HdnDynTlBrChange.Value
            Else
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            End If

            'Set the ViewState of "ClrKeyFlds", "ClrNonKeyFlds" to false
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False

            'Show all the non key controls.
            FnShowNonKeyFlds(True, True)

            'Enable the button controls
            FnEnableBtnCtls(True)
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcAddAction()
        Try
            ' Same "-1" guard as the edit action.
            Dim retVal = FnRetValues()
            If retVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            If IsChildPage = False Then
                FnClearParentFrmCtls()
            End If
            'Clear the controls in the web page
            FnClearCtls()
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value

            'Set the ViewState of "ClrKeyFlds" to false and "ClrNonKeyFlds" to true
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = True

            'Show all the non key controls.
            FnShowNonKeyFlds(True, True)

            'Enable the button controls
            FnEnableBtnCtls(True)

        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcMainPgOpenAction()

        Try
            Dim strACR As String
            ' Segments 1 to 4 of the hidden query-string value become MID, SCR, MPT and ACR. The
            ' redirect URL is rebuilt from these segments.
            Dim strMID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim strSCR As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim strMPT As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            strACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            Dim varRetVal = FnRetValues()
            If varRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                ' DoLdCMenu records whether the values passed; it is "N" on failure.
                ViewState("DoLdCMenu") = "N"
                Exit Sub
            End If
            ' Field values are stored into storage and session before leaving, so they are saved
            ' before the next page opens.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

            ViewState("DoLdCMenu") = "Y"

            ' Child pages add CHILD=YES. Passing False to Redirect leaves the rest of the current
            ' request running instead of ending the response.
            If IsChildPage = True Then
                Response.Redirect(StrOpenPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&CHILD=YES", False)
            Else
                Response.Redirect(StrOpenPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT, False)
            End If

        Catch
            Throw
        End Try

    End Sub
    Private Sub ProcViewPgOpenAction()

        Try

            ' Forces view mode regardless of the incoming toolbar mode.
            ToolTxt.Value = "V"
            'Change the toolbar buttons to View button bar
            FnChangeToPreTBAction()

            'Retrieve the Field details from the Dataset to the Screen Controls
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            'Set the ViewState of "ClrKeyFlds", "ClrNonKeyFlds" to false
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False

            'Show all the non key controls.
            FnShowNonKeyFlds(True, False)

            'Disable the controls
            FnEnableCtls(False)
            FnEnableSubCtls(False)

            'Enable the button controls
            FnEnableBtnCtls(True)
            ' Registers focus under the "focus" key, so a later ProcClearAction in the same
            ' request skips its own focus move.
            SetFocus("txtGetIt")
        Catch
            Throw
        End Try

    End Sub
    Private Sub FnChangeToPreTBAction()
        Try

            'This Function code changes the toolbar
            Dim StrScript As String
            Dim StrTBType As String
            ' The toolbar type comes from ViewState "ScrType" when present. Otherwise it is "Y" if
            ' the page has a child page and "N" if not.
            If ViewState("ScrType") <> Nothing Then
                StrTBType = ViewState("ScrType")
            ElseIf blnHasChildPage = True Then
                StrTBType = "Y"
            Else
                StrTBType = "N"
            End If

            HdnScrType.Value = Trim(StrTBType)
            ' The same type is stored in HdnScrType and passed to the client toolbar object, which
            ' rebuilds and then switches its buttons.
            StrScript = "<SCRIPT language='javascript'>" & "objTB.Build('" & Trim(StrTBType) & "');objTB.fnChangeTBBtn('" & Trim(StrTBType) & "');" & "</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", StrScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The generated script focuses the element only if it is not disabled. Because ASP.NET emits
    ''' only the first startup script registered under a key, only the first "focus" request per
    ''' response takes effect.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)

        Try
            Dim strFocus As String
            strFocus = "<SCRIPT language='javascript'>if (document.getElementById('" + ctrl + "').disabled == false){document.getElementById('" + ctrl + "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strFocus)

        Catch
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Wraps caller-supplied JavaScript in a script tag. The two keys let the default task script
    ''' and a regular task script both be emitted in one response.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim strOMTask As String
            strOMTask = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strOMTask)
            Else
                RegisterStartupScript("DefaultOMTask", strOMTask)
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Blanks the seven control-setting columns in every row of TBLOMTASK but keeps the rows. An
    ''' empty table leaves the loop without any iteration.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim i As Integer
            For i = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(i)
                    .Item("CTLID") = ""
                    .Item("ENABLE") = ""
                    .Item("VISIBLE") = ""
                    .Item("READONLY") = ""
                    .Item("ROWHIDE") = ""
                    .Item("CLEARCTL") = ""
                    .Item("FOCUSTOCTRL") = ""
                End With
            Next i
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' For each view row, the name prefix is stripped by its length plus one separator character
    ''' (Mid is 1-based). With a first segment "UL" and Name "UL_Purpose", Mid starts at 4 and gives
    ''' "Purpose". The first PageCtlCaption of the DETAIL/Table node with that PageCtlName then
    ''' takes the row's Value. Rows with no matching node are skipped.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)

        'This procedure will assign the captions from the database to the XmlNode
        Dim xmlNLst As XmlNodeList
        Dim xmlNde As XmlNode
        Dim CtlName As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
        Dim xPath As String
        Try
            For intCount As Integer = 0 To DView.Count - 1
                xPath = "DETAIL/Table[PageCtlName='" + Mid(DView(intCount).Item("Name"), CtlName.Length + 2) + "']/PageCtlName"
                xmlNde = xmlDoc.SelectSingleNode(xPath)
                If Not IsNothing(xmlNde) Then
                    xmlNLst = xmlNde.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNLst.Count > 0 Then
                        xmlNLst.Item(0).InnerText = DView(intCount).Item("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try

            'This procedure generates the pdf report by opening a new browser window
            Dim MyScript As String
            ' Backslashes are doubled so a file path stays intact inside the JavaScript string
            ' literal.
            StrReportPath = StrReportPath.Replace("\", "\\")
            ' The fixed window name "OpenReport" means a second report loads into the same browser
            ' window instead of opening a new one.
            MyScript = "<script language='javascript'>" & "window.open('" & StrReportPath & "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')" & "</script>"
            RegisterStartupScript("OpenReport", MyScript)

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Each label gets its text from FnAsgnCaptn, which receives the XML document, a default
    ''' caption, the control key and a resource text. The resource text is looked up as first
    ''' segment + "_" + key in language strlang.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try

            'This procedure will assign the values from the database to the captions
            Dim strPageMode As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Time Busket Entity", "PGCaption", objTdll.FNReadResource((strPageMode + "_" + "PGCaption"), strlang, "CAPTION"))
            LMULDescription.Text = FnAsgnCaptn(xmlDoc, "Description", "Description", objTdll.FNReadResource((strPageMode + "_" + "Description"), strlang, "CAPTION"))
            LVLBUpperLmtMns.Text = FnAsgnCaptn(xmlDoc, "Upper Limit Months", "UpperLmtMns", objTdll.FNReadResource((strPageMode + "_" + "UpperLmtMns"), strlang, "CAPTION"))
            LVLBLowerLmtDays.Text = FnAsgnCaptn(xmlDoc, "Lower Limit Days", "LowerLmtDays", objTdll.FNReadResource((strPageMode + "_" + "LowerLmtDays"), strlang, "CAPTION"))
            LVLBUpperLmtDays.Text = FnAsgnCaptn(xmlDoc, "Upper Limit Days", "UpperLmtDays", objTdll.FNReadResource((strPageMode + "_" + "UpperLmtDays"), strlang, "CAPTION"))
            LVLBLowerLmtYrs.Text = FnAsgnCaptn(xmlDoc, "Lower Limit Years", "LowerLmtYrs", objTdll.FNReadResource((strPageMode + "_" + "LowerLmtYrs"), strlang, "CAPTION"))
            LVLBUpperLmtYrs.Text = FnAsgnCaptn(xmlDoc, "Upper Limit Years", "UpperLmtYrs", objTdll.FNReadResource((strPageMode + "_" + "UpperLmtYrs"), strlang, "CAPTION"))
            LVLBLowerLmtMns.Text = FnAsgnCaptn(xmlDoc, "Lower Limit Months", "LowerLmtMns", objTdll.FNReadResource((strPageMode + "_" + "LowerLmtMns"), strlang, "CAPTION"))
            LTXTTimeBktID.Text = FnAsgnCaptn(xmlDoc, "Time Bucket ID", "TimeBktID", objTdll.FNReadResource((strPageMode + "_" + "TimeBktID"), strlang, "CAPTION"))
            LVLBPurpose.Text = FnAsgnCaptn(xmlDoc, "Purpose", "Purpose", objTdll.FNReadResource((strPageMode + "_" + "Purpose"), strlang, "CAPTION"))
            LVLBSeqNo.Text = FnAsgnCaptn(xmlDoc, "Sequence Number", "SeqNo", objTdll.FNReadResource((strPageMode + "_" + "SeqNo"), strlang, "CAPTION"))
            LTXTGN_Durations.Text = FnAsgnCaptn(xmlDoc, "Durations", "Durations", objTdll.FNReadResource((strPageMode + "_" + "Durations"), strlang, "CAPTION"))
            ' Uses the same "Description" key as LMULDescription, so both labels receive the same
            ' caption.
            LTXTGN_Description.Text = FnAsgnCaptn(xmlDoc, "Description", "Description", objTdll.FNReadResource((strPageMode + "_" + "Description"), strlang, "CAPTION"))
            LTXTGN_SequenceOrder.Text = FnAsgnCaptn(xmlDoc, "SequenceOrder", "SequenceOrder", objTdll.FNReadResource((strPageMode + "_" + "SequenceOrder"), strlang, "CAPTION"))
        Catch
            Throw
        End Try

    End Sub
End Class
