'*******************************************************************************
'  Class             : WELNONO.TTErrPage
'  Purpose           : Shows the error message a failing page stored in Session("TTErrMsg").
'*******************************************************************************
Public Class TTErrPage
	Inherits System.Web.UI.Page

	Protected litErrMsg As Literal

	Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		litErrMsg.Text = HttpUtility.HtmlEncode(Session("TTErrMsg"))
	End Sub
End Class
