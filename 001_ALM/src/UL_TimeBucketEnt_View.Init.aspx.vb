' Runs InitializeComponent when the page initialises; if that fails, it publishes the exception,
' stores an error message in session state and redirects the browser to a shared error page.
Imports OM_ALM.OM_ALM

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml.XPath
Imports System.Web
Imports System.Web.HttpApplicationState
Imports System.Drawing
Imports System.ComponentModel
Imports TTtext
Imports System.Web.UI.WebControls.DataGrid

Imports THEMEProcBSFRW
Imports THEMEProcBSFRW.FRW.Common
Imports TTDateWeb
Partial Public Class UL_TimeBucketEnt_View
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try

            InitializeComponent()


        Catch ex As Exception


            THEMEPROCBSFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            ' The message is built from the legacy Err number and description, strlang and the
            ' exception, and is set before the redirect so it is in session when the error page
            ' loads.
            Session("TTErrMsg") = THEMEProcBSFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")

        End Try
    End Sub


#Region " Web Form Designer Generated Code "

#End Region


End Class
