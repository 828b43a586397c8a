Imports System.Xml
Imports WELNONO.DAL_WELNONO

''' <summary>The second business-activity screen (UL_CSHBusinessAct_Add_can) and its service OM_CSHInstLgr.asmx.</summary>
<Collection("Drawers")>
Public Class SecondBusinessActivityTests
    ''' <summary>
    ''' The web service that the service-level test calls directly, bypassing the page.
    ''' </summary>
    Private Const Svc As String = "/OM_CSHInstLgr.asmx"

    ''' <summary>
    ''' xUnit makes a new instance for each test, so this runs before every test. OpenDrawer returns
    ''' at once when an authorised opening for C01 in INR already exists.
    ''' </summary>
    Public Sub New()
        OpenDrawer("C01", "INR")
    End Sub

    <Fact>
    Public Sub OpensWithTheTellersCashierAndLists()
        Dim site As SiteClient = Open("MAKER1", BusActCanUrl)
        Assert.Equal("C01", site.FieldValue("LBLCshrID"))
        ' The option values are the Receipt and Payment constants, each a menu id and a screen
        ' code joined by a comma.
        Assert.Equal({"", Payment, Receipt}, site.SelectOptions("CBOCVType").ToArray)
        Assert.Contains("OnLoad()", site.LastHtml)
        Assert.Contains("You have no right", Message(Open("AUDIT1", BusActCanUrl).LastHtml))
    End Sub

    <Fact>
    Public Sub ReceiptIsApprovedAnotherRejectedAndAMissingAccountRefused()
        Dim site As SiteClient = Open("MAKER1", BusActCanUrl)
        ' The batches give 100+30 and 100+0, a total of 230. The counts 100×2 + 10×3 also make
        ' 230, so the confirm passes.
        Dim Id As Integer = SavedId(BusinessActivity(site, Svc, "C", Receipt, Counts("INR", 100, 2, 10, 3),
                                                     Batch("RCP", "SB1001", "INR", 100, 30), Batch("RCP", "SB1002", "INR", 100, 0)))
        Assert.Contains("authorised", Authorise("CHECKER1", BusActCanUrl, Id, "A"))
        Dim Other As Integer = SavedId(BusinessActivity(site, Svc, "C", Receipt, Counts("INR", 10, 1), Batch("RCP", "SB1002", "INR", 10, 0)))
        Assert.Contains("rejected", Authorise("CHECKER1", BusActCanUrl, Other, "R"))
        Answer(site, "OK")
        ' The batch is XML text, so its account is written with &amp;. The header gets the decoded
        ' id, and the message shows it encoded again.
        Assert.Contains("NO'SUCH&amp;CO does not exist", Message(BusinessActivity(site, Svc, "C", Receipt, Counts("INR", 10, 1), Batch("RCP", "NO'SUCH&amp;CO", "INR", 10, 0))))
        ' Signed in as CHECKER1, even a draft of the same receipt gets the not-open message for
        ' INR.
        Assert.Contains("is not open for INR", Message(BusinessActivity(Open("CHECKER1", BusActCanUrl), Svc, "F", Receipt, "", Batch("RCP", "SB1001", "INR", 10, 0))))
    End Sub

    <Fact>
    Public Sub ServiceAddsSelectsSavesFetchesDeletesGetsItAndCloses()
        Dim site As SiteClient = Open("MAKER1", BusActCanUrl)
        Toolbar(site, "N")
        ' CVType stays empty while the grid is built and is set to Receipt before the save calls.
        Dim h = Header("", "RCP", "SB1001", "INR")
        h("CshrID") = "C01"
        ' Four rows for SB1002, SB1001, SB1002 and SB1001 with principals 0, 15, 5 and 10. The
        ' lambda's index picks the amount. The NewDataSet wrapper of each Batch is stripped so all
        ' rows share one root.
        Dim Rows As String = "<NewDataSet>" & String.Join("", {"SB1002", "SB1001", "SB1002", "SB1001"}.Select(
            Function(a, i) Batch("RCP", a, "INR", {0, 15, 5, 10}(i), 0).Replace("<NewDataSet>", "").Replace("</NewDataSet>", ""))) & "</NewDataSet>"
        ' Only the first row's zero TxnAmount is blanked. The grid comes back with one row per
        ' account: SB1002 at 0+5=5 and SB1001 at 15+10=25.
        Dim Grid As String = Cell(AddBatch(site, Svc, h, "", Rows.Replace("<TxnAmount>0</TxnAmount>", "<TxnAmount></TxnAmount>")), "TBLCONTROL", "OprtnDet_GrdXml")
        Assert.Contains("AcctID=""SB1002"" Amount=""5""", Grid)
        Assert.Contains("AcctID=""SB1001"" Amount=""25""", Grid)
        ' BTNBOFill with record number 1 returns the SB1001 row in BOXML.
        Dim Filled As XmlDocument = Service(site, Svc, "FnCallFrmUIEvent", New Dictionary(Of String, String) From {
            {"XMLString", Envelope(site, h, New Dictionary(Of String, String) From {{"OprtnDet_GrdXml", Grid}, {"OprtnDet_GetRecNo", "1"}, {"BOXML", ""}})},
            {"ctrlname", "BTNBOFill"}, {"eventname", "ServerClick"}, {"AllowOverride", "false"}})
        Assert.Contains("AcctID=""SB1001""", Cell(Filled, "TBLCONTROL", "BOXML"))
        ' With an empty grid the fill reports a header count of 0 instead of a row.
        Dim NoRow As XmlDocument = Service(site, Svc, "FnCallFrmUIEvent", New Dictionary(Of String, String) From {
            {"XMLString", Envelope(site, h, New Dictionary(Of String, String) From {{"OprtnDet_GrdXml", ""}, {"BOXML", ""}})},
            {"ctrlname", "BTNBOFill"}, {"eventname", "ServerClick"}, {"AllowOverride", "false"}})
        Assert.Equal("0", Cell(NoRow, "TBLCONTROL", "HdrCnt"))

        h("CVType") = Receipt
        ' Form passes Tag to Envelope, so the operation tag is this letter and not the page's
        ' ToolTxt.
        Dim Form = Function(Tag As String, Ctl As Dictionary(Of String, String)) New Dictionary(Of String, String) From {
            {"XMLString", Envelope(site, h, Ctl, Tag)}, {"AllowOverride", "false"}, {"StrSendToAudit", "test"}}
        ' A confirm with the grid but no counted notes is refused, because the counts do not match
        ' the amount.
        Dim Refused As XmlDocument = Service(site, Svc, "FnSetToDB", Form("C", New Dictionary(Of String, String) From {{"OprtnDet_GrdXml", Grid}, {"BOXML", ""}}))
        Assert.Contains("do not total its amount", Refused.SelectSingleNode("R/TTMSG/ERRMSG").InnerText)
        ' The draft save is posted from a new SiteClient with no session cookie, and it still
        ' returns a record id.
        Dim Saved As XmlDocument = Service(New SiteClient, Svc, "FnSetToDB", Form("F", New Dictionary(Of String, String) From {{"OprtnDet_GrdXml", Grid}, {"BOXML", ""}}))
        ' SavedId parses page HTML, so the reply's ERRMSG is wrapped in the same FnDispMsg(' … ',
        ' form that Message looks for.
        Dim Id As Integer = SavedId("FnDispMsg('" & Saved.SelectSingleNode("R/TTMSG/ERRMSG").OuterXml & "',")
        Assert.Equal("D", Status(Id))
        ' Adding InsGrpID to the header is what points the fetch and delete below at the saved
        ' draft.
        h("InsGrpID") = CStr(Id)
        Assert.Contains("SB1001", Cell(Service(site, Svc, "FnFetchFrmDB", Form("M", New Dictionary(Of String, String) From {{"BOXML", ""}})), "TBLCONTROL", "OprtnDet_GrdXml"))
        ' The delete answers with an ErrStatus of -1, and the header count confirms the row is
        ' gone.
        Assert.Equal("-1", Service(site, Svc, "FnDeleteFrmDB", Form("D", New Dictionary(Of String, String) From {{"BOXML", ""}})).SelectSingleNode("R/ErrStatus").InnerText)
        Assert.Equal(0L, CLng(clsWELNONO.FnExecute("select count(*) from csh_tinstldgrhdr where insgrpid = @p0", Id)))

        ' GetIt by service returns the URL of the first business-activity screen for the receipt
        ' code.
        Assert.Contains("/UL_CSHBusinessAct_Add.aspx?", site.PostService(Svc, "FnGetItForAJAX", New Dictionary(Of String, String) From {
            {"strGetItVal", "CSHRCP"}, {"ScreenID", "CSHBAC"}, {"evUsrId", "MAKER1"}, {"evJobRole", "TELLER"}}))
        Assert.Contains("<link>/UI_login.aspx</link>", site.PostService(Svc, "FnBtnCloseForAJAX", New Dictionary(Of String, String) From {
            {"evScrId", "CSHBAC"}, {"StrMnuId", "HM4"}, {"evUsrId", "MAKER1"}, {"evJobRole", "TELLER"}}))
    End Sub

    <Fact>
    Public Sub DraftViewModifyHistoryDeleteCancelClearGetItAndClose()
        Dim site As SiteClient = Open("MAKER1", BusActCanUrl)
        ' A draft needs no counts; the confirm below supplies 10×2=20 to match the 20 receipt.
        Dim Draft As Integer = SavedId(BusinessActivity(site, Svc, "F", Receipt, "", Batch("RCP", "SB1001", "INR", 20, 0)))
        Answer(site, "OK")
        ' G reloads the draft's grid into HDNOprtnDetl.
        Pick(site, "G", Draft)
        Assert.Contains("SB1001", site.FieldValue("HDNOprtnDetl"))
        Assert.Contains("confirmed", Message(Toolbar(site, "C", New Dictionary(Of String, String) From {{"DENCSHDenmDetl$HdnDenomXml", Counts("INR", 10, 2)}})))
        Authorise("CHECKER1", BusActCanUrl, Draft, "A")
        Answer(site, "OK")
        Toolbar(site, "V", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Draft)}})
        Assert.Equal("RCP", site.FieldValue("TXTOprID"))
        Toolbar(site, "Z")
        Pick(site, "H", Draft)
        Assert.Contains("Authorised", site.LastHtml)
        Dim Other As Integer = SavedId(BusinessActivity(site, Svc, "F", Receipt, "", Batch("RCP", "SB1002", "INR", 5, 0)))
        Answer(site, "OK")
        ' M loads the second draft, so the D that follows acts on it without posting an id.
        Toolbar(site, "M", New Dictionary(Of String, String) From {{"TTNInsGrpID", CStr(Other)}})
        Assert.Contains("deleted", Message(Toolbar(site, "D")))
        Answer(site, "OK")
        Toolbar(site, "N")
        ' Clear is posted with an empty grid, and the field comes back empty.
        Toolbar(site, "L", New Dictionary(Of String, String) From {{"HDNOprtnDetl", "<NewDataSet/>"}})
        Assert.Equal("", site.FieldValue("HDNOprtnDetl"))
        site.PostBack(New Dictionary(Of String, String) From {{"txtGetIt", "CSHCLS"}}, "btnGetIt")
        Assert.Contains("/UL_CashClosure_Add.aspx", site.LastUrl)
        ' The page is reloaded because GetIt moved LastUrl to the closure screen.
        site.GetPage(BusActCanUrl)
        Assert.Contains("FnLinkUp('/UI_login.aspx')", site.PostBack(Nothing, "BtnClose"))
    End Sub

End Class
