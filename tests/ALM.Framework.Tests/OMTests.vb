Imports THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage

' The OM classes as the pages call them: an entity collection and the page's DataSet go out
' through clsXMLMessage, the answer comes back through FuncGetXMLString. Needs the database
' of .ci/start.d/10-postgres.sh.
Public Class OMTests

    ''' <summary>
    ''' One serializer instance builds every request and parses every answer in a test, through
    ''' FnAction and the round-trip test.
    ''' </summary>
    Private objXmlMsg As New clsXMLMessage
    ''' <summary>
    ''' Each entry is a Collection keyed "NAME" and "INNERTEXT". FuncGetXMLString overwrites the
    ''' values with those in the OM's answer, so asserts read what the OM returned.
    ''' </summary>
    Private ColnEntVar() As Collection
    ''' <summary>
    ''' Rebuilt by each test before use. FnAction sends it to the OM and reads the answer's rows
    ''' back into it.
    ''' </summary>
    Private dsFlds As DataSet
    ''' <summary>
    ''' Holds the ERRMSG block of the last answer. Tests check its text after an action returns "0".
    ''' </summary>
    Private StrRtnErrMsg As String

    ' The 24 entity values of procInitEntVar, for the seeded user.
    Private Sub ProcInitEntVar(ByVal StrMnuId As String)
        ' The order of these names fixes each entry's index. The round-trip test expects 24
        ' entries with evOprtnTag at index 6.
        Dim Names() As String = {"evUsrId", "evJobRole", "evLogDt", "evLogTime", "evMnuId", "evScrId", "evOprtnTag", "evRecStatus", "evTaskName", "evBrId", "evBrName", "evBusnsDt", "evBrCyId", "evBrDefLangId", "evAccessRights", "evDateTime", "evUsrBrwLang", "evGenUniqueID", "evOMSplValue", "evOMSessionValue", "evCmpName", "evRecModifiedStatus", "evModifiedBy", "evModifiedDate"}
        ' ReDim discards the previous array, so each call starts from fresh entries.
        ReDim ColnEntVar(Names.Length - 1)
        For intCtr As Integer = 0 To Names.Length - 1
            ColnEntVar(intCtr) = New Collection
            ' Every value starts empty. A key can appear only once per Collection, which is why
            ' FnChangeColValues removes the old value before adding the new one.
            ColnEntVar(intCtr).Add("", "INNERTEXT")
            ColnEntVar(intCtr).Add(Names(intCtr), "NAME")
        Next
        ' Only these five values are set. The others stay "" until an answer fills them.
        FnChangeColValues("evUsrId", "almuser")
        FnChangeColValues("evJobRole", "ALMUSER")
        FnChangeColValues("evMnuId", StrMnuId)
        FnChangeColValues("evUsrBrwLang", "EN")
        ' The date is formatted with Global_asax.DateFormat, followed by two spaces and the time
        ' of day.
        FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
    End Sub

    ''' <summary>
    ''' A Collection item cannot be replaced in place, so the value is removed and re-added under
    ''' the same key. An unknown name changes nothing.
    ''' </summary>
    Private Sub FnChangeColValues(ByVal StrName As String, ByVal StrValue As String)
        For Each ColnItem As Collection In ColnEntVar
            If ColnItem("NAME") = StrName Then
                ColnItem.Remove("INNERTEXT")
                ColnItem.Add(StrValue, "INNERTEXT")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the value of the first entry whose name matches, or Nothing when none does.
    ''' </summary>
    Private Function FnRtnColValue(ByVal StrName As String) As String
        For Each ColnItem As Collection In ColnEntVar
            If ColnItem("NAME") = StrName Then Return ColnItem("INNERTEXT")
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A column spec with any ":" suffix becomes Double, and one without becomes String. So
    ''' "SeqNo:D" gives a Double column and "Purpose" a String one. The table is added to the
    ''' current dsFlds, which must already exist.
    ''' </summary>
    Private Function FnTable(ByVal StrName As String, ByVal ParamArray Cols() As String) As DataTable
        Dim dtNew As DataTable = dsFlds.Tables.Add(StrName)
        For Each StrCol As String In Cols
            Dim Parts() As String = Split(StrCol, ":")
            dtNew.Columns.Add(Parts(0), If(Parts.Length > 1, GetType(Double), GetType(String)))
        Next
        ' One empty row is added so callers can write to Rows(0) at once. Columns left unset stay
        ' DBNull.
        dtNew.Rows.Add(dtNew.NewRow())
        Return dtNew
    End Function

    ' The DataSet "DETAIL" of UL_TimeBucketEnt_Add.
    Private Function FnTimeBucketPage(ByVal StrId As String) As OMBase
        ' Resets every entity value, so each page starts with menu ALM01 and an empty record
        ' status.
        ProcInitEntVar("ALM01")
        dsFlds = New DataSet("DETAIL")
        With FnTable("ALM_tTimeBktEnt", "TimeBktID", "Purpose", "LowerLmtYrs:D", "UpperLmtYrs:D", "LowerLmtMns:D", "UpperLmtMns:D", "LowerLmtDays:D", "UpperLmtDays:D", "Description", "SeqNo:D").Rows(0)
            .Item("TimeBktID") = StrId
            .Item("Purpose") = "IRS"
            .Item("UpperLmtMns") = 6
            ' The description is stored encoded, and the fetch assertion decodes it again.
            .Item("Description") = New Encoder().Encode("Up to six months")
            .Item("SeqNo") = 3
        End With
        FnTable("TBLCONTROL", "OprBrID")
        Dim objOMan As New THEMEPROCBS.ALM.OM.OM_TimeBucketEnt
        ' The schema is taken after every table is added, so the OM sees all of them.
        objOMan.ScrXmlSchema = dsFlds.GetXmlSchema
        Return objOMan
    End Function

    ' A toolbar action: sets evOprtnTag, calls the OM and reads its answer back as the pages do.
    Private Function FnAction(ByVal objOMan As OMBase, ByVal StrTag As String) As String
        ' The last letter of the tag picks the OM call. "NF", "GC", "UA" and "MC" save, "D"
        ' deletes, and "V", "N" and "U" fetch.
        FnChangeColValues("evOprtnTag", StrTag)
        Dim StrRes() As String
        Select Case Right(StrTag, 1)
            Case "F", "C", "A", "R", "E", "P"
                StrRes = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, "<ERRMSG></ERRMSG>"), False)
            Case "D"
                StrRes = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, "<ERRMSG></ERRMSG>"), False)
            Case Else
                StrRes = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, "<ERRMSG></ERRMSG>"), False)
        End Select
        ' StrRes(1) is the answer XML. It is read back into the same collection and DataSet, using
        ' dsFlds' current schema.
        objXmlMsg.FuncGetXMLString(StrRes(1), ColnEntVar, dsFlds, StrRtnErrMsg, dsFlds.GetXmlSchema)
        ' StrRes(0) is the status: "-1" on success, "0" on rejection.
        Return StrRes(0)
    End Function

    <Fact>
    Public Sub TimeBucketIsDraftedConfirmedApprovedFetchedAndDeleted()
        ' A key made from ticks keeps repeated runs clear of records stored earlier.
        Dim StrId As String = "T" & Now.Ticks Mod 100000000
        Dim objOMan As OMBase = FnTimeBucketPage(StrId)

        Assert.Equal("-1", FnAction(objOMan, "NF"))
        Assert.Equal("Draft", FnRtnColValue("evRecStatus"))
        Assert.Equal("Y", FnRtnColValue("evRecModifiedStatus"))
        Assert.Equal("almuser", FnRtnColValue("evModifiedBy"))

        ' "GC" takes the save path and moves the draft to Confirmed.
        Assert.Equal("-1", FnAction(objOMan, "GC"))
        Assert.Equal("Confirmed", FnRtnColValue("evRecStatus"))

        ' Approval also resets the modified status from "Y" to "N".
        Assert.Equal("-1", FnAction(objOMan, "UA"))
        Assert.Equal("Approved", FnRtnColValue("evRecStatus"))
        Assert.Equal("N", FnRtnColValue("evRecModifiedStatus"))

        ' A fetch fills the page's DataSet from the stored record.
        dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)("Description") = DBNull.Value
        ' These values are blanked so the next asserts prove that the fetch restored them from the
        ' stored record.
        dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)("UpperLmtMns") = DBNull.Value
        Assert.Equal("-1", FnAction(objOMan, "V"))
        Assert.Equal("Approved", FnRtnColValue("evRecStatus"))
        ' The value comes back as 6.0 because the column was created as Double.
        Assert.Equal(6.0, dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)("UpperLmtMns"))
        Assert.Equal("Up to six months", New Encoder().Decode(dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)("Description")))

        ' Changing an approved record makes it a modified draft again.
        Assert.Equal("-1", FnAction(objOMan, "MF"))
        Assert.Equal("Draft", FnRtnColValue("evRecStatus"))
        Assert.Equal("Y", FnRtnColValue("evRecModifiedStatus"))

        ' After the delete, the record status is empty and a later fetch is rejected.
        Assert.Equal("-1", FnAction(objOMan, "D"))
        Assert.Equal("", FnRtnColValue("evRecStatus"))
        Assert.Equal("0", FnAction(objOMan, "V"))
        Assert.Contains("does not exist", StrRtnErrMsg)
    End Sub

    <Fact>
    Public Sub MissingOrDuplicateKeyOrWrongStatusIsAnsweredWithErrMsg()
        ' An empty key is refused before anything is stored.
        Dim objOMan As OMBase = FnTimeBucketPage("")
        Assert.Equal("0", FnAction(objOMan, "NF"))
        Assert.Contains("<MSGVALUE>Enter TimeBktID.</MSGVALUE><Validations />", StrRtnErrMsg)

        ' The "D" prefix keeps this key apart from the first test's "T" keys.
        objOMan = FnTimeBucketPage("D" & Now.Ticks Mod 100000000)
        Assert.Equal("-1", FnAction(objOMan, "NF"))
        ' Saving the same key a second time is refused.
        Assert.Equal("0", FnAction(objOMan, "NF"))
        Assert.Contains("already exists", StrRtnErrMsg)
        ' "N" ends in N, so it takes the fetch path, yet it is also refused for an existing key.
        Assert.Equal("0", FnAction(objOMan, "N"))
        Assert.Contains("already exists", StrRtnErrMsg)
        ' Only a confirmed record can be approved or fetched as unauthorised.
        Assert.Equal("0", FnAction(objOMan, "UA"))
        Assert.Contains("is Draft", StrRtnErrMsg)
        ' "U" takes the fetch path and is refused while the record is still a draft.
        Assert.Equal("0", FnAction(objOMan, "U"))
        ' Deleting the record leaves no leftover data for later runs.
        Assert.Equal("-1", FnAction(objOMan, "D"))

        objOMan = FnTimeBucketPage("NO-SUCH")
        ' Modifying a key that was never stored is refused, and so is deleting it.
        Assert.Equal("0", FnAction(objOMan, "MC"))
        Assert.Contains("does not exist", StrRtnErrMsg)
        Assert.Equal("0", FnAction(objOMan, "D"))
    End Sub

    <Fact>
    Public Sub IRTimeBucketRecordWithGridRowsIsSavedAndReadBack()
        ' A tick-based string is used as AsOnDate so each run stores a distinct record.
        Dim StrDay As String = CStr(Now.Ticks Mod 100000000)
        ProcInitEntVar("ALM03")
        dsFlds = New DataSet("DETAIL")
        FnTable("FAS_tGLCatgMst", "CatgPurpId").Rows(0)("CatgPurpId") = "IRS"
        With FnTable("ALM_tTimeBktData", "DCataID", "CataID", "DBrId", "BrId", "DPrdId", "PrdId", "AsOnDate", "DTimeBktID", "TimeBktID", "Type", "Amount:D").Rows(0)
            .Item("CataID") = "CAT01"
            .Item("BrId") = "001"
            .Item("PrdId") = "P01"
            .Item("AsOnDate") = StrDay
        End With
        ' FnTable makes only String or Double columns, so the Integer record count column is added
        ' separately.
        Dim dtCtl As DataTable = FnTable("TBLCONTROL", "oprtnBranch", "MnuID", "GrdTimeBkt_GrdXml", "GrdTimeBkt_TotXml", "GrdTimeBkt_DelRows")
        dtCtl.Columns.Add("GrdTimeBkt_GridRecCnt", GetType(Integer))
        Dim StrGrid As String = "<GRID><ROW><TimeBktID>TB01</TimeBktID><Type>RSA</Type><Amount>1500.5</Amount></ROW><ROW><TimeBktID>TB02</TimeBktID><Type>RSL</Type><Amount>200</Amount></ROW></GRID>"
        dtCtl.Rows(0)("GrdTimeBkt_GrdXml") = StrGrid
        Dim objOMan As New OM_IRTimeALMBucket
        ' The schema is taken after the Integer column is added, so the answer keeps that type.
        objOMan.ScrXmlSchema = dsFlds.GetXmlSchema

        ' "NC" saves and confirms in one step, and the grid XML comes back unchanged.
        Assert.Equal("-1", FnAction(objOMan, "NC"))
        Assert.Equal("Confirmed", FnRtnColValue("evRecStatus"))
        Assert.Equal(StrGrid, dsFlds.Tables("TBLCONTROL").Rows(0)("GrdTimeBkt_GrdXml"))

        dtCtl = dsFlds.Tables("TBLCONTROL")
        ' The grid XML and the purpose are blanked so the "U" fetch must refill both.
        dtCtl.Rows(0)("GrdTimeBkt_GrdXml") = DBNull.Value
        dsFlds.Tables("FAS_tGLCatgMst").Rows(0)("CatgPurpId") = DBNull.Value
        Assert.Equal("-1", FnAction(objOMan, "U"))
        Assert.Equal("IRS", dsFlds.Tables("FAS_tGLCatgMst").Rows(0)("CatgPurpId"))
        ' DCataID is filled from the stored category for CAT01, not from anything sent.
        Assert.Equal("Cash and Balances", dsFlds.Tables("ALM_tTimeBktData").Rows(0)("DCataID"))
        ' The count of 2 matches the two ROW elements in the grid XML.
        Assert.Equal(2, dsFlds.Tables("TBLCONTROL").Rows(0)("GrdTimeBkt_GridRecCnt"))
        Assert.Equal(StrGrid, dsFlds.Tables("TBLCONTROL").Rows(0)("GrdTimeBkt_GrdXml"))

        Assert.Equal("-1", FnAction(objOMan, "D"))
    End Sub

    <Fact>
    Public Sub XmlMessageCarriesTheCollectionTheDataSetAndErrMsg()
        ProcInitEntVar("ALM01")
        ' The tag is set directly and no OM is called, so only the XML round trip is exercised.
        FnChangeColValues("evOprtnTag", "NF")
        dsFlds = New DataSet("DETAIL")
        With FnTable("ALM_tTimeBktEnt", "TimeBktID", "Description", "SeqNo:D").Rows(0)
            ' The key holds XML special characters, which must survive escaping and parsing.
            .Item("TimeBktID") = "A<&>"
            .Item("SeqNo") = 2.5
        End With
        Dim StrSchema As String = dsFlds.GetXmlSchema
        Dim StrXml As String = objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, "<ERRMSG><MSGVALUE>x</MSGVALUE><Process/></ERRMSG>")

        ' These outputs start as Nothing. The five-argument form creates them from the XML and the
        ' schema.
        Dim ColnBack() As Collection = Nothing
        Dim dsBack As DataSet = Nothing
        Dim StrErr As String = Nothing
        objXmlMsg.FuncGetXMLString(StrXml, ColnBack, dsBack, StrErr, StrSchema)
        Assert.Equal(24, ColnBack.Length)
        Assert.Equal("evOprtnTag", ColnBack(6)("NAME"))
        Assert.Equal("NF", ColnBack(6)("INNERTEXT"))
        Assert.Equal("A<&>", dsBack.Tables("ALM_tTimeBktEnt").Rows(0)("TimeBktID"))
        Assert.Equal(2.5, dsBack.Tables("ALM_tTimeBktEnt").Rows(0)("SeqNo"))
        ' An unset column comes back as DBNull, not as an empty string.
        Assert.True(IsDBNull(dsBack.Tables("ALM_tTimeBktEnt").Rows(0)("Description")))
        ' The empty Process element is returned in self-closed form with a space.
        Assert.Equal("<ERRMSG><MSGVALUE>x</MSGVALUE><Process /></ERRMSG>", StrErr)

        ' The 4-argument form reads the rows into the DataSet that is passed.
        dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)("TimeBktID") = "changed"
        objXmlMsg.FuncGetXMLString(StrXml, ColnBack, dsFlds, StrErr)
        ' The row count stays 1, so reading replaces the row instead of appending a new one.
        Assert.Equal(1, dsFlds.Tables("ALM_tTimeBktEnt").Rows.Count)
        Assert.Equal("A<&>", dsFlds.Tables("ALM_tTimeBktEnt").Rows(0)("TimeBktID"))
    End Sub

    <Fact>
    Public Sub MenuRightsListsAndCaptionsComeFromTheDatabase()
        Dim objSecurity As New THEMEPROCBS.SAM.ClsSecurity
        ' Element 0 of the result is "-1" when the user and role may open the menu. For guest it
        ' is "0", with the message in element 1.
        Assert.Equal("-1", objSecurity.FuncisMnuValid("u1", "almuser", "ALM03", "", "001", "ALMUSER", "<ERRMSG></ERRMSG>")(0))
        Dim StrRes() As String = objSecurity.FuncisMnuValid("u1", "guest", "ALM03", "", "001", "GUEST", "<ERRMSG></ERRMSG>")
        Assert.Equal("0", StrRes(0))
        Assert.Contains("no rights to the menu ALM03", StrRes(1))

        ' The list items for "ALMBkt" are converted to a DataSet, and the second column of the
        ' first row holds the purpose.
        Dim dsList As DataSet = New StrManip().FnXMLToDS(New OM_IRTimeALMBucket().FnRtnListItem("ALMBkt", ""), "")
        Assert.Equal("IRS", dsList.Tables(0).Rows(0)(1))
        ' The key has the menu-plus-"_"-plus-field form that the pages use for captions.
        Assert.Equal("Category Data Entry", New StrManip().FNReadResource("ALM03_PGCaption", "EN", "CAPTION"))
        Assert.Equal("ALM", New OM_MainPage().FnGetUpMenuDetl("", "ALM03", "almuser", "ALMUSER").Tables(0).Rows(0)("MId"))
    End Sub

End Class
