' Runs the page's designer setup during the Init event, and turns any failure there into a stored
' error message and a redirect to a shared error page.
Imports System.text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml.Xsl
Imports System.Web
Imports System.Web.Security
Imports System.Web.HttpServerUtility
Imports System.Web.HttpApplication
Imports System.Web.HttpApplicationState
Imports System.Web.HttpCookieCollection
Imports System.Web.HttpRequest
Imports System.Web.HttpResponse
Imports System.IO.File


Imports TTConstants
Imports TTTabs
Imports TTSearch
Imports TTCombo
Imports TTGrid
Imports TTPanel
Imports TTFooter
Imports TTDataGrid
Imports TTDropDownList
Imports TTTextBox
Imports TTCheckBox
Imports TTButton
Imports TTTopAddBar
Imports TTTopBar
Imports TTMenu
Imports TTtracefunctions
Imports WELNONOFRW.FRW.TTErrorHandler


Partial Public Class UL_CashOpening_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs before the page loads, so a failure here stops the page before any of its own
    ''' processing.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        Catch ex As Exception
            ' Publishing first records the exception even if building the message below fails.
            ExceptionManager.Publish(ex)
            ' The Catch fills the VB Err object from ex, so Err.Number and Err.Description
            ' describe this same exception.
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            ' The message travels through Session because the redirect starts a new request.
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
End Class
