Imports Npgsql
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage

Namespace THEMEPROCBS

    ' What the OM classes share: a page sends its entity values and DataSet as a message
    ' (clsXMLMessage); the toolbar letter, the last letter of evOprtnTag, decides the work and
    ' its first letter the mode (N new, M modify, G draft, U unauthorised, ...). The answer is
    ' (0) "-1" on success, else "0", and (1) the message back, whose ERRMSG holds the text the
    ' page shows. A record is the row of HeadTable with the key KeyCols, with the rows of
    ' GridTable under the same key taken from the grid GridName; each record carries its status.
    Public MustInherit Class OMBase

        ''' <summary>
        ''' Set by each subclass constructor. It names the stored head table, the DataSet table that
        ''' holds the head fields and, by default, the table the status is read from.
        ''' </summary>
        Protected HeadTable As String
        Protected KeyCols() As String
        ''' <summary>
        ''' GridTable "" means a head-only record. GridName prefixes the TBLCONTROL columns _GrdXml,
        ''' _GridRecCnt and _DelRows.
        ''' </summary>
        Protected GridTable As String = ""
        Protected GridName As String = ""

        Protected StrXmlCaption As String = ""
        ''' <summary>
        ''' Handed to the message parser on each FnRead.
        ''' </summary>
        Protected StrXmlSchema As String = ""
        ''' <summary>
        ''' One Collection per entity variable, keyed "NAME" and "INNERTEXT". FnEnt reads it,
        ''' FnSetEnt edits it and FnReply writes it back.
        ''' </summary>
        Protected ColnEntVar() As Collection
        ''' <summary>
        ''' The page's field values for the current request, passed to the parser on each FnRead and
        ''' sent back by FnReply.
        ''' </summary>
        Protected dsFlds As DataSet
        Protected objDal As New clsTHEMEPROCBS
        Private objXmlMsg As New clsXMLMessage
        ''' <summary>
        ''' Lower case, because information_schema and stored rows give PostgreSQL's lower-case
        ''' names. The order matches the Status() array in FnSetToDB, so FnInsert takes values by
        ''' position.
        ''' </summary>
        Private Shared StatusCols() As String = {"recstatus", "modifiedstatus", "modifiedby", "modifieddate"}

        Public WriteOnly Property ScrXmlCaption() As String
            Set(ByVal Value As String)
                StrXmlCaption = Value
            End Set
        End Property

        Public WriteOnly Property ScrXmlSchema() As String
            Set(ByVal Value As String)
                StrXmlSchema = Value
            End Set
        End Property

        Public Function FnInitPage(ByVal StrXml As String, ByVal AllowOverride As Boolean) As String()
            ' Nothing is checked or stored: the message goes back with an empty ERRMSG.
            FnRead(StrXml)
            Return FnReply("-1", "<ERRMSG></ERRMSG>")
        End Function

        ' N new, M modify, V view, H history, G draft, U unauthorised.
        Public Function FnFetchFrmDB(ByVal StrXml As String, ByVal AllowOverride As Boolean) As String()
            ' Every public entry point reads the message first, so the entities and DataSet used
            ' below belong to this request.
            FnRead(StrXml)
            Dim Keys() As Object = FnKeys()
            ' The ALM001 argument lists the key columns, for example "CataID, BrId, PrdId,
            ' AsOnDate".
            If Keys Is Nothing Then Return FnReply("0", FnErrMsg("ALM001", FnLang, "", Join(KeyCols, ", ")))
            Using objCon As NpgsqlConnection = objDal.FnOpen()
                Dim drStatus As DataRow = FnStatus(objCon, Nothing, Keys)
                Dim StrAction As String = Right(FnEnt("evOprtnTag"), 1)
                ' A new record must not exist yet; its status entities are cleared so the page
                ' shows no status.
                If StrAction = "N" Then
                    If Not drStatus Is Nothing Then Return FnReply("0", FnErrMsg("ALM002", FnLang, "", FnKeyText(Keys)))
                    FnSetStatus(Nothing)
                    Return FnReply("-1", "<ERRMSG></ERRMSG>")
                End If
                ' Every other action needs the record to exist.
                If drStatus Is Nothing Then Return FnReply("0", FnErrMsg("ALM003", FnLang, "", FnKeyText(Keys)))
                ' G opens only a Draft and U only a Confirmed record; for example, U on a Draft
                ' returns ALM004 with the keys and "Draft".
                If (StrAction = "G" And drStatus("RecStatus") <> "Draft") Or (StrAction = "U" And drStatus("RecStatus") <> "Confirmed") Then
                    Return FnReply("0", FnErrMsg("ALM004", FnLang, "", FnKeyText(Keys), drStatus("RecStatus")))
                End If
                ' Loading comes before FnSetStatus, which then fills the status entities from the
                ' row read above.
                FnLoad(objCon, Keys)
                FnSetStatus(drStatus)
            End Using
            Return FnReply("-1", "<ERRMSG></ERRMSG>")
        End Function

        ' F draft, C confirm, P print (saved as it stands), E execute, A approve, R reject.
        Public Function FnSetToDB(ByVal StrXml As String, ByVal AllowOverride As Boolean) As String()
            FnRead(StrXml)
            Dim Keys() As Object = FnKeys()
            If Keys Is Nothing Then Return FnReply("0", FnErrMsg("ALM001", FnLang, "", Join(KeyCols, ", ")))
            Dim StrTag As String = FnEnt("evOprtnTag")
            ' For example, a tag "NF" gives mode N and action F.
            Dim StrMode As String = Left(StrTag, 1)
            Dim StrAction As String = Right(StrTag, 1)
            Using objCon As NpgsqlConnection = objDal.FnOpen()
                ' Checks, deletes and inserts share one transaction. An early Return disposes it
                ' uncommitted, which rolls it back, so a refused or failed save writes nothing.
                Using objTrn As NpgsqlTransaction = objCon.BeginTransaction()
                    Dim drStatus As DataRow = FnStatus(objCon, objTrn, Keys)
                    If StrMode = "N" And Not drStatus Is Nothing Then Return FnReply("0", FnErrMsg("ALM002", FnLang, "", FnKeyText(Keys)))
                    ' Modes M, G, U, V, H and actions A and R need a stored record.
                    If drStatus Is Nothing And (InStr("MGUVH", StrMode) > 0 Or InStr("AR", StrAction) > 0) Then Return FnReply("0", FnErrMsg("ALM003", FnLang, "", FnKeyText(Keys)))
                    Dim StrStatus As String
                    Select Case StrAction
                        Case "F"
                            StrStatus = "Draft"
                        Case "C"
                            StrStatus = "Confirmed"
                        Case "E"
                            StrStatus = "Approved"
                        Case "P"
                            ' P keeps the stored status, or Draft for a record not yet stored.
                            StrStatus = If(drStatus Is Nothing, "Draft", drStatus("RecStatus"))
                        Case "A", "R"
                            ' drStatus cannot be Nothing here, because the check above returns for
                            ' A and R without a record; only a Confirmed record may be approved or
                            ' rejected.
                            If drStatus("RecStatus") <> "Confirmed" Then Return FnReply("0", FnErrMsg("ALM004", FnLang, "", FnKeyText(Keys), drStatus("RecStatus")))
                            StrStatus = If(StrAction = "A", "Approved", "Rejected")
                        Case Else
                            ' Any other letter is refused before anything is written.
                            Return FnReply("0", FnErrMsg("ALM005", FnLang, "", StrAction))
                    End Select
                    ' Modified status "Y": the record holds changes not yet approved (the pages then offer Delete).
                    Dim StrModStatus As String = If(StrStatus = "Approved", "N", "Y")
                    ' Values line up with StatusCols: status, modified status, user from evUsrId,
                    ' time from evDateTime.
                    Dim Status() As Object = {StrStatus, StrModStatus, FnEnt("evUsrId"), FnEnt("evDateTime")}
                    If InStr("AR", StrAction) > 0 Then
                        ' Only the status columns change. The four status values take @p0 to @p3,
                        ' so the keys start at @p4; with one key CatgId this gives "WHERE CatgId =
                        ' @p4".
                        FnExec(objCon, objTrn, "UPDATE " & FnStatusTable() & " SET RecStatus = @p0, ModifiedStatus = @p1, ModifiedBy = @p2, ModifiedDate = @p3 WHERE " & FnWhere(KeyCols, 4), Status.Concat(Keys).ToArray())
                    Else
                        ' Other actions rewrite the whole record from the DataSet: old head and
                        ' grid rows go, and then new ones are inserted. For a new record the
                        ' delete finds nothing.
                        FnRemove(objCon, objTrn, Keys)
                        FnStore(objCon, objTrn, Keys, Status)
                    End If
                    objTrn.Commit()
                    ' Status is re-read after the commit, so the page shows what was stored.
                    FnSetStatus(FnStatus(objCon, Nothing, Keys))
                    Return FnReply("-1", FnMsg("ALM010", FnLang, "Process", FnKeyText(Keys), StrStatus))
                End Using
            End Using
        End Function

        Public Function FnDeleteFrmDB(ByVal StrXml As String, ByVal AllowOverride As Boolean) As String()
            FnRead(StrXml)
            Dim Keys() As Object = FnKeys()
            If Keys Is Nothing Then Return FnReply("0", FnErrMsg("ALM001", FnLang, "", Join(KeyCols, ", ")))
            Using objCon As NpgsqlConnection = objDal.FnOpen()
                Using objTrn As NpgsqlTransaction = objCon.BeginTransaction()
                    ' The record must exist, but its status is not checked, so a record in any
                    ' status can be deleted.
                    If FnStatus(objCon, objTrn, Keys) Is Nothing Then Return FnReply("0", FnErrMsg("ALM003", FnLang, "", FnKeyText(Keys)))
                    FnRemove(objCon, objTrn, Keys)
                    objTrn.Commit()
                End Using
            End Using
            ' Status entities are cleared after the commit, so the page shows no status for the
            ' removed record.
            FnSetStatus(Nothing)
            Return FnReply("-1", FnMsg("ALM011", FnLang, "Process", FnKeyText(Keys)))
        End Function

        ' A control's event: the screen fills what follows from the value entered.
        Public Function FnCallFrmUIEvent(ByVal StrXml As String, ByVal CtlName As String, ByVal EventName As String, ByVal AllowOverride As Boolean) As String()
            FnRead(StrXml)
            Using objCon As NpgsqlConnection = objDal.FnOpen()
                ' A non-empty result is an ERRMSG returned as is with "0"; the base hook always
                ' returns "".
                Dim StrErr As String = FnUIEvent(objCon, CtlName, EventName)
                If StrErr <> "" Then Return FnReply("0", StrErr)
            End Using
            Return FnReply("-1", "<ERRMSG></ERRMSG>")
        End Function

        ' The items of a list (SYS_tListItem) as the XML of a DataSet: text, then value.
        Public Function FnRtnListItem(ByVal StrPurpose As String, ByVal StrXml As String) As String
            Dim dsList As New DataSet("LIST")
            ' This gives
            ' "<LIST><ITEM><ItemText>..</ItemText><ItemValue>..</ItemValue></ITEM>..</LIST>", in
            ' SeqNo order. StrXml is not used.
            dsList.Tables.Add(objDal.FnGetDataTable("SELECT ItemText AS ""ItemText"", ItemValue AS ""ItemValue"" FROM SYS_tListItem WHERE Purpose = @p0 ORDER BY SeqNo", StrPurpose))
            dsList.Tables(0).TableName = "ITEM"
            Return dsList.GetXml()
        End Function

