' Drives the lifecycle and server-side button events of an ASP.NET form, handing the real work to
' helper methods elsewhere in the partial class. Page_Load checks the login and the menu
' permission. On the first load it builds the dataset, caption XML and schema, fills the combos,
' and may replay a parent screen's toolbar action saved in Session. On postbacks it restores that
' state from ViewState and Session instead. PreRender then clears one-shot Session keys and
' registers the client scripts, while the click handlers route postbacks from hidden buttons.
' Every handler uses the same error path: publish the exception, store a message in
' Session("TTErrMsg"), and redirect to the error page.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WELNONOFRW.FRW
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Xml
Partial Public Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            InitializeComponent()

        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            ' Err.Number and Err.Description still carry the caught exception here, because VB
            ' fills the Err object when a Catch block is entered.
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim StrMnuErrMsg() As String
            ' A missing session value also matches, because VB compares Nothing as an empty
            ' string. The login redirect is done by a client script, and the early exit skips
            ' saving state at the end of the method.
            If Session("evUsrId") = "" Then
                Dim strScript As String = "<SCRIPT language='javascript'>FnLinkUp('" & "/UI_login.aspx" & "')</SCRIPT>"
                RegisterStartupScript("Login", strScript)
                Exit Sub
            End If

            If Not IsPostBack Then
                FnVerifyChildPage()
                FnInitScrSessions()
            Else
                ' The first-load branch is not repeated on postbacks, so the child-page flag is
                ' read back from ViewState here.
                IsChildPage = ViewState.Item("IsChildPage")
            End If

            '***Audit Trail
            Session("UNQID") = Session.SessionID
            StrMnuErrMsg = objSecurity.FuncisMnuValid(Session.Item("UNQID"), Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), Session.Item("evBrId"), Session.Item("evJobRole"), StrErrMsg)
            ' Any value other than "-1" in the first element fails the check. On the first failure
            ' the message in element 1 is kept and FnShowMsgPage gets "PB", with IsFromPostBack
            ' set. A later failing load then goes to ProcBtnUp instead.
            If Not (StrMnuErrMsg(0) = "-1") Then
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = StrMnuErrMsg(1)
                    FnShowMsgPage("PB", False)
                    Exit Sub
                End If
            End If
            'Screen type from session
            If Session("evScrType") <> Nothing And Not Trim(Session("evScrType")) = "" Then
                ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(ViewState("ScrType"))
            End If
            GetEntColFrmStorage()
            ProcRefreshSessions()
            If Not IsPostBack Then
                ' Both buttons are hidden first, so that in non-view mode exactly one of them is
                ' shown further down. In view mode both stay hidden.
                BtnParent.Visible = False
                BtnClose.Visible = False
                ' A tag whose first character is "V" takes the dataset from Session. Any other tag
                ' creates a fresh dataset and entity variables.
                If Not Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    FnInitDataset()
                    procInitEntVar()

                Else
                    GetDsfldsFrmSession()

                End If

                '******Assing Value to Screen Controls
                ProcAsgnEntValues()

                '******Pass XML string of ScrLayoutTag
                StrXmlCaption = FnXMLforCaption()
                ' The caption XML goes through a DOM so ProcAsgnValToCaptn can change it. It is
                ' then written back as text to objOMan and to ViewState, which is where postbacks
                ' restore it from further down.
                Dim objDomDocCaption As New XmlDocument
                objDomDocCaption.LoadXml(StrXmlCaption)

                ProcAsgnValToCaptn(objDomDocCaption)
                StrXmlCaption = objDomDocCaption.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                ViewState("StrXmlCaption") = StrXmlCaption

                ' The schema follows the same pattern as the caption: objOMan gets it for this
                ' request and ViewState keeps it for later postbacks.
                StrDetXmlSchema = dsFlds.GetXmlSchema()
                objOMan.ScrXmlSchema = StrDetXmlSchema

                ViewState("StrDetXmlSchema") = StrDetXmlSchema

                ' The audit row is written on the first load only, not on every postback.
                objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                FnFillcombo(CBOCVType, "CVT")
                ' The denomination control gets its CyID from Session before the currency combo is
                ' filled.
                DENCSHDenmDetl.CyID = Session.Item("evBrCyId")
                FnFillcombo(CBOCyID, "CY")
                TTBCSHBusnsAct.Language = Session.Item("evUsrBrwLang")
                FnAssignToDataset()

                ' This runs after FnAssignToDataset, so the XML string in the hidden field holds
                ' the values just assigned.
                Hdnxml.Value = objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)
                '******If query screen then retrieve data from DB and populate screen.
                If Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    ProcViewPgOpenAction()
                End If

                ' Replays a button press left in Session by an earlier request. The key is removed
                ' before acting so it is not replayed again.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' Parent state sits under Session keys prefixed with this screen's ID. For
                        ' an ID of "X", the keys are "XPrntTlBarAXN" and "XDsflds".
                        FnChangeColValues("evOprtnTag", Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN"), False)
                        GetEntColFrmStorage()
                        GetDsfldsFrmSession()
                        ' The parent's dataset is staged in Session("Dsflds") while the task runs
                        ' and the toolbar action is replayed. It is then loaded into dsFlds and
                        ' the staging key removed, and the controls are refilled a second time
                        ' from the restored data.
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
                If Not Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    If IsChildPage Then
                        BtnParent.Visible = True
                        FnInitDataset()
                        FnRetSessionVar()
                    Else
                        BtnClose.Visible = True
                        ' "Z" or an empty toolbar value means no action is pending, so a top-level
                        ' page starts in the cancelled state. btnGHUHidden sets the same "Z"
                        ' value.
                        If ToolTxt.Value = "Z" Or ToolTxt.Value = "" Then
                            ProcCancelAction()
                        End If
                    End If

                    Dim RtnObj As Object
                    'Mandatory for all DB Updation...
                    '******Functions Defined in Base form load
                    RtnObj = FnPageInitFuncs()
                    ' "-1" means continue. Any other result stops the load after FnShowMsgPage
                    ' gets the first character of the operation tag.
                    If RtnObj <> "-1" Then
                        ViewState("IsFromPostBack") = "True"
                        FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                        Exit Sub
                    End If
                    FnRetriveFromDs()
                    '******Once the object is used is SetPageEntryInfo(). Save the information in ViewState to help identify the right object to be used in OperationsMngt_IndexPage.
                    ViewState("DefaultOMTask") = ViewState("OMTaskGroup")
                    ' On a first load this script is registered only outside view mode. Postbacks
                    ' register it with the same key below.
                    Dim strScript As String = "<SCRIPT language='javascript'>function OnLoad(){FnShowDenom();}" _
                               & "                          </SCRIPT>"

                    RegisterStartupScript("Approp", strScript)
                End If

            Else
                    Dim strScript As String = "<SCRIPT language='javascript'>function OnLoad(){FnShowDenom();}" _
                           & "                          </SCRIPT>"

                    RegisterStartupScript("Approp", strScript)

                    ' On postback the business options and denomination XML are rebuilt from the
                    ' posted controls before the stored caption and schema are given back to
                    ' objOMan.
                    FnLoadBsnsOptns()
                    FnFormDenomXML(TTBCSHBusnsAct, DENCSHDenmDetl)

                    StrDetXmlSchema = ViewState("StrDetXmlSchema")
                    StrXmlCaption = ViewState("StrXmlCaption")
                    objOMan.ScrXmlCaption = StrXmlCaption
                    objOMan.ScrXmlSchema = StrDetXmlSchema

                    GetEntColFrmStorage()
                    GetDsfldsFrmSession()
                End If
                ' Entity values and the dataset are saved back on every path that reaches this
                ' point. The early Exit Sub paths above skip this save.
                AsgnEntColintoStorage()
                AsgnDsfldsintoSession()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub Page_PreRender(sender As System.Object, e As System.EventArgs) Handles Me.PreRender
        Dim ScrStrTemp As String
        Dim strScrID As String
        Try

            ' PreRender runs after Page_Load, so the replay above has already read these
            ' screen-scoped keys before they are deleted on the first load.
            strScrID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                If Not (Session(strScrID + "PrntTlBarAXN") Is Nothing) Then
                    Session.Remove(strScrID + "PrntTlBarAXN")
                End If
                If Not (Session(strScrID + "CALLED") Is Nothing) Then
                    Session.Remove(strScrID + "CALLED")
                End If
            End If
            ' Skipped if something earlier in the request already registered the "ExecuteTask"
            ' script, so the task is not queued twice.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            If ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"), False)
            End If
            ' fnOnProcessEnd is registered on every request that gets this far.
            ScrStrTemp = "<script language=JavaScript>"
            ScrStrTemp = ScrStrTemp & "fnOnProcessEnd();<"
            ScrStrTemp = ScrStrTemp & "/script>"
            RegisterStartupScript("OnProcessEnd", ScrStrTemp)
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' The toolbar action comes from the trimmed hidden field and runs before
            ' FnCallAppropriation.
            FnToolbarActions(ToolTxt.Value.Trim(), False)
            FnCallAppropriation()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            Dim RtnObj As Object
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' "-1" means continue, as in Page_Load. Otherwise ViewState records the event together
            ' with its source control, in the form "True#btnHidden", and the OM task group is
            ' taken from the dataset.
            RtnObj = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If RtnObj <> "-1" Then
                ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()
            ' A non-empty evOMSplValue is registered word for word as a startup script.
            If Not FnRtnColValue("evOMSplValue") = "" Then
                RegisterStartupScript("btnHidden", FnRtnColValue("evOMSplValue"))
            End If

        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnGHUHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
            ' A value of "1" in the error field resets both toolbar fields to "Z" and falls back
            ' to the previous toolbar action instead of running the GHU action.
            If HdnErrMsgvalue.Value = "1" Then
                ToolTxt.Value = "Z"
                PrevToolTxt.Value = "Z"
                FnChangeToPreTBAction()
            Else
                FnGHUToolBarAction(ToolTxt.Value.Trim, False)
                FnCallAppropriation()
            End If

        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' A pending acronym is moved into txtGetIt and cleared. The registered script then
            ' clicks btnGetIt on the client, so FnGetIt runs on the next postback rather than in
            ' this one.
            If Session("ACRONYM") <> Nothing Then
                txtGetIt.Value = Session("ACRONYM")
                Session("ACRONYM") = Nothing
                Dim strScript As String = "<script language=javascript>document.getElementById('btnGetIt').click();</script>"
                RegisterStartupScript("getAcronym", strScript)
            Else
                ProcBtnUp()
                ' Page_Load reads this on the next first load and restores the parent's toolbar
                ' action and dataset; only a child page replays it.
                If IsChildPage = True Then Session("BtnTriggered") = "BtnParent"
            End If
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            ' Reached directly or through the script that BtnParent_ServerClick registers once it
            ' has filled txtGetIt.
            FnGetIt()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
End Class
