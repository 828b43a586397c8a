Imports System.Text.RegularExpressions
Imports System.Xml
Imports WELNONO.DAL_WELNONO

''' <summary>What a teller does on a cashier screen: toolbar letters, record picks, amounts and counts.</summary>
Public Module Screens

    Public Const OpeningUrl As String = "/UL_CashOpening_Add.aspx?ACR=NMVDFCARZLPGHU&MID=HM6&SCR=CSHOPN&MPT=Home>Cashier>Cash Opening"
    Public Const ClosureUrl As String = "/UL_CashClosure_Add.aspx?ACR=NMVDFCARZLPGHU&MID=HM7&SCR=CSHCLS&MPT=Home>Cashier>Cash Closure"
    Public Const BusActUrl As String = "/UL_CSHBusinessAct_Add.aspx?ACR=NMVDFCARZLPGHU&MID=HM4&SCR=CSHBA&MPT=Home>Cashier>Cash Business Activity"
    Public Const BusActCanUrl As String = "/UL_CSHBusinessAct_Add_can.aspx?ACR=NMVDFCARZLPGHU&MID=HM4&SCR=CSHBAC&MPT=Home>Cashier>Cash Business Activity (2)"
    Public Const Receipt As String = "HM4_ABB,CSHRCP"
    Public Const Payment As String = "HM5,CSHPAY"
    Public ReadOnly OpnHeads() As String = {"Cash_In_Hand", "Vault_Transfer"}
    Public ReadOnly ClsHeads() As String = {"Cash_In_Hand", "Vault_Return"}

    ''' <summary>Business-options rows of one currency, one row per pair of GL-head amounts.</summary>
    Public Function BoRows(ByVal CyID As String, ByVal TxnOption As String, ByVal Heads() As String, ByVal ParamArray Amounts() As Decimal) As String
        Dim sb As New Text.StringBuilder("<NewDataSet>")
        For i As Integer = 0 To Amounts.Length - 1 Step 2
            sb.AppendFormat("<Table><CyID>{0}</CyID><Option>{1}</Option><TxnAmount>{2}</TxnAmount><{3}>{4}</{3}><{5}>{6}</{5}></Table>",
                CyID, TxnOption, Amounts(i) + Amounts(i + 1), Heads(0), Amounts(i), Heads(1), Amounts(i + 1))
        Next
        Return sb.Append("</NewDataSet>").ToString
    End Function

    ''' <summary>Counted notes and coins: pairs of denomination and count.</summary>
    Public Function Counts(ByVal CyID As String, ByVal ParamArray DenomCnt() As Decimal) As String
        Dim sb As New Text.StringBuilder("<NewDataSet>")
        For i As Integer = 0 To DenomCnt.Length - 1 Step 2
            sb.AppendFormat("<Table><CyID>{0}</CyID><Denom>{1}</Denom><Cnt>{2}</Cnt></Table>", CyID, DenomCnt(i), DenomCnt(i + 1))
        Next
        Return sb.Append("</NewDataSet>").ToString
    End Function

    Public Function Open(ByVal UsrId As String, ByVal Url As String) As SiteClient
        Dim site As New SiteClient
        site.Login(UsrId)
        site.GetPage(Url)
        Return site
    End Function

    Public Function Toolbar(ByVal site As SiteClient, ByVal Letter As String, Optional ByVal Fields As Dictionary(Of String, String) = Nothing) As String
        Dim f As New Dictionary(Of String, String)(If(Fields, New Dictionary(Of String, String)))
        f("ToolTxt") = Letter
        Return site.PostBack(f, "btnToolHidden")
    End Function

    ''' <summary>Picks a record for G, H and U as the record picker does.</summary>
    Public Function Pick(ByVal site As SiteClient, ByVal Letter As String, ByVal Id As Integer) As String
        Return site.PostBack(New Dictionary(Of String, String) From {{"ToolTxt", Letter}, {"HDN_HDU_PK_ID", CStr(Id)}}, "btnGHUHidden")
    End Function

    ''' <summary>Answers the message box as the page script does.</summary>
    Public Function Answer(ByVal site As SiteClient, ByVal Value As String) As String
        Return site.PostBack(New Dictionary(Of String, String) From {{"HdnErrMsgvalue", Value}}, "btnHdnErrMsg")
    End Function

    ''' <summary>
    ''' Add, then cashier and currency (the currency change goes to the business layer); returns
    ''' the amounts and counts to post with the next toolbar letter.
    ''' </summary>
    Public Function Enter(ByVal site As SiteClient, ByVal Bo As String, ByVal CshrID As String, ByVal CyID As String, ByVal BoRowsXml As String, ByVal CountsXml As String) As Dictionary(Of String, String)
        Toolbar(site, "N")
        site.PostBack(New Dictionary(Of String, String) From {{"CBOCshrID", CshrID}, {"CBOCyID", CyID}, {"__EVENTTARGET", "CBOCyID"}})
        Return New Dictionary(Of String, String) From {{Bo & "$HdnXML", BoRowsXml}, {"DENCSHDenmDetl$HdnDenomXml", CountsXml}}
    End Function

    ''' <summary>The ERRMSG the page hands to FnDispMsg.</summary>
    Public Function Message(ByVal Html As String) As String
        Dim m As Match = Regex.Match(Html, "FnDispMsg\('(.*?)'\s*,")
        Return If(m.Success, Regex.Unescape(m.Groups(1).Value), "")
    End Function

    ''' <summary>The record id the Process message of a save names.</summary>
    Public Function SavedId(ByVal Html As String) As Integer
        Return CInt(Regex.Match(Message(Html), "<Process>Record (\d+)").Groups(1).Value)
    End Function

    ''' <summary>Record status followed by its checker.</summary>
    Public Function Status(ByVal Id As Integer) As String
        Return CStr(clsWELNONO.FnExecute("select recstatus || coalesce(checkerid, '') from csh_tinstldgrhdr where insgrpid = @p0", Id))
    End Function

    ''' <summary>Saves an opening or closure with matching counts through the screen; returns its id.</summary>
    Public Function Record(ByVal UsrId As String, ByVal Url As String, ByVal Letter As String, ByVal CshrID As String, ByVal CyID As String) As Integer
        Dim site As SiteClient = Open(UsrId, Url)
        Dim Closure As Boolean = Url = ClosureUrl
        Dim f = Enter(site, If(Closure, "TTBCSHClosure", "TTBCSHOpening"), CshrID, CyID,
                      BoRows(CyID, If(Closure, "Closing", "Opening"), If(Closure, ClsHeads, OpnHeads), 100, 100), Counts(CyID, 100, 2))
        Return SavedId(Toolbar(site, Letter, f))
    End Function

    ''' <summary>The checker approves (A) or rejects (R) a record through the screen.</summary>
    Public Function Authorise(ByVal UsrId As String, ByVal Url As String, ByVal Id As Integer, ByVal Letter As String) As String
        Dim site As SiteClient = Open(UsrId, Url)
        Pick(site, "U", Id)
        Return Message(Toolbar(site, Letter))
    End Function
    ''' <summary>A business-activity batch: one row of Principal and Charges for an account.</summary>
    Public Function Batch(ByVal OprID As String, ByVal AcctID As String, ByVal CyID As String, ByVal Principal As Decimal, ByVal Charges As Decimal) As String
        Return String.Format("<NewDataSet><Table><CyID>{0}</CyID><Option>{1}</Option><TxnAmount>{2}</TxnAmount><Principal>{3}</Principal><Charges>{4}</Charges>" &
            "<AcctID>{5}</AcctID><BrID>BR01</BrID><OprID>{6}</OprID><PrdID>SB</PrdID><OprtnName>{6}</OprtnName><InsGrpSlNo>1</InsGrpSlNo><IsIDH>N</IsIDH><Prdid>SB</Prdid></Table></NewDataSet>",
            CyID, If(OprID = "PAY", "Payment", "Receipt"), Principal + Charges, Principal, Charges, AcctID, OprID)
    End Function

    ''' <summary>The message the page script posts to a service: Hdnxml with the screen's current values merged in.</summary>
    Public Function Envelope(ByVal site As SiteClient, ByVal Header As Dictionary(Of String, String), ByVal Control As Dictionary(Of String, String),
                             Optional ByVal Tag As String = Nothing, Optional ByVal MnuScr As String = Nothing) As String
        Dim doc As New XmlDocument
        doc.LoadXml(site.FieldValue("Hdnxml"))
        Dim qs() As String = If(MnuScr, site.FieldValue("HdnPageQryStrVal")).Split("|"c)
        For Each ent As XmlElement In doc.DocumentElement.SelectNodes("ENTVAR")
            Select Case ent.GetAttribute("NAME")
                Case "evMnuId" : ent.InnerText = qs(0)
                Case "evScrId" : ent.InnerText = qs(1)
                Case "evOprtnTag" : ent.InnerText = If(Tag, site.FieldValue("ToolTxt"))
            End Select
        Next
        For Each t As KeyValuePair(Of String, Dictionary(Of String, String)) In {New KeyValuePair(Of String, Dictionary(Of String, String))("CSH_tInstLdgrHdr", Header),
                                                                                New KeyValuePair(Of String, Dictionary(Of String, String))("TBLCONTROL", Control)}
            Dim tbl As XmlNode = doc.SelectSingleNode("TTMSG/DSFLDS/DETAIL/" & t.Key)
            For Each kv In t.Value
                Dim cell As XmlNode = If(tbl.SelectSingleNode(kv.Key), tbl.AppendChild(doc.CreateElement(kv.Key)))
                cell.InnerText = kv.Value
            Next
        Next
        doc.DocumentElement.SelectSingleNode("ERRMSG").RemoveAll()
        Return doc.OuterXml
    End Function

    ''' <summary>A web method's reply: the envelope and ErrStatus (or CatchMsg) under one root R.</summary>
    Public Function Service(ByVal site As SiteClient, ByVal Path As String, ByVal Method As String, ByVal Form As Dictionary(Of String, String)) As XmlDocument
        Dim doc As New XmlDocument
        doc.LoadXml("<R>" & site.PostService(Path, Method, Form) & "</R>")
        Return doc
    End Function

    Public Function Cell(ByVal Reply As XmlDocument, ByVal Table As String, ByVal Col As String) As String
        Dim node As XmlNode = Reply.SelectSingleNode("R/TTMSG/DSFLDS/DETAIL/" & Table & "/" & Col)
        Return If(node Is Nothing, "", node.InnerText)
    End Function

    Public Function Header(ByVal CVType As String, ByVal OprID As String, ByVal AcctID As String, ByVal CyID As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"CVType", CVType}, {"OprID", OprID}, {"AcctID", AcctID}, {"CyID", CyID}, {"BrID", "BR01"}}
    End Function

    ''' <summary>Adds a batch to the grid through the service as the page script does.</summary>
    Public Function AddBatch(ByVal site As SiteClient, ByVal Path As String, ByVal Hdr As Dictionary(Of String, String), ByVal Grid As String, ByVal BatchXml As String) As XmlDocument
        Return Service(site, Path, "FnCallFrmUIEvent", New Dictionary(Of String, String) From {
            {"XMLString", Envelope(site, Hdr, New Dictionary(Of String, String) From {{"BOXML", BatchXml}, {"OprtnDet_GrdXml", Grid}})},
            {"ctrlname", "btnAddToGRDOprtnDet"}, {"eventname", "ServerClick"}, {"AllowOverride", "false"}})
    End Function

    ''' <summary>
    ''' A business activity on the screen: Add, the batches into the grid through the service, then
    ''' the toolbar letter with the grid, its totals to count and the counts. Returns the page.
    ''' </summary>
    Public Function BusinessActivity(ByVal site As SiteClient, ByVal Path As String, ByVal Letter As String, ByVal CVType As String, ByVal CountsXml As String, ByVal ParamArray Batches() As String) As String
        Toolbar(site, "N")
        Dim First As New XmlDocument
        First.LoadXml(Batches(0))
        Dim h = Header(CVType, First.SelectSingleNode("//OprID").InnerText, First.SelectSingleNode("//AcctID").InnerText, First.SelectSingleNode("//CyID").InnerText)
        Dim Grid As String = "", Denoms As String = ""
        For Each b As String In Batches
            Dim Reply As XmlDocument = AddBatch(site, Path, h, Grid, b)
            Grid = Cell(Reply, "TBLCONTROL", "OprtnDet_GrdXml")
            Denoms = Cell(Reply, "TBLCONTROL", "CSHDenmDetl_DenomDet")
        Next
        Return Toolbar(site, Letter, New Dictionary(Of String, String) From {
            {"CBOCVType", CVType}, {"TXTOprID", h("OprID")}, {"TXTAcctID", h("AcctID")}, {"CBOCyID", h("CyID")},
            {"HDNOprtnDetl", Grid}, {"DENCSHDenmDetl$HdnDenomDet", Denoms}, {"DENCSHDenmDetl$HdnDenomXml", CountsXml}})
    End Function

    ''' <summary>An authorised opening of the cashier's currency, made through the opening screen once.</summary>
    Public Sub OpenDrawer(ByVal CshrID As String, ByVal CyID As String)
        If CLng(clsWELNONO.FnExecute("select count(*) from csh_tinstldgrhdr where oprid = 'OPN' and recstatus = 'A' and cshrid = @p0 and cyid = @p1", CshrID, CyID)) > 0 Then Exit Sub
        Authorise("CHECKER1", OpeningUrl, Record("MAKER1", OpeningUrl, "C", CshrID, CyID), "A")
    End Sub
End Module
