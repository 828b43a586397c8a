Imports WELNONO.DAL_WELNONO

''' <summary>The cash-opening screen (menu HM6) as tellers use it, through the served site.</summary>
Public Class CashOpeningTests

    ''' <summary>
    ''' Checks the first page MAKER1 gets: the date and branch labels, a cashier list holding C20,
    ''' and the currency list in exact order with a blank first entry. A sign-in as AUDIT1 gets the
    ''' no-right validation instead of the screen.
    ''' </summary>
    <Fact>
    Public Sub OpensWithDefaultsAndListsAndRefusesARoleWithoutTheRight()
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        Assert.Equal("15-Dec-2026", site.FieldValue("LBLBusnDt"))
        Assert.Equal("BR01", site.FieldValue("LBLBrID"))
        Assert.Contains("C20", site.SelectOptions("CBOCshrID"))
        ' Assert.Equal on arrays compares element by element, so an extra, missing or reordered
        ' currency fails.
        Assert.Equal({"", "INR", "USD"}, site.SelectOptions("CBOCyID").ToArray)
        ' Message returns the text passed to the page's FnDispMsg call, which carries tagged parts
        ' such as Validations and Process.
        Assert.Contains("<Validations>You have no right", Message(Open("AUDIT1", OpeningUrl).LastHtml))
    End Sub

    <Fact>
    Public Sub ConfirmsAnOpeningWithTwoRowsAndCountedNotes()
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        ' The rows give TxnAmounts of 1000+500=1500 and 100+10=110, so 1610 in all. The counts
        ' 500×3 + 100×1 + 10×1 also make 1610, which is why the confirm passes.
        Dim f = Enter(site, "TTBCSHOpening", "C03", "INR", BoRows("INR", "Opening", OpnHeads, 1000, 500, 100, 10), Counts("INR", 500, 3, 100, 1, 10, 1))
        ' The currency change posts back with CBOCyID as the event target, and the page then fills
        ' the account from the currency.
        Assert.Equal("VLT-INR", site.FieldValue("TXTAcctID"))
        Dim Html As String = Toolbar(site, "C", f)
        Assert.Contains("confirmed and waits for authorisation", Message(Html))
        ' SavedId takes the number that follows "Record" in the Process part of the message.
        Dim Id As Integer = SavedId(Html)
        ' Status appends the checker id to the status letter, so a plain U means no checker yet.
        Assert.Equal("U", Status(Id))
        Assert.Equal(1610D, CDec(clsWELNONO.FnExecute("select sum(amount) from csh_tinstldgrdet where insgrpid = @p0", Id)))
        Assert.Equal(1610D, CDec(clsWELNONO.FnExecute("select sum(denom * cnt) from csh_tinstldgrdenom where insgrpid = @p0", Id)))
        ' After Add, both hidden XML fields must come back empty so the earlier rows and counts
        ' cannot be posted again.
        Toolbar(site, "N")
        Assert.Equal("", site.FieldValue("TTBCSHOpening$HdnXML"))
        Assert.Equal("", site.FieldValue("DENCSHDenmDetl$HdnDenomXml"))
        ' Blanking the cashier and confirming gives a mandatory-field validation rather than a
        ' save.
        Assert.Contains("<Validations>Cashier ID is mandatory</Validations>", Message(Toolbar(site, "C", New Dictionary(Of String, String) From {{"CBOCshrID", ""}})))
    End Sub

    <Fact>
    Public Sub DraftIsFetchedBackAndConfirmed()
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        Dim f = Enter(site, "TTBCSHOpening", "C04", "USD", BoRows("USD", "Opening", OpnHeads, 100, 20), Counts("USD", 100, 1, 20, 1))
        Dim Html As String = Toolbar(site, "F", f)
        Assert.Contains("saved as draft", Message(Html))
        Dim Id As Integer = SavedId(Html)
        Assert.Equal("D", Status(Id))
        ' The save leaves a message box open; it is answered with OK before the record is picked.
        Answer(site, "OK")
        Pick(site, "G", Id)
        Assert.Equal(CStr(Id), site.FieldValue("TTNInsGrpID"))
        ' The cashier is a select, which FieldValue does not read, so FormFields is used to get
        ' its chosen option.
        Assert.Equal("C04", site.FormFields()("CBOCshrID"))
        ' C posts no extra fields, so the form as loaded by G, with its fetched rows and counts,
        ' is what gets confirmed.
        Assert.Contains("confirmed", Message(Toolbar(site, "C")))
        Assert.Equal("U", Status(Id))
    End Sub

    <Fact>
    Public Sub CheckerApprovesOneAndRejectsAnotherButNotTheirOwn()
        ' Record saves 100+100 against two 100 notes, so both totals are 200 and the confirm
        ' passes.
        Dim First As Integer = Record("MAKER1", OpeningUrl, "C", "C05", "INR")
        Dim Second As Integer = Record("MAKER1", OpeningUrl, "C", "C05", "USD")
        ' The maker of a record is refused when authorising it.
        Assert.Contains("entered by you", Authorise("MAKER1", OpeningUrl, First, "A"))
        Assert.Contains("authorised", Authorise("CHECKER1", OpeningUrl, First, "A"))
        Assert.Contains("rejected", Authorise("CHECKER1", OpeningUrl, Second, "R"))
        ' After a decision the status letter is followed by the checker id: A for approved, R for
        ' rejected.
        Assert.Equal("ACHECKER1", Status(First))
        Assert.Equal("RCHECKER1", Status(Second))
        ' An authorised record cannot be rejected afterwards.
        Assert.Contains("only an unauthorised record", Authorise("CHECKER1", OpeningUrl, First, "R"))
    End Sub

    <Fact>
    Public Sub ViewsModifiesAndShowsHistory()
        Dim Id As Integer = Record("MAKER1", OpeningUrl, "C", "C06", "INR")
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        Toolbar(site, "V", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Id)}})
        Assert.Equal("C06", site.FormFields()("CBOCshrID"))
        Toolbar(site, "Z")
        ' M reloads the record by id, and the C that follows posts one row of 300+0 against three
        ' 100 notes.
        Toolbar(site, "M", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Id)}})
        Dim Html As String = Toolbar(site, "C", New Dictionary(Of String, String) From {
            {"TTBCSHOpening$HdnXML", BoRows("INR", "Opening", OpnHeads, 300, 0)}, {"DENCSHDenmDetl$HdnDenomXml", Counts("INR", 100, 3)}})
        Assert.Contains("confirmed", Message(Html))
        ' The detail sum is 300 and not 200+300, so a modify replaces the earlier rows rather than
        ' adding to them.
        Assert.Equal(300D, CDec(clsWELNONO.FnExecute("select sum(amount) from csh_tinstldgrdet where insgrpid = @p0", Id)))
        Assert.Equal("MAKER1", CStr(clsWELNONO.FnExecute("select modifiedby from csh_tinstldgrhdr where insgrpid = @p0", Id)))
        Authorise("CHECKER1", OpeningUrl, Id, "A")
        ' H picks the record for its history, which shows the authorisation.
        Pick(site, "H", Id)
        Assert.Equal(CStr(Id), site.FieldValue("TTNInsGrpID"))
        Assert.Contains("Authorised", site.LastHtml)
    End Sub

    <Fact>
    Public Sub DeletesADraftButNotAnAuthorisedRecord()
        Dim Draft As Integer = Record("MAKER1", OpeningUrl, "F", "C07", "INR")
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        Assert.Contains("deleted", Message(Toolbar(site, "D", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Draft)}})))
        ' The header row itself is gone, not just marked.
        Assert.Equal(0L, CLng(clsWELNONO.FnExecute("select count(*) from csh_tinstldgrhdr where insgrpid = @p0", Draft)))
        Dim Done As Integer = Record("MAKER1", OpeningUrl, "C", "C07", "USD")
        Authorise("CHECKER1", OpeningUrl, Done, "A")
        ' The delete left its message box open; it is answered before the next toolbar post.
        Answer(site, "OK")
        Assert.Contains("cannot be deleted", Message(Toolbar(site, "D", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Done)}})))
    End Sub

    <Fact>
    Public Sub CancelClearFieldEventsGetItAndClose()
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        ' Empty rows and counts: only the account filled in by the currency change matters here.
        Enter(site, "TTBCSHOpening", "C08", "USD", "", "")
        Assert.Equal("VLT-USD", site.FieldValue("TXTAcctID"))
        ' The posted account holds a quote and an ampersand. The message shows the ampersand
        ' HTML-encoded, because Message only removes regex escapes.
        site.PostBack(New Dictionary(Of String, String) From {{"TXTAcctID", "NO'SUCH&CO"}, {"__EVENTTARGET", "TXTAcctID"}})
        Assert.Contains("NO'SUCH&amp;CO does not exist", Message(site.LastHtml))
        Answer(site, "OK")
        Toolbar(site, "Z")
        ' After cancel the cashier select falls back to its first option, the blank one.
        Assert.Equal("", site.FormFields()("CBOCshrID"))
        Toolbar(site, "L", Enter(site, "TTBCSHOpening", "C08", "USD", BoRows("USD", "Opening", OpnHeads, 1, 1), ""))
        Assert.Equal("", site.FieldValue("TTBCSHOpening$HdnXML"))
        ' GetIt with CSHCLS redirects, and LastUrl becomes the closure screen.
        site.PostBack(New Dictionary(Of String, String) From {{"txtGetIt", "CSHCLS"}}, "btnGetIt")
        Assert.Contains("/UL_CashClosure_Add.aspx", site.LastUrl)
        ' PostBack posts to LastUrl, so the opening screen is loaded again before Close.
        site.GetPage(OpeningUrl)
        Assert.Contains("FnLinkUp('/UI_login.aspx')", site.PostBack(Nothing, "BtnClose"))
    End Sub

    <Fact>
    Public Sub SecondOpeningOfACashierCurrencyAndDateIsRefused()
        Record("MAKER1", OpeningUrl, "C", "C09", "INR")
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        ' Record has already saved an opening for C09 in INR, so this second one is refused even
        ' as a draft.
        Dim f = Enter(site, "TTBCSHOpening", "C09", "INR", BoRows("INR", "Opening", OpnHeads, 100, 100), Counts("INR", 100, 2))
        Assert.Contains("already has an opening of INR", Message(Toolbar(site, "F", f)))
    End Sub

    <Fact>
    Public Sub CountedNotesMustTotalTheAmountOnConfirm()
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        ' The row totals 100+50=150 and the counts total 100×1=100, so confirm names 150 as the
        ' amount.
        Dim f = Enter(site, "TTBCSHOpening", "C10", "INR", BoRows("INR", "Opening", OpnHeads, 100, 50), Counts("INR", 100, 1))
        Assert.Contains("do not total its amount (150)", Message(Toolbar(site, "C", f)))
        ' Only the rows change; the counts stay at one 100 note, and an amount of zero is refused
        ' on its own ground.
        f("TTBCSHOpening$HdnXML") = BoRows("INR", "Opening", OpnHeads, 0, 0)
        Assert.Contains("more than zero", Message(Toolbar(site, "C", f)))
    End Sub

End Class