#Region "Record"

        Protected Overridable Function FnStatusTable() As String
            ' Overridable, so a subclass can read status from another table than HeadTable.
            Return HeadTable
        End Function

        Protected Overridable Function FnStatus(ByVal objCon As NpgsqlConnection, ByVal objTrn As NpgsqlTransaction, ByVal Keys() As Object) As DataRow
            ' LIMIT 1 lets a table with several rows per key give one status row. objTrn is
            ' Nothing for reads made outside a transaction.
            Dim dtStatus As DataTable = clsTHEMEPROCBS.FnGetDataTable(objCon, objTrn, "SELECT RecStatus AS ""RecStatus"", ModifiedStatus AS ""ModifiedStatus"", ModifiedBy AS ""ModifiedBy"", ModifiedDate AS ""ModifiedDate"" FROM " & FnStatusTable() & " WHERE " & FnWhere(KeyCols, 0) & " LIMIT 1", Keys)
            If dtStatus.Rows.Count = 0 Then Return Nothing
            Return dtStatus.Rows(0)
        End Function

        Protected Overridable Sub FnLoad(ByVal objCon As NpgsqlConnection, ByVal Keys() As Object)
            ' Rows(0) relies on the callers having found the record through FnStatus first.
            Dim dtHead As DataTable = clsTHEMEPROCBS.FnGetDataTable(objCon, Nothing, "SELECT * FROM " & HeadTable & " WHERE " & FnWhere(KeyCols, 0), Keys)
            FnCopyRow(dtHead.Rows(0), HeadTable)
            If GridTable <> "" Then
                ' Grid rows come ordered by their first column. The key columns are dropped as
                ' SkipCols, and the status columns are always dropped.
                FnGridToDs(clsTHEMEPROCBS.FnGetDataTable(objCon, Nothing, "SELECT * FROM " & GridTable & " WHERE " & FnWhere(KeyCols, 0) & " ORDER BY 1", Keys), KeyCols)
            End If
        End Sub

        Protected Overridable Sub FnStore(ByVal objCon As NpgsqlConnection, ByVal objTrn As NpgsqlTransaction, ByVal Keys() As Object, ByVal Status() As Object)
            ' The head row comes from the DataSet table named HeadTable. Grid rows get Keys but no
            ' Status, so their status columns are left out of the INSERT.
            FnInsert(objCon, objTrn, HeadTable, dsFlds.Tables(HeadTable).Rows(0), Status)
            If GridTable <> "" Then
                For Each XRow As XmlNode In FnGridRows()
                    FnInsert(objCon, objTrn, GridTable, XRow, Nothing, Keys)
                Next
            End If
        End Sub

        Protected Overridable Sub FnRemove(ByVal objCon As NpgsqlConnection, ByVal objTrn As NpgsqlTransaction, ByVal Keys() As Object)
            ' Grid rows are deleted before the head row.
            If GridTable <> "" Then FnExec(objCon, objTrn, "DELETE FROM " & GridTable & " WHERE " & FnWhere(KeyCols, 0), Keys)
            FnExec(objCon, objTrn, "DELETE FROM " & HeadTable & " WHERE " & FnWhere(KeyCols, 0), Keys)
        End Sub

        Protected Overridable Function FnUIEvent(ByVal objCon As NpgsqlConnection, ByVal CtlName As String, ByVal EventName As String) As String
            Return ""
        End Function

        ' The key values from the head table of the DataSet; Nothing when one is empty.
        Protected Overridable Function FnKeys() As Object()
            Dim Keys(KeyCols.Length - 1) As Object
            For intCtr As Integer = 0 To KeyCols.Length - 1
                Keys(intCtr) = FnDsValue(HeadTable, KeyCols(intCtr))
                ' A key that is blank or missing in the DataSet ends the loop, and the callers
                ' then answer ALM001.
                If Keys(intCtr) = "" Then Return Nothing
            Next
            Return Keys
        End Function

        ' Inserts a row of Table from a DataRow or a grid row (XmlNode): each column of the
        ' table takes the value of the same name; the status columns take Status, and the key
        ' columns Keys where given.
        Protected Sub FnInsert(ByVal objCon As NpgsqlConnection, ByVal objTrn As NpgsqlTransaction, ByVal Table As String, ByVal Source As Object, ByVal Status() As Object, Optional ByVal Keys() As Object = Nothing)
            ' Columns are read from information_schema on each call, in table order. The name is
            ' lowered because PostgreSQL stores unquoted names in lower case, so "FAS_tGLCatgMst"
            ' is looked up as "fas_tglcatgmst".
            Dim dtCols As DataTable = clsTHEMEPROCBS.FnGetDataTable(objCon, objTrn, "SELECT column_name, data_type FROM information_schema.columns WHERE table_name = LOWER(@p0) ORDER BY ordinal_position", Table)
            Dim Names As New List(Of String)
            Dim Values As New List(Of Object)
            For Each drCol As DataRow In dtCols.Rows
                Dim StrCol As String = drCol(0)
                Dim Value As Object = Nothing
                Dim intKey As Integer = Array.FindIndex(KeyCols, Function(k) LCase(k) = StrCol)
                Dim intStatus As Integer = Array.IndexOf(StatusCols, StrCol)
                ' Order of precedence: status column, then key column (only when Keys is given),
                ' then the source's value. A column with none of these is inserted as NULL.
                If intStatus >= 0 Then
                    ' With no Status, the column is omitted and takes its table default.
                    If Status Is Nothing Then Continue For
                    Value = Status(intStatus)
                ElseIf intKey >= 0 And Not Keys Is Nothing Then
                    Value = Keys(intKey)
                ElseIf TypeOf Source Is DataRow Then
                    ' DataColumnCollection.Contains ignores case, so "catgid" finds a DataSet
                    ' column "CatgId".
                    If CType(Source, DataRow).Table.Columns.Contains(StrCol) Then Value = CType(Source, DataRow)(StrCol)
                ElseIf Not CType(Source, XmlNode).SelectSingleNode("*[translate(local-name(), 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz') = '" & StrCol & "']") Is Nothing Then
                    Value = CType(Source, XmlNode).SelectSingleNode("*[translate(local-name(), 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz') = '" & StrCol & "']").InnerText
                End If
                Names.Add(StrCol)
                Values.Add(FnDbValue(Value, drCol(1)))
            Next
            ' Placeholders follow Names in order; three columns give "@p0, @p1, @p2".
            Dim StrParams As String = String.Join(", ", Enumerable.Range(0, Names.Count).Select(Function(i) "@p" & i))
            FnExec(objCon, objTrn, "INSERT INTO " & Table & " (" & String.Join(", ", Names) & ") VALUES (" & StrParams & ")", Values.ToArray())
        End Sub

        Private Shared Function FnDbValue(ByVal Value As Object, ByVal StrType As String) As Object
            ' Text types keep "" as "". For other types a blank becomes NULL, integer goes through
            ' CInt and any other type through CDbl; for example, "12.5" becomes 12.5. "character
            ' varying" matches StartsWith("character").
            If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
            If StrType = "text" OrElse StrType.StartsWith("character") Then Return CStr(Value)
            If Trim(CStr(Value)) = "" Then Return DBNull.Value
            If StrType = "integer" Then Return CInt(Value)
            Return CDbl(Value)
        End Function

        Protected Shared Sub FnExec(ByVal objCon As NpgsqlConnection, ByVal objTrn As NpgsqlTransaction, ByVal StrSql As String, ByVal ParamArray Values() As Object)
            ' Values bind in order as @p0, @p1, ... in the SQL text.
            Using objCmd As NpgsqlCommand = clsTHEMEPROCBS.FnCommand(objCon, objTrn, StrSql, Values)
                objCmd.ExecuteNonQuery()
            End Using
        End Sub

        Protected Shared Function FnWhere(ByVal Cols() As String, ByVal intFirst As Integer) As String
            ' For example, {"CataID", "BrId"} with intFirst 0 gives "CataID = @p0 AND BrId = @p1",
            ' and with 4 gives "@p4" and "@p5".
            Return String.Join(" AND ", Cols.Select(Function(c, i) c & " = @p" & (intFirst + i)))
        End Function

        Private Function FnKeyText(ByVal Keys() As Object) As String
            ' For example, keys C1 and B2 read "C1 / B2" in messages.
            Return String.Join(" / ", Keys.Select(Function(k) CStr(k)))
        End Function

