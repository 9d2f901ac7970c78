' Runs component setup when the page initializes; any failure is published, turned into an error
' message kept in session, and then the user is sent to the shared error page.
Imports System.Web
Imports System.Web.UI
Partial Class UL_IRTimeBucket_Add
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            InitializeComponent()
        Catch excp As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(excp)
            ' Session carries the message across the redirect, which starts a new request.
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, excp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

End Class
