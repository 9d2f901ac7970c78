Imports THEMEPROCBS.DAL_THEMEPROCBS

Namespace THEMEPROCBS

    ' Menus and screens (SYS_tMenu) as the user's job role may reach them (SYS_tRoleMnu).
    Public Class OM_MainPage

        ''' <summary>
        ''' One data-access object serves all three menu queries of an instance.
        ''' </summary>
        Private objDal As New clsTHEMEPROCBS

        ''' <summary>
        ''' The up-menu and top-menu queries share this column list, so both return the same shape.
        ''' The quoted aliases keep the mixed-case names, because PostgreSQL lowers unquoted ones.
        ''' Through the LEFT JOIN, COALESCE gives "" for AccessRights when the role has no row for
        ''' the menu, and the menu is still returned.
        ''' </summary>
        Private Const MnuCols As String = "p.MnuId AS ""MId"", p.ScrId AS ""ScrId"", p.MenuPath AS ""MenuPath"", COALESCE(r.AccessRights, '') AS ""AccessRights"", p.Link AS ""link"", p.MnuType AS ""MnuType"""

        ' The menu one level above the menu MnuId.
        Public Function FnGetUpMenuDetl(ByVal StrKey As String, ByVal MnuId As String, ByVal UsrId As String, ByVal JobRole As String) As DataSet
            ' The self-join goes from the menu to its parent. A menu with no parent yields no row,
            ' and FnMenuDs then returns a DataSet with no tables. @p0 is MnuId and @p1 is JobRole,
            ' in argument order. StrKey and UsrId are not used.
            Return FnMenuDs(objDal.FnGetDataTable("SELECT " & MnuCols & " FROM SYS_tMenu m JOIN SYS_tMenu p ON p.MnuId = m.ParentMnuId LEFT JOIN SYS_tRoleMnu r ON r.MnuId = p.MnuId AND r.JobRole = @p1 WHERE m.MnuId = @p0", MnuId, JobRole))
        End Function

        ' The top menu of the tree that holds the menu MnuId.
        Public Function FnGetTopMenuDetl(ByVal StrKey As String, ByVal MnuId As String, ByVal UsrId As String, ByVal JobRole As String) As DataSet
            ' The recursive part walks parent links up from MnuId; the row with no parent is the
            ' top. For example, with 30 under 20 under 10, asking for 30 collects 30, 20 and 10
            ' and returns menu 10. A menu that is already at the top is excluded by "<> @p0", so
            ' it gives an empty DataSet.
            Return FnMenuDs(objDal.FnGetDataTable("WITH RECURSIVE up AS (SELECT MnuId, ParentMnuId FROM SYS_tMenu WHERE MnuId = @p0 UNION ALL SELECT m.MnuId, m.ParentMnuId FROM SYS_tMenu m JOIN up ON m.MnuId = up.ParentMnuId) " & _
                "SELECT " & MnuCols & " FROM up JOIN SYS_tMenu p ON p.MnuId = up.MnuId LEFT JOIN SYS_tRoleMnu r ON r.MnuId = p.MnuId AND r.JobRole = @p1 WHERE up.ParentMnuId IS NULL AND up.MnuId <> @p0", MnuId, JobRole))
        End Function

        ' The menu MnuId ("menus") and the entries under it that the role may open ("items");
        ' a single column "Exit" when there are none.
        Public Function FnGetChildMnuDetl(ByVal StrKey As String, ByVal ToolTxt As String, ByVal UsrId As String, ByVal MnuId As String, ByVal JobRole As String) As DataSet
            ' GetXml on this DataSet has "menubars" as its root element.
            Dim dsMenu As New DataSet("menubars")
            ' The inner joins keep an entry only when the role has a rights row for it and the
            ' user UsrId holds JobRole. The MnuId column carries the parent, which is the asked
            ' menu, and so ties each item to the "menus" row. Items come in SeqNo order.
            Dim dtItems As DataTable = objDal.FnGetDataTable("SELECT m.ParentMnuId AS ""MnuId"", m.MnuId AS ""ItemId"", m.MenuName AS ""Caption"", m.Link AS ""link"", m.ScrId AS ""ScrId"", m.MenuPath AS ""MenuPath"", r.AccessRights AS ""AccessRights"", m.ScrAcronym AS ""ACR"" " & _
                "FROM SYS_tMenu m JOIN SYS_tRoleMnu r ON r.MnuId = m.MnuId AND r.JobRole = @p1 JOIN SYS_tUser u ON u.UsrId = @p2 AND u.JobRole = r.JobRole WHERE m.ParentMnuId = @p0 ORDER BY m.SeqNo", MnuId, JobRole, UsrId)
            If dtItems.Rows.Count = 0 Then
                ' In this case the menu's own row is never fetched, so the table has no rows and
                ' no Caption.
                dsMenu.Tables.Add("menus").Columns.Add("Exit")
                Return dsMenu
            End If
            Dim dtMenu As DataTable = objDal.FnGetDataTable("SELECT MnuId AS ""MnuId"", MenuName AS ""Caption"" FROM SYS_tMenu WHERE MnuId = @p0", MnuId)
            dtMenu.TableName = "menus"
            dtItems.TableName = "items"
            dsMenu.Tables.Add(dtMenu)
            dsMenu.Tables.Add(dtItems)
            Return dsMenu
        End Function

        ''' <summary>
        ''' An empty result shows as Tables.Count = 0 rather than as a table with no rows.
        ''' </summary>
        Private Function FnMenuDs(ByVal dtMenu As DataTable) As DataSet
            Dim dsMenu As New DataSet
            If dtMenu.Rows.Count > 0 Then dsMenu.Tables.Add(dtMenu)
            Return dsMenu
        End Function

    End Class

    Public Class clsUIFunctions

        ''' <summary>
        ''' The same delimiter is returned for every purpose, and StrPurpose is not read.
        ''' </summary>
        Public Function FnGetDelimiter(ByVal StrPurpose As String) As String
            Return "~"
        End Function

        ' "Get it": the screen whose acronym opens StrGetIt ("ACR" or "ACR~key~key"), if the role
        ' may open it; Nothing otherwise.
        Public Function FnGetItCommon(ByVal StrGetIt As String, ByVal ScrId As String, ByVal UsrId As String, ByVal JobRole As String) As Collection
            Dim StrDelim As String = FnGetDelimiter("GetIt")
            ' Nothing is treated as "". Split then returns one empty part, so StrParts(0) exists
            ' for any input.
            Dim StrParts() As String = Split(If(StrGetIt, ""), StrDelim)
            ' The acronym is trimmed and compared without regard to case. The same user and role
            ' joins as the menu items apply. If several screens share an acronym, only the first
            ' row returned is used.
            Dim dtScr As DataTable = New clsTHEMEPROCBS().FnGetDataTable("SELECT m.MnuId, m.ScrId, m.MenuPath, r.AccessRights, m.ScrAcronym, m.ScrType, m.Link " & _
                "FROM SYS_tMenu m JOIN SYS_tRoleMnu r ON r.MnuId = m.MnuId AND r.JobRole = @p1 JOIN SYS_tUser u ON u.UsrId = @p2 AND u.JobRole = r.JobRole WHERE UPPER(m.ScrAcronym) = UPPER(@p0)", Trim(StrParts(0)), JobRole, UsrId)
            If dtScr.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dtScr.Rows(0)
            ' Parts of the URL, for example "Page.aspx?ACR=ABC&MID=12&SCR=5&MPT=...", are joined
            ' as stored, without URL encoding.
            Dim StrUrl As String = dr("Link") & "?ACR=" & dr("ScrAcronym") & "&MID=" & dr("MnuId") & "&SCR=" & dr("ScrId") & "&MPT=" & dr("MenuPath")
            Dim ColRes As New Collection
            ' -1 is the Visual Basic value of True and marks a hit; a miss returns Nothing instead
            ' of a collection.
            ColRes.Add(-1, "HasValues")
            ColRes.Add(CStr(dr("MnuId")), "MnuId")
            ColRes.Add(CStr(dr("ScrId")), "ScreenId")
            ColRes.Add(CStr(dr("MenuPath")), "MenuPath")
            ColRes.Add(CStr(dr("AccessRights")), "AccessRights")
            ColRes.Add(CStr(dr("ScrAcronym")), "ScrAcronym")
            ColRes.Add(CStr(dr("ScrType")), "ScrType")
            ' For example, "ABC~K1~K2" gives Mode "V", KeyFields "K1~K2" and SplitLength 3, while
            ' a bare "ABC" gives "N", "" and 1.
            ColRes.Add(If(StrParts.Length > 1, "V", "N"), "Mode")
            ColRes.Add(Join(StrParts.Skip(1).ToArray(), StrDelim), "KeyFields")
            ColRes.Add(StrParts.Length, "SplitLength")
            ' Only with key fields and a screen type of EV or N does PageType hold a script that
            ' opens the URL in a new window; otherwise it is the bare URL.
            If StrParts.Length > 1 AndAlso (UCase(dr("ScrType")) = "EV" OrElse UCase(dr("ScrType")) = "N") Then
                ColRes.Add("<script language='javascript'>window.open('" & StrUrl & "')</script>", "PageType")
            Else
                ColRes.Add(StrUrl, "PageType")
            End If
            Return ColRes
        End Function

        ' The unauthorised record of a screen: (0) its key fields, (1) the session that asks,
        ' (2) the screen.
        Public Function FnGetUnAuthorizedId(ByVal UnqId As String, ByVal ScrId As String, ByVal KeyFields As String) As String()
            ' No lookup is made: the three inputs come back reordered, with KeyFields first.
            Return New String() {KeyFields, UnqId, ScrId}
        End Function

    End Class

End Namespace

Namespace THEMEPROCBS.SAM

    Public Class ClsSecurity

        ' (0) "-1" when the user holds the job role and the role has rights to the menu; else
        ' "0" and (1) the ERRMSG that says so.
        Public Function FuncisMnuValid(ByVal UnqId As String, ByVal UsrId As String, ByVal MnuId As String, ByVal StrDateTime As String, ByVal BrId As String, ByVal JobRole As String, ByVal StrErrMsg As String) As String()
            ' Any rights row for the user's role and the menu counts; the AccessRights value
            ' itself is not tested, so an empty rights string still passes. UnqId, StrDateTime and
            ' BrId are not used.
            Dim dtRights As DataTable = New clsTHEMEPROCBS().FnGetDataTable("SELECT r.AccessRights FROM SYS_tUser u JOIN SYS_tRoleMnu r ON r.JobRole = u.JobRole WHERE u.UsrId = @p0 AND u.JobRole = @p1 AND r.MnuId = @p2", UsrId, JobRole, MnuId)
            ' On success the caller's StrErrMsg goes back unchanged.
            If dtRights.Rows.Count > 0 Then Return New String() {"-1", StrErrMsg}
            ' With no language and no marker, FnErrMsg gives a Validations ERRMSG carrying MnuId
            ' as the message argument.
            Return New String() {"0", OMBase.FnErrMsg("SEC001", "", "", MnuId)}
        End Function

    End Class

End Namespace
