' Routes page initialization and UI events through objOMan, then runs whatever tasks its reply
' names. Both entry points stamp evDateTime, serialize ColnEntVar and dsFlds into one XML string,
' reload the returned XML into the same collections, and return the first element of the reply
' array. FnExecuteTask must run after that reload so that evTaskName reflects the reply. It turns
' the pipe-separated task list into startup script and then calls AsgnEntColintoStorage.
' FnXMLforCaption supplies fixed caption data.
Partial Public Class UL_IRTimeBucket_Add
    Inherits System.Web.UI.Page

#Region "UI Calling Functions"
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            Dim AryTmp() As String
            ' Only the event path calls FnAssignToDataset before serializing. FnPageInitFuncs
            ' sends the collections as they stand.
            FnAssignToDataset()

            ' The timestamp is the date in the configured DateFormat, two spaces, then the time of
            ' day.
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            ' The reply array needs at least two elements. Element 0 becomes the return value and
            ' element 1 is the XML that is read back, so a shorter array throws
            ' IndexOutOfRangeException.
            AryTmp = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(AryTmp(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            FnUIEventRtnFuncs = AryTmp(0)
            ' FnExecuteTask's result is discarded. Passing False registers the script under the
            ' "ExecuteTask" key.
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
    Public Function FnPageInitFuncs() As String
        Try
            Dim AryTmp() As String
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            ' This is the same round trip as the event path, but no control or event name is
            ' passed.
            AryTmp = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(AryTmp(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = AryTmp(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Task Functions"
    ''' <summary>
    ''' With a function name, "A|B" and "F" yield "F('A');F('B');". With an empty name, no script is
    ''' built, so Nothing is returned.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Dim i, Len As Integer
        Dim StrTmp() As String
        Dim StrScr As String

        Try
            StrTmp = Split(Value, "|")
            Len = StrTmp.Length - 1
            For i = 0 To Len
                If FnName <> "" Then
                    StrScr = StrScr & FnName & "('" & StrTmp(i) & "');"
                Else
                    FnExeCuteServerTasks(StrTmp(i))
                End If
            Next
            Return StrScr
        Catch
            Throw
        End Try
    End Function
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Dim StrSrc, ScrTaskName As String


        Try
            ScrTaskName = FnRtnColValue("evTaskName")
            ViewState("ScrTaskName") = ScrTaskName
            ' An empty evTaskName registers no script and skips storage.
            If ViewState("ScrTaskName") <> "" Then
                StrSrc = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    ' RegisterStartupScript ignores a repeated key, so the two distinct keys let
                    ' both variants appear in one response.
                    RegisterStartupScript("ExecuteTask", StrSrc)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrSrc)
                End If
                ' This second pass uses an empty function name, so each task name goes to
                ' FnExeCuteServerTasks instead of into script.
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                'Assign ColnEntVar back to Hidden Fields
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)

    End Function
#End Region

#Region "XML Function for Call Back"
    Public Function FnXMLforCaption() As String
        Try
            ' Each Table pairs a control name with its displayed caption, for example BrId is
            ' shown as "Branch ID".
            Return "<DETAIL>  <Table>    <PageCtlName>Amount</PageCtlName>    <PageCtlCaption>Amount</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AsOnDate</PageCtlName>    <PageCtlCaption>AsOnDate</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrId</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BucketDetails</PageCtlName>    <PageCtlCaption>BucketDetails</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CataID</PageCtlName>    <PageCtlCaption>Category ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CatgPurpId</PageCtlName>    <PageCtlCaption>Category</PageCtlCaption>  </Table>  <Table>    <PageCtlName>GrdTimeBkt</PageCtlName>    <PageCtlCaption>GrdTimeBkt</PageCtlCaption>  </Table>  <Table>    <PageCtlName>MnuID</PageCtlName>    <PageCtlCaption>MenuID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>oprtnBranch</PageCtlName>    <PageCtlCaption>oprtnBranch</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Category Data Entry</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdId</PageCtlName>    <PageCtlCaption>Product ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>TimeBktID</PageCtlName>    <PageCtlCaption>Bucket Id</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Type</PageCtlName>    <PageCtlCaption>Type</PageCtlCaption>  </Table></DETAIL>"
        Catch
            Throw
        End Try
    End Function
#End Region

End Class
