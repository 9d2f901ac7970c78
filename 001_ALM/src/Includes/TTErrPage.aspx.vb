' The error page that the ALM pages redirect to: it shows the message they leave in
' Session("TTErrMsg").
Partial Public Class TTErrPage
    Inherits System.Web.UI.Page

    Protected WithEvents LBLErrMsg As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LBLErrMsg.Text = HttpUtility.HtmlEncode(Session("TTErrMsg"))
    End Sub

End Class
