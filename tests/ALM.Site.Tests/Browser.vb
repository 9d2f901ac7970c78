Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' A browser-like client for the ALM site started by 001_ALM/host/start.sh: it keeps the
' session cookie, reads a page's form fields (with __VIEWSTATE) and posts them back, and
' follows the navigation that a page asks for in its script (FnLinkUp).
Public Class Browser
    Public Shared ReadOnly Site As String = "http://127.0.0.1:8480"

    Private ReadOnly objClient As HttpClient
    Public Property Url As String
    Public Property Html As String

    Public Sub New()
        objClient = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(Site), .Timeout = TimeSpan.FromMinutes(3)}
    End Sub

    Public Function [Get](ByVal StrUrl As String) As String
        Return Take(objClient.GetAsync(StrUrl).Result)
    End Function

    ' Posts the page's form as a browser does: every field with its current value, the given
    ' values over them, and the control that raises the event in __EVENTTARGET.
    Public Function Post(ByVal StrTarget As String, ByVal ParamArray Values() As String) As String
        Dim dicFields As Dictionary(Of String, String) = Fields()
        For intCtr As Integer = 0 To Values.Length - 1 Step 2
            dicFields(Values(intCtr)) = Values(intCtr + 1)
        Next
        If StrTarget IsNot Nothing Then dicFields("__EVENTTARGET") = StrTarget
        Dim StrAction As String = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return Take(objClient.PostAsync(New Uri(New Uri(Url), StrAction), New FormUrlEncodedContent(dicFields)).Result)
    End Function

    ' Presses a toolbar button: its letter goes into ToolTxt and posts through btnToolHidden
    ' (G, H and U through btnGHUHidden), as TTScripts.js does.
    Public Function Toolbar(ByVal StrLetter As String, ByVal ParamArray Values() As String) As String
        Dim lstValues As New List(Of String)(Values)
        lstValues.AddRange({"PrevToolTxt", Field("ToolTxt"), "ToolTxt", StrLetter, "HdnErrMsgvalue", ""})
        Return Post(If("GHU".Contains(StrLetter), "btnGHUHidden", "btnToolHidden"), lstValues.ToArray())
    End Function

    Public Function SignIn(ByVal StrUsrId As String, ByVal StrPwd As String) As String
        [Get]("/UI_login.aspx")
        Return Post(Nothing, "TXTUsrId", StrUsrId, "TXTPassword", StrPwd, "BtnLogin", "Sign in")
    End Function

    ' Answers the message box that a page shows, as TTScripts.js's FnDispMsg does for an OK
    ' box (HdnErrMsgvalue 1, post btnHdnErrMsg), and gives its text; Nothing if none is shown.
    Public Function Answer() As String
        Dim StrMsg As String = Message()
        If StrMsg IsNot Nothing Then Post("btnHdnErrMsg", "HdnErrMsgvalue", "1")
        Return StrMsg
    End Function

    ' The text of the cells of a grid's table.
    Public Function GridCells(ByVal StrGrid As String) As List(Of String)
        Dim objTable As Match = Regex.Match(Html, "<table[^>]*\sid=""" & StrGrid & """.*?</table>", RegexOptions.Singleline)
        Return Regex.Matches(objTable.Value, "<td>(.*?)</td>").Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function

    ' The text of a cell of the status bar (sbRecStatus, ...).
    Public Function Cell(ByVal StrId As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Html, "id=""" & StrId & """[^>]*>([^<]*)<").Groups(1).Value)
    End Function

    ' The navigation a page asks for with FnLinkUp('url'), or Nothing.
    Public Function LinkUp() As String
        Dim objMatch As Match = Regex.Match(Html, "FnLinkUp\('([^']*)'\)")
        Return If(objMatch.Success AndAlso Not Html.Contains("function FnLinkUp"), objMatch.Groups(1).Value, Nothing)
    End Function

    ' The text of the message that a page shows with FnDispMsg, or Nothing.
    Public Function Message() As String
        Dim objMatch As Match = Regex.Match(Html, "FnDispMsg\('((?:[^'\\]|\\.)*)'")
        If Not objMatch.Success Then Return Nothing
        Dim StrXml As String = Regex.Unescape(objMatch.Groups(1).Value)
        Return WebUtility.HtmlDecode(Regex.Match(StrXml, "<MSGVALUE>(.*?)</MSGVALUE>", RegexOptions.Singleline).Groups(1).Value)
    End Function

    Public Function Field(ByVal StrName As String) As String
        Dim StrValue As String = Nothing
        Return If(Fields().TryGetValue(StrName, StrValue), StrValue, Nothing)
    End Function

    ' The value a field shows, whether or not it is disabled.
    Public Function Shown(ByVal StrName As String) As String
        Dim StrValue As String = Nothing
        Return If(Fields(True).TryGetValue(StrName, StrValue), StrValue, Nothing)
    End Function

    ' The fields a browser would post: inputs (buttons, unchecked boxes and, unless asked,
    ' disabled fields left out), the selected option of each list, and text areas.
    Public Function Fields(Optional ByVal blnDisabled As Boolean = False) As Dictionary(Of String, String)
        Dim dicFields As New Dictionary(Of String, String)
        For Each objInput As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim StrType As String = Attr(objInput.Value, "type")
            If StrType Is Nothing Then StrType = "text"
            Dim StrName As String = Attr(objInput.Value, "name")
            If StrName Is Nothing OrElse (Not blnDisabled AndAlso Regex.IsMatch(objInput.Value, "\sdisabled\b")) Then Continue For
            Select Case StrType.ToLower()
                Case "button", "submit", "image", "reset"
                Case "checkbox", "radio"
                    If Regex.IsMatch(objInput.Value, "\schecked\b") Then dicFields(StrName) = If(Attr(objInput.Value, "value"), "on")
                Case Else
                    dicFields(StrName) = If(Attr(objInput.Value, "value"), "")
            End Select
        Next
        For Each objSelect As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim StrName As String = Attr(objSelect.Groups(1).Value, "name")
            If StrName Is Nothing OrElse (Not blnDisabled AndAlso Regex.IsMatch(objSelect.Groups(1).Value, "\sdisabled\b")) Then Continue For
            Dim colOptions As MatchCollection = Regex.Matches(objSelect.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
            Dim StrValue As String = If(colOptions.Count > 0, Attr(colOptions(0).Value, "value"), "")
            For Each objOption As Match In colOptions
                If Regex.IsMatch(objOption.Value, "\sselected\b") Then StrValue = Attr(objOption.Value, "value")
            Next
            dicFields(StrName) = StrValue
        Next
        For Each objArea As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim StrName As String = Attr(objArea.Groups(1).Value, "name")
            If StrName IsNot Nothing Then dicFields(StrName) = WebUtility.HtmlDecode(objArea.Groups(2).Value).TrimStart(ControlChars.Cr, ControlChars.Lf)
        Next
        Return dicFields
    End Function

    Private Shared Function Attr(ByVal StrTag As String, ByVal StrName As String) As String
        Dim objMatch As Match = Regex.Match(StrTag, "\s" & StrName & "\s*=\s*(?:""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
        If Not objMatch.Success Then Return Nothing
        Return WebUtility.HtmlDecode(objMatch.Groups(1).Value & objMatch.Groups(2).Value)
    End Function

    Private Function Take(ByVal objResponse As HttpResponseMessage) As String
        Url = objResponse.RequestMessage.RequestUri.ToString()
        Html = objResponse.Content.ReadAsStringAsync().Result
        If CInt(objResponse.StatusCode) >= 500 Then Throw New HttpRequestException(CInt(objResponse.StatusCode) & " at " & Url & ": " & Html)
        Return Html
    End Function

End Class
