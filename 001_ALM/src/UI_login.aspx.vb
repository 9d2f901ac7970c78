Imports THEMEPROCBS
Imports THEMEPROCBS.DAL_THEMEPROCBS

' The sign-in page (/UI_login.aspx), where the pages send a browser without a session. Opening
' it ends any earlier session; a user id and password that match SYS_tUser set the session
' values that the pages' procInitEntVar reads, then the menu opens.
Partial Public Class UI_login
    Inherits System.Web.UI.Page

    Protected WithEvents TXTUsrId As System.Web.UI.WebControls.TextBox
    Protected WithEvents TXTPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents BtnLogin As System.Web.UI.WebControls.Button
    Protected WithEvents LBLMsg As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Only the first GET clears the session, so opening this page signs out any earlier user; the
    ''' postback from the button keeps whatever this request sets.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Session.Clear()
        End If
    End Sub

    Private Sub BtnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLogin.Click
        Dim dtUsr As DataTable
        Dim dr As DataRow

        ' The user id is trimmed and the password is not. The database applies md5 to the typed
        ' password and compares the result with the stored Pwd, so the plain password is never
        ' read back.
        dtUsr = New clsTHEMEPROCBS().FnGetDataTable("SELECT UsrName, JobRole, BrId, BrName, BusnsDt, BrCyId, BrDefLangId, UsrBrwLang, CmpName, BnkName, PrdDesc " & _
            "FROM SYS_tUser WHERE UsrId = @p0 AND Pwd = md5(@p1)", Trim(TXTUsrId.Text), TXTPassword.Text)
        ' When no row matches, the page stays open with the message and no session value is set.
        If dtUsr.Rows.Count = 0 Then
            LBLMsg.Text = "The user id or the password is not valid."
            Exit Sub
        End If
        ' Only the first matching row is used.
        dr = dtUsr.Rows(0)
        Session("evUsrId") = Trim(TXTUsrId.Text)
        ' Unlike the values below, JobRole is stored as the raw database value; each of the others
        ' gets & "", which turns a DBNull into "".
        Session("evJobRole") = dr("JobRole")
        Session("evBrId") = dr("BrId") & ""
        Session("evBrName") = dr("BrName") & ""
        Session("evBusnsDt") = dr("BusnsDt") & ""
        Session("evBrCyId") = dr("BrCyId") & ""
        Session("evBrDefLangId") = dr("BrDefLangId") & ""
        Session("evUsrBrwLang") = dr("UsrBrwLang") & ""
        Session("evCmpName") = dr("CmpName") & ""
        Session("evBnkName") = dr("BnkName") & ""
        Session("evPrdDesc") = dr("PrdDesc") & ""
        ' Global_asax.DateFormat sets the date format. evDateTime joins the date and the time with
        ' two spaces.
        Session("evLogDt") = Format(Now.Date, Global_asax.DateFormat)
        Session("evLogTime") = Now.TimeOfDay.ToString
        Session("evDateTime") = Session("evLogDt") & "  " & Session("evLogTime")
        Response.Redirect("/UI_MainMenu.aspx")
    End Sub

End Class
