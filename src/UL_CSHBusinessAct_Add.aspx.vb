' Declares the code-behind for an ASP.NET page: the server controls it wires up and the page-level
' fields its handlers share. ASP.NET builds a new page object for each request, so every field
' here is created fresh per request and keeps nothing between postbacks. Field initializers run in
' declaration order when the page object is constructed, before any page event, so a later field
' can use an earlier one.
Imports System.Xml
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.Services

Imports System.Resources

Imports Microsoft.VisualBasic


Imports WELNONOFRW.FRW
Imports WELNONO.SAM

Imports WELNONO.DAL_WELNONO


Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Object
Imports System.Array

Imports OM_MainPage

Imports WELNONO.CASHIERS

Imports WELNONO.CASHIERS.OM

Imports TTtext.FRW

Partial Public Class UL_CSHBusinessAct_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Protected WithEvents lets handlers in this partial class attach with Handles clauses; each
    ''' field name must match a control ID in the markup, or the field stays Nothing and any use of
    ''' it throws at run time.
    ''' </summary>
    Protected WithEvents btnChildMnu As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnParent As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnGetIt As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Hidden inputs carry values through the browser and back on each postback, which is the only
    ''' way state reaches the next request, since the page's fields are rebuilt.
    ''' </summary>
    Protected WithEvents HDNCommon As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents VDENCSHDenmDetl As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VGRDOprtnDet As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VLBLBusnDt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VLBLCshrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTTNInsGrpID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAcctID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTOprID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' HtmlGenericControl gives server-side access to these elements, such as toggling visibility
    ''' or setting attributes.
    ''' </summary>
    Protected WithEvents divDet As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents LBtnImage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HdnCusID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Image As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HDNVUIsChildPage As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNVUClrKeyFlds As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNVUClrNonKeyFlds As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNVUScrTaskName As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hidden1 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNQryVUAcronym As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnIsDenmReq As Global.System.Web.UI.HtmlControls.HtmlInputHidden

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Page Variables"

    Dim objUIFunctions As New clsUIFunctions
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    ''' <summary>
    ''' dsXML starts as an empty DataSet, whereas dsFlds (declared with the actions) stays Nothing until assigned.
    ''' </summary>
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Starts as an empty error element rather than Nothing, so string or XML use of it works
    ''' before any error text is added.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Defaults to False, so override stays off unless later code sets it.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    Dim StrRtnErrMsg As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' These helper objects are built eagerly for every request, even when a handler never uses
    ''' them.
    ''' </summary>
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New SAM.ClsSecurity
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Declared without a size, so the array is Nothing until it is assigned; indexing it before
    ''' that throws.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim objOMan As New OM.OM_CSHInstLdgr
    Dim ActionTag As String
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' Target pages are held as plain file names, so renaming either .aspx file means updating
    ''' these strings too.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_CSHBusinessAct_View.aspx"
    Dim StrAddPageName As String = "UL_CSHBusinessAct_Add.aspx"

#End Region


End Class
