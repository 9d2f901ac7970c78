Imports System.IO
Imports System.Text

Namespace THEMEPROCBSFRW.FRW.TTXMLMessage

    ' The message that travels between a page and its OM: the entity values (ev*), the page's
    ' DataSet and the ERRMSG element, as
    ' <MESSAGE><ENTVAR><evUsrId>..</evUsrId>..</ENTVAR><DATASET><DETAIL>..</DETAIL></DATASET><ERRMSG/></MESSAGE>.
    Public Class clsXMLMessage

        Public Function FuncSetXMLString(ByVal ColnEntVar() As Collection, ByVal dsFlds As DataSet, ByVal StrErrMsg As String) As String
            Dim XDoc As New XmlDocument
            Dim XRoot As XmlElement = XDoc.AppendChild(XDoc.CreateElement("MESSAGE"))
            Dim XEnt As XmlElement = XRoot.AppendChild(XDoc.CreateElement("ENTVAR"))
            If Not ColnEntVar Is Nothing Then
                For Each ColnItem As Collection In ColnEntVar
                    If Not ColnItem Is Nothing Then
                        XEnt.AppendChild(XDoc.CreateElement(CStr(ColnItem("NAME")))).InnerText = CStr(ColnItem("INNERTEXT"))
                    End If
                Next
            End If
            If Not dsFlds Is Nothing Then
                XRoot.AppendChild(XDoc.CreateElement("DATASET")).InnerXml = dsFlds.GetXml()
            End If
            If StrErrMsg Is Nothing OrElse StrErrMsg.Trim = "" Then StrErrMsg = "<ERRMSG></ERRMSG>"
            XRoot.AppendChild(XDoc.CreateElement("ERRMSG")).InnerXml = FnInner(StrErrMsg)
            Return XDoc.OuterXml
        End Function

        ' Reads a message back: the entity collection and the DataSet are rebuilt from it, and the
        ' ERRMSG element is returned in StrErrMsg. With a schema the DataSet is built anew from it;
        ' without one the rows are read into the DataSet that is passed.
        Public Function FuncGetXMLString(ByVal StrXml As String, ByRef ColnEntVar() As Collection, ByRef dsFlds As DataSet, ByRef StrErrMsg As String, Optional ByVal StrSchema As String = "") As Boolean
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrXml)
            Dim XEnt As XmlNode = XDoc.SelectSingleNode("MESSAGE/ENTVAR")
            If Not XEnt Is Nothing Then
                Dim ColnNew(XEnt.ChildNodes.Count - 1) As Collection
                For intCtr As Integer = 0 To XEnt.ChildNodes.Count - 1
                    ColnNew(intCtr) = New Collection
                    ColnNew(intCtr).Add(XEnt.ChildNodes(intCtr).InnerText, "INNERTEXT")
                    ColnNew(intCtr).Add(XEnt.ChildNodes(intCtr).Name, "NAME")
                Next
                ColnEntVar = ColnNew
            End If
            Dim XDs As XmlNode = XDoc.SelectSingleNode("MESSAGE/DATASET")
            If Not XDs Is Nothing AndAlso Not XDs.FirstChild Is Nothing Then
                If Not StrSchema Is Nothing AndAlso StrSchema <> "" Then
                    dsFlds = New DataSet
                    dsFlds.ReadXmlSchema(New StringReader(StrSchema))
                    dsFlds.ReadXml(New StringReader(XDs.InnerXml), XmlReadMode.IgnoreSchema)
                ElseIf Not dsFlds Is Nothing Then
                    dsFlds.Clear()
                    dsFlds.ReadXml(New StringReader(XDs.InnerXml), XmlReadMode.IgnoreSchema)
                Else
                    dsFlds = New DataSet
                    dsFlds.ReadXml(New StringReader(XDs.InnerXml))
                End If
            End If
            Dim XErr As XmlNode = XDoc.SelectSingleNode("MESSAGE/ERRMSG")
            StrErrMsg = If(XErr Is Nothing, "<ERRMSG></ERRMSG>", XErr.OuterXml)
            Return True
        End Function

        Private Function FnInner(ByVal StrErrMsg As String) As String
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrErrMsg)
            Return XDoc.DocumentElement.InnerXml
        End Function

    End Class

