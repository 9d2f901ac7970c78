' Runs the page's component setup during Init; on any exception it publishes the error, stores a
' message in session, and redirects to the error page.
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports System.Web.UI.WebControls
Imports System.Web.UI
Partial Public Class UL_IRTimeBucket_View
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            InitializeComponent()

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' Session carries the message because the redirect starts a new request.
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

End Class
