Imports TTtext.FRW
Imports OM_ALM
Imports THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTErrorHandler


Partial Public Class UL_TimeBucketEnt_Add
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs on every request, postbacks included, before Load. Any failure here ends on the error
    ''' page instead of rendering this form.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()

        Catch ex As Exception
            ' Logging comes before the redirect, since the redirect ends the request and nothing
            ' after it would run.
            ExceptionManager.Publish(ex)
            ' The message goes into Session because the error page is served on a later request
            ' and can only read it from there. Inside a Catch, Err is filled from ex, so
            ' Err.Number and Err.Description describe the same exception.
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            ' Redirect with one argument ends the response by throwing ThreadAbortException.
            ' Because it is raised inside the Catch, this Try does not catch it, and nothing after
            ' it runs for this request.
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

End Class
