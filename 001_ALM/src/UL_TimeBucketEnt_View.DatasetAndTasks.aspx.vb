' Shows one time-bucket record on a page and passes it to a server-side object manager through the
' shared DataSet dsFlds. FnRetriveFromDs copies row 0 of ALM_tTimeBktEnt, TBLCONTROL and
' TBLCONTROLDEF into the page controls. FnClearDataset blanks those same columns, and FnClearCtls
' and FnClearKeyCtls blank the controls. FnShowNonKeyFlds switches the page between key entry
' (TXTTimeBktID and its find button) and detail entry. FnExecuteValues, FnPrintValues,
' FnUIEventRtnFuncs and FnPageInitFuncs each stamp evDateTime, send dsFlds as XML to objOMan, hand
' the reply back with dsFlds to objXmlMsg, and then call FnExecuteTask. FnExecuteTask turns the
' pipe-separated evTaskName into client script calls.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Mail
Imports System.Data
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Text
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports System.Web.HttpServerUtility
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports THEMEPROCBS.ALM.OM
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.Global_asax
Imports System.Web.UI.Page
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW
Imports System.DateTime
Imports System.DBNull
Imports System.TimeSpan
Imports System.Web.UI.HtmlControls.HtmlInputControl
Partial Public Class UL_TimeBucketEnt_View
    Inherits System.Web.UI.Page



    ''' <summary>
    ''' Reads the status labels through FnRtnColValue first and then fills the controls from row 0
    ''' of each table. Every column value goes through FnChkDBNull with the type name String before
    ''' it reaches a control.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try

            'code to retrieve value from table
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")

            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")

            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")

            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            ' With zero rows, an empty row is added to the table itself, so the Rows(0) read below
            ' works on a first load and the row stays in dsFlds afterwards.
            If dsFlds.Tables("ALM_tTimeBktEnt").Rows.Count <= 0 Then
                Dim drnew As DataRow
                drnew = dsFlds.Tables("ALM_tTimeBktEnt").NewRow
                dsFlds.Tables("ALM_tTimeBktEnt").Rows.Add(drnew)
            End If
            Dim dr As DataRow
            dr = dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)
            TXTTimeBktID.text = FnChkDBNull(dr("TimeBktID"), "String")
            VLBPurpose.Text = FnChkDBNull(dr("Purpose"), "String")
            VLBLowerLmtYrs.Text = FnChkDBNull(dr("LowerLmtYrs"), "String")
            VLBUpperLmtYrs.Text = FnChkDBNull(dr("UpperLmtYrs"), "String")
            VLBLowerLmtMns.Text = FnChkDBNull(dr("LowerLmtMns"), "String")
            VLBUpperLmtMns.Text = FnChkDBNull(dr("UpperLmtMns"), "String")
            VLBLowerLmtDays.Text = FnChkDBNull(dr("LowerLmtDays"), "String")
            VLBUpperLmtDays.Text = FnChkDBNull(dr("UpperLmtDays"), "String")
            ' Of the detail columns, only Description passes through objEncoder.Decode. The others
            ' reach their controls as returned by FnChkDBNull.
            MULDescription.Text = Me.objEncoder.Decode(FnChkDBNull(dr("Description"), "String"))
            VLBSeqNo.Text = FnChkDBNull(dr("SeqNo"), "String")
            dr = Nothing


            ' TBLCONTROL row 0 supplies only OprBrID. It is held in a hidden field that
            ' FnClearCtls also blanks.
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drCtlDs As DataRow
                drCtlDs = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drCtlDs)
            End If
            Dim drCtl As DataRow
            drCtl = dsFlds.Tables("TBLCONTROL").Rows(0)
            HDNOprBrID.value = FnChkDBNull(drCtl("OprBrID"), "String")
            drCtl = Nothing


            ' TBLCONTROLDEF supplies three hidden fields, HDU_PK_ID, URL and DynTlBrChange, which
            ' are kept on the page without being shown.
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drD As DataRow
                drD = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drD)
            End If
            Dim drDef As DataRow
            drDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            HDN_HDU_PK_ID.value = FnChkDBNull(drDef("HDU_PK_ID"), "String")
            HDN_URL.value = FnChkDBNull(drDef("URL"), "String")
            HdnDynTlBrChange.value = FnChkDBNull(drDef("DynTlBrChange"), "String")
            drDef = Nothing

            ' TBLOMTASK gets the same empty-row guard, but its contents are not mapped here; the
            ' whole dataset goes to FnGetOMTaskGroup instead.
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drOMTaskDs As DataRow
                drOMTaskDs = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTaskDs)
            End If

            FnGetOMTaskGroup(dsFlds)

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnClearParentFrmCtls()
        Try
            'Code to set in case of key ctls are not textboxes
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Blanks every detail control and hidden field but leaves TXTTimeBktID alone. FnClearKeyCtls
    ''' clears the key separately, so a caller can reset the details while keeping the key.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            VLBPurpose.Text = ""
            HDNOprBrID.value = ""
            VLBLowerLmtYrs.Text = ""
            VLBUpperLmtYrs.Text = ""
            VLBLowerLmtMns.Text = ""
            VLBUpperLmtMns.Text = ""
            VLBLowerLmtDays.Text = ""
            VLBUpperLmtDays.Text = ""
            MULDescription.Text = objEncoder.decode("")
            VLBSeqNo.Text = ""
            HDN_HDU_PK_ID.value = ""
            HDN_URL.value = ""
            HdnDynTlBrChange.value = ""
        Catch ex As Exception
            Throw
        End Try
    End Function


    Public Function FnClearParentFrmKeyCtls()
        Try
            'Code to set in case of key ctls are not textboxes
        Catch ex As Exception
            Throw
        End Try
    End Function


    Public Function FnClearKeyCtls()
        Try
            TXTTimeBktID.text = ""
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Focus goes to VLBPurpose in either branch, and only when that control is enabled. If the
    ''' details are disabled, SetFocus is not called at all.
    ''' </summary>
    Public Function FnFocusToFirstCtl()
        Try
            If IsChildPage Then
                If VLBPurpose.Enabled Then SetFocus("VLBPurpose")

            Else

                If VLBPurpose.Enabled Then SetFocus("VLBPurpose")



            End If
        Catch ex As Exception
            Throw
        End Try
    End Function


    Public Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        Try
            'Code to set in case of key ctls are not textboxes
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Switches the nine detail inputs together. FnShowNonKeyFlds passes this method the opposite
    ''' value from the one it passes to FnEnableKeyCtls.
    ''' </summary>
    Public Function FnEnableCtls(ByVal Enabled As Boolean)
        Try
            VLBPurpose.Enabled = Enabled
            VLBLowerLmtYrs.Enabled = Enabled
            VLBUpperLmtYrs.Enabled = Enabled
            VLBLowerLmtMns.Enabled = Enabled
            VLBUpperLmtMns.Enabled = Enabled
            VLBLowerLmtDays.Enabled = Enabled
            VLBUpperLmtDays.Enabled = Enabled
            MULDescription.Enabled = Enabled
            VLBSeqNo.Enabled = Enabled

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)
        Try
            'Code to set in case of key ctls are not textboxes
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
            'Code to set in case of key ctls are not textboxes
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        Try
            TXTTimeBktID.Enabled = Enabled
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        Try
            'Code to set in case of key ctls are not textboxes
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' TTFTXTTimeBktID is an HTML control, so its Disabled flag is the inverse of Enabled. Its
    ''' Class attribute is removed and then set to find or finddisabled, so the button's style
    ''' follows its state.
    ''' </summary>
    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        Try
            TTFTXTTimeBktID.Disabled = Not Enabled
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
            'Code to set in case of key ctls are not textboxes
        Catch ex As Exception
            Throw

        End Try
    End Function

    Public Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try
            'Code to set in case of key ctls are not textboxes

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' When SetXml is True, copies the CtlName column of row 0 of TableName into Hdnxml. When it is
    ''' False, nothing happens. An empty table makes Rows(0) throw, and the exception is rethrown to
    ''' the caller.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' The dataset-side counterpart of the clear methods. It sets each mapped column of row 0 to an
    ''' empty string, not DBNull, and unlike FnClearCtls it also blanks TimeBktID.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            If dsFlds.Tables("ALM_tTimeBktEnt").Rows.Count <= 0 Then
                Dim drnew As DataRow
                drnew = dsFlds.Tables("ALM_tTimeBktEnt").NewRow
                dsFlds.Tables("ALM_tTimeBktEnt").Rows.Add(drnew)
            End If
            Dim dr As DataRow
            dr = dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)
            dr("TimeBktID") = ""
            dr("Purpose") = ""
            dr("LowerLmtYrs") = ""
            dr("UpperLmtYrs") = ""
            dr("LowerLmtMns") = ""
            dr("UpperLmtMns") = ""
            dr("LowerLmtDays") = ""
            dr("UpperLmtDays") = ""
            dr("Description") = ""
            dr("SeqNo") = ""
            dr = Nothing


            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drnew As DataRow
                drnew = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drnew)
            End If
            Dim drCtl As DataRow
            drCtl = dsFlds.Tables("TBLCONTROL").Rows(0)
            drCtl("OprBrID") = ""
            drCtl = Nothing


            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drnew As DataRow
                drnew = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drnew)
            End If
            Dim drD As DataRow
            drD = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drD("HDU_PK_ID") = ""
            drD("URL") = ""
            drD("DynTlBrChange") = ""
            drD = Nothing

            ' The task table is not blanked column by column. After ensuring it has a row, the
            ' whole dataset is passed to ProcClearOMTaskDS.
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drOMTaskDs As DataRow
                drOMTaskDs = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTaskDs)
            End If

            ProcClearOMTaskDS(dsFlds)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Example: on a non-child page with ShwNonKeyflds True, the detail inputs are enabled,
    ''' TXTTimeBktID is disabled, and the find button gets Disabled True with class finddisabled.
    ''' Focus then moves to VLBPurpose. On a child page, every parent-form helper receives False
    ''' whatever the argument.
    ''' </summary>
    Public Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)
        Try
            If IsChildPage Then
                Call FnEnableParentFrmCtls(False)
                Call FnEnableParentFrmSubCtls(False)
                Call FnEnableParentFrmKeyCtls(False)
                Call FnEnableParentFrmSubKeyCtls(False)
            Else
                Call FnEnableParentFrmCtls(ShwNonKeyflds)
                Call FnEnableParentFrmSubCtls(ShwNonKeyflds)
                Call FnEnableParentFrmKeyCtls(Not ShwNonKeyflds)
                Call FnEnableParentFrmSubKeyCtls(Not ShwNonKeyflds)

            End If
            Call FnEnableCtls(ShwNonKeyflds)
            Call FnEnableSubCtls(ShwNonKeyflds)
            Call FnEnableKeyCtls(Not ShwNonKeyflds)
            Call FnEnableSubKeyCtls(Not ShwNonKeyflds)
            ' IsSetFocus defaults to True. Passing False changes which controls are enabled
            ' without moving focus.
            If IsSetFocus Then
                If ShwNonKeyflds Then
                    Call FnFocusToFirstCtl()
                Else
                    Call FnFocusToFirstKCtl()
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnFocusToFirstKCtl()
        Try
            If IsChildPage Then
                If TXTTimeBktID.Enabled Then SetFocus("TXTTimeBktID")
            Else
                If TXTTimeBktID.Enabled Then SetFocus("TXTTimeBktID")


            End If
        Catch ex As Exception

            Throw


        End Try
    End Function

    ''' <summary>
    ''' FnAssignToDataset runs first so that the XML sent to FnSetToDB carries what is currently in
    ''' the controls. strMsg(0) becomes the return value. strMsg(1) is handed with dsFlds to
    ''' FuncGetXMLString before FnExecuteTask reads evTaskName.
    ''' </summary>
    Public Function FnExecuteValues()
        Try
            Call FnAssignToDataset()
            ' The stamp is the date formatted with Global_asax.DateFormat, two spaces, then
            ' TimeOfDay.ToString. At 2:05:09.5 in the afternoon, the time part is
            ' 14:05:09.5000000.
            Call Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim strMsg() As String


            strMsg = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(strMsg(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = strMsg(0)

            Call FnExecuteTask()

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs the same sequence as FnExecuteValues, including the FnSetToDB call, and returns
    ''' strMsg(0) the same way.
    ''' </summary>
    Public Function FnPrintValues()
        Try
            Call FnAssignToDataset()
            Call Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim strMsg() As String


            strMsg = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(strMsg(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = strMsg(0)

            Call FnExecuteTask()

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Same sequence as FnExecuteValues, but it calls FnCallFrmUIEvent with CtlName and EventName,
    ''' so the call carries which control raised which event. The returned strMsg(0) is passed back
    ''' as a String.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            Call FnAssignToDataset()
            Call Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim strMsg() As String


            strMsg = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)

            objXmlMsg.FuncGetXMLString(strMsg(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = strMsg(0)

            Call FnExecuteTask()

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other server calls, this one sends dsFlds without FnAssignToDataset. Any
    ''' exception is passed on to the caller.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            ' The timestamp is still set here, so the dataset sent to FnInitPage carries the
            ' current evDateTime even though control values are not copied in.
            Call Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim strMsg() As String


            strMsg = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(strMsg(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = strMsg(0)

            Call FnExecuteTask()

        Catch ex As Exception
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Has two modes, chosen by FnName. Example: Value "A|B" with FnName "FnExecuteTasks" returns
    ''' "FnExecuteTasks('A');FnExecuteTasks('B');". With an empty FnName, each piece goes to
    ''' FnExeCuteServerTasks instead and nothing is appended.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String


        Try
            Dim i As Integer
            Dim len As Integer

            Dim strArray() As String
            ' VB Split on an empty string yields one empty element, so the loop below always runs
            ' at least once.
            strArray = Split(Value, "|")

            len = strArray.Length - 1

            For i = 0 To len
                If FnName <> "" Then
                    ' The return value starts as Nothing, and VB string concatenation treats
                    ' Nothing as empty. The first piece therefore starts the string without a
                    ' leading separator.
                    FnSplitTaskGrp = FnSplitTaskGrp + FnName + "('" + strArray(i) + "');"
                Else
                    FnExeCuteServerTasks(strArray(i))
                End If
            Next
        Catch ex As Exception
            Throw


        End Try
    End Function

    ''' <summary>
    ''' Stores evTaskName in ViewState so it is still there on the next postback. A non-empty task
    ''' list is sent twice: once as a client script that calls FnExecuteTasks per task, and once
    ''' through the server-side pass. AsgnEntColintoStorage is then called.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try

            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")


            Dim js As String
            ' VB treats a Nothing value as equal to "" here, so a missing task name also skips the
            ' whole block.
            If Me.ViewState("ScrTaskName") <> "" Then
                js = "<SCRIPT language='javascript'>" + FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") + "</SCRIPT>"
                ' Page.RegisterStartupScript keeps only the first script for each key in a
                ' request. The separate DefaultExecuteTask key lets a call with IsFromPB True emit
                ' its script even after an ExecuteTask script was registered.
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", js)
                Else
                    RegisterStartupScript("DefaultExecuteTask", js)
                End If
                Call FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                Call AsgnEntColintoStorage()
            End If


        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns a fixed XML list that pairs each page control name with its display caption, one
    ''' Table element per control. OprBrID has an empty caption element.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            Return "<DETAIL>  <Table>    <PageCtlName>Description</PageCtlName>    <PageCtlCaption>Description</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Durations</PageCtlName>    <PageCtlCaption>Durations</PageCtlCaption>  </Table>  <Table>    <PageCtlName>LowerLmtDays</PageCtlName>    <PageCtlCaption>Lower Limit Days</PageCtlCaption>  </Table>  <Table>    <PageCtlName>LowerLmtMns</PageCtlName>    <PageCtlCaption>Lower Limit Months</PageCtlCaption>  </Table>  <Table>    <PageCtlName>LowerLmtYrs</PageCtlName>    <PageCtlCaption>Lower Limit Years</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption />  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Time Busket Entity</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Purpose</PageCtlName>    <PageCtlCaption>Purpose</PageCtlCaption>  </Table>  <Table>    <PageCtlName>SeqNo</PageCtlName>    <PageCtlCaption>Sequence Number</PageCtlCaption>  </Table>  <Table>    <PageCtlName>SequenceOrder</PageCtlName>    <PageCtlCaption>SequenceOrder</PageCtlCaption>  </Table>  <Table>    <PageCtlName>TimeBktID</PageCtlName>    <PageCtlCaption>Time Bucket ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>UpperLmtDays</PageCtlName>    <PageCtlCaption>Upper Limit Days</PageCtlCaption>  </Table>  <Table>    <PageCtlName>UpperLmtMns</PageCtlName>    <PageCtlCaption>Upper Limit Months</PageCtlCaption>  </Table>  <Table>    <PageCtlName>UpperLmtYrs</PageCtlName>    <PageCtlCaption>Upper Limit Years</PageCtlCaption>  </Table></DETAIL>"
        Catch ex As Exception
            Throw
        End Try
    End Function


    Private Function FnExeCuteServerTasks(ByVal TaskName As String)

    End Function


End Class
