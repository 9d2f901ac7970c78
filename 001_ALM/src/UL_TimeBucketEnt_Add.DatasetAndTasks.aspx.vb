' Moves a time bucket entry between the web form controls and the shared dataset dsFlds, and
' drives the page's round trips through objOMan. FnAssignToDataset copies controls into the
' dataset and FnRetriveFromDs copies them back, while the clear, enable and focus helpers switch
' the form between key entry and detail entry through FnShowNonKeyFlds. The execute, print, UI
' event and page init paths stamp evDateTime, serialize dsFlds with objXmlMsg, send it to objOMan,
' reload dsFlds from the returned XML and then run any tasks named in evTaskName. Each table is
' treated as a one-row record at index 0, so methods create that row first when a table is empty.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.Global_asax
Partial Public Class UL_TimeBucketEnt_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Copies the form values into row 0 of each of the four tables before a round trip; the
    ''' execute, print and UI event paths call it first so the XML sent to objOMan reflects what the
    ''' user typed.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try
            '-- Add code For Storing the values into the Dataset from Page...
            If dsFlds.Tables("ALM_tTimeBktEnt").Rows.Count <= 0 Then
                Dim drowALM_tTimeBktEnt As DataRow
                drowALM_tTimeBktEnt = dsFlds.Tables("ALM_tTimeBktEnt").NewRow()
                dsFlds.Tables("ALM_tTimeBktEnt").Rows.Add(drowALM_tTimeBktEnt)
            End If
            With dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)
                .Item("TimeBktID") = TXTTimeBktID.Text.ToString
                ' Requires CBOPurpose to have a selected item, because SelectedItem is read
                ' without a check.
                .Item("Purpose") = CBOPurpose.SelectedItem.Value.ToString
                .Item("LowerLmtYrs") = TTNLowerLmtYrs.NumericValue
                .Item("UpperLmtYrs") = TTNUpperLmtYrs.NumericValue
                .Item("LowerLmtMns") = TTNLowerLmtMns.NumericValue
                .Item("UpperLmtMns") = TTNUpperLmtMns.NumericValue
                .Item("LowerLmtDays") = TTNLowerLmtDays.NumericValue
                .Item("UpperLmtDays") = TTNUpperLmtDays.NumericValue
                ' The description is stored in encoded form, and FnRetriveFromDs decodes it on the
                ' way back, so both directions must keep using objEncoder.
                .Item("Description") = objEncoder.Encode(MULDescription.Text.ToString)
                .Item("SeqNo") = TTNSeqNo.NumericValue
            End With
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drowTBLCONTROL As DataRow
                drowTBLCONTROL = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drowTBLCONTROL)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("OprBrID") = HDNOprBrID.Value.ToString
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drowTBLCONTROLDEF As DataRow
                drowTBLCONTROLDEF = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowTBLCONTROLDEF)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
                .Item("URL") = HDN_URL.Value.ToString
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
            End With
            ' TBLOMTASK gets only an empty row here; its contents are then handled by
            ' ProcClearOMTaskDS rather than by form controls.
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drowTBLOMTASK As DataRow
                drowTBLOMTASK = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowTBLOMTASK)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reverse of FnAssignToDataset: fills the controls from row 0 of each table, normally after
    ''' dsFlds has been reloaded from the XML returned by objOMan.
    ''' </summary>
    Public Function FnRetriveFromDs()
        'Retrive value from dataset
        Try
            ' The four status spans are read from entity columns through FnRtnColValue, not from
            ' dsFlds tables.
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            ' Creating a missing row keeps Rows(0) valid, so an empty table leaves the controls
            ' filled from a blank row instead of throwing.
            If dsFlds.Tables("ALM_tTimeBktEnt").Rows.Count <= 0 Then
                Dim drowALM_tTimeBktEnt As DataRow
                drowALM_tTimeBktEnt = dsFlds.Tables("ALM_tTimeBktEnt").NewRow()
                dsFlds.Tables("ALM_tTimeBktEnt").Rows.Add(drowALM_tTimeBktEnt)
            End If
            With dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)
                TXTTimeBktID.Text = FnChkDBNull(.Item("TimeBktID"), "String")
                ' Clearing first leaves exactly one item selected; the stored Purpose must match
                ' an item value in CBOPurpose, because FindByValue is used without a check before
                ' setting Selected.
                CBOPurpose.ClearSelection()
                CBOPurpose.Items.FindByValue(FnChkDBNull(.Item("Purpose"), "String")).Selected = True
                TTNLowerLmtYrs.Text = FnChkDBNull(.Item("LowerLmtYrs"), "Double")
                TTNUpperLmtYrs.Text = FnChkDBNull(.Item("UpperLmtYrs"), "Double")
                TTNLowerLmtMns.Text = FnChkDBNull(.Item("LowerLmtMns"), "Double")
                TTNUpperLmtMns.Text = FnChkDBNull(.Item("UpperLmtMns"), "Double")
                TTNLowerLmtDays.Text = FnChkDBNull(.Item("LowerLmtDays"), "Double")
                TTNUpperLmtDays.Text = FnChkDBNull(.Item("UpperLmtDays"), "Double")
                ' Decodes the value that FnAssignToDataset encoded, so the text box shows the
                ' plain description.
                MULDescription.Text = objEncoder.Decode(FnChkDBNull(.Item("Description"), "String"))
                TTNSeqNo.Text = FnChkDBNull(.Item("SeqNo"), "Double")
            End With
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drowTBLCONTROL As DataRow
                drowTBLCONTROL = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drowTBLCONTROL)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drowTBLCONTROLDEF As DataRow
                drowTBLCONTROLDEF = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowTBLCONTROLDEF)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drowTBLOMTASK As DataRow
                drowTBLOMTASK = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowTBLOMTASK)
            End If
            ' TBLOMTASK has no controls; its row is passed on to FnGetOMTaskGroup instead.
            FnGetOMTaskGroup(dsFlds)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The Try only rethrows, so any exception reaches the caller unchanged with its stack trace;
    ''' the same pattern wraps every method in this class.
    ''' </summary>
    Public Function FnClearParentFrmCtls()
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Clears the non-key detail controls only; the key TXTTimeBktID is cleared separately by
    ''' FnClearKeyCtls and HDNOprBrID is left as it is.
    ''' </summary>
    Public Function FnClearCtls()
        'Clear the controls
        Try
            CBOPurpose.ClearSelection()
            TTNLowerLmtYrs.Text = ""
            TTNUpperLmtYrs.Text = ""
            TTNLowerLmtMns.Text = ""
            TTNUpperLmtMns.Text = ""
            TTNLowerLmtDays.Text = ""
            TTNUpperLmtDays.Text = ""
            MULDescription.Text = objEncoder.Decode("")
            TTNSeqNo.Text = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnClearParentFrmKeyCtls()
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnClearKeyCtls()
        'Clear the key controls
        Try
            TXTTimeBktID.Text = ""
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Both branches set focus to CBOPurpose, and only when it is enabled, because focusing a
    ''' disabled control would not let the user type.
    ''' </summary>
    Public Function FnFocusToFirstCtl()
        'Set the focus on first submit control
        Try
            If IsChildPage Then
                If CBOPurpose.Enabled Then
                    SetFocus("CBOPurpose")
                End If
            Else
                If CBOPurpose.Enabled Then
                    SetFocus("CBOPurpose")
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Toggles every non-key detail control together; FnShowNonKeyFlds passes the opposite flag to
    ''' the key controls so the two groups are never editable at the same time.
    ''' </summary>
    Public Function FnEnableCtls(ByVal Enabled As Boolean)
        Try
            'Enable/disable the controls
            CBOPurpose.Enabled = Enabled
            TTNLowerLmtYrs.Enabled = Enabled
            TTNUpperLmtYrs.Enabled = Enabled
            TTNLowerLmtMns.Enabled = Enabled
            TTNUpperLmtMns.Enabled = Enabled
            TTNLowerLmtDays.Enabled = Enabled
            TTNUpperLmtDays.Enabled = Enabled
            MULDescription.Enabled = Enabled
            TTNSeqNo.Enabled = Enabled
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableBtnCtls(ByVal Enabled As Boolean)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        'Enable/disable the Key controls
        Try
            TXTTimeBktID.Enabled = Enabled
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Drives the lookup element next to the key field: Disabled follows the flag and the CSS class
    ''' switches between find and finddisabled.
    ''' </summary>
    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        'Enable/disable the Sub Key controls
        Try
            TTFTXTTimeBktID.Disabled = Not Enabled
            ' The old class is removed before adding so the element ends up with a single class
            ' value rather than two.
            TTFTXTTimeBktID.Attributes.Remove("Class")
            If Enabled = True Then
                TTFTXTTimeBktID.Attributes.Add("Class", "find")
            Else
                TTFTXTTimeBktID.Attributes.Add("Class", "finddisabled")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Only the SetXml True case acts, copying column CtlName of row 0 of TableName into the hidden
    ''' Hdnxml field; that table must already hold a row and the column must exist.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml = True Then
                Me.Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Resets row 0 of each table to blanks, using empty strings for text columns and 0 for numeric
    ''' ones rather than DBNull, so later reads see defined values.
    ''' </summary>
    Public Function FnClearDataset()
        'Clear all the values in dataset
        Try
            If dsFlds.Tables("ALM_tTimeBktEnt").Rows.Count <= 0 Then
                Dim drowALM_tTimeBktEnt As DataRow
                drowALM_tTimeBktEnt = dsFlds.Tables("ALM_tTimeBktEnt").NewRow()
                dsFlds.Tables("ALM_tTimeBktEnt").Rows.Add(drowALM_tTimeBktEnt)
            End If
            With dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)
                .Item("TimeBktID") = ""
                .Item("Purpose") = ""
                .Item("LowerLmtYrs") = 0
                .Item("UpperLmtYrs") = 0
                .Item("LowerLmtMns") = 0
                .Item("UpperLmtMns") = 0
                .Item("LowerLmtDays") = 0
                .Item("UpperLmtDays") = 0
                .Item("Description") = ""
                .Item("SeqNo") = 0
            End With
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drowTBLCONTROL As DataRow
                drowTBLCONTROL = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drowTBLCONTROL)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("OprBrID") = ""
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drowTBLCONTROLDEF As DataRow
                drowTBLCONTROLDEF = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowTBLCONTROLDEF)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drowTBLOMTASK As DataRow
                drowTBLOMTASK = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowTBLOMTASK)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Switches the form between two modes: True opens the detail fields and locks the key, False
    ''' does the reverse, then focuses the first usable control of that mode.
    ''' </summary>
    Public Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)
        Try
            ' On a child page every parent-form group is disabled whatever the flag is, so only
            ' this page's own controls follow ShwNonKeyflds.
            If IsChildPage Then
                FnEnableParentFrmCtls(False)
                FnEnableParentFrmSubCtls(False)
                FnEnableParentFrmKeyCtls(False)
                FnEnableParentFrmSubKeyCtls(False)
            Else
                FnEnableParentFrmCtls(ShwNonKeyflds)
                FnEnableParentFrmSubCtls(ShwNonKeyflds)
                FnEnableParentFrmKeyCtls(Not ShwNonKeyflds)
                FnEnableParentFrmSubKeyCtls(Not ShwNonKeyflds)
            End If
            ' Example: with ShwNonKeyflds True, FnEnableCtls gets True and FnEnableKeyCtls gets
            ' False, so CBOPurpose and the limits open, TXTTimeBktID locks, and the lookup turns
            ' to finddisabled.
            FnEnableCtls(ShwNonKeyflds)
            FnEnableSubCtls(ShwNonKeyflds)
            FnEnableKeyCtls(Not ShwNonKeyflds)
            FnEnableSubKeyCtls(Not ShwNonKeyflds)
            ' IsSetFocus False lets a caller change the mode without moving the cursor.
            If IsSetFocus Then
                If ShwNonKeyflds Then
                    FnFocusToFirstCtl()
                Else
                    FnFocusToFirstKCtl()
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Focuses TXTTimeBktID when it is enabled; both branches behave the same.
    ''' </summary>
    Public Function FnFocusToFirstKCtl()
        'Set the focus on first key control in the page
        Try
            If IsChildPage Then
                If TXTTimeBktID.Enabled Then
                    SetFocus("TXTTimeBktID")
                End If
            Else
                If TXTTimeBktID.Enabled Then
                    SetFocus("TXTTimeBktID")
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Order matters: controls are copied into dsFlds, evDateTime is stamped, dsFlds is serialized
    ''' and sent to FnSetToDB, and the returned XML is parsed back into dsFlds before tasks run.
    ''' </summary>
    Public Function FnExecuteValues()
        Try
            FnAssignToDataset()
            ' The stamp is the date formatted with DateFormat, two spaces, then the TimeSpan text
            ' of the time of day, such as 14:05:09.1234567.
            FnChangeColValues("evDateTime", Format(Now.Date, DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim StrRtn(1) As String
            ' StrRtn is replaced by the array FnSetToDB returns; element 0 becomes this method's
            ' result and element 1 holds the XML used to refresh dsFlds.
            StrRtn = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = StrRtn(0)
            ' Runs after dsFlds is refreshed so FnExecuteTask reads the evTaskName value that came
            ' back from the server.
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps and the same FnSetToDB call as FnExecuteValues.
    ''' </summary>
    Public Function FnPrintValues()
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim StrRtn(1) As String
            StrRtn = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = StrRtn(0)
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Like FnExecuteValues, but sends the control name and event name through FnCallFrmUIEvent so
    ''' the server can respond to a specific UI event.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim StrRtn(1) As String
            StrRtn = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = StrRtn(0)
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other round trips it does not call FnAssignToDataset first, so dsFlds is sent as
    ''' it already stands.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            FnChangeColValues("evDateTime", Format(Now.Date, DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim StrRtn(1) As String
            StrRtn = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = StrRtn(0)
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Splits Value on the pipe character. With a function name it builds one JavaScript call per
    ''' task, so A|B with FnExecuteTasks gives FnExecuteTasks('A');FnExecuteTasks('B'); with an
    ''' empty name it hands each task to FnExeCuteServerTasks and returns no script.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        'This function is used to split the Task Name present in taskgrp 
        'Render a string for the Client Script Message Box
        Try
            Dim strTaskName() As String
            Dim i As Integer
            Dim sbScript As String
            strTaskName = Split(Value, "|")
            For i = 0 To strTaskName.Length - 1
                ' Task names are inserted between single quotes as they stand.
                If FnName <> "" Then
                    sbScript += FnName + "('" + strTaskName(i) + "');"
                Else
                    FnExeCuteServerTasks(strTaskName(i))
                End If
            Next
            Return sbScript
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads the task list from evTaskName, keeps it in ViewState as ScrTaskName, and, if it is not
    ''' empty, runs it both as client script and through the server task path.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            'To check whether the caller is Procedure Bar or some other sources
            'in other cases the caller is a UI Button editabledatagrid, datagrid
            If Me.ViewState("ScrTaskName") <> "" Then
                Dim StrScript As String
                StrScript = "<SCRIPT language='javascript'>" + FnSplitTaskGrp(CType(Me.ViewState("ScrTaskName"), String), "FnExecuteTasks") + "</SCRIPT>"
                ' The two script keys let a button call and a procedure bar call each register
                ' their own startup block; a second registration under the same key in one request
                ' is ignored by ASP.NET.
                If IsFromPB = False Then
                    RegisterStartupScript("ExecuteTask", StrScript) 'This shall be done if the Call is from the Button
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrScript) 'This shall be done if the Control is a Grid Control
                End If
                ' The empty function name makes FnSplitTaskGrp run each task on the server; the
                ' entity columns are then saved with AsgnEntColintoStorage.
                FnSplitTaskGrp(CType(Me.ViewState("ScrTaskName"), String), "")
                AsgnEntColintoStorage()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns a fixed XML list pairing each page control name with its display caption; OprBrID
    ''' has an empty caption, and PGCaption carries the page title.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            Return "<DETAIL>  <Table>    <PageCtlName>Description</PageCtlName>    <PageCtlCaption>Description</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Durations</PageCtlName>    <PageCtlCaption>Durations</PageCtlCaption>  </Table>  <Table>    <PageCtlName>LowerLmtDays</PageCtlName>    <PageCtlCaption>Lower Limit Days</PageCtlCaption>  </Table>  <Table>    <PageCtlName>LowerLmtMns</PageCtlName>    <PageCtlCaption>Lower Limit Months</PageCtlCaption>  </Table>  <Table>    <PageCtlName>LowerLmtYrs</PageCtlName>    <PageCtlCaption>Lower Limit Years</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption />  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Time Bucket Entity</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Purpose</PageCtlName>    <PageCtlCaption>Purpose</PageCtlCaption>  </Table>  <Table>    <PageCtlName>SeqNo</PageCtlName>    <PageCtlCaption>Sequence Number</PageCtlCaption>  </Table>  <Table>    <PageCtlName>SequenceOrder</PageCtlName>    <PageCtlCaption>SequenceOrder</PageCtlCaption>  </Table>  <Table>    <PageCtlName>TimeBktID</PageCtlName>    <PageCtlCaption>Time Bucket ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>UpperLmtDays</PageCtlName>    <PageCtlCaption>Upper Limit Days</PageCtlCaption>  </Table>  <Table>    <PageCtlName>UpperLmtMns</PageCtlName>    <PageCtlCaption>Upper Limit Months</PageCtlCaption>  </Table>  <Table>    <PageCtlName>UpperLmtYrs</PageCtlName>    <PageCtlCaption>Upper Limit Years</PageCtlCaption>  </Table></DETAIL>"
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Receives each task name when FnSplitTaskGrp is called with an empty function name; its body
    ''' returns without doing anything.
    ''' </summary>
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
    End Function
End Class
