' Declares the page class UL_CashOpening_Add: the controls its markup exposes to code, and the
' helper objects and settings each page instance starts with. Controls are held as Protected
' WithEvents fields so ASP.NET can bind them by ID and methods can handle their events with
' Handles clauses. Hidden inputs among them carry values between the browser and the server across
' postbacks. The private fields are filled by their initializers in declaration order when the
' page object is constructed. Option Strict is on, so code using these fields must convert types
' explicitly and cannot rely on late binding.
Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports WELNONOFRW
Imports WELNONOFRW.FRW.TTGlobal

Imports WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial

Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTXMLMessage

Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper

Partial Public Class UL_CashOpening_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each field here must share its name with a control ID in the page markup so the page parser
    ''' can assign the control instance to it. A field with no matching control stays Nothing.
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
    Protected WithEvents Xml2 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' A hidden input's Value is posted back with the form, so it is how a value set here survives
    ''' to the next request. Value is always a string, so numbers or dates read from it need
    ''' explicit conversion under Option Strict.
    ''' </summary>
    Protected WithEvents HDNCommon As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnDynTlBrChange As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents ToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnMenuID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLCmpName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdMenuPath As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBankName As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPrdDesc As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBusDt As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedBy As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbOprTag As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HdnStrTag As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_HDU_PK_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGrdRecStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents VTTNInsGrpID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VLBLBrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VLBLBusnDt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HDNOprID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTXTAcctID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents CBOCyID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents CBOCshrID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents VTXTAcctID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HDNOprBrID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LLBLBusnDt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LCBOCyID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LLBLBrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HDNCshrID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTTNInsGrpID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VCBOCyID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VDENCSHDenmDetl As Global.System.Web.UI.WebControls.Label
    Protected WithEvents CHKChkForIDH As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents VCBOCshrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LBLBusnDt As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' These two use project-defined control types. The Global prefix makes the type name resolve
    ''' from the root namespace even if a nested namespace shares its first part.
    ''' </summary>
    Protected WithEvents DENCSHDenmDetl As Global.WELNONO.CyDenom
    Protected WithEvents HDNOprtnName As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LCHKChkForIDH As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TTNInsGrpID As Global.TTtext.FRW.TTtext
    Protected WithEvents HDNTxnSrc As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TTFTTNInsGrpID As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents LCBOCshrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HDNLogin As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divDet As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents HDNQryVUAcronym As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnIsDenmReq As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Dim at class level declares Private fields, visible to every part of this partial class but
    ''' not outside it.
    ''' </summary>
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Depends on objUIFunctions from the line above, because VB runs field initializers in
    ''' declaration order. Moving this line above that one would call FnGetDelimiter on Nothing and
    ''' throw a NullReferenceException while the page is being constructed.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    ''' <summary>
    ''' strlang and StrXmlCaption have no initializer and are Nothing until assigned. Calling a
    ''' String method on either before then throws.
    ''' </summary>
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Starts as an empty ERRMSG element rather than an empty string, so it is already well-formed
    ''' XML before any message is added.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Starts False. A new page object is built for every request, so a value set during one
    ''' request does not carry over to the next.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    Dim StrXmlCaption As String
    ''' <summary>
    ''' Each New in these fields creates a fresh object per page instance. That construction happens
    ''' on every request, postbacks included, and no instance is shared between users.
    ''' </summary>
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New WELNONO.SAM.ClsSecurity
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    Dim objOMan As New CASHIERS.OM.OM_CSHInstLdgr
    ''' <summary>
    ''' IsChildPage defaults to False just like blnHasChildPage, though only the latter states it.
    ''' ActionTag starts as Nothing.
    ''' </summary>
    Dim IsChildPage As Boolean
    Dim ActionTag As String

    Dim objErr As New ErrorHandler
    Dim objTdll As New StrManip
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' Both are bare file names with no path. StrAddPageName equals this page's own file name, and
    ''' StrOpenPageName names a different page.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_CashOpening_View.aspx"
    Dim StrAddPageName As String = "UL_CashOpening_Add.aspx"

    ''' <summary>
    ''' The body is empty, but VB places the field initializers into the constructor, so every New
    ''' and initial value above runs here before the page processes the request.
    ''' </summary>
    Public Sub New()
    End Sub

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

End Class
