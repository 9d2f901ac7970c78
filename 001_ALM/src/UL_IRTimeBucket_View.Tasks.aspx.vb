' Prepares the time-bucket view page and runs the tasks it is given. FnPageInitFuncs stamps the
' current date and time into the entity values, sends them as XML to the page-init call, and reads
' the returned XML back into the same collections. It then runs FnExecuteTask. FnExecuteTask takes
' the pipe-separated task names and turns them into one startup script, calls FnExeCuteServerTasks
' once per name, and then stores the entity collection.
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Partial Public Class UL_IRTimeBucket_View
    Inherits System.Web.UI.Page

    Public Function FnPageInitFuncs() As String
        Try
            FnPageInitFuncs = ""
            Dim ColObjects() As String
            ' Date and time are separated by two spaces; False is passed through to
            ' FnChangeColValues unchanged.
            FnChangeColValues("evDateTime", Format(Now.Date, THEMEPROCBS.Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            ' ColObjects(0) is the value this function returns, and ColObjects(1) is XML that is
            ' loaded back into ColnEntVar and dsFlds on the next line.
            ColObjects = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CStr(blnAllowOverride))
            objXmlMsg.FuncGetXMLString(ColObjects(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = ColObjects(0)
            ' Runs after the values are reloaded, so evTaskName is read from the values the
            ' page-init call returned.
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function

    'This function is used to split the task name
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            ' When FnName is set, the names are joined into calls, so "A|B" gives
            ' "FnExecuteTasks('A');FnExecuteTasks('B');". An empty FnName returns nothing and runs
            ' each task on the server instead.
            Dim strTaskName() As String = Split(Value, "|")
            Dim lngCount As Integer = strTaskName.Length - 1
            For lngIndex As Integer = 0 To lngCount
                If FnName <> "" Then
                    FnSplitTaskGrp &= FnName & "('" & strTaskName(lngIndex) & "');"
                Else
                    FnExeCuteServerTasks(strTaskName(lngIndex))
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    'This function is used to return the task

    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            ' The task names are kept in ViewState so the value is saved with the page.
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If ViewState("ScrTaskName") <> "" Then
                Dim strScriptValue As String = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(CStr(ViewState("ScrTaskName")), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    ' Postback calls use a different script key, so both scripts can be registered
                    ' on the same request.
                    RegisterStartupScript("ExecuteTask", strScriptValue)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strScriptValue)
                End If
                ' The second pass, with an empty function name, runs the server-side tasks after
                ' the client script is queued.
                FnSplitTaskGrp(CStr(ViewState("ScrTaskName")), "")
                AsgnEntColintoStorage()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    'This function is used to Hold the Caption values of Controls placed on the Page 
    Function FnXMLforCaption() As String
        Try
            ' Each Table entry maps a control name to the caption shown for it.
            Return "<DETAIL>  <Table>    <PageCtlName>Amount</PageCtlName>    <PageCtlCaption>Amount</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AsOnDate</PageCtlName>    <PageCtlCaption>AsOnDate</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrId</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BucketDetails</PageCtlName>    <PageCtlCaption>BucketDetails</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CataID</PageCtlName>    <PageCtlCaption>Category ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CatgPurpId</PageCtlName>    <PageCtlCaption>Category</PageCtlCaption>  </Table>  <Table>    <PageCtlName>GrdTimeBkt</PageCtlName>    <PageCtlCaption>GrdTimeBkt</PageCtlCaption>  </Table>  <Table>    <PageCtlName>MnuID</PageCtlName>    <PageCtlCaption>MenuID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>oprtnBranch</PageCtlName>    <PageCtlCaption>oprtnBranch</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Category Data Entry</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdId</PageCtlName>    <PageCtlCaption>Product ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>TimeBktID</PageCtlName>    <PageCtlCaption>Bucket Description</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Type</PageCtlName>    <PageCtlCaption>Type</PageCtlCaption>  </Table></DETAIL>"
        Catch ex As Exception
            Throw
        End Try
    End Function

    'This function is called a per Task Defined
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
