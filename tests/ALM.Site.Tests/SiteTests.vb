Imports Xunit

' The ALM site as a browser works it, against the site that 001_ALM/host/start.sh starts.
Public Class SiteTests

    Private Const TBA As String = "/UL_TimeBucketEnt_Add.aspx?ACR=TBA&MID=ALM01&SCR=ALMTB&MPT=ALM/TBEntity"
    Private Const TBV As String = "/UL_TimeBucketEnt_View.aspx?ACR=TBV&MID=ALM02&SCR=ALMTB&MPT=ALM/TBView"
    Private Const IRA As String = "/UL_IRTimeBucket_Add.aspx?ACR=IRA&MID=ALM03&SCR=ALMIR&MPT=ALM/IRBucket"
    Private Const IRV As String = "/UL_IRTimeBucket_View.aspx?ACR=IRV&MID=ALM04&SCR=ALMIR&MPT=ALM/IRView"
    Private Const CGL As String = "/UL_CatgryGLHeadLink_Add.aspx?ACR=CGL&MID=ALM05&SCR=FASCG&MPT=ALM/GLCatg"

    ''' <summary>
    ''' Makes a key unlikely to match a record from an earlier run. The result is the prefix plus
    ''' the first 8 hex digits of a new GUID in upper case, so NewKey("T") gives something like
    ''' "T3F2A9C1B".
    ''' </summary>
    Private Shared Function NewKey(ByVal StrPrefix As String) As String
        Return StrPrefix & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
    End Function

    ''' <summary>
    ''' Each test signs in on a new Browser, so each has its own cookie container and session, and
    ''' no test sees another's state.
    ''' </summary>
    Private Shared Function SignedIn() As Browser
        Dim objBrowser As New Browser
        objBrowser.SignIn("almuser", "alm123")
        Return objBrowser
    End Function

    <Fact>
    Public Sub RequestWithoutSessionLandsOnTheLoginPage()
        Dim objBrowser As New Browser

        ' Without a session the site does not send an HTTP redirect. It answers with a page whose
        ' script calls FnLinkUp, so the test reads that target with LinkUp and follows it with
        ' Get.
        objBrowser.Get(TBA)
        Assert.Equal("/UI_login.aspx", objBrowser.LinkUp())
        objBrowser.Get(objBrowser.LinkUp())

        Assert.NotNull(objBrowser.Field("TXTUsrId"))
    End Sub

    <Fact>
    Public Sub SignInOpensTheMenuOfTheFiveScreensAndAWrongPasswordDoesNot()
        Dim objBrowser As New Browser

        ' A wrong password leaves the browser on the login page. Url is the final request URI, so
        ' this holds even if the site redirected.
        objBrowser.SignIn("almuser", "wrong")
        Assert.Contains("UI_login.aspx", objBrowser.Url)
        Assert.Contains("not valid", objBrowser.Html)

        objBrowser.SignIn("almuser", "alm123")
        Assert.Contains("UI_MainMenu.aspx", objBrowser.Url)
        For Each StrPage As String In {"UL_TimeBucketEnt_Add", "UL_TimeBucketEnt_View", "UL_IRTimeBucket_Add", "UL_IRTimeBucket_View", "UL_CatgryGLHeadLink_Add"}
            Assert.Contains("/" & StrPage & ".aspx?ACR=", objBrowser.Html)
        Next
    End Sub

    <Fact>
    Public Sub TimeBucketIsDraftedConfirmedApprovedAndFoundOnTheViewPage()
        Dim StrKey As String = NewKey("T")
        Dim objBrowser As Browser = SignedIn()
        objBrowser.Get(TBA)

        ' Answer returns Nothing only when the page shows no FnDispMsg box. This proves that
        ' entering a new key raised no error before the save.
        objBrowser.Toolbar("N", "TXTTimeBktID", StrKey)
        Assert.Null(objBrowser.Answer())
        objBrowser.Toolbar("F", "CBOPurpose", "IRS", "TTNLowerLmtMns", "3", "TTNUpperLmtMns", "6", "MULDescription", "Three to six months", "TTNSeqNo", "7")
        Assert.Contains("Draft", objBrowser.Answer())
        Assert.Equal("Draft", objBrowser.Cell("sbRecStatus"))
        ' After Z, the key has to be given again with M before confirm and approve can act on the
        ' record.
        objBrowser.Toolbar("Z")
        objBrowser.Toolbar("M", "TXTTimeBktID", StrKey)
        objBrowser.Toolbar("C")
        Assert.Contains("Confirmed", objBrowser.Answer())
        objBrowser.Toolbar("A")
        Assert.Contains("Approved", objBrowser.Answer())
        Assert.Equal("Approved", objBrowser.Cell("sbRecStatus"))

        objBrowser.Get(TBV)
        ' Message is used here instead of Answer: it only reads the page and posts nothing. Shown
        ' is needed because the view page's fields may be disabled, and Field would leave disabled
        ' fields out.
        objBrowser.Toolbar("V", "TXTTimeBktID", StrKey)
        Assert.Null(objBrowser.Message())
        Assert.Equal("Approved", objBrowser.Cell("sbRecStatus"))
        Assert.Equal("6", objBrowser.Shown("VLBUpperLmtMns"))
        Assert.Equal("Three to six months", objBrowser.Shown("MULDescription"))
    End Sub

    <Fact>
    Public Sub AmountsOfTwoBucketsSavedInTheGridShowOnTheViewPage()
        Dim StrPrd As String = NewKey("P")
        Dim objBrowser As Browser = SignedIn()
        ' The name/value pairs are kept in one array so the add page and the view page get the
        ' same keys. An array passed to a ParamArray is used as it stands.
        Dim StrKeys() As String = {"CBOCatgPurpId", "IRS", "TXTCataID", "CAT01", "TXTBrId", "001", "TXTPrdId", StrPrd, "TXTAsOnDate", "15/12/2026"}
        objBrowser.Get(IRA)

        objBrowser.Toolbar("N", StrKeys)
        Assert.Null(objBrowser.Answer())
        ' The grid is posted as one field holding XML rows. GridCells gives the td texts in page
        ' order, so two rows of three columns come back as six strings.
        objBrowser.Toolbar("F", "GRDGrdTimeBkt", "<GRID><ROW><TimeBktID>TB01</TimeBktID><Type>RSA</Type><Amount>1500</Amount></ROW>" &
            "<ROW><TimeBktID>TB02</TimeBktID><Type>RSL</Type><Amount>2500.5</Amount></ROW></GRID>")
        Assert.Contains("Draft", objBrowser.Answer())
        objBrowser.Toolbar("Z")
        ' This checks that Z empties the key fields.
        Assert.Equal("", objBrowser.Shown("TXTBrId"))

        objBrowser.Get(IRV)
        objBrowser.Toolbar("V", StrKeys)
        Assert.Null(objBrowser.Message())
        Assert.Equal({"TB01", "RSA", "1500", "TB02", "RSL", "2500.5"}, objBrowser.GridCells("GRDGrdTimeBkt"))
        ' The view page shows a description for CAT01 that was never posted, so it is looked up
        ' from the key.
        Assert.Equal("Cash and Balances", objBrowser.Shown("DTXTCataID"))
    End Sub

    <Fact>
    Public Sub CategoryIsLinkedToAGLHead()
        Dim StrKey As String = NewKey("C")
        Dim objBrowser As Browser = SignedIn()
        objBrowser.Get(CGL)

        objBrowser.Toolbar("N", "CBOPurpType", "A", "TXTCatgId", StrKey)
        Assert.Null(objBrowser.Answer())
        objBrowser.Toolbar("F", "TXTCatgName", "Investments", "TXTCatgPurpId", "IRS", "TXTPrdId", "P04", "TXTType", "RSA", "TXTSeqNo", "4",
            "GRDCatgHeadLnk", "<GRID><ROW><GLHeadId>GL1001</GLHeadId></ROW></GRID>")
        Assert.Contains("Draft", objBrowser.Answer())

        objBrowser.Toolbar("Z")
        objBrowser.Toolbar("M", "CBOPurpType", "A", "TXTCatgId", StrKey)
        Assert.Null(objBrowser.Message())
        Assert.Equal("Investments", objBrowser.Shown("TXTCatgName"))
        Assert.Equal({"GL1001"}, objBrowser.GridCells("GRDCatgHeadLnk"))

        objBrowser.Toolbar("Z")
        ' The apostrophe in the key has to survive the message's script literal. Message undoes
        ' the backslash escape with Regex.Unescape before it reads MSGVALUE.
        objBrowser.Toolbar("M", "CBOPurpType", "A", "TXTCatgId", "O'" & StrKey)
        Assert.Equal("The record O'" & StrKey & " does not exist.", objBrowser.Message())

        objBrowser.Toolbar("Z")
        ' Url must name the view page, so V on the add page ends on a different page from the one
        ' it posted to.
        objBrowser.Toolbar("V", "CBOPurpType", "A", "TXTCatgId", StrKey)
        Assert.Contains("/UL_CatgryGLHeadLink_View.aspx", objBrowser.Url)
        Assert.Equal({"GL1001"}, objBrowser.GridCells("GRDCatgHeadLnk"))
    End Sub

    <Fact>
    Public Sub GetItOpensTheViewPageOnItsKeyCloseLeadsToTheMenuAndAnErrorToTheErrorPage()
        Dim objBrowser As Browser = SignedIn()

        objBrowser.Get(IRA)
        ' The GetIt value is a screen code and its key fields joined by "~". Here it opens the
        ' time bucket view on TB02.
        objBrowser.Post("btnGetIt", "txtGetIt", "tbv~TB02")
        Assert.Contains("/UL_TimeBucketEnt_View.aspx", objBrowser.Url)
        Assert.Equal("One to three months", objBrowser.Shown("MULDescription"))

        ' A category purpose that is not in the list: the view page's own Catch sends the error on.
        objBrowser.Get(IRA)
        objBrowser.Post("btnGetIt", "txtGetIt", "irv~XYZ~CAT01")
        ' Take throws on a status of 500 or more. For this assert to be reached, the error page
        ' has to come back with a lower status.
        Assert.Contains("/Includes/TTErrPage.aspx", objBrowser.Url)
        Assert.Contains("Error 91: Object reference not set", objBrowser.Html)

        objBrowser.Get(IRA)
        ' Only the target is posted; every other field is sent as the page holds it.
        objBrowser.Post("BtnClose")
        Assert.Equal("/UI_MainMenu.aspx", objBrowser.LinkUp())
    End Sub

    <Fact>
    Public Sub SaveWithTheKeyLeftEmptyShowsTheMessageFromERRMSG()
        Dim objBrowser As Browser = SignedIn()
        objBrowser.Get(TBA)

        objBrowser.Toolbar("N", "TXTTimeBktID", "")

        ' The empty key is refused before anything is saved, and the text of the box comes from
        ' ERRMSG.
        Assert.Equal("Enter TimeBktID.", objBrowser.Message())
    End Sub

End Class