End Namespace

Namespace THEMEPROCBSFRW.FRW.TTDeveloper

    Public Class StrManip

        ' Captions (type "CAPTION") and messages (type "MSG") by key and language; the language
        ' "EN" stands in when the asked one has none. An unknown key gives "".
        Public Function FNReadResource(ByVal StrKey As String, ByVal StrLang As String, ByVal StrType As String) As String
            Dim dtRes As DataTable = New THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS().FnGetDataTable( _
                "SELECT ResValue FROM SYS_tResource WHERE ResKey = @p0 AND ResType = @p1 AND LangId IN (@p2, 'EN') ORDER BY (LangId = @p2) DESC LIMIT 1", _
                StrKey, UCase(StrType), UCase(If(StrLang, "")))
            If dtRes.Rows.Count = 0 Then Return ""
            Return CStr(dtRes.Rows(0)(0))
        End Function

        Public Function FnXMLToDS(ByVal StrXml As String, ByVal StrSchema As String) As DataSet
            Dim dsRes As New DataSet
            If StrSchema <> "" Then dsRes.ReadXmlSchema(New StringReader(StrSchema))
            If StrXml <> "" Then dsRes.ReadXml(New StringReader(StrXml))
            Return dsRes
        End Function

    End Class

    ' The Description text is stored encoded: Base64 of its UTF-8 bytes.
    Public Class Encoder

        Public Function Encode(ByVal StrText As String) As String
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes(If(StrText, "")))
        End Function

        Public Function Decode(ByVal StrText As String) As String
            Return Encoding.UTF8.GetString(Convert.FromBase64String(If(StrText, "")))
        End Function

    End Class

End Namespace

Namespace THEMEPROCBSFRW.FRW.TTErrorHandler

    Public Class ExceptionManager

        ' Writes the exception to the error stream of the host.
        Public Shared Sub Publish(ByVal ex As Exception)
            Console.Error.WriteLine(Now.ToString("s") & " " & ex.ToString())
        End Sub

    End Class

    Public Class TTException

        ' The text the error page shows: the message "ERR<number>" of the language when one is
        ' stored, else the error's own description.
        Public Shared Function GetErrMsg(ByVal ErrNumber As Integer, ByVal ErrDescription As String, ByVal StrLang As String, ByVal ex As Exception) As String
            Dim StrMsg As String = ""
            Try
                StrMsg = New TTDeveloper.StrManip().FNReadResource("ERR" & ErrNumber, StrLang, "MSG")
            Catch exRes As Exception
                ExceptionManager.Publish(exRes)
            End Try
            If StrMsg = "" Then StrMsg = If(ErrDescription <> "", ErrDescription, ex.Message)
            Return "Error " & ErrNumber & ": " & StrMsg
        End Function

    End Class

    Public Class ErrorHandler
    End Class

End Namespace

Namespace THEMEPROCBSFRW.FRW.TTAuditTrail

    Public Class DAL_AuditTrial

        ' One audit row per screen action: who, which menu, the day and the action's name.
        Public Function FnCallFrmUIInsertAudit(ByVal UnqId As String, ByVal AudType As String, ByVal UsrId As String, ByVal MnuId As String, ByVal AudDate As String, ByVal AudAction As String) As String
            Call New THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS().FnExecute( _
                "INSERT INTO SYS_tAuditTrail (UnqId, AudType, UsrId, MnuId, AudDate, AudAction) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", _
                UnqId, AudType, UsrId, MnuId, AudDate, AudAction)
            Return "-1"
        End Function

    End Class

End Namespace
