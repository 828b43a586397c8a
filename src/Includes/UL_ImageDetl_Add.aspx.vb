'*******************************************************************************
'  Class             : WELNONO.UL_ImageDetl_Add
'  Purpose           : Image/signature popup of the business-activity screens: shows the
'                      purpose, branch, product, account and customer the screen stored in Session.
'*******************************************************************************
Public Class UL_ImageDetl_Add
	Inherits System.Web.UI.Page

	Protected litImgDetl As Literal

	Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		Dim sb As New StringBuilder("<table>")
		For Each StrKey As String In New String() {"Img_Purpose", "Img_BrID", "Img_PrdID", "Img_AcctID", "Img_CusID"}
			sb.Append("<tr><td>").Append(StrKey).Append("</td><td>").Append(HttpUtility.HtmlEncode(Session(StrKey))).Append("</td></tr>")
		Next
		litImgDetl.Text = sb.Append("</table>").ToString
	End Sub
End Class
