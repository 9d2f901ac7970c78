' Handles a web page's round trips to a server-side object manager. Each entry point stamps
' evDateTime, packs ColnEntVar and dsFlds into an XML string for objOMan, and parses the reply XML
' back into those same shared collections. Every entry point ends with FnExecuteTask, which reads
' evTaskName from the reply. It turns the pipe-separated task names into client-side script calls
' and also runs each one through a server-side routine. FnXMLforCaption separately supplies a
' fixed table of control captions.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports TTDateWeb
Imports THEMEPROCBS.OM_CatgGLLink
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Partial Public Class UL_CatgryGLHeadLink_Add
    Inherits System.Web.UI.Page
#Region "Field Declaration"
#End Region
    ''' <summary>
    ''' Saves the page. It refreshes the dataset from the controls, sends the state to FnSetToDB,
    ''' takes in the reply and then runs whatever tasks the reply names.
    ''' </summary>
    Public Function FnPrintValues()
        Try
            Dim strSetValues(2) As String
            FnAssignToDataset()
            ' Sets evDateTime to the date in the application's DateFormat, two spaces, and then
            ' the time of day, so the timestamp travels inside the serialized request.
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            ' The returned array replaces the one declared above. Element 1 carries the reply XML
            ' and element 0 becomes this function's result.
            strSetValues = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            ' Parsing the reply overwrites ColnEntVar and dsFlds in place, so later reads such as
            ' evTaskName see the server's values.
            objXmlMsg.FuncGetXMLString(strSetValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = strSetValues(0)
            ' This has to come after the reply is parsed, or FnExecuteTask would read the task
            ' name that was sent rather than the one returned.
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Works like FnPrintValues, but forwards the firing control's name and event name so the
    ''' manager can run that event's handling.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            Dim strArrRes(2) As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            strArrRes = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strArrRes(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = strArrRes(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other two entry points, this one skips FnAssignToDataset and sends whatever
    ''' dsFlds and ColnEntVar already hold.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            Dim strArrRes(2) As String
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            strArrRes = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strArrRes(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = strArrRes(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns a pipe-separated task list into either script text or server calls. With a name, "A|B"
    ''' and FnExecuteTasks give FnExecuteTasks('A');FnExecuteTasks('B');. With an empty name,
    ''' nothing is appended and each piece goes to FnExeCuteServerTasks.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim StrArr() As String = Split(Value, "|")
            Dim ArrLen As Integer = StrArr.Length - 1
            Dim IntCnt As Integer
            For IntCnt = 0 To ArrLen
                ' The name is checked on every piece, so one call never mixes the two modes.
                If FnName <> "" Then
                    FnSplitTaskGrp += FnName & "('" & StrArr(IntCnt) & "');"
                Else
                    FnExeCuteServerTasks(StrArr(IntCnt))
                End If

            Next
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Keeps the task list in ViewState, then acts on it twice: once as browser script and once as
    ''' server-side calls.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            Dim StrClientScr As String
            ' An empty task name skips script registration, the server tasks and the storage step.
            If ViewState("ScrTaskName") <> "" Then
                StrClientScr = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                ' Calls coming from a postback register under their own key. ASP.NET keeps only
                ' the first startup script registered per key in a request, so the two calls don't
                ' suppress each other.
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", StrClientScr)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrClientScr)
                End If
                ' This second pass over the same list uses an empty name, so each task runs on the
                ' server and the returned string is ignored.
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns a fixed XML document pairing each page control name with its display caption, one
    ''' Table element per control under DETAIL. The output does not depend on page state.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            FnXMLforCaption = "" & _
                             "<DETAIL>" & _
                             "  <Table>" & _
                             "    <PageCtlName>CatgHeadLnk</PageCtlName>" & _
                             "    <PageCtlCaption>Category GLHead Link</PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>CatgId</PageCtlName>" & _
                             "    <PageCtlCaption>Category ID</PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>CatgId_FAS_tGLCatgHeadlnk</PageCtlName>" & _
                             "    <PageCtlCaption>Category ID</PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>CatgName</PageCtlName>" & _
                             "    <PageCtlCaption>Category Name</PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>CatgPurpId</PageCtlName>" & _
                             "    <PageCtlCaption>Purpose </PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>GLHeadId</PageCtlName>" & _
                             "    <PageCtlCaption>GLHeadID</PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>OprBrID</PageCtlName>" & _
                             "    <PageCtlCaption>OprBrID</PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>PGCaption</PageCtlName>" & _
                             "    <PageCtlCaption>GL Category Entity</PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>PrdId</PageCtlName>" & _
                             "    <PageCtlCaption>Product ID</PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>PurpType</PageCtlName>" & _
                             "    <PageCtlCaption>Category Type</PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>SeqNo</PageCtlName>" & _
                             "    <PageCtlCaption>Sequence No</PageCtlCaption>" & _
                             "  </Table>" & _
                             "  <Table>" & _
                             "    <PageCtlName>Type</PageCtlName>" & _
                             "    <PageCtlCaption>Type</PageCtlCaption>" & _
                             "  </Table>" & _
                             "</DETAIL>"
        Catch
            Throw
        End Try
    End Function
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
        Try
        Catch
            Throw
        End Try
    End Function
End Class
