''' <summary>The cash-closure screen (menu HM7) through the served site.</summary>
Public Class CashClosureTests

    <Fact>
    Public Sub OpensWithDefaultsAndListsAfterLeavingAnotherScreenWithUp()
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        ' Leaving the opening screen with the parent button must not block opening the closure
        ' page next.
        site.PostBack(Nothing, "BtnParent")
        site.GetPage(ClosureUrl)
        Assert.Equal("15-Dec-2026", site.FieldValue("LBLBusnDt"))
        Assert.Contains("C12", site.SelectOptions("CBOCshrID"))
        Assert.Equal({"", "INR", "USD"}, site.SelectOptions("CBOCyID").ToArray)
    End Sub

    <Fact>
    Public Sub ClosesAnOpenDrawerOnceAndTheCheckerAuthorises()
        Dim site As SiteClient = Open("MAKER1", ClosureUrl)
        ' The counts 500×2 + 10×1 = 1010 equal the closing figures 700+300+5+5, so the only
        ' obstacle to confirming is the missing opening.
        Dim f = Enter(site, "TTBCSHClosure", "C12", "INR", BoRows("INR", "Closing", ClsHeads, 700, 300, 5, 5), Counts("INR", 500, 2, 10, 1))
        Assert.Contains("has no authorised opening of INR", Message(Toolbar(site, "C", f)))
        ' Once both openings exist, the same posted form is accepted unchanged.
        OpenDrawer("C12", "INR")
        OpenDrawer("C12", "USD")
        Dim Html As String = Toolbar(site, "C", f)
        Assert.Contains("confirmed", Message(Html))
        Dim Closed As Integer = SavedId(Html)
        Assert.Contains("authorised", Authorise("CHECKER1", ClosureUrl, Closed, "A"))
        ' Authorising stores "A" followed by the checker's id.
        Assert.Equal("ACHECKER1", Status(Closed))
        Dim Again As SiteClient = Open("MAKER1", ClosureUrl)
        ' A second INR closure for C12 is refused even as a draft from a fresh session, while USD
        ' can still be closed at 207.
        Assert.Contains("already has a closure of INR", Message(Toolbar(Again, "F", Enter(Again, "TTBCSHClosure", "C12", "INR", "", ""))))
        Dim Other As Integer = Record("MAKER1", ClosureUrl, "C", "C12", "USD")
        Assert.Contains("rejected", Authorise("CHECKER1", ClosureUrl, Other, "R"))
        Toolbar(site, "N")
        ' With the cashier emptied, confirming stops at the mandatory-field check.
        Assert.Contains("Cashier is mandatory", Message(Toolbar(site, "C", New Dictionary(Of String, String) From {{"CBOCshrID", ""}})))
    End Sub

    <Fact>
    Public Sub DraftViewModifyHistoryAndDelete()
        ' This class has no constructor, so each test opens the drawers it needs for its own
        ' cashier.
        OpenDrawer("C13", "INR")
        OpenDrawer("C13", "USD")
        Dim Draft As Integer = Record("MAKER1", ClosureUrl, "F", "C13", "INR")
        Dim site As SiteClient = Open("MAKER1", ClosureUrl)
        Pick(site, "G", Draft)
        Assert.Equal("C13", site.FormFields()("CBOCshrID"))
        ' The draft is deleted from the form it was picked into.
        Assert.Contains("deleted", Message(Toolbar(site, "D", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Draft)}})))
        Dim Id As Integer = Record("MAKER1", ClosureUrl, "C", "C13", "USD")
        Answer(site, "OK")
        Toolbar(site, "V", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Id)}})
        Assert.Equal("USD", site.FormFields()("CBOCyID"))
        Toolbar(site, "Z")
        ' The confirmed USD record is opened for modify and confirmed again with 20 in closing
        ' figures and 20×1 in counts.
        Toolbar(site, "M", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Id)}})
        Assert.Contains("confirmed", Message(Toolbar(site, "C", New Dictionary(Of String, String) From {
            {"TTBCSHClosure$HdnXML", BoRows("USD", "Closing", ClsHeads, 20, 0)}, {"DENCSHDenmDetl$HdnDenomXml", Counts("USD", 20, 1)}})))
        Authorise("CHECKER1", ClosureUrl, Id, "A")
        Pick(site, "H", Id)
        Assert.Contains("Authorised", site.LastHtml)
    End Sub

    <Fact>
    Public Sub CancelClearFieldEventsGetItAndClose()
        Dim site As SiteClient = Open("MAKER1", ClosureUrl)
        ' Choosing cashier C14 and USD fills the vault account VLT-USD.
        Enter(site, "TTBCSHClosure", "C14", "USD", "", "")
        Assert.Equal("VLT-USD", site.FieldValue("TXTAcctID"))
        site.PostBack(New Dictionary(Of String, String) From {{"TXTAcctID", "NO'SUCH&CO"}, {"__EVENTTARGET", "TXTAcctID"}})
        Assert.Contains("NO'SUCH&amp;CO does not exist", Message(site.LastHtml))
        Assert.Contains("NO\u0027SUCH", site.LastHtml)
        Answer(site, "OK")
        ' Cancel empties the hidden closing rows, and Clear at 246 does the same.
        Toolbar(site, "Z", New Dictionary(Of String, String) From {{"TTBCSHClosure$HdnXML", BoRows("USD", "Closing", ClsHeads, 1, 1)}})
        Assert.Equal("", site.FieldValue("TTBCSHClosure$HdnXML"))
        Toolbar(site, "L", Enter(site, "TTBCSHClosure", "C14", "USD", BoRows("USD", "Closing", ClsHeads, 1, 1), ""))
        Assert.Equal("", site.FieldValue("TTBCSHClosure$HdnXML"))
        site.PostBack(New Dictionary(Of String, String) From {{"txtGetIt", "CSHOPN"}}, "btnGetIt")
        Assert.Contains("/UL_CashOpening_Add.aspx", site.LastUrl)
        site.GetPage(ClosureUrl)
        ' Close leads back to the login page.
        Assert.Contains("FnLinkUp('/UI_login.aspx')", site.PostBack(Nothing, "BtnClose"))
    End Sub

End Class
