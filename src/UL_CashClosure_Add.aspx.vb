' Declares the server side of an ASP.NET page: controls from the markup exposed as WithEvents
' fields, plus helper objects and state fields created when the page object is built. ASP.NET
' builds a new page instance for every request, so each field starts again from its initializer on
' every postback and carries nothing over between requests. Field initializers run in the order
' written, after the base Page constructor. This is why the delimiter lookup can use the UI helper
' declared just above it.
#Region "Imports"          'Including the Namespaces

Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports OM_Components
Imports WELNONO.DAL_WELNONO


Imports WELNONO.FRW_ENUMERATIONS
Imports WELNONO.CASHIERS.OM
Imports TTStockOnDemand
#End Region

Partial Public Class UL_CashClosure_Add
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Each field name must match the ID of a server control in the markup so that ASP.NET assigns
    ''' it. WithEvents lets methods attach to that control's events through Handles clauses.
    ''' HtmlControls types are plain HTML elements marked runat=server, while WebControls types are
    ''' full ASP.NET server controls.
    ''' </summary>
    Protected WithEvents btnChildMnu As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Hidden inputs keep their values in the posted form. Values that must survive a postback can
    ''' live here, because the page object itself is rebuilt on each request.
    ''' </summary>
    Protected WithEvents HDNCommon As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HdnMenuID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLCmpName As System.Web.UI.WebControls.Label
    Protected WithEvents tdMenuPath As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBankName As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPrdDesc As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBusDt As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbOprTag As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As System.Web.UI.WebControls.Label
    Protected WithEvents HdnStrTag As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_HDU_PK_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGrdRecStatus As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents VTTNInsGrpID As System.Web.UI.WebControls.Label
    Protected WithEvents VLBLBrID As System.Web.UI.WebControls.Label
    Protected WithEvents VLBLBusnDt As System.Web.UI.WebControls.Label
    Protected WithEvents HDNOprID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents VTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNCshrID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents VCBOCyID As System.Web.UI.WebControls.Label
    Protected WithEvents VDENCSHDenmDetl As System.Web.UI.WebControls.Label
    Protected WithEvents CHKChkForIDH As System.Web.UI.WebControls.CheckBox
    Protected WithEvents VCBOCshrID As System.Web.UI.WebControls.Label
    Protected WithEvents LBLBusnDt As System.Web.UI.WebControls.TextBox
    Protected WithEvents HDNPrdID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNOprtnName As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Its type comes from the TTtext assembly rather than the standard WebControls set, so its
    ''' properties and events follow that control, not TextBox.
    ''' </summary>
    Protected WithEvents TTNInsGrpID As TTtext.FRW.TTtext
    Protected WithEvents HDNTxnSrc As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TTFTTNInsGrpID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HDNLogin As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents divDet As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents HdnIsDenmReq As System.Web.UI.HtmlControls.HtmlInputHidden

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Evaluated during construction, once objUIFunctions on the line above already exists. If this
    ''' declaration moved above that one, the call would run on Nothing and throw before the page
    ''' could load.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")

    ''' <summary>
    ''' Starts as an empty DataSet with no tables.
    ''' </summary>
    Dim dsXML As New DataSet

    ''' <summary>
    ''' Starts as an empty ERRMSG element, so the error text is held as an XML string rather than
    ''' plain text.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Starts False on each request and only changes if code sets it during that request.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False

    Private objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New WELNONO.SAM.ClsSecurity

    Dim ObjWELNONO As New clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage

    '/* List using OM component to operate on component's structure */
    Dim ColnEntVar() As Collection
    Dim objOMan As New CASHIERS.OM.OM_CSHInstLdgr
    Dim ActionTag As String
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' Navigation targets held as plain file names. StrAddPageName is this page's own file name.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_CashClosure_View.aspx"
    Dim StrAddPageName As String = "UL_CashClosure_Add.aspx"

    ''' <summary>
    ''' MyBase.New builds the Page base first. VB then runs all the field initializers above in
    ''' declaration order, and the rest of this body is empty.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
End Class
