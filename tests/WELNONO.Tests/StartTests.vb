Imports System.Text.RegularExpressions
Imports System.Web
Imports WELNONOFRW.FRW.TTXMLMessage

''' <summary>Signing in, the menu check and the message format every screen relies on.</summary>
Public Class StartTests

    ''' <summary>
    ''' Returns the href of each anchor written as `&lt;a href="..."&gt;`, HTML-decoded so that
    ''' `&amp;amp;` in a query string compares as `&amp;`. It returns an empty list when the page
    ''' has no such anchors.
    ''' </summary>
    Private Shared Function Links(ByVal Html As String) As List(Of String)
        Return (From m As Match In Regex.Matches(Html, "<a href=""([^""]*)""") Select HttpUtility.HtmlDecode(m.Groups(1).Value)).ToList
    End Function

    <Fact>
    Public Sub MakerSeesExactlyTheTellerScreens()
        Dim hrefs As List(Of String) = Links(New SiteClient().Login("MAKER1"))
        Assert.Contains("/UL_CashOpening_Add.aspx?ACR=NMVDFCARZLPGHU&MID=HM6&SCR=CSHOPN&MPT=Home>Cashier>Cash Opening", hrefs)
        ' Each link is cut down to its MID and SCR pair, for example "MID=HM6&SCR=CSHOPN", then
        ' sorted. This makes the check ignore menu order, yet an extra, missing or repeated screen
        ' still fails it.
        Dim screens = hrefs.Select(Function(l) Regex.Match(l, "MID=[^&]*&SCR=[^&]*").Value).OrderBy(Function(s) s).ToList
        Assert.Equal({"MID=HM4&SCR=CSHBA", "MID=HM4&SCR=CSHBAC", "MID=HM4_ABB&SCR=CSHRCP", "MID=HM5&SCR=CSHPAY", "MID=HM6&SCR=CSHOPN", "MID=HM7&SCR=CSHCLS"}, screens)
    End Sub

    <Fact>
    Public Sub RoleWithoutScreensSeesNone()
        Dim html As String = New SiteClient().Login("AUDIT1")
        Assert.Contains("No screens", html)
        Assert.Empty(Links(html))
    End Sub

    <Fact>
    Public Sub UnknownUserIsToldSoAndGetsNoSession()
        Dim site As New SiteClient
        ' The id with angle brackets must come back HTML-encoded, so the page encodes the input
        ' rather than echoing it as markup.
        Assert.Contains("Unknown user id NOBODY&lt;1&gt;", site.Login("NOBODY<1>"))
        ' The login page fetched after the failed sign-in shows no menu links.
        Assert.Empty(Links(site.GetPage("/UI_login.aspx")))
    End Sub

    <Fact>
    Public Sub MenuCheckRefusesAuditorAndAllowsTeller()
        Dim sec As New Global.WELNONO.SAM.ClsSecurity
        ' Element 0 is "-1" only when the menu is allowed. On refusal, element 1 carries a
        ' Validations XML block.
        Dim refused() As String = sec.FuncisMnuValid("T1", "AUDIT1", "HM6", "15-Dec-2026  10:00:00", "BR01", "AUDITOR", "<ERRMSG></ERRMSG>")
        Assert.NotEqual("-1", refused(0))
        Assert.Contains("<Validations>", refused(1))
        Assert.Equal("-1", sec.FuncisMnuValid("T1", "MAKER1", "HM6", "15-Dec-2026  10:00:00", "BR01", "TELLER", "<ERRMSG></ERRMSG>")(0))
    End Sub

    <Fact>
    Public Sub MessageRoundTripRefillsTheSameObjects()
        Dim names() As String = {"evUsrId", "evOprtnTag", "evMnuId"}
        Dim ents(2) As Collection, back(2) As Collection
        For i As Integer = 0 To 2
            ' Each entity holds INNERTEXT and NAME. The inner text holds &, < and > so the test
            ' checks that escaping survives the round trip.
            ents(i) = New Collection : ents(i).Add(names(i) & " A&B <x>", "INNERTEXT") : ents(i).Add(names(i), "NAME")
            ' Targets start as "old", so the assertion on the first entity proves it was
            ' overwritten.
            back(i) = New Collection : back(i).Add("old", "INNERTEXT") : back(i).Add(names(i), "NAME")
        Next
        Dim ds As New DataSet("DETAIL")
        Dim dt As DataTable = ds.Tables.Add("TBLCONTROL")
        dt.Columns.Add("BOXML") : dt.Columns.Add("OprtnName") : dt.Columns.Add("HdrCnt", GetType(Int32))
        ' A DBNull column and an Int32 column check that null and type survive serialisation.
        dt.Rows.Add(DBNull.Value, "Cash Opening", 3)
        Dim err As String = "<ERRMSG><Process>Saved</Process></ERRMSG>"
        Dim msg As New clsXMLMessage
        Dim xml As String = msg.FuncSetXMLString(ents, ds, err)

        Dim dsBack As New DataSet
        ' The copy gets the same table and column types from the schema.
        dsBack.ReadXmlSchema(New IO.StringReader(ds.GetXmlSchema))
        ' This stale row must be replaced, since only one row may remain.
        dsBack.Tables("TBLCONTROL").Rows.Add("stale", "stale", 9)
        ' References are kept to prove the parse refills the existing objects instead of replacing
        ' them.
        Dim arr0() As Collection = back, ds0 As DataSet = dsBack, first As Collection = back(0), errBack As String = ""
        msg.FuncGetXMLString(xml, back, dsBack, errBack, ds.GetXmlSchema)

        Assert.Same(arr0, back) : Assert.Same(first, back(0)) : Assert.Same(ds0, dsBack)
        Dim row As DataRow = Assert.Single(dsBack.Tables("TBLCONTROL").Rows.Cast(Of DataRow))
        Assert.True(IsDBNull(row("BOXML")))
        Assert.IsType(Of Int32)(row("HdrCnt"))
        Assert.Equal("evUsrId A&B <x>", back(0)("INNERTEXT"))
        Assert.Equal(err, errBack)
        ' Serialising the refilled objects gives the identical string, so nothing was lost for
        ' these values.
        Assert.Equal(xml, msg.FuncSetXMLString(back, dsBack, errBack))
    End Sub

    <Fact>
    Public Sub ErrorPageShowsTheStoredMessage()
        Dim site As SiteClient = Open("MAKER1", OpeningUrl)
        ' An unterminated XML fragment is posted through the hidden field and the btnHidden
        ' postback.
        site.PostBack(New Dictionary(Of String, String) From {{"TTBCSHOpening$HdnXML", "<NewDataSet><Table>"}}, "btnHidden")
        Assert.Contains("/Includes/TTErrPage.aspx", site.LastUrl)
        Assert.Matches("Error \d+: .+", site.LastHtml)
    End Sub
End Class
