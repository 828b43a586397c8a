Imports System.Xml
Imports WELNONO.DAL_WELNONO

''' <summary>
''' The cash business-activity screen (menu HM4, operation types HM4_ABB and HM5) and its web
''' service. MAKER1 works the drawer of cashier C01, CHECKER1 that of C02.
''' </summary>
<Collection("Drawers")>
Public Class BusinessActivityTests
    ''' <summary>
    ''' Every service call in this class posts to this path, except the loop at 128, which also
    ''' posts to "/OM_CSHInstLgr.asmx".
    ''' </summary>
    Private Const Svc As String = "/OM_CSHInstLdgr.asmx"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with MAKER1's cashier C01
    ''' open in both currencies; C02, CHECKER1's drawer, is not opened here, which
    ''' DrawerMustBeOpenAndNotClosed relies on.
    ''' </summary>
    Public Sub New()
        OpenDrawer("C01", "INR")
        OpenDrawer("C01", "USD")
    End Sub

    <Fact>
    Public Sub OpensWithTheTellersCashierAndLists()
        Dim site As SiteClient = Open("MAKER1", BusActUrl)
        Assert.Equal("C01", site.FieldValue("LBLCshrID"))
        Assert.Equal("15-Dec-2026", site.FieldValue("LBLBusnDt"))
        ' Both lists start with an empty entry, followed by the fixed values in this order.
        Assert.Equal({"", Payment, Receipt}, site.SelectOptions("CBOCVType").ToArray)
        Assert.Equal({"", "INR", "USD"}, site.SelectOptions("CBOCyID").ToArray)
    End Sub

    <Fact>
    Public Sub ReceiptIsApprovedAndPaymentRejected()
        Dim site As SiteClient = Open("MAKER1", BusActUrl)
        Dim Html As String = BusinessActivity(site, Svc, "C", Receipt, Counts("INR", 100, 3, 10, 5),
                                              Batch("RCP", "SB1001", "INR", 100, 50), Batch("RCP", "SB1002", "INR", 200, 0))
        Dim Id As Integer = SavedId(Html)
        Assert.Equal(350D, CDec(clsWELNONO.FnExecute("select sum(amount) from csh_tinstldgrdet where insgrpid = @p0", Id)))
        Assert.Contains("authorised", Authorise("CHECKER1", BusActUrl, Id, "A"))
        ' The USD counts 20×2 = 40 match the batch 30+10, so only the checker's decision differs
        ' from the receipt above.
        Dim Pay As Integer = SavedId(BusinessActivity(site, Svc, "C", Payment, Counts("USD", 20, 2), Batch("PAY", "CA2001", "USD", 30, 10)))
        Assert.Contains("rejected", Authorise("CHECKER1", BusActUrl, Pay, "R"))
        Assert.Equal("RCHECKER1", Status(Pay))
        Assert.Equal("PAY", CStr(clsWELNONO.FnExecute("select oprid from csh_tinstldgrhdr where insgrpid = @p0", Pay)))
    End Sub

    <Fact>
    Public Sub DrawerMustBeOpenAndNotClosed()
        ' CHECKER1's cashier C02 has no drawer opened by the constructor, so the first save is
        ' refused.
        Dim site As SiteClient = Open("CHECKER1", BusActUrl)
        Assert.Contains("drawer of cashier C02 is not open for INR", Message(BusinessActivity(site, Svc, "F", Receipt, "", Batch("RCP", "SB1001", "INR", 10, 0))))
        ' The opening is recorded by CHECKER1 and authorised by MAKER1, the reverse of the usual
        ' roles, because each acts on the other's record.
        Authorise("MAKER1", OpeningUrl, Record("CHECKER1", OpeningUrl, "C", "C02", "INR"), "A")
        Assert.Contains("saved as draft", Message(BusinessActivity(site, Svc, "F", Receipt, "", Batch("RCP", "SB1001", "INR", 10, 0))))
        ' The closure is only recorded, never authorised, and the next save is still refused, so a
        ' pending closure already blocks business on that drawer.
        Record("CHECKER1", ClosureUrl, "C", "C02", "INR")
        Assert.Contains("drawer of cashier C02 is not open for INR", Message(BusinessActivity(site, Svc, "F", Receipt, "", Batch("RCP", "SB1001", "INR", 10, 0))))
    End Sub

    <Fact>
    Public Sub EmptyAmountUnknownAccountAndUncountedNotesAreRefused()
        Dim site As SiteClient = Open("MAKER1", BusActUrl)
        ' A zero-amount batch is refused before any account or count check.
        Assert.Contains("more than zero", Message(BusinessActivity(site, Svc, "C", Receipt, "", Batch("RCP", "SB1001", "INR", 0, 0))))
        ' The message is answered before the next post.
        Answer(site, "OK")
        Dim Html As String = BusinessActivity(site, Svc, "C", Receipt, Counts("INR", 10, 1), Batch("RCP", "NO'SUCH&amp;CO", "INR", 10, 0))
        Assert.Contains("NO'SUCH&amp;CO does not exist", Message(Html))
        Assert.Contains("NO\u0027SUCH", Html)
        Answer(site, "OK")
        ' The counts make 10×5 = 50 while the batch is 50+10 = 60, so the message quotes 60.
        Assert.Contains("do not total its amount (60)", Message(BusinessActivity(site, Svc, "C", Receipt, Counts("INR", 10, 5), Batch("RCP", "SB1001", "INR", 50, 10))))
    End Sub

    <Fact>
    Public Sub GridMergesABatchPerAccountAndCurrencyAndFillsTheOptionsBack()
        Dim site As SiteClient = Open("MAKER1", BusActUrl)
        Toolbar(site, "N")
        Dim h = Header(Receipt, "RCP", "SB1001", "INR")
        ' Each Batch call is stripped of its wrapper and the four rows go into one NewDataSet:
        ' SB1001 0, SB1002 50, SB1002 30, SB1001 105.
        Dim Rows As String = "<NewDataSet>" & String.Join("", {"SB1001", "SB1002", "SB1002", "SB1001"}.Select(
            Function(a, i) Batch("RCP", a, "INR", {0, 50, 30, 105}(i), 0).Replace("<NewDataSet>", "").Replace("</NewDataSet>", ""))) & "</NewDataSet>"
        ' The zero amount is turned into an empty element so a blank amount is posted as well as
        ' figures.
        Dim Reply As XmlDocument = AddBatch(site, Svc, h, "", Rows.Replace("<TxnAmount>0</TxnAmount>", "<TxnAmount></TxnAmount>"))
        Dim Grid As New XmlDocument
        Grid.LoadXml(Cell(Reply, "TBLCONTROL", "OprtnDet_GrdXml"))
        ' Rows merge per account: SB1002 is 50+30 = 80, and SB1001 is the blank plus 105 = 105, in
        ' first-seen account order.
        Assert.Equal({"SB1001=105", "SB1002=80"}, (From r As XmlElement In Grid.SelectNodes("//ITEMDET") Select r.GetAttribute("AcctID") & "=" & r.GetAttribute("Amount")).ToArray)
        ' The denomination block carries the grid total 105+80 = 185.
        Assert.Contains("Amount=""185""", Cell(Reply, "TBLCONTROL", "CSHDenmDetl_DenomDet"))
        Assert.Contains("DENCSHDenmDetl_INR_500_CNT", Cell(Reply, "TBLCONTROL", "DENCtrl"))

        ' Record number 2 asks the fill button to load the second grid row, SB1002, back into
        ' BOXML.
        Dim Filled As XmlDocument = Service(site, Svc, "FnCallFrmUIEvent", New Dictionary(Of String, String) From {
            {"XMLString", Envelope(site, Header(Receipt, "RCP", "SB1002", "INR"), New Dictionary(Of String, String) From {
                {"OprtnDet_GrdXml", Grid.OuterXml}, {"OprtnDet_GetRecNo", "2"}, {"BOXML", ""}})},
            {"ctrlname", "BTNBOFill"}, {"eventname", "ServerClick"}, {"AllowOverride", "false"}})
        Assert.Contains("AcctID=""SB1002""", Cell(Filled, "TBLCONTROL", "BOXML"))
        ' Every successful service reply in these tests has ErrStatus -1.
        Assert.Equal("-1", Filled.SelectSingleNode("R/ErrStatus").InnerText)
        ' With no grid posted there is no row to fill, and the header count comes back 0.
        Dim NoRow As XmlDocument = Service(site, Svc, "FnCallFrmUIEvent", New Dictionary(Of String, String) From {
            {"XMLString", Envelope(site, Header(Receipt, "RCP", "SB1002", "INR"), New Dictionary(Of String, String) From {{"OprtnDet_GrdXml", ""}, {"BOXML", ""}})},
            {"ctrlname", "BTNBOFill"}, {"eventname", "ServerClick"}, {"AllowOverride", "false"}})
        Assert.Equal("0", Cell(NoRow, "TBLCONTROL", "HdrCnt"))
    End Sub

    <Fact>
    Public Sub ServiceSavesFetchesDeletesGetsItAndCloses()
        Dim site As SiteClient = Open("MAKER1", BusActUrl)
        Toolbar(site, "N")
        Dim h = Header(Receipt, "RCP", "SB1001", "USD")
        ' The cashier is set explicitly in the header, since the envelope is built from this
        ' dictionary rather than from the page.
        h("CshrID") = "C01"
        Dim Grid As String = Cell(AddBatch(site, Svc, h, "", Batch("RCP", "SB1001", "USD", 20, 0)), "TBLCONTROL", "OprtnDet_GrdXml")
        Dim CallService = Function(Method As String, Tag As String, Ctl As Dictionary(Of String, String)) Service(site, Svc, Method, New Dictionary(Of String, String) From {
            {"XMLString", Envelope(site, h, Ctl, Tag)}, {"AllowOverride", "false"}, {"StrSendToAudit", "test"}})
        Dim Saved As XmlDocument = CallService("FnSetToDB", "F", New Dictionary(Of String, String) From {{"OprtnDet_GrdXml", Grid}, {"BOXML", ""}})
        Assert.Equal("-1", Saved.SelectSingleNode("R/ErrStatus").InnerText)
        ' The service's message XML is wrapped in the same FnDispMsg(' shape a screen reply has,
        ' so SavedId can parse it.
        Dim Id As Integer = SavedId("FnDispMsg('" & Saved.SelectSingleNode("R/TTMSG/ERRMSG").OuterXml & "',")
        Assert.Equal("D", Status(Id))
        ' Fetch and delete find the record through InsGrpID in the header, so it must be set
        ' before those calls.
        h("InsGrpID") = CStr(Id)
        Dim Fetched As XmlDocument = CallService("FnFetchFrmDB", "M", New Dictionary(Of String, String) From {{"BOXML", ""}})
        Assert.Contains("SB1001", Cell(Fetched, "TBLCONTROL", "OprtnDet_GrdXml"))
        Assert.Equal("-1", CallService("FnDeleteFrmDB", "D", New Dictionary(Of String, String) From {{"BOXML", ""}}).SelectSingleNode("R/ErrStatus").InnerText)
        ' Deleting removes the header row itself, not just its status.
        Assert.Equal(0L, CLng(clsWELNONO.FnExecute("select count(*) from csh_tinstldgrhdr where insgrpid = @p0", Id)))

        ' GetIt with CSHCLS answers with the cash-closure page URL.
        Assert.Contains("/UL_CashClosure_Add.aspx?", site.PostService(Svc, "FnGetItForAJAX", New Dictionary(Of String, String) From {
            {"strGetItVal", "CSHCLS"}, {"ScreenID", "CSHBA"}, {"evUsrId", "MAKER1"}, {"evJobRole", "TELLER"}}))
        Assert.Contains("<link>/UI_login.aspx</link>", site.PostService(Svc, "FnBtnCloseForAJAX", New Dictionary(Of String, String) From {
            {"evScrId", "CSHBA"}, {"StrMnuId", "HM4"}, {"evUsrId", "MAKER1"}, {"evJobRole", "TELLER"}}))
    End Sub

    <Fact>
    Public Sub ServiceSavesAndFetchesAnOpening()
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        ' The session visits the opening page first and then this screen, so the service is called
        ' with both pages seen.
        site.GetPage(BusActUrl)
        Dim h As New Dictionary(Of String, String) From {{"CshrID", "C15"}, {"CyID", "INR"}, {"OprID", "OPN"}, {"AcctID", "VLT-INR"}, {"BusnDt", "15-Dec-2026"}}
        Dim Ctl As New Dictionary(Of String, String) From {{"BOXML", BoRows("INR", "Opening", OpnHeads, 10, 0)}, {"CSHDenmDetl_DenomXml", Counts("INR", 10, 1)}}
        ' Tag "C" under menu HM6 confirms an opening, so status is "U", awaiting authorisation.
        Dim Saved As XmlDocument = Service(site, Svc, "FnSetToDB", New Dictionary(Of String, String) From {
            {"XMLString", Envelope(site, h, Ctl, "C", "HM6|CSHOPN")}, {"AllowOverride", "false"}, {"StrSendToAudit", "test"}})
        Dim Id As Integer = SavedId("FnDispMsg('" & Saved.SelectSingleNode("R/TTMSG/ERRMSG").OuterXml & "',")
        Assert.Equal("U", Status(Id))
        h("InsGrpID") = CStr(Id)
        ' The same record fetched under the closure menu HM7 is reported as missing, so fetches
        ' are limited to the menu the record belongs to.
        Dim Fetched As XmlDocument = Service(site, Svc, "FnFetchFrmDB", New Dictionary(Of String, String) From {
            {"XMLString", Envelope(site, h, Ctl, "V", "HM7|CSHCLS")}, {"AllowOverride", "false"}, {"StrSendToAudit", "test"}})
        Assert.Contains("No record " & Id, Fetched.SelectSingleNode("R/TTMSG/ERRMSG").InnerText)
        ' Both service paths fetch the opening under HM6 and return cashier C15.
        For Each Path As String In {Svc, "/OM_CSHInstLgr.asmx"}
            Fetched = Service(site, Path, "FnFetchFrmDB", New Dictionary(Of String, String) From {
                {"XMLString", Envelope(site, h, Ctl, "V", "HM6|CSHOPN")}, {"AllowOverride", "false"}, {"StrSendToAudit", "test"}})
            Assert.Equal("-1", Fetched.SelectSingleNode("R/ErrStatus").InnerText)
            Assert.Equal("C15", Cell(Fetched, "CSH_tInstLdgrHdr", "CshrID"))
        Next
    End Sub

    <Fact>
    Public Sub DraftViewModifyHistoryAndDeleteOnTheScreen()
        Dim site As SiteClient = Open("MAKER1", BusActUrl)
        Dim Draft As Integer = SavedId(BusinessActivity(site, Svc, "F", Receipt, "", Batch("RCP", "SB1001", "INR", 40, 0)))
        Answer(site, "OK")
        ' "G" picks the draft into the form, filling the operation, the account holder's name and
        ' the hidden grid.
        Pick(site, "G", Draft)
        Assert.Equal("RCP", site.FieldValue("TXTOprID"))
        Assert.Equal("Ravi Kumar", site.FieldValue("DTXTAcctID"))
        Assert.Contains("SB1001", site.FieldValue("HDNOprtnDetl"))
        ' The counts 10×4 = 40 match the draft's single batch of 40, so confirming succeeds.
        Assert.Contains("confirmed", Message(Toolbar(site, "C", New Dictionary(Of String, String) From {{"DENCSHDenmDetl$HdnDenomXml", Counts("INR", 10, 4)}})))
        Authorise("CHECKER1", BusActUrl, Draft, "A")
        Answer(site, "OK")
        ' The view reloads the now authorised record and restores its receipt type in the form.
        Toolbar(site, "V", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Draft)}})
        Assert.Equal(Receipt, site.FormFields()("CBOCVType"))
        Toolbar(site, "Z")
        ' The history for the record shows its authorisation.
        Pick(site, "H", Draft)
        Assert.Contains("Authorised", site.LastHtml)
        Dim Other As Integer = SavedId(BusinessActivity(site, Svc, "F", Receipt, "", Batch("RCP", "SB1002", "INR", 5, 0)))
        Answer(site, "OK")
        ' A second draft is opened for modify and then deleted from the screen.
        Toolbar(site, "M", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Other)}})
        Assert.Contains("deleted", Message(Toolbar(site, "D")))
    End Sub

    <Fact>
    Public Sub CancelClearGetItCloseAndTheImagePopup()
        Dim site As SiteClient = Open("MAKER1", BusActUrl)
        Toolbar(site, "N")
        ' Cancel clears the hidden grid even when fields were posted with it.
        Toolbar(site, "Z", New Dictionary(Of String, String) From {{"TXTAcctID", "SB1001"}, {"HDNOprtnDetl", "<NewDataSet/>"}})
        Assert.Equal("", site.FieldValue("HDNOprtnDetl"))
        Toolbar(site, "N")
        ' Clear empties the same hidden grid.
        Toolbar(site, "L", New Dictionary(Of String, String) From {{"HDNOprtnDetl", "<NewDataSet/>"}})
        Assert.Equal("", site.FieldValue("HDNOprtnDetl"))
        Toolbar(site, "N")
        Assert.Contains("/Includes/UL_ImageDetl_Add.aspx", site.PostBack(New Dictionary(Of String, String) From {{"TXTAcctID", "SB1002"}}, "Image"))
        Assert.Contains("SB1002", site.GetPage("/Includes/UL_ImageDetl_Add.aspx"))
        site.GetPage(BusActUrl)
        ' GetIt with CSHOPN moves the session to the cash-opening page.
        site.PostBack(New Dictionary(Of String, String) From {{"txtGetIt", "CSHOPN"}}, "btnGetIt")
        Assert.Contains("/UL_CashOpening_Add.aspx", site.LastUrl)
        site.GetPage(BusActUrl)
        ' Close sends the browser back to the login page.
        Assert.Contains("FnLinkUp('/UI_login.aspx')", site.PostBack(Nothing, "BtnClose"))
    End Sub

End Class
