' Handles the toolbar actions of the time bucket entity page and registers the client scripts and
' captions they need. Cancel, add, edit and view set the ViewState flags ClrKeyFlds and
' ClrNonKeyFlds, which ProcClearAction reads later to choose which fields to empty. Add, edit and
' main-page-open call FnRetValues first and stop with a message page unless it returns "-1". The
' script helpers register startup scripts under fixed keys, and ASP.NET keeps only the first
' script per key in a request, so ProcClearAction checks the "focus" key before moving focus.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpContext
Partial Public Class UL_TimeBucketEnt_Add
    Inherits System.Web.UI.Page

#Region "Page Level Variables"
#End Region

#Region "Controls"
#End Region

#Region "Procedures"
    ''' <summary>
    ''' Resets the record status labels and their stored column values, hides Xml2 and sets both
    ''' clear flags, so a later ProcClearAction empties key and non-key fields. Parent-frame
    ''' controls are cleared only when this is not a child page.
    ''' </summary>
    Private Sub ProcCancelAction()
        Try
            If IsChildPage = False Then
                FnClearParentFrmCtls()
                FnClearParentFrmKeyCtls()
            End If

            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""
            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)

            Xml2.Visible = False
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            ViewState("FocusToCtrl") = Nothing
            ' The session key is prefixed with the second hidden page value, the same segment sent
            ' as SCR on redirect, so only this screen's stored toolbar action is dropped.
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN") = Nothing
            ' The task group goes back to the default one. Its script is registered again only
            ' when a default exists, and IsFromPB True files it under the "DefaultOMTask" key.
            ViewState("OMTaskGroup") = ViewState("DefaultOMTask")
            If ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"), True)
            End If
            FnChangeColValues("evTaskName", "", False)
            FnClearCtls()
            FnClearDataset()
            FnClearKeyCtls()
            FnShowNonKeyFlds(False, True)

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Acts on the flags left by the last action: after Cancel both are True and all fields clear;
    ''' after Add only non-key fields clear; after Edit or View neither does. The dataset is cleared
    ''' in every case.
    ''' </summary>
    Private Sub ProcClearAction()
        Try
            If ViewState("ClrKeyFlds") = True Then
                FnClearKeyCtls()
                If IsChildPage = False Then
                    FnClearParentFrmKeyCtls()
                End If
                ' Focus moves only when no "focus" script is registered yet in this request, so an
                ' earlier SetFocus call is kept.
                If IsStartupScriptRegistered("focus") = False Then
                    FnFocusToFirstKCtl()
                End If
            End If

            If ViewState("ClrNonKeyFlds") = True Then
                FnClearCtls()
                If IsChildPage = False Then
                    FnClearParentFrmCtls()
                End If
                If IsStartupScriptRegistered("focus") = False Then
                    FnFocusToFirstCtl()
                End If
            End If

            FnClearDataset()
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcEditAction()
        Try
            Dim RetVal As Object
            RetVal = FnRetValues()
            ' Any value other than "-1" is taken as a refusal; the message page is shown and the
            ' form is left unchanged.
            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            End If

            FnRetriveFromDs()

            ' The toolbar state string gets the tool value and "#" in front. If the record is
            ' marked modified, "D|Y:" is added as well. With ToolTxt "E" and an old value "X",
            ' this gives "E#D|Y:X" or "E#X".
            If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                HdnDynTlBrChange.Value = ToolTxt.Value + "#D|Y:" + HdnDynTlBrChange.Value
            Else
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            End If

            ' Both flags are False, so a following clear leaves the loaded record on screen.
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False

            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcAddAction()
        Try
            Dim RetVal As Object
            RetVal = FnRetValues()
            If RetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            End If

            ' Non-key controls are emptied before loading from the dataset. Key flag False and
            ' non-key True mean a later clear keeps the entered key but empties the other fields.
            If IsChildPage = False Then
                FnClearParentFrmCtls()
            End If
            FnClearCtls()
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value

            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = True
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reads four segments of the hidden page value, validates the entry, stores entity columns and
    ''' dataset fields, then redirects to StrOpenPageName with them as query values. With segments
    ''' M1, S1, P1, A1 the query is "?ACR=A1&amp;MID=M1&amp;SCR=S1&amp;MPT=P1". Child pages also get
    ''' "&amp;CHILD=YES".
    ''' </summary>
    Private Sub ProcMainPgOpenAction()
        Try
            Dim strMID, strSCR, strMPT As String
            Dim varRetVal As Object
            strMID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            strSCR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim strACR As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            varRetVal = FnRetValues()
            If varRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                ' DoLdCMenu records whether the redirect happened: "N" on refusal, "Y" once values
                ' are stored.
                ViewState("DoLdCMenu") = "N"
                Exit Sub
            End If
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
            ViewState("DoLdCMenu") = "Y"
            If IsChildPage Then
                ' Passing False to Redirect does not end the response, so the rest of the page
                ' lifecycle still runs after this call.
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
            ' ToolTxt is set to "V" first, because the toolbar script and the toolbar state prefix
            ' below both use it.
            ToolTxt.Value = "V"
            FnChangeToPreTBAction()
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            ' Fields are shown read-only: input and sub controls are disabled while the buttons
            ' stay enabled, and focus goes to txtGetIt if it is not disabled.
            FnShowNonKeyFlds(True, False)
            FnEnableCtls(False)
            FnEnableSubCtls(False)
            FnEnableBtnCtls(True)
            SetFocus("txtGetIt")
        Catch
            Throw
        End Try
    End Sub
    Private Sub FnChangeToPreTBAction()
        Try
            Dim strCtrlFocusScript As String
            Dim strScrType As String
            ' The screen type comes from ViewState("ScrType") when set. Otherwise it is "Y" if the
            ' page has a child page and "N" if not. It is stored in HdnScrType and passed to
            ' objTB.Build and objTB.fnChangeTBBtn.
            If ViewState("ScrType") <> Nothing Then
                strScrType = ViewState("ScrType")
            ElseIf blnHasChildPage Then
                strScrType = "Y"
            Else
                strScrType = "N"
            End If
            HdnScrType.Value = Trim(strScrType)
            strCtrlFocusScript = "<SCRIPT language='javascript'>objTB.Build('" + Trim(strScrType) + "');objTB.fnChangeTBBtn('" + Trim(strScrType) + "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strCtrlFocusScript)
        Catch
            Throw
        End Try
    End Sub
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strCtrlFocusScript As String
            ' The script checks the element's disabled state in the browser, so focusing a
            ' disabled control does nothing instead of failing.
            strCtrlFocusScript = "<SCRIPT language='javascript'>if (document.getElementById('" + ctrl + "').disabled == false){document.getElementById('" + ctrl + "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strCtrlFocusScript)
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            ' The task group text becomes the script body exactly as given. The two keys let an
            ' ordinary and a default task script both be registered in one request.
            Dim strScript As String = "<SCRIPT language='javascript'>" + strTaskGroup + "</SCRIPT>"
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", strScript)
            Else
                RegisterStartupScript("DefaultOMTask", strScript)
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Blanks seven columns in every row of TBLOMTASK but keeps the rows. An empty table leaves
    ''' nothing to change.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim cnt As Integer
            With dsFlds
                For cnt = 0 To .Tables("TBLOMTASK").Rows.Count - 1
                    With .Tables("TBLOMTASK").Rows(cnt)
                        .Item("CTLID") = ""
                        .Item("ENABLE") = ""
                        .Item("VISIBLE") = ""
                        .Item("READONLY") = ""
                        .Item("ROWHIDE") = ""
                        .Item("CLEARCTL") = ""
                        .Item("FOCUSTOCTRL") = ""
                    End With
                Next
            End With
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As System.Xml.XmlDocument, ByVal DView As DataView)
        Dim FatherPName As String
        Try
            FatherPName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim XPNodX As System.Xml.XmlNode
            Dim XnodesX As XmlNodeList
            Dim XSearchStr As String
            Dim cnt As Integer
            For cnt = 0 To DView.Count - 1
                ' Mid drops the parent page name and one separator character from the row name.
                ' With FatherPName "ABC" and Name "ABC_Purpose", Mid starts at position 5 and
                ' gives "Purpose".
                XSearchStr = "DETAIL/Table[PageCtlName='" & Mid(DView(cnt)("Name"), FatherPName.Length + 2) & "']" & "/PageCtlName"
                XPNodX = xmlDoc.SelectSingleNode(XSearchStr)
                ' Rows with no matching PageCtlName, or a match with no PageCtlCaption child, are
                ' skipped. Only the first caption node gets the row's Value.
                If Not IsNothing(XPNodX) Then
                    XnodesX = XPNodX.ParentNode.SelectNodes("PageCtlCaption")
                    If XnodesX.Count > 0 Then
                        XnodesX.Item(0).InnerText = CStr(DView(cnt)("Value"))
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            'Change path separators to two backslashes
            StrReportPath = StrReportPath.Replace("\", "\\")
            'Open a popup window to display the report 
            Dim l_StrScptTxt As String = "<script language='javascript'>window.open('" + StrReportPath + "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenReport", l_StrScptTxt)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Each label gets its caption from FnAsgnCaptn, which receives an English default, the control
    ''' key and a resource read under the first hidden page segment plus "_" plus that key. The
    ''' "_Description" resource is read twice, once for each of two labels.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As System.Xml.XmlDocument)
        Try
            Dim strRptScr As String
            strRptScr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Time Bucket Entity", "PGCaption", (objTdll.FNReadResource((strRptScr & "_PGCaption"), strlang, "CAPTION")))
            LMULDescription.Text = FnAsgnCaptn(xmlDoc, "Description", "Description", (objTdll.FNReadResource((strRptScr & "_Description"), strlang, "CAPTION")))
            LTTNUpperLmtMns.Text = FnAsgnCaptn(xmlDoc, "Upper Limit Months", "UpperLmtMns", (objTdll.FNReadResource((strRptScr & "_UpperLmtMns"), strlang, "CAPTION")))
            LTTNLowerLmtDays.Text = FnAsgnCaptn(xmlDoc, "Lower Limit Days", "LowerLmtDays", (objTdll.FNReadResource((strRptScr & "_LowerLmtDays"), strlang, "CAPTION")))
            LTTNUpperLmtDays.Text = FnAsgnCaptn(xmlDoc, "Upper Limit Days", "UpperLmtDays", (objTdll.FNReadResource((strRptScr & "_UpperLmtDays"), strlang, "CAPTION")))
            LTTNLowerLmtYrs.Text = FnAsgnCaptn(xmlDoc, "Lower Limit Years", "LowerLmtYrs", (objTdll.FNReadResource((strRptScr & "_LowerLmtYrs"), strlang, "CAPTION")))
            LTTNUpperLmtYrs.Text = FnAsgnCaptn(xmlDoc, "Upper Limit Years", "UpperLmtYrs", (objTdll.FNReadResource((strRptScr & "_UpperLmtYrs"), strlang, "CAPTION")))
            LTTNLowerLmtMns.Text = FnAsgnCaptn(xmlDoc, "Lower Limit Months", "LowerLmtMns", (objTdll.FNReadResource((strRptScr & "_LowerLmtMns"), strlang, "CAPTION")))
            LTXTTimeBktID.Text = FnAsgnCaptn(xmlDoc, "Time Bucket ID", "TimeBktID", (objTdll.FNReadResource((strRptScr & "_TimeBktID"), strlang, "CAPTION")))
            LCBOPurpose.Text = FnAsgnCaptn(xmlDoc, "Purpose", "Purpose", (objTdll.FNReadResource((strRptScr & "_Purpose"), strlang, "CAPTION")))
            LTTNSeqNo.Text = FnAsgnCaptn(xmlDoc, "Sequence Number", "SeqNo", (objTdll.FNReadResource((strRptScr & "_SeqNo"), strlang, "CAPTION")))
            LTXTGN_Durations.Text = FnAsgnCaptn(xmlDoc, "Durations", "Durations", (objTdll.FNReadResource((strRptScr & "_Durations"), strlang, "CAPTION")))
            LTXTGN_Description.Text = FnAsgnCaptn(xmlDoc, "Description", "Description", (objTdll.FNReadResource((strRptScr & "_Description"), strlang, "CAPTION")))
            LTXTGN_SequenceOrder.Text = FnAsgnCaptn(xmlDoc, "SequenceOrder", "SequenceOrder", (objTdll.FNReadResource((strRptScr & "_SequenceOrder"), strlang, "CAPTION")))
        Catch
            Throw
        End Try
    End Sub
#End Region
End Class
