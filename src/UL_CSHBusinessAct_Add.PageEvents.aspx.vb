' Runs the page lifecycle and server-side button events of a data-entry screen. Page_Load checks
' the login and menu access, then either starts a fresh dataset and entity collection or restores
' them. It also builds the caption XML and dataset schema, fills the combos, and can replay a
' parent's toolbar action that was flagged in session. Page_PreRender clears the screen-prefixed
' session keys after the first load, runs any pending task and registers the closing client
' script. The hidden-button handlers pass client toolbar and event actions to shared routines,
' with state carried between requests in Session, ViewState and hidden fields.
Imports System
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Web.UI
Imports System.DateTime
Imports System.IO.StreamReader
Imports System.IO.FileInfo
Imports System.Web
Imports WELNONOFRW
Imports System.data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports WELNONOFRW.FRW
Imports WELNONO.SAM
Imports OM_CASHIERS

Partial Public Class UL_CSHBusinessAct_Add
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

#End Region

#Region "PageLoad/PreRender"

    ''' <summary>
    ''' Each handler in this class catches errors the same way: it publishes the exception, stores a
    ''' formatted message in Session("TTErrMsg") and redirects to the shared error page.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            InitializeComponent()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim ArryFuncRes() As String
            Dim strDenom As String
            ' An empty user id means nobody is logged in, so a startup script sends the browser to
            ' the login page and nothing else runs in this request.
            If Session("evUsrId") = "" Then
                Dim strScript As String
                strScript = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", strScript)
                Exit Sub
            End If
            ' IsChildPage is worked out only on the first load; postbacks read it back from
            ' ViewState.
            If Not IsPostBack Then
                FnVerifyChildPage()
                FnInitScrSessions()
            Else
                IsChildPage = ViewState("IsChildPage")
            End If
            Session("UNQID") = Session.SessionID
            ArryFuncRes = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString(), Session("evBrId"), Session("evJobRole"), StrErrMsg)
            ' Element 0 equal to "-1" means the menu check passed. Any other value shows a message
            ' page with element 1 as its text and sets IsFromPostBack, so the following request
            ' returns through ProcBtnUp.
            If ArryFuncRes(0) <> "-1" Then
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = ArryFuncRes(1)
                    FnShowMsgPage("PB", False)
                    Exit Sub
                End If
            End If
            ' A screen type passed in through session is copied to ViewState and the hidden field
            ' and then cleared, so it takes effect only once.
            If Session("evScrType") <> Nothing And Trim(Session("evScrType")) <> "" Then
                ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(ViewState("ScrType"))
            End If
            GetEntColFrmStorage()
            ProcRefreshSessions()
            If Not IsPostBack Then
                BtnParent.Visible = False
                BtnClose.Visible = False
                ' An operation tag starting with "V" is view mode, which reloads the dataset
                ' fields from session instead of starting a fresh dataset.
                If Left(FnRtnColValue("evOprtnTag"), 1) <> "V" Then
                    FnInitDataset()
                    procInitEntVar()
                Else
                    GetDsfldsFrmSession()
                End If
                ProcAsgnEntValues()

                ' The caption XML and dataset schema are kept in both objOMan and ViewState,
                ' because postbacks restore them from ViewState instead of rebuilding them.
                StrXmlCaption = FnXMLforCaption()
                Dim xmlCapDoc As New System.Xml.XmlDocument
                xmlCapDoc.LoadXml(StrXmlCaption)

                ProcAsgnValToCaptn(xmlCapDoc)
                StrXmlCaption = xmlCapDoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                ViewState("StrXmlCaption") = StrXmlCaption
                StrDetXmlSchema = dsFlds.GetXmlSchema()
                objOMan.ScrXmlSchema = StrDetXmlSchema
                ViewState("StrDetXmlSchema") = StrDetXmlSchema
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                FnFillcombo(Me.CBOCVType, "CVT")
                ' The denomination control takes the branch currency from session.
                Me.DENCSHDenmDetl.CyID = Session("evBrCyId")
                FnFillcombo(Me.CBOCyID, "CY")
                TTBCSHBusnsAct.Language = Session("evUsrBrwLang")

                FnAssignToDataset()
                ' Hdnxml carries the entity values and the dataset to the client as an XML string.
                Hdnxml.Value = objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)
                If Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    ProcViewPgOpenAction()
                End If
                ' BtnTriggered is set by an earlier request. It is removed before it is acted on,
                ' so the replay happens only once.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' The operation tag and toolbar action come from session keys prefixed
                        ' with this page's screen id. Page_PreRender removes those keys
                        ' afterwards, so they must be read here on the first load.
                        FnChangeColValues("evOprtnTag", Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN"), False)

                        GetEntColFrmStorage()
                        GetDsfldsFrmSession()
                        ' The dataset saved under the screen prefix is copied to the plain
                        ' "Dsflds" key for FnExecuteTask and the toolbar action. After the toolbar
                        ' action, dsFlds is reloaded from that key, the key is removed and the
                        ' fields are refreshed again.
                        Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "Dsflds")
                        FnExecuteTask(False)
                        FnRetriveFromDs()
                        ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")

                        FnToolbarActions(ToolTxt.Value, True)
                        dsFlds = Session("Dsflds")
                        Session.Remove("Dsflds")
                        FnRetriveFromDs()

                    End If
                End If
                If Left(FnRtnColValue("evOprtnTag"), 1) <> "V" Then
                    If IsChildPage Then
                        BtnParent.Visible = True
                        FnInitDataset()
                        FnRetSessionVar()
                    Else
                        BtnClose.Visible = True
                        ' For a page that is not a child page, an empty toolbar value or "Z" runs
                        ' the cancel action so the screen opens in its reset state.
                        If ToolTxt.Value = "Z" Or ToolTxt.Value = "" Then
                            ProcCancelAction()
                        End If
                    End If
                    Dim objMsg As Object
                    objMsg = FnPageInitFuncs()
                    ' "-1" means the initial functions succeeded. Any other result shows a message
                    ' page for the current operation and stops loading.
                    If objMsg <> "-1" Then
                        ViewState("IsFromPostBack") = "True"
                        FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                        Exit Sub
                    End If
                    FnRetriveFromDs()
                    ' The starting OM task group is remembered as the default.
                    ViewState("DefaultOMTask") = ViewState("OMTaskGroup")
                    strDenom = "<SCRIPT language='javascript'>function OnLoad(){FnShowDenom();}" & _
                                         "                          OnLoad()</SCRIPT>"
                    RegisterStartupScript("Approp", strDenom)
                End If
            Else
                ' On postback the denomination script is registered again, the options and
                ' denomination XML are reloaded, the caption and schema come back from ViewState,
                ' and the entity collection and dataset come back from storage.
                Dim strLoadDenom As String
                strLoadDenom = "<SCRIPT language='javascript'>function OnLoad(){FnShowDenom();}" & _
                                             "                          OnLoad()</SCRIPT>"
                RegisterStartupScript("Approp", strLoadDenom)

                FnLoadBsnsOptns()


                FnFormDenomXML(TTBCSHBusnsAct, DENCSHDenmDetl)

                StrDetXmlSchema = ViewState("StrDetXmlSchema")
                StrXmlCaption = ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' The entity collection and dataset are saved on every path that reaches this point.
            ' The earlier Exit Sub branches skip this save.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            Dim strPageStatus As String
            Dim StrScrId As String
            StrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)


            ' These screen-prefixed keys are removed only after Page_Load has read them on the
            ' first load.
            If Not IsPostBack Then
                If Not Session(StrScrId + "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(StrScrId + "PrntTlBarAXN")
                End If
                If Not Session(StrScrId + "CALLED") Is Nothing Then
                    Session.Remove(StrScrId + "CALLED")
                End If
            End If
            ' The task runs here only if no "ExecuteTask" script was already registered in this
            ' request.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            '*****Registration Script Block for Handling OM Task *****
            If ViewState("OMTaskGroup") <> Nothing Then
                ' An OM task group held in ViewState registers its startup script on each render.
                ProcRegStartOMTask(ViewState("OMTaskGroup"), False)
            End If
            '*****Registration Script Block for Handling OM Task *****
            strPageStatus = "<script language=JavaScript>"
            strPageStatus = strPageStatus & "fnOnProcessEnd();<"
            strPageStatus = strPageStatus & "/script>"

            ' fnOnProcessEnd is called in the browser on each rendered response.
            RegisterStartupScript("OnProcessEnd", strPageStatus)
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

#Region "Toolbar"
    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' The action code comes from the ToolTxt hidden field, trimmed. The appropriation call
            ' follows it.
            FnToolbarActions(ToolTxt.Value.Trim, False)
            FnCallAppropriation()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            Dim objMsg As Object
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' "-1" means no message. Otherwise the event source is recorded in ViewState, a
            ' message page is shown and the OM task group is refreshed.
            objMsg = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If (objMsg <> "-1") Then
                ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds) '**HPQC-1286 (multiple msg span issue)
                Exit Sub
            End If
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()

            ' A non-empty evOMSplValue is registered as startup script text as it stands.
            If FnRtnColValue("evOMSplValue") <> "" Then
                Dim strFuncName As String
                strFuncName = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", strFuncName)
            End If
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnGHUHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
            ' When HdnErrMsgvalue is "1", the current and previous toolbar values are both reset
            ' to "Z" and the screen reverts to the previous action instead of running a new one.
            If HdnErrMsgvalue.Value = "1" Then

                ToolTxt.Value = "Z"
                PrevToolTxt.Value = "Z"
                FnChangeToPreTBAction()
                Exit Sub
            End If
            FnGHUToolBarAction(ToolTxt.Value.Trim, False)
            FnCallAppropriation()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

#Region "Detail Up & Close Button"

    Private Sub BtnParent_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' When a stored ACRONYM is present, it is moved into txtGetIt and cleared, and a
            ' client script clicks btnGetIt so that btnGetIt_ServerClick handles it on the next
            ' postback.
            If Session("ACRONYM") <> Nothing Then
                txtGetIt.Value = Session("ACRONYM")
                Session("ACRONYM") = Nothing
                Dim sScript As String = "<script language=javascript>" & _
                                        "document.getElementById('btnGetIt').click();" & _
                                        "</script>"

                RegisterStartupScript("getAcronym", sScript)
            Else
                ProcBtnUp()
                ' Page_Load reads this flag on the next first load to replay the parent's
                ' toolbar action; only a child page replays it.
                If IsChildPage = True Then Session("BtnTriggered") = "BtnParent"
            End If
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Delegates entirely to ProcBtnClose.
    ''' </summary>
    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "Client Events"
    ''' <summary>
    ''' Delegates entirely to FnGetIt, which btnGetIt triggers from the client, including the click
    ''' scripted by BtnParent_ServerClick.
    ''' </summary>
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

End Class
