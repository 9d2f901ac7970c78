' Handles the toolbar actions of a time-bucket data entry page: cancel, clear, add, edit, view and
' opening another page. It also holds helpers that register client startup scripts, build the
' child menu XML and set captions. Add, edit and page opening call FnRetValues first and go ahead
' only when it returns "-1"; any other result shows a message page for the current ToolTxt.
' Cancel, add, edit and view set the ViewState flags ClrKeyFlds and ClrNonKeyFlds, and
' ProcClearAction later reads them to decide which controls to empty. Every method rethrows any
' exception unchanged.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports System.Web.UI.Page
Imports System.Math
Imports THEMEPROCBS
Imports THEMEPROCBSFRW

Partial Public Class UL_IRTimeBucket_Add
    
    Inherits System.Web.UI.Page

#Region "User Define Function"
    ''' <summary>
    ''' Resets the page. When it is not a child page, the parent frame's controls are cleared too.
    ''' The record status bar is emptied both on screen and in the stored column values. Both clear
    ''' flags are set to True, so a later ProcClearAction empties both key and non-key fields.
    ''' </summary>
    Private Sub ProcCancelAction()
        Try
            If Not IsChildPage Then
                FnClearParentFrmCtls()
                FnClearParentFrmKeyCtls()
            End If

            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""
            ' The stored column values are cleared along with the labels because FnRtnColValue
            ' reads them, for example evRecModifiedStatus in ProcEditAction.
            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)
            'Set Record Status Bar value to Null

            Xml2.Visible = False
            Me.ViewState("ClrKeyFlds") = True
            Me.ViewState("ClrNonKeyFlds") = True
            Me.ViewState("FocusToCtrl") = Nothing
            ' The session key starts with the second field of HdnPageQryStrVal, the same field
            ' sent as SCR when pages are opened, so each screen keeps its own parent toolbar
            ' action.
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN") = Nothing '''''''parent purpose

            Me.ViewState("OMTaskGroup") = Nothing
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
    ''' Only what the last action's flags allow is cleared: nothing after edit or view, only non-key
    ''' fields after add, and both groups after cancel. Focus moves to the first control only when
    ''' no script under the key "focus" is registered yet, so an earlier SetFocus call takes
    ''' precedence.
    ''' </summary>
    Private Sub ProcClearAction()
        Try
            ' If the flag was never set, the late-bound comparison of Nothing with True is false,
            ' so nothing is cleared.
            If Me.ViewState("ClrKeyFlds") = True Then
                FnClearKeyCtls()
                If Not IsChildPage Then FnClearParentFrmKeyCtls()
                If Not IsStartupScriptRegistered("focus") Then
                    FnFocusToFirstKCtl()
                End If
            End If
            If Me.ViewState("ClrNonKeyFlds") = True Then
                FnClearCtls()
                If Not IsChildPage Then FnClearParentFrmCtls()
                If Not IsStartupScriptRegistered("focus") Then
                    FnFocusToFirstCtl()
                End If
            End If

            ' The dataset is cleared whatever the flags say.
            FnClearDataset()

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' On success, the record is loaded from the dataset, the toolbar code is sent to the client,
    ''' and the non-key fields are shown with the buttons enabled.
    ''' </summary>
    Private Sub ProcEditAction()
        Try
            Dim strRetVal
            strRetVal = FnRetValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(CStr(ToolTxt.Value.Trim), False)
            Else
                FnRetriveFromDs()
                ' A record whose modified status is "Y" gets the delete marker. For example,
                ' ToolTxt "E" and HdnDynTlBrChange "X" give "E#D|Y:X", while any other record
                ' gives "E#X".
                If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#D|Y:" & HdnDynTlBrChange.Value 'Send Delete Toolbar to TL
                Else
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value 'Send Edit Toolbar to TL & #9
                End If

                ' Both flags are False, so a later clear keeps the loaded record's key and non-key
                ' values.
                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = False

                FnShowNonKeyFlds(True, True) 'Show NonKey Fields
                FnEnableBtnCtls(True)

                ' When HDNDisableAll is "Y", the record stays visible but read-only, while the
                ' buttons remain enabled.
                If HDNDisableAll.Value = "Y" Then
                    FnEnableCtls(False)
                    FnEnableSubCtls(False)
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike edit, existing non-key values are emptied before reading from the dataset.
    ''' ClrNonKeyFlds stays True, so a later clear removes entered values but keeps the key.
    ''' </summary>
    Private Sub ProcAddAction()
        Try
            Dim strRetVal
            strRetVal = FnRetValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(CStr(ToolTxt.Value.Trim), False)
            Else
                If Not IsChildPage Then FnClearParentFrmCtls() 'Clear KeyFlds
                FnClearCtls()


                FnRetriveFromDs()

                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value 'Send Add Toolbar to TL & #9 

                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = True

                FnShowNonKeyFlds(True, True)  'Show NonKey Fields
                FnEnableBtnCtls(True)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads fields 1 to 4 of HdnPageQryStrVal as MID, SCR, MPT and ACR and sends them on to the
    ''' target page's query string. Entity columns and dataset fields are saved to storage and
    ''' session before the redirect.
    ''' </summary>
    Private Sub ProcMainPgOpenAction()
        Try
            Dim strMID As String
            Dim strMPT As String
            Dim StrScr As String
            Dim StatusRtnVal
            Dim strACR As String

            strMID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrScr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            strACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            StatusRtnVal = FnRetValues()

            If StatusRtnVal <> "-1" Then
                FnShowMsgPage(CStr(ToolTxt.Value.Trim), False)
                ' DoLdCMenu is "N" after a failed check and "Y" after a successful one.
                Me.ViewState("DoLdCMenu") = "N"
            Else
                AsgnEntColintoStorage()
                AsgnDsfldsintoSession()
                Me.ViewState("DoLdCMenu") = "Y"

                If IsChildPage Then
                    ' Passing False means the response is not ended, so the rest of the page
                    ' lifecycle still runs after the redirect call. Child pages also add
                    ' CHILD=YES.
                    Response.Redirect(StrOpenPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & StrScr & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                Else
                    Response.Redirect(StrOpenPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & StrScr & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                End If

            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Switches to view mode: ToolTxt becomes "V", the toolbar is rebuilt, the record is loaded,
    ''' data and sub controls are disabled while buttons stay enabled, and focus goes to txtGetIt.
    ''' </summary>
    Private Sub ProcViewPgOpenAction()
        Try
            ToolTxt.Value = "V"
            FnChangeToPreTBAction()  'Change Toolbar to the PreRunning State 

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value 'Send View Toolbar to TL & #9

            Me.ViewState("ClrKeyFlds") = False
            Me.ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, False)  'Show NonKey Fields
            FnEnableCtls(False)
            FnEnableSubCtls(False)
            FnEnableBtnCtls(True)
            ' SetFocus registers the "focus" script, which also stops ProcClearAction from moving
            ' focus if it runs later in the same request.
            SetFocus("txtGetIt")
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The screen type comes from ViewState "ScrType" when set, otherwise "Y" if the page has a
    ''' child page and "N" if not. It is stored in HdnScrType and passed to objTB.Build and
    ''' fnChangeTBBtn in a startup script.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Dim strBStr As String
        Dim strCurScrType As String

        Try
            ' An empty string stored under ScrType compares equal to Nothing, so it falls back to
            ' the default the same way an unset value does.
            If ViewState("ScrType") <> Nothing Then
                strCurScrType = ViewState("ScrType")
            Else
                If blnHasChildPage Then
                    strCurScrType = "Y"
                Else
                    strCurScrType = "N"
                End If
            End If

            HdnScrType.Value = Trim(strCurScrType)
            strBStr = "<SCRIPT language='javascript'>objTB.Build('" & Trim(strCurScrType) & "')" & ";objTB.fnChangeTBBtn('" & Trim(strCurScrType) & "')" & ";</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strBStr)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The element is focused only if it is not disabled. The script is registered under "focus",
    ''' and a second registration under the same key is ignored, so only the first focus request in
    ''' a response takes effect.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strLateChk As String
            strLateChk = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strLateChk)
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The given text is wrapped as a script. Calls marked IsFromPB use a different key, so one
    ''' task script of each kind can be registered per response.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim strLateChk As String
            strLateChk = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"

            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strLateChk)
            Else
                RegisterStartupScript("DefaultOMTask", strLateChk)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Blanks the control-behaviour columns of every row in TBLOMTASK but keeps the rows
    ''' themselves. The caller's dataset is changed in place.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim intRow As Integer
            For intRow = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(intRow)
                    .Item("CTLID") = ""
                    .Item("ENABLE") = ""
                    .Item("VISIBLE") = ""
                    .Item("READONLY") = ""
                    .Item("ROWHIDE") = ""
                    .Item("CLEARCTL") = ""
                    .Item("FOCUSTOCTRL") = ""
                End With
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' For each view row, strips the page id plus one separator character from Name and looks up
    ''' the DETAIL/Table node with that PageCtlName. Its first PageCtlCaption is then set to the
    ''' row's Value. For example, page id "ABC" and Name "ABC_Type" give "Type" via Mid from
    ''' position 5. Rows with no matching node or no caption are skipped.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim cnt As Integer
            Dim PgCtl As XmlNode
            Dim PgCapList As XmlNodeList
            Dim PgCap As String
            Dim PgCtlName As String

            PgCtlName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            For cnt = 0 To DView.Count - 1
                PgCap = "DETAIL/Table[PageCtlName='" & Mid(DView(cnt)("Name"), PgCtlName.Length + 2) & "']/PageCtlName"
                PgCtl = xmlDoc.SelectSingleNode(PgCap)
                If Not IsNothing(PgCtl) Then
                    PgCapList = PgCtl.ParentNode.SelectNodes("PageCtlCaption")
                    If PgCapList.Count > 0 Then PgCapList.Item(0).InnerText = DView(cnt)("Value")
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the menu shown by Xml2. Table 0 becomes "menus" and table 1 is nested under it,
    ''' joined on their first columns. Each later table is nested under the one before it, joining
    ''' column 1 of the parent to column 0 of the child.
    ''' </summary>
    Private Sub ProcChildMenu(ByVal StrToolTxt As String)
        Try
            Dim strMID As String
            Dim ds As New DataSet
            Dim relation As DataRelation

            ' A MID in the query string takes precedence over the one in the hidden field.
            If Not (Request.QueryString("MID") = "") Then
                strMID = Request.QueryString("MID")
            Else
                strMID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            End If

            Dim tblcount As Integer
            Dim i As Integer
            Dim xmltxt As String
            Dim xmldoc As New XmlDocument
            ds = ObjOmMgr.FnGetChildMnuDetl(Session("evUsrId") + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString, StrToolTxt, Session("evUsrId"), strMID, Session("evJobRole"))

            ds.DataSetName = "menubars"

            If ds.Tables.Count > 0 Then
                ds.Tables(0).TableName = "menus"
                ' When the first column is named "Exit", or the second table has no rows, the menu
                ' is hidden and nothing more is built.
                If ds.Tables(0).Columns(0).ColumnName = "Exit" Then
                    Xml2.Visible = False
                    Exit Sub
                End If
            End If

            If ds.Tables.Count > 1 Then
                If ds.Tables(1).Rows.Count = 0 Then
                    Xml2.Visible = False
                    Exit Sub
                End If
                ds.Tables(1).TableName = "items"
                relation = New DataRelation("items", ds.Tables(0).Columns(0), ds.Tables(1).Columns(0), True)
                ds.Relations.Add(relation)
                relation.Nested = True
            End If

            tblcount = ds.Tables.Count - 1
            ' Table 1 is renamed again here to "items1", so every item table is written out as an
            ' itemsN element. The Replace loop below turns each of these back into "items"; with
            ' three tables, for instance, items1 and items2 both become items.
            For i = 1 To tblcount
                ds.Tables(i).TableName = "items" & i
                If i + 1 <= ds.Tables.Count - 1 Then
                    relation = New DataRelation("items" & i, ds.Tables(i).Columns(1), ds.Tables(i + 1).Columns(0), True)
                    ds.Relations.Add(relation)
                    relation.Nested = True
                End If

            Next

            xmltxt = ds.GetXml

            If ds.Tables.Count > 1 Then
                tblcount = ds.Tables.Count - 1
                For i = 1 To tblcount
                    xmltxt = Replace(xmltxt, "<items" & i & ">", "<items>")
                    xmltxt = Replace(xmltxt, "</items" & i & ">", "</items>")
                Next
            End If

            ' With no tables at all, Xml2 keeps whatever document and visibility it had before.
            If ds.Tables.Count > 0 Then
                xmldoc.LoadXml(xmltxt)
                Xml2.Document = xmldoc
                Xml2.Visible = True
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Backslashes are doubled so the path survives inside a single-quoted JavaScript string; for
    ''' example, "C:\r\a.pdf" becomes "C:\\r\\a.pdf". It then opens in a popup window named
    ''' OpenReport.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try

            StrReportPath = StrReportPath.Replace("\", "\\")

            Dim strScript As String
            strScript = "<script language='javascript'>window.open('" & StrReportPath & "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenReport", strScript)

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each label text comes from FnAsgnCaptn, which receives the XML document, a default caption,
    ''' a control key and the resource caption read for the page id plus "_" plus that key in the
    ''' current language. For page id "ABC", the Type label uses the resource "ABC_Type".
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim strVal As String

            strVal = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Category Data Entry", "PGCaption", objTdll.FNReadResource(strVal & "_PGCaption", strlang, "CAPTION"))
            LLBLType.Text = FnAsgnCaptn(xmlDoc, "Type", "Type", objTdll.FNReadResource(strVal & "_Type", strlang, "CAPTION"))
            LLBLTimeBktID.Text = FnAsgnCaptn(xmlDoc, "Bucket Id", "TimeBktID", objTdll.FNReadResource(strVal & "_TimeBktID", strlang, "CAPTION"))
            LTXTBrId.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrId", objTdll.FNReadResource(strVal & "_BrId", strlang, "CAPTION"))
            LTXTAsOnDate.Text = FnAsgnCaptn(xmlDoc, "AsOnDate", "AsOnDate", objTdll.FNReadResource(strVal & "_AsOnDate", strlang, "CAPTION"))
            LTTNAmount.Text = FnAsgnCaptn(xmlDoc, "Amount", "Amount", objTdll.FNReadResource(strVal & "_Amount", strlang, "CAPTION"))
            LCBOCatgPurpId.Text = FnAsgnCaptn(xmlDoc, "Category", "CatgPurpId", objTdll.FNReadResource(strVal & "_CatgPurpId", strlang, "CAPTION"))
            LTXTCataID.Text = FnAsgnCaptn(xmlDoc, "Category ID", "CataID", objTdll.FNReadResource(strVal & "_CataID", strlang, "CAPTION"))
            LTXTPrdId.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdId", objTdll.FNReadResource(strVal & "_PrdId", strlang, "CAPTION"))
            LTXTGN_BucketDetails.Text = FnAsgnCaptn(xmlDoc, "BucketDetails", "BucketDetails", objTdll.FNReadResource(strVal & "_BucketDetails", strlang, "CAPTION"))


        Catch
            Throw
        End Try
    End Sub
#End Region

End Class
