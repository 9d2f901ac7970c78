Imports THEMEPROCBS.DAL_THEMEPROCBS

' The menu page that the pages' Up and Close buttons lead to: the entries under a menu (the
' query string's MID, else the top menu) that the signed-in user's job role may open, each a
' link with the query string the pages read (ACR, MID, SCR, MPT).
Partial Public Class UI_MainMenu
    Inherits System.Web.UI.Page

    Protected WithEvents LBLCmpName As System.Web.UI.WebControls.Label
    Protected WithEvents LBLUsr As System.Web.UI.WebControls.Label
    Protected WithEvents LBLMenu As System.Web.UI.WebControls.Label
    Protected WithEvents PHItems As System.Web.UI.WebControls.PlaceHolder

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim StrMnuId As String
        Dim dsMenu As DataSet
        Dim lnkItem As HyperLink

        If Session("evUsrId") = "" Then
            Response.Redirect("/UI_login.aspx")
        End If
        LBLCmpName.Text = Session("evCmpName")
        LBLUsr.Text = Session("evUsrId")

        StrMnuId = Request.QueryString("MID")
        If StrMnuId = "" Then
            StrMnuId = New clsTHEMEPROCBS().FnGetDataTable("SELECT MnuId FROM SYS_tMenu WHERE ParentMnuId IS NULL ORDER BY SeqNo LIMIT 1").Rows(0)("MnuId")
        End If
        dsMenu = New THEMEPROCBS.OM_MainPage().FnGetChildMnuDetl(Session("evUsrId") & StrMnuId, "", Session("evUsrId"), StrMnuId, Session("evJobRole"))
        If dsMenu.Tables.Count < 2 Then
            LBLMenu.Text = "No screens"
            Exit Sub
        End If
        LBLMenu.Text = dsMenu.Tables("menus").Rows(0)("Caption")
        For Each dr As DataRow In dsMenu.Tables("items").Rows
            lnkItem = New HyperLink
            lnkItem.Text = dr("Caption")
            lnkItem.NavigateUrl = dr("link") & "?ACR=" & HttpUtility.UrlEncode(dr("ACR") & "") & "&MID=" & HttpUtility.UrlEncode(dr("ItemId")) & _
                "&SCR=" & HttpUtility.UrlEncode(dr("ScrId") & "") & "&MPT=" & HttpUtility.UrlEncode(dr("MenuPath") & "")
            PHItems.Controls.Add(New LiteralControl("<p>"))
            PHItems.Controls.Add(lnkItem)
            PHItems.Controls.Add(New LiteralControl("</p>"))
        Next
    End Sub

End Class