#End Region

#Region "Message"

        Private Sub FnRead(ByVal StrXml As String)
            Dim StrErr As String = ""
            objXmlMsg.FuncGetXMLString(StrXml, ColnEntVar, dsFlds, StrErr, StrXmlSchema)
        End Sub

        Private Function FnReply(ByVal StrStatus As String, ByVal StrErrMsg As String) As String()
            ' The message is rebuilt from the current entities and DataSet, so values set by
            ' FnSetEnt and FnSetDsValue reach the page, with StrErrMsg as its ERRMSG.
            Return New String() {StrStatus, objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)}
        End Function

        Protected Function FnLang() As String
            Return FnEnt("evUsrBrwLang")
        End Function

        Protected Function FnEnt(ByVal StrName As String) As String
            If Not ColnEntVar Is Nothing Then
                For Each ColnItem As Collection In ColnEntVar
                    ' The first entity whose NAME matches wins; no list or no match gives "".
                    If ColnItem("NAME") = StrName Then Return ColnItem("INNERTEXT")
                Next
            End If
            Return ""
        End Function

        Protected Sub FnSetEnt(ByVal StrName As String, ByVal StrValue As String)
            If ColnEntVar Is Nothing Then Exit Sub
            For Each ColnItem As Collection In ColnEntVar
                If ColnItem("NAME") = StrName Then
                    ' A Collection item cannot be replaced, so it is removed and added again under
                    ' the same key, placed before NAME. Every entity with that name is updated,
                    ' and an unknown name changes nothing.
                    ColnItem.Remove("INNERTEXT")
                    ColnItem.Add(StrValue, "INNERTEXT", Before:="NAME")
                End If
            Next
        End Sub

        Private Sub FnSetStatus(ByVal drStatus As DataRow)
            ' Nothing clears all four status entities.
            FnSetEnt("evRecStatus", If(drStatus Is Nothing, "", drStatus("RecStatus")))
            FnSetEnt("evRecModifiedStatus", If(drStatus Is Nothing, "", drStatus("ModifiedStatus")))
            FnSetEnt("evModifiedBy", If(drStatus Is Nothing, "", drStatus("ModifiedBy")))
            FnSetEnt("evModifiedDate", If(drStatus Is Nothing, "", drStatus("ModifiedDate")))
        End Sub

        Protected Function FnDsValue(ByVal StrTable As String, ByVal StrCol As String) As String
            If dsFlds Is Nothing OrElse Not dsFlds.Tables.Contains(StrTable) Then Return ""
            With dsFlds.Tables(StrTable)
                ' Only the first row is read; a missing table, column or row, or a DBNull value,
                ' gives "".
                If .Rows.Count = 0 OrElse Not .Columns.Contains(StrCol) OrElse IsDBNull(.Rows(0)(StrCol)) Then Return ""
                Return Trim(CStr(.Rows(0)(StrCol)))
            End With
        End Function

        Protected Sub FnSetDsValue(ByVal StrTable As String, ByVal StrCol As String, ByVal Value As Object)
            ' The table, column and first row are created as needed, and only row 0 is written;
            ' Nothing is stored as DBNull.
            If Not dsFlds.Tables.Contains(StrTable) Then dsFlds.Tables.Add(StrTable)
            With dsFlds.Tables(StrTable)
                If Not .Columns.Contains(StrCol) Then .Columns.Add(StrCol)
                If .Rows.Count = 0 Then .Rows.Add(.NewRow())
                .Rows(0)(StrCol) = If(Value Is Nothing, DBNull.Value, Value)
            End With
        End Sub

        ' Copies the columns of a stored row into the DataSet table of the same name.
        Protected Sub FnCopyRow(ByVal drSrc As DataRow, ByVal StrTable As String)
            For Each dcCol As DataColumn In drSrc.Table.Columns
                If Array.IndexOf(StatusCols, LCase(dcCol.ColumnName)) < 0 Then
                    ' Stored names come back lower case. The DataSet column is found without
                    ' regard to case and its own spelling is used, so "catgname" fills "CatgName".
                    ' Columns the page's table lacks are skipped.
                    If dsFlds.Tables(StrTable).Columns.Contains(dcCol.ColumnName) Then FnSetDsValue(StrTable, dsFlds.Tables(StrTable).Columns(dcCol.ColumnName).ColumnName, drSrc(dcCol))
                End If
            Next
        End Sub

        ' The grid's rows, from TBLCONTROL.<GridName>_GrdXml.
        Protected Function FnGridRows() As XmlNodeList
            Dim XDoc As New XmlDocument
            Dim StrGrid As String = FnDsValue("TBLCONTROL", GridName & "_GrdXml")
            ' With no grid value, the rows are an empty list.
            XDoc.LoadXml(If(StrGrid = "", "<GRID/>", StrGrid))
            Return XDoc.SelectNodes("GRID/ROW")
        End Function

        ' Stored rows into the grid: one ROW a row, with the columns that are not key or status.
        Protected Sub FnGridToDs(ByVal dtRows As DataTable, ByVal SkipCols() As String)
            Dim XDoc As New XmlDocument
            Dim XGrid As XmlNode = XDoc.AppendChild(XDoc.CreateElement("GRID"))
            Dim ColNames As New Dictionary(Of String, String)
            ' Element names already in the page's grid are mapped from lower case to their
            ' spelling, so reloaded rows keep the page's names; other names go through
            ' FnGridColName.
            For Each XCol As XmlNode In FnGridRows()
                For Each XChild As XmlNode In XCol.ChildNodes
                    ColNames(LCase(XChild.Name)) = XChild.Name
                Next
            Next
            For Each drRow As DataRow In dtRows.Rows
                Dim XRow As XmlNode = XGrid.AppendChild(XDoc.CreateElement("ROW"))
                For Each dcCol As DataColumn In dtRows.Columns
                    Dim StrCol As String = LCase(dcCol.ColumnName)
                    If Array.IndexOf(StatusCols, StrCol) < 0 And Not SkipCols.Any(Function(k) LCase(k) = StrCol) Then
                        ' DBNull becomes an empty element.
                        XRow.AppendChild(XDoc.CreateElement(If(ColNames.ContainsKey(StrCol), ColNames(StrCol), FnGridColName(StrCol)))).InnerText = If(IsDBNull(drRow(dcCol)), "", CStr(drRow(dcCol)))
                    End If
                Next
            Next
            ' The grid XML, its row count and an empty deleted-rows list are written back
            ' together.
            FnSetDsValue("TBLCONTROL", GridName & "_GrdXml", XDoc.OuterXml)
            FnSetDsValue("TBLCONTROL", GridName & "_GridRecCnt", dtRows.Rows.Count)
            FnSetDsValue("TBLCONTROL", GridName & "_DelRows", "")
        End Sub

        ' The name a stored column has in the grid (PostgreSQL keeps names in lower case).
        Protected Overridable Function FnGridColName(ByVal StrCol As String) As String
            ' By default the name stays in lower case.
            Return StrCol
        End Function

        ' An ERRMSG whose text is the message StrCode (SYS_tResource, type MSG) with Args, and
        ' whose marker (Validations, Process, BRExceptions) tells the page what to do.
        Public Shared Function FnErrMsg(ByVal StrCode As String, ByVal StrLang As String, ByVal StrMarker As String, ByVal ParamArray Args() As Object) As String
            If StrMarker = "" Then StrMarker = "Validations"
            Return FnMsg(StrCode, StrLang, StrMarker, Args)
        End Function

        Protected Shared Function FnMsg(ByVal StrCode As String, ByVal StrLang As String, ByVal StrMarker As String, ByVal ParamArray Args() As Object) As String
            Dim XDoc As New XmlDocument
            Dim XErr As XmlNode = XDoc.AppendChild(XDoc.CreateElement("ERRMSG"))
            ' The resource text is used as a format string, with Args filling {0}, {1}, ... in
            ' order.
            XErr.AppendChild(XDoc.CreateElement("MSGVALUE")).InnerText = String.Format(New StrManip().FNReadResource(StrCode, StrLang, "MSG"), Args)
            ' The marker is an empty element after MSGVALUE, for example
            ' "<ERRMSG><MSGVALUE>text</MSGVALUE><Validations /></ERRMSG>".
            XErr.AppendChild(XDoc.CreateElement(StrMarker))
            Return XDoc.OuterXml
        End Function

