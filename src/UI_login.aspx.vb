'*******************************************************************************
'  Class             : WELNONO.UI_login
'  Purpose           : Stand-in for the sign-in service. A user id (no password) fills the
'                      session keys the screens read and lists the screens of the user's job role.
'                      It is also the top menu the screens' Close button leads to.
'*******************************************************************************
Public Class UI_login
	Inherits System.Web.UI.Page

	Protected WithEvents txtUsrId As TextBox
	Protected WithEvents btnLogin As Button
	Protected litMsg As Literal
	Protected litMenu As Literal

	Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		' On a first request by a signed-in user the menu is rebuilt, so the screens' Close
		' button, which leads here, shows it again. An unset session value compares equal to "",
		' so nothing is shown.
		If Not IsPostBack And Session("evUsrId") <> "" Then FnShowMenu()
	End Sub

	Private Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
		Dim StrUsrId As String = Trim(txtUsrId.Text)
		' The previous user's keys are wiped before the lookup, so an unknown id leaves the
		' session empty.
		Session.Clear()
		litMenu.Text = ""
		Dim ds As DataSet = DAL_WELNONO.clsWELNONO.FnGetDataSet("select u.usrid, u.jobrole, b.brid, b.brname, b.bnkname, b.cmpname, b.brcyid, b.busnsdt, b.deflangid, b.prddesc from users u join branch b on b.brid = u.brid where u.usrid = @p0", StrUsrId)
		' Only the first matching row fills the session.
		If ds.Tables(0).Rows.Count = 0 Then
			litMsg.Text = "Unknown user id " & HttpUtility.HtmlEncode(StrUsrId)
			Exit Sub
		End If
		Dim dr As DataRow = ds.Tables(0).Rows(0)
		Session("evUsrId") = dr("usrid")
		Session("evJobRole") = dr("jobrole")
		Session("evLogDt") = Format(Now.Date, Global_asax.DateFormat)
		Session("evLogTime") = Now.ToString("HH:mm:ss")
		Session("evBrId") = dr("brid")
		Session("evBrName") = dr("brname")
		' Dates are stored as text in Global_asax.DateFormat, for example "dd-MMM-yyyy", and the
		' screens read them as formatted strings.
		Session("evBusnsDt") = Format(dr("busnsdt"), Global_asax.DateFormat)
		Session("evBrCyId") = dr("brcyid")
		Session("evBrDefLangId") = dr("deflangid")
		' The date and the time of day are joined by two spaces.
		Session("evDateTime") = Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString
		Session("evUsrBrwLang") = dr("deflangid")
		Session("evCmpName") = dr("cmpname")
		Session("evBnkName") = dr("bnkname")
		Session("evPrdDesc") = dr("prddesc")
		FnShowMenu()
	End Sub

	''' <summary>Links to the screens (menu type S) the job role may open.</summary>
	Private Sub FnShowMenu()
		Dim ds As DataSet = DAL_WELNONO.clsWELNONO.FnGetDataSet("select m.mnuid, m.scrid, m.mnuname, m.link, m.menupath, r.accessrights from menu m join menurights r on r.mnuid = m.mnuid where r.jobrole = @p0 and m.mnutype = 'S' order by m.mnuid, m.scrid", Session("evJobRole"))
		Dim sb As New StringBuilder
		litMsg.Text = HttpUtility.HtmlEncode(Session("evUsrId") & " (" & Session("evJobRole") & "), " & Session("evBrName") & ", business date " & Session("evBusnsDt"))
		For Each dr As DataRow In ds.Tables(0).Rows
			' Each link carries the access rights, menu id, screen id and menu path in its query
			' string, and the whole link is then attribute-encoded.
			Dim StrLink As String = dr("link") & "?ACR=" & dr("accessrights") & "&MID=" & dr("mnuid") & "&SCR=" & dr("scrid") & "&MPT=" & dr("menupath")
			sb.Append("<li><a href=""").Append(HttpUtility.HtmlAttributeEncode(StrLink)).Append(""">").Append(HttpUtility.HtmlEncode(dr("mnuname"))).Append("</a></li>")
		Next
		' A job role with no screens gets a "No screens" line instead of an empty list.
		litMenu.Text = If(sb.Length = 0, "<p>No screens</p>", "<ul id=""menu"">" & sb.ToString & "</ul>")
	End Sub
End Class
