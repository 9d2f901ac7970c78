' Handles the toolbar actions of a time-bucket view page: cancel, clear, edit, add, and opening
' the main page or the view page. It also has helpers that emit startup scripts, fill captions and
' build the child-menu XML. The action procedures set the ViewState flags ClrKeyFlds and
' ClrNonKeyFlds, and ProcClearAction later reads them to decide which fields to wipe. Edit, add
' and main-page open each call FnRetValues first and stop with a message page unless it returns
' "-1". HdnPageQryStrVal is read by position through FnRetPageHdnVal: position 1 is the menu id
' and position 2 is the screen code.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports System.Xml.XPath
Imports System.Web.UI.DataBinder
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.OM_MainPage
Imports THEMEPROCBS


Partial Public Class UL_IRTimeBucket_View
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Passed as the language argument to every FNReadResource call in ProcAsgnValToCaptn.
    ''' </summary>
    Dim strlang As String
    Dim dsFlds As DataSet
    ''' <summary>
    ''' Sent as the SCRTYP query-string value when ProcMainPgOpenAction redirects.
    ''' </summary>
    Dim StrScrType As String
    ''' <summary>
    ''' When False, the parent form's controls are cleared along with this page's. When True, the
    ''' redirect in ProcMainPgOpenAction adds CHILD=YES.
    ''' </summary>
    Dim IsChildPage As Boolean

    Protected WithEvents Xml2 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGetIt As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents ToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents sbModifiedBy As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents HdnDynTlBrChange As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LCBOCatgPurpId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAsOnDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTCataID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBTimeBktID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LVLBType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTGN_BucketDetails As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Resets the page to its initial state: it blanks the status cells and their matching column
    ''' values, hides the child menu and clears every field and the dataset. Both clear flags are
    ''' set to True, so a later ProcClearAction clears key and non-key fields alike.
    ''' </summary>
    Private Sub ProcCancelAction()

        Try
            '// Need to clear the parent fields before loading the controls
            If IsChildPage = False Then
                Call FnClearParentFrmCtls()
                Call FnClearParentFrmKeyCtls()
            End If

            '	'------------------------------------------------------------------------
            '	'                  Operation Status Related Code
            '	'------------------------------------------------------------------------
            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""

            Call FnChangeColValues("evRecStatus", "", False)
            Call FnChangeColValues("evRecModifiedStatus", "", False)
            Call FnChangeColValues("evModifiedBy", "", False)
            Call FnChangeColValues("evModifiedDate", "", False)

            Xml2.Visible = False
            '	'------------------------------------------------------------------------
            '	'                  End Operation Status Related Code
            '	'------------------------------------------------------------------------

            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            ViewState("FocusToCtrl") = Nothing
            ' The session key is built from the screen code, so each screen has its own entry. For
            ' example, screen code "X" gives the key "XPrntTlBarAXN".
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN") = Nothing
            ViewState("OMTaskGroup") = Nothing
            Call FnChangeColValues("evTaskName", "", False)

            '	'// Clear all fields in the page
            Call FnClearCtls()
            '//Clear the Dataset
            Call FnClearDataset()

            '// Clear & Show the Required field
            Call FnClearKeyCtls()
            Call FnShowNonKeyFlds(False, True)

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' procedure is called for clear action
    ''' In this part of the page is cleared with respect to the clear flags
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ProcClearAction()
        ' Which parts are cleared depends on the flags left by the last action. Cancel clears
        ' both, add clears only the non-key fields, and edit or view clears neither. The dataset
        ' is cleared in every case.
        Try
            '1 Clear Key Fields
            If ViewState("ClrKeyFlds") = True Then
                Call FnClearKeyCtls()
                If IsChildPage = False Then Call FnClearParentFrmKeyCtls()
                ' Moves focus only if no "focus" script is registered yet, so a focus request made
                ' earlier in the request (such as by SetFocus) wins.
                If Not IsStartupScriptRegistered("focus") Then Call FnFocusToFirstKCtl()
            End If
            '2. Clear NonKey Fields
            If ViewState("ClrNonKeyFlds") = True Then
                Call FnClearCtls()
                If IsChildPage = False Then Call FnClearParentFrmCtls()
                If Not IsStartupScriptRegistered("focus") Then Call FnFocusToFirstCtl()
            End If
            Call FnClearDataset()

        Catch
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Procedure is called for edit action
    ''' in this part all fields are enabled for upate
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ProcEditAction()
        Try
            Dim RowNum As Object
            ' FnRetValues signals success with "-1". Any other value shows the message page for
            ' the current tool action and ends the edit.
            RowNum = FnRetValues()
            If RowNum <> "-1" Then
                Call FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            Call FnRetriveFromDs()
            ' A record already marked modified gets the "#D|Y:" marker. For example, ToolTxt "E"
            ' with an existing value "abc" gives "E#D|Y:abc"; otherwise the result is "E#abc".
            If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                HdnDynTlBrChange.Value = ToolTxt.Value & "#D|Y:" & HdnDynTlBrChange.Value
            Else
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            End If

            ' Both flags are False so that a following clear keeps the values being edited.
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False

            Call FnShowNonKeyFlds(True, True)
            Call FnEnableBtnCtls(True)
            ' HDNDisableAll "Y" overrides edit mode: input and sub-controls are disabled, but the
            ' buttons enabled just above stay enabled.
            If HDNDisableAll.Value = "Y" Then
                Call FnEnableCtls(False)
                Call FnEnableSubCtls(False)
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Procedure is called for add action
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ProcAddAction()
        Try
            '//On Add, One row will be added in the dataset and will be displayed.
            Dim RowNum As Object

            ' Same guard as in ProcEditAction. A value other than "-1" ends the add before
            ' anything is cleared.
            RowNum = FnRetValues()
            If RowNum <> "-1" Then
                Call FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            '//Need to clear the parent fields before loading the Add action
            If Not (IsChildPage) Then Call FnClearParentFrmCtls()

            '//Clear all fields in the page
            Call FnClearCtls()

            Call FnRetriveFromDs()

            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value

            ' After an add, a later clear keeps the key fields and wipes only the non-key fields.
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = True

            Call FnShowNonKeyFlds(True, True)
            Call FnEnableBtnCtls(True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Passes the four positional values from HdnPageQryStrVal to StrOpenPageName as ACR, MID, SCR
    ''' and MPT. DoLdCMenu records whether the child menu should load ("Y" only when FnRetValues
    ''' succeeded).
    ''' </summary>
    Private Sub ProcMainPgOpenAction()
        Try
            Dim StrMnuId As String
            Dim StrScrCd As String
            Dim StrMPId As String
            Dim StrACR As String
            Dim RowNum As Object

            StrMnuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrScrCd = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            StrMPId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            StrACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            RowNum = FnRetValues()

            If RowNum <> "-1" Then
                Call FnShowMsgPage(ToolTxt.Value.Trim, False)
                ViewState("DoLdCMenu") = "N"
            Else
                Call AsgnEntColintoStorage()
                Call AsgnDsfldsintoSession()
                ViewState("DoLdCMenu") = "Y"
                If IsChildPage = True Then
                    ' Redirect is called with False, so the response is not ended here and the
                    ' rest of the page life cycle still runs after this procedure returns.
                    Response.Redirect(StrOpenPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrScrCd & "&MPT=" & StrMPId & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                Else
                    Response.Redirect(StrOpenPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrScrCd & "&MPT=" & StrMPId & "&SCRTYP=" & StrScrType, False)
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Forces the tool action to "V", rebuilds the toolbar for the current screen type and shows
    ''' the record read-only. Controls and sub-controls are disabled while the buttons stay enabled.
    ''' Focus goes to txtGetIt.
    ''' </summary>
    Private Sub ProcViewPgOpenAction()
        Try

            ToolTxt.Value = "V"

            Call FnChangeToPreTBAction()
            Call FnRetriveFromDs()

            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value

            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False


            Call FnShowNonKeyFlds(True, False)
            Call FnEnableCtls(False)
            Call FnEnableSubCtls(False)
            Call FnEnableBtnCtls(True)

            Call SetFocus("txtGetIt")

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the screen type: ViewState("ScrType") when set, otherwise "Y" if blnHasChildPage is
    ''' True, otherwise "N". The value is stored in HdnScrType and also passed to objTB.Build and
    ''' objTB.fnChangeTBBtn in a startup script.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()

        Try

            Dim StrTmp As String
            Dim StrScrTyp As String

            If ViewState("ScrType") <> Nothing Then
                StrScrTyp = ViewState("ScrType")

            ElseIf blnHasChildPage = True Then
                StrScrTyp = "Y"
            Else
                StrScrTyp = "N"
            End If

            HdnScrType.Value = Trim(StrScrTyp)
            StrTmp = "<SCRIPT language='javascript'>objTB.Build('" & Trim(StrScrTyp) & "');objTB.fnChangeTBBtn('" & Trim(StrScrTyp) & "');" + "</SCRIPT>"

            RegisterStartupScript("ChangeToPreTBAction", StrTmp)

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Registers under the key "focus", the same key ProcClearAction checks before setting its own
    ''' focus. The script focuses the element only when it is not disabled.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim str As String = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", str)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the given script text in a script tag. The separate keys "OMTask" and "DefaultOMTask"
    ''' let a push-button task and a normal task both be registered in one response.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)

        Try
            Dim StrTaskName As String

            StrTaskName = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", StrTaskName)
            Else
                RegisterStartupScript("DefaultOMTask", StrTaskName)
            End If


        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Blanks the seven control-setting columns of every TBLOMTASK row but keeps the rows
    ''' themselves. The parameter hides the class field of the same name.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)

        Try
            Dim IntCnt As Integer
            Dim I As Integer
            Dim dr As DataRow
            With dsFlds
                For I = 0 To .Tables("TBLOMTASK").Rows.Count - 1
                    dr = .Tables("TBLOMTASK").Rows(I)
                    dr("CTLID") = ""
                    dr("ENABLE") = ""
                    dr("VISIBLE") = ""
                    dr("READONLY") = ""
                    dr("ROWHIDE") = ""
                    dr("CLEARCTL") = ""
                    dr("FOCUSTOCTRL") = ""
                Next
            End With
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' For each view row, removes the menu-id prefix and its separator from Name, finds the
    ''' DETAIL/Table node whose PageCtlName matches, and replaces its first PageCtlCaption with
    ''' Value. Rows with no matching node are skipped.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)

        Try

            Dim StrId As String
            Dim I As Integer
            Dim StrStr As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim TmpNodeList As XmlNodeList
            Dim TmpNode As XmlNode

            For I = 0 To DView.Count - 1
                ' Mid starts at the prefix length plus 2. For example, menu id "M01" (length 3)
                ' and Name "M01_Type" give Mid from position 5, which is "Type".
                StrId = "DETAIL/Table[PageCtlName='" & Mid(DView(I)("Name"), StrStr.Length + 2) & "']/PageCtlName"

                TmpNode = xmlDoc.SelectSingleNode(StrId)
                If Not (IsNothing(TmpNode)) Then
                    TmpNodeList = TmpNode.ParentNode.SelectNodes("PageCtlCaption")
                    If TmpNodeList.Count > 0 Then
                        TmpNodeList.Item(0).InnerText = DView(I)("Value")
                    End If

                End If
            Next

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the child-menu XML shown by Xml2. The menu id comes from the MID query string, or
    ''' from hidden-value position 1 when MID is empty. The menu is hidden when the first table's
    ''' first column is named "Exit" or when the second table has no rows.
    ''' </summary>
    Private Sub ProcChildMenu(ByVal StrToolTxt As String)
        Try
            Dim ds As New DataSet
            Dim idtRel As DataRelation
            Dim i As Integer
            Dim j As Integer
            Dim m_Screen As String
            Dim m_ScreenPath As String
            Dim m_MenuId As String

            Dim xmlDoc As New XmlDocument
            If Not (Request.QueryString("MID") = "") Then
                m_MenuId = Request.QueryString("MID")
            Else
                m_MenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            End If

            With ObjOmMgr
                ' The first argument joins the user id, the screen code, today's date in the
                ' application's date format, two spaces and the time of day.
                ds = .FnGetChildMnuDetl(Session("evUsrId") + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString, StrToolTxt, Session("evUsrId"), m_MenuId, CStr(Session("evJobRole")))

                ds.DataSetName = "menubars"
                If (ds.Tables.Count > 0) Then
                    ds.Tables(0).TableName = "menus"
                    If ds.Tables(0).Columns(0).ColumnName = "Exit" Then
                        Xml2.Visible = False
                        Exit Sub
                    End If
                End If
                If (ds.Tables.Count > 1) Then
                    If (ds.Tables(1).Rows.Count = 0) Then
                        Xml2.Visible = False
                        Exit Sub
                    Else
                        ds.Tables(1).TableName = "items"
                        ' The first level links column 0 of "menus" to column 0 of the second
                        ' table. Nested = True makes GetXml write child rows inside their parent
                        ' row.
                        Dim rel As New DataRelation("items", ds.Tables(0).Columns(0), ds.Tables(1).Columns(0), True)
                        ds.Relations.Add(rel)
                        rel.Nested = True
                    End If
                End If

                ' Renames tables 1 and later to items1, items2 and so on (this replaces the
                ' "items" name just given to table 1). Each table's column 1 is linked to column 0
                ' of the next table, so each level nests inside the one before it.
                For i = 1 To ds.Tables.Count - 1
                    ds.Tables(i).TableName = "items" + i.ToString
                    If (i + 1) <= (ds.Tables.Count - 1) Then
                        Dim rel As New DataRelation("items" + i.ToString, ds.Tables(i).Columns(1), ds.Tables(i + 1).Columns(0), True)
                        ds.Relations.Add(rel)
                        rel.Nested = True
                    End If
                Next

                ' GetXml writes a numbered element for each level. The loop below turns them all
                ' into <items>, so with tables menus, items1 and items2, both <items1> and
                ' <items2> become <items>.
                m_ScreenPath = ds.GetXml
                If (ds.Tables.Count > 1) Then
                    For i = 1 To ds.Tables.Count - 1
                        m_ScreenPath = Replace(m_ScreenPath, "<items" + i.ToString + ">", "<items>")
                        m_ScreenPath = Replace(m_ScreenPath, "</items" + i.ToString + ">", "</items>")
                    Next
                End If

                ' The XML is loaded and shown only when the service returned at least one table.
                If (ds.Tables.Count > 0) Then
                    xmlDoc.LoadXml(m_ScreenPath)
                    Xml2.Document = xmlDoc
                    Xml2.Visible = True
                End If

            End With
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Backslashes are doubled so the path stays intact inside the single-quoted JavaScript string.
    ''' For example, C:\r\a.pdf becomes C:\\r\\a.pdf. The report opens in a pop-up window named
    ''' OpenReport.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            StrReportPath = StrReportPath.Replace("\", "\\")
            Dim StrTmp As String = "<script language='javascript'>window.open('" & StrReportPath & "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenReport", StrTmp)
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Each label gets the result of FnAsgnCaptn, which is given the XML, an English default
    ''' caption, the control suffix and the resource text read under the key menu id + "_" + suffix
    ''' in language strlang.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim StrPrntFrmName As String

            StrPrntFrmName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Category Data Entry", "PGCaption", objTdll.FNReadResource(StrPrntFrmName + "_PGCaption", strlang, "CAPTION"))
            LVLBType.Text = FnAsgnCaptn(xmlDoc, "Type", "Type", objTdll.FNReadResource(StrPrntFrmName + "_Type", strlang, "CAPTION"))
            LVLBTimeBktID.Text = FnAsgnCaptn(xmlDoc, "Bucket Description", "TimeBktID", objTdll.FNReadResource(StrPrntFrmName + "_TimeBktID", strlang, "CAPTION"))
            LTXTBrId.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrId", objTdll.FNReadResource(StrPrntFrmName + "_BrId", strlang, "CAPTION"))
            LTXTAsOnDate.Text = FnAsgnCaptn(xmlDoc, "AsOnDate", "AsOnDate", objTdll.FNReadResource(StrPrntFrmName + "_AsOnDate", strlang, "CAPTION"))
            LVLBAmount.Text = FnAsgnCaptn(xmlDoc, "Amount", "Amount", objTdll.FNReadResource(StrPrntFrmName + "_Amount", strlang, "CAPTION"))
            LCBOCatgPurpId.Text = FnAsgnCaptn(xmlDoc, "Category", "CatgPurpId", objTdll.FNReadResource(StrPrntFrmName + "_CatgPurpId", strlang, "CAPTION"))
            LTXTCataID.Text = FnAsgnCaptn(xmlDoc, "Category ID", "CataID", objTdll.FNReadResource(StrPrntFrmName + "_CataID", strlang, "CAPTION"))
            LTXTPrdId.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdId", objTdll.FNReadResource(StrPrntFrmName + "_PrdId", strlang, "CAPTION"))

            ' The bucket-details section header uses the same caption lookup as the field labels.
            LTXTGN_BucketDetails.Text = FnAsgnCaptn(xmlDoc, "BucketDetails", "BucketDetails", objTdll.FNReadResource(StrPrntFrmName + "_BucketDetails", strlang, "CAPTION"))

        Catch
            Throw
        End Try

    End Sub


End Class