#End Region

    End Class

    ' GL categories and the GL heads linked to them (UL_CatgryGLHeadLink_Add).
    Public Class OM_CatgGLLink
        Inherits OMBase

        Public Sub New()
            HeadTable = "FAS_tGLCatgMst"
            KeyCols = New String() {"CatgId"}
            GridTable = "FAS_tGLCatgHeadLnk"
            GridName = "CatgHeadLnk"
        End Sub

        Protected Overrides Function FnGridColName(ByVal StrCol As String) As String
            ' glheadid is spelled back as GLHeadId; other names keep their lower case.
            Return If(StrCol = "glheadid", "GLHeadId", StrCol)
        End Function

    End Class

    ' Interest-rate time-bucket amounts of a category, branch, product and day
    ' (UL_IRTimeBucket_Add/View): one stored row per grid row, each with the record's key and status.
    Public Class OM_IRTimeALMBucket
        Inherits OMBase

        Public Sub New()
            ' Head and grid are the same table, so FnStatus reads the status from any one of the
            ' record's bucket rows.
            HeadTable = "ALM_tTimeBktData"
            KeyCols = New String() {"CataID", "BrId", "PrdId", "AsOnDate"}
            GridTable = "ALM_tTimeBktData"
            GridName = "GrdTimeBkt"
        End Sub

        Protected Overrides Sub FnLoad(ByVal objCon As NpgsqlConnection, ByVal Keys() As Object)
            ' There is no separate head row: the buckets are read joined to their category, and
            ' Rows(0) relies on FnStatus having found rows.
            Dim dtRows As DataTable = clsTHEMEPROCBS.FnGetDataTable(objCon, Nothing, "SELECT d.TimeBktID, d.Type, d.Amount, d.CatgPurpId, c.CatgName FROM ALM_tTimeBktData d LEFT JOIN FAS_tGLCatgMst c ON c.CatgId = d.CataID WHERE " & FnWhere(KeyCols.Select(Function(k) "d." & k).ToArray(), 0) & " ORDER BY d.TimeBktID", Keys)
            ' The first row's purpose id and category name go to the DataSet fields. Those columns
            ' are then removed, so the grid gets only the bucket, type and amount, since
            ' FnGridToDs skips the keys.
            FnSetDsValue("FAS_tGLCatgMst", "CatgPurpId", dtRows.Rows(0)("CatgPurpId"))
            FnSetDsValue(HeadTable, "DCataID", dtRows.Rows(0)("CatgName"))
            dtRows.Columns.Remove("CatgPurpId")
            dtRows.Columns.Remove("CatgName")
            FnGridToDs(dtRows, KeyCols)
        End Sub

        Protected Overrides Sub FnStore(ByVal objCon As NpgsqlConnection, ByVal objTrn As NpgsqlTransaction, ByVal Keys() As Object, ByVal Status() As Object)
            Dim XRows As XmlNodeList = FnGridRows()
            Dim StrPurp As String = FnDsValue("FAS_tGLCatgMst", "CatgPurpId")
            If XRows.Count = 0 Then
                ' No grid rows: the entry line of the DataSet is the one row.
                Dim XDoc As New XmlDocument
                XDoc.LoadXml("<ROW/>")
                ' The entry line's bucket, type and amount are copied by name from the head table.
                For Each StrCol As String In New String() {"TimeBktID", "Type", "Amount"}
                    XDoc.DocumentElement.AppendChild(XDoc.CreateElement(StrCol)).InnerText = FnDsValue(HeadTable, StrCol)
                Next
                XRows = XDoc.SelectNodes("ROW")
            End If
            For Each XRow As XmlNode In XRows
                ' A row without CatgPurpId takes the DataSet's value. Each row is stored with
                ' Status and Keys, so every bucket row carries the record's key and status.
                If XRow.SelectSingleNode("CatgPurpId") Is Nothing Then XRow.AppendChild(XRow.OwnerDocument.CreateElement("CatgPurpId")).InnerText = StrPurp
                FnInsert(objCon, objTrn, GridTable, XRow, Status, Keys)
            Next
        End Sub

        Protected Overrides Sub FnRemove(ByVal objCon As NpgsqlConnection, ByVal objTrn As NpgsqlTransaction, ByVal Keys() As Object)
            ' One delete covers head and grid, since they share the table.
            FnExec(objCon, objTrn, "DELETE FROM ALM_tTimeBktData WHERE " & FnWhere(KeyCols, 0), Keys)
        End Sub

        Protected Overrides Function FnGridColName(ByVal StrCol As String) As String
            ' The stored lower-case names are spelled back as the page's grid columns.
            Select Case StrCol
                Case "timebktid" : Return "TimeBktID"
                Case "type" : Return "Type"
                Case Else : Return "Amount"
            End Select
        End Function

        ' The category entered (TXTCataID) gives its name, or ERRMSG when there is no such category.
        Protected Overrides Function FnUIEvent(ByVal objCon As NpgsqlConnection, ByVal CtlName As String, ByVal EventName As String) As String
            ' The category is read from the DataSet, whatever CtlName is; a blank category returns
            ' no error and sets nothing.
            Dim StrCatg As String = FnDsValue(HeadTable, "CataID")
            If StrCatg = "" Then Return ""
            Dim dtCatg As DataTable = clsTHEMEPROCBS.FnGetDataTable(objCon, Nothing, "SELECT CatgName, CatgPurpId FROM FAS_tGLCatgMst WHERE CatgId = @p0", StrCatg)
            If dtCatg.Rows.Count = 0 Then Return FnErrMsg("ALM003", FnLang, "", StrCatg)
            ' Column 0 is CatgName, the first selected column.
            FnSetDsValue(HeadTable, "DCataID", dtCatg.Rows(0)(0))
            Return ""
        End Function

    End Class

End Namespace

Namespace THEMEPROCBS.ALM.OM

    ' Time bucket entities (UL_TimeBucketEnt_Add/View).
    Public Class OM_TimeBucketEnt
        Inherits OMBase

        Public Sub New()
            HeadTable = "ALM_tTimeBktEnt"
            ' No grid, so the base load, store and remove work on ALM_tTimeBktEnt alone.
            KeyCols = New String() {"TimeBktID"}
        End Sub

    End Class

End Namespace
