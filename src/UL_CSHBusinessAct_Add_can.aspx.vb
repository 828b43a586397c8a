' Declares the server-side half of an ASP.NET Web Forms page: protected WithEvents fields that the
' page framework binds to the markup's controls by matching ID, plus page-level helper objects and
' working values. Every helper object and initialized field is created when a page instance is
' constructed. ASP.NET builds a new instance for each request, so none of these fields keeps its
' value from one postback to the next. The constructor and InitializeComponent have empty bodies,
' so all setup shown here happens through field initializers, which run in declaration order.
Imports System.Data
Imports System.Data.DataSet
Imports WELNONOFRW.FRW
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports WELNONO.DAL_WELNONO
Imports System
Imports System.Web.Services.WebService

Partial Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET assigns each field here to the control whose ID matches the field name, so renaming
    ''' a field without renaming that control's ID in the markup leaves the field Nothing at
    ''' runtime. WithEvents lets Handles clauses attach to the control's events.
    ''' </summary>
    Protected WithEvents btnChildMnu As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnParent As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnGetIt As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As System.Web.UI.WebControls.Xml
    Protected WithEvents Xml2 As System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' HtmlInputHidden values are posted back with the form, so hidden inputs like this one can
    ''' carry values between requests even though instance fields are reset.
    ''' </summary>
    Protected WithEvents HDNCommon As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnDynTlBrChange As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents ToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnMenuID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLCmpName As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Declared as HtmlTableCell, so the matching td in the markup must carry runat="server" for
    ''' this field to be bound.
    ''' </summary>
    Protected WithEvents tdMenuPath As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBankName As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPrdDesc As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBusDt As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedBy As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbOprTag As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As System.Web.UI.WebControls.Label
    Protected WithEvents HdnStrTag As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_HDU_PK_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGrdRecStatus As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnAddOprtnDet As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnAddToGRDOprtnDet As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BTNBOFill As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BTNViewAll As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents CBOCVType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents CBOCyID As System.Web.UI.WebControls.DropDownList
    Protected WithEvents CHKChkForIDH As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Declared with the control's own type rather than a general web-control type, so page code
    ''' can call that control's members directly without casting.
    ''' </summary>
    Protected WithEvents DENCSHDenmDetl As CyDenom_can
    Protected WithEvents DTXTAcctID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTOprID As System.Web.UI.WebControls.TextBox
    Protected WithEvents GRDOprtnDet As Grid
    Protected WithEvents HDNBOXML As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNOprTag As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNOprtnDetl As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNOprtnName As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNPrdID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNTxnSrc As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNUpdFlag As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLBusnDt As System.Web.UI.WebControls.TextBox
    Protected WithEvents LBLCshrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents LBTNAddOprtnDet As System.Web.UI.WebControls.Label
    Protected WithEvents LBTNBOFill As System.Web.UI.WebControls.Label
    Protected WithEvents LBTNViewAll As System.Web.UI.WebControls.Label
    Protected WithEvents LCBOCVType As System.Web.UI.WebControls.Label
    Protected WithEvents LCBOCyID As System.Web.UI.WebControls.Label
    Protected WithEvents LCHKChkForIDH As System.Web.UI.WebControls.Label
    Protected WithEvents LLBLBusnDt As System.Web.UI.WebControls.Label
    Protected WithEvents LLBLCshrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTTNInsGrpID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTOprID As System.Web.UI.WebControls.Label
    Protected WithEvents TTBCSHBusnsAct As TTBusnOptions
    Protected WithEvents TTFHDNPrdID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTTNInsGrpID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTAcctID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTOprID As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' The Global prefix makes the type name resolve from the root namespace, so a nearer namespace
    ''' or type also called TTtext cannot shadow it. The same applies to the next four fields.
    ''' </summary>
    Protected WithEvents TTNInsGrpID As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTAcctID As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTBrID As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTOprID As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTTokenNum As Global.TTtext.FRW.TTtext
    Protected WithEvents LTXTTokenNum As System.Web.UI.WebControls.Label
    Protected WithEvents VCBOCVType As System.Web.UI.WebControls.Label
    Protected WithEvents VCBOCyID As System.Web.UI.WebControls.Label
    Protected WithEvents VDENCSHDenmDetl As System.Web.UI.WebControls.Label
    Protected WithEvents VGRDOprtnDet As System.Web.UI.WebControls.Label
    Protected WithEvents VLBLBusnDt As System.Web.UI.WebControls.Label
    Protected WithEvents VLBLCshrID As System.Web.UI.WebControls.Label
    Protected WithEvents VTTNInsGrpID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTOprID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divDet As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents LBtnImage As System.Web.UI.WebControls.Label
    Protected WithEvents HdnCusID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Image As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HDNVUIsChildPage As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNVUClrKeyFlds As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNVUClrNonKeyFlds As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNVUScrTaskName As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hidden1 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNQryVUAcronym As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnIsDenmReq As System.Web.UI.HtmlControls.HtmlInputHidden

    Private designerPlaceholderDeclaration As System.Object

#Region "Variables Declaration"

    ''' <summary>
    ''' Must stay above StrSeperator. Field initializers run top to bottom during construction, so
    ''' if this line moved below the next one, FnGetDelimiter would be called on Nothing and page
    ''' construction would throw a NullReferenceException.
    ''' </summary>
    Private objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' The delimiter is looked up once per page instance with the key "GetIt" and then reused as a
    ''' plain string. Each request repeats the lookup, but all code within one request sees the same
    ''' value.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim strlang As String
    ''' <summary>
    ''' Starts as an empty DataSet with no tables, so code reading it must add or load tables before
    ''' indexing into Tables.
    ''' </summary>
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Starts as an empty ERRMSG element rather than an empty string, so it is already well-formed
    ''' XML with a root element before any message is added.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Reset to False on every request, because the page instance holding it is rebuilt each time.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    Dim StrRtnErrMsg As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Unlike dsXML, this DataSet is not created here. It stays Nothing until assigned, and any
    ''' member access before that throws.
    ''' </summary>
    Dim dsFlds As DataSet
    ''' <summary>
    ''' These helper objects are built during page construction whether or not the request ends up
    ''' using them, and each one lives only for that single request.
    ''' </summary>
    Private objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Private objSecurity As New WELNONO.SAM.ClsSecurity
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private ObjOmMgr As New OM_MainPage                                         'Object for Dynamic Data Display
    ''' <summary>
    ''' Only the array variable is declared. It stays Nothing until ReDim or an assignment gives it
    ''' elements, and each element is a VB Collection, whose indexes start at 1.
    ''' </summary>
    Private ColnEntVar() As Collection
    Private objOMan As New CASHIERS.OM.OM_CSHInstLdgr_can
    ''' <summary>
    ''' Boolean fields like this start False on each request. String fields such as ActionTag start
    ''' as Nothing, not as an empty string.
    ''' </summary>
    Private IsChildPage As Boolean
    Private ActionTag As String
    Private objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Private objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' StrAddPageName holds this page's own file name, and StrOpenPageName holds the name of the
    ''' matching view page. Both are fixed literals, so renaming either .aspx file means updating
    ''' these values by hand.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_CSHBusinessAct_View_can.aspx"
    Dim StrAddPageName As String = "UL_CSHBusinessAct_Add_can.aspx"
#End Region

    ''' <summary>
    ''' The body is empty, but VB places all the field initializers above into this constructor,
    ''' after the implicit call to the base Page constructor. Every New object in the fields is
    ''' therefore created here, in declaration order.
    ''' </summary>
    Public Sub New()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

End Class
