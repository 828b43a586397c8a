#Region "Imports"

Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports WELNONOFRW.FRW

#End Region

Partial Public Class UL_CashClosure_Add
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	''' <summary>
	''' Runs on Init, before Load, so the designer-declared controls are set up before any page
	''' code uses them. Any failure goes to the shared error page instead of surfacing as an
	''' unhandled error.
	''' </summary>
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		Try
			InitializeComponent()
		Catch ex As Exception
			' The exception is logged first, so it is recorded even if building the user
			' message below fails.
			TTErrorHandler.ExceptionManager.Publish(ex)
			' The message is kept in Session because the redirect starts a new request, and
			' nothing held by this page instance carries over to it.
			Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
			' Response.Redirect ends the current response, so nothing after this call runs for
			' this request.
			Response.Redirect("/Includes/TTErrPage.aspx")
		End Try
	End Sub

#End Region

#Region " Controls "

#End Region

#Region " Page Layout Design "


#End Region

End Class
