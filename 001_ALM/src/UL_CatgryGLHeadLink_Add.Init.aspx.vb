' Runs the page's component setup when the page initializes; any exception is published, turned
' into a session error message and answered with a redirect to the shared error page.
#Region "Imports..."
Imports System.Resources

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Imports TTDateWeb.FRW
Imports TTDateWeb.FRW.resources
Imports TTtext.FRW
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBS.Controls
#End Region

Partial Public Class UL_CatgryGLHeadLink_Add
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            '  page initialization 
            InitializeComponent()
        Catch exp As Exception
            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(exp)
            ' Session keeps the message across the redirect that follows, since the current
            ' request ends there.
            Session("TTErrMsg") = THEMEPROCBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

End Class
