Imports System.Text.RegularExpressions
Imports WELNONO.DAL_WELNONO

''' <summary>What a teller does on a cashier screen: toolbar letters, record picks, amounts and counts.</summary>
Public Module Screens

    Public Const OpeningUrl As String = "/UL_CashOpening_Add.aspx?ACR=NMVDFCAREZLPGHU&MID=HM6&SCR=CSHOPN&MPT=Home>Cashier>Cash Opening"
    Public Const ClosureUrl As String = "/UL_CashClosure_Add.aspx?ACR=NMVDFCAREZLPGHU&MID=HM7&SCR=CSHCLS&MPT=Home>Cashier>Cash Closure"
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
End Module
