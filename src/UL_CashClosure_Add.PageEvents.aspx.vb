Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Web.HttpServerUtility
Imports System.DBNull
Imports WELNONO.CASHIERS.OM
Imports WELNONO.SAM
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTValueHandler

Partial Public Class UL_CashClosure_Add
    Inherits System.Web.UI.Page
#Region " Parameters declarations "
    Dim StrRtnErrMsg As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
#End Region
#Region " Controls declarations "
    Protected WithEvents BtnParent As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnGetIt As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents PrevToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents CBOCyID As System.Web.UI.WebControls.DropDownList
    Protected WithEvents CBOCshrID As System.Web.UI.WebControls.DropDownList
    Protected WithEvents TXTAcctID As TTtext.FRW.TTtext
    Protected WithEvents TTBCSHClosure As TTBusnOptions
    Protected WithEvents DENCSHDenmDetl As CyDenom
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HDNQryVUAcronym As System.Web.UI.HtmlControls.HtmlInputHidden
#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim StrSesExpScript As String
        Dim StrRes As String()
        Dim StrScript As String
        Dim xmlDom As XmlDocument
        Dim StrLoadScript As String
        Dim rtnVal As Object
        Dim StrPostScript As String
        Try

            ' Session.Timeout is in minutes and setTimeout takes milliseconds. A 20-minute timeout
            ' gives 20 * 60 * 1000 = 1,200,000 ms, so FnSessionEnded runs on the client when the
            ' server session would lapse.
            StrSesExpScript = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", StrSesExpScript)

            ' With no user id in session, the page only registers the login redirect script and
            ' stops. No rights check, dataset or audit work runs.
            If Session("evUsrId") = "" Then
                StrScript = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrScript)
                Exit Sub
            End If

            If Not IsPostBack Then
                FnVerifyChildPage()
                FnInitScrSessions()
            Else
                ' IsChildPage is worked out only on first load, so every postback must take it
                ' back from ViewState.
                IsChildPage = ViewState("IsChildPage")
            End If

            Session("UNQID") = Session.SessionID
            StrRes = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) _
                                                & "  " & Now.TimeOfDay.ToString, Session("evBrId"), Session("evJobRole"), StrErrMsg)
            ' A result of "-1" lets the page carry on. Any other value shows StrRes(1) once and
            ' sets IsFromPostBack. The next load that fails the check goes straight up a level
            ' instead.
            If Not StrRes(0) = "-1" Then
                ' IsFromPostBack is also read in btnHdnErrMsg_ServerClick. There, answering the
                ' message with anything other than "Y" goes up a level and resets the flag to
                ' "False".
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = StrRes(1)
                    FnShowMsgPage("PB", False)
                    Exit Sub
                End If
            End If

            ' evScrType is used only once. It is copied to ViewState and blanked in Session so it
            ' does not carry over to the next page opened.
            If Session("evScrType") <> Nothing And Trim(Session("evScrType")) <> "" Then
                ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(ViewState("ScrType"))
            End If

            GetEntColFrmStorage()        '***Clear Entcol Session when from other Page
            ProcRefreshSessions()     '***is used to clear out certain sessions 
            If ViewState("OMTaskGroup") <> Nothing Then ProcRegStartOMTask(ViewState("OMTaskGroup"), False)

            If Not IsPostBack Then             '*** create an empty dataset containing table(s) with structure only

                BtnParent.Visible = False
                BtnClose.Visible = False
                ' For an operation tag starting with "V", the dataset already stored in session is
                ' reused. Otherwise an empty one is built from structure only.
                If Not Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    FnInitDataset()
                    procInitEntVar()
                Else
                    GetDsfldsFrmSession()
                End If
                ProcAsgnEntValues()   '*** Assign values to UI  control 

                '*** Generate captions 
                StrXmlCaption = FnXMLforCaption()
                xmlDom = New XmlDocument
                xmlDom.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(xmlDom)
                StrXmlCaption = xmlDom.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption 'set figoman mssgmgr_startTask
                ' On postback the caption XML and schema are taken from ViewState, not rebuilt.
                ' Both must be saved here or objOMan gets nothing after the first request.
                ViewState("StrXmlCaption") = StrXmlCaption 'For GotFocus

                StrDetXmlSchema = dsFlds.GetXmlSchema   '*** No need to put Single quotes. FIGO Parser will take care of putting it '
                objOMan.ScrXmlSchema = StrDetXmlSchema
                ViewState("StrDetXmlSchema") = StrDetXmlSchema 'For GotFocus IN SearchPage

                '***Simple Audit Trail call 
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), _
                Format(Now.Date, Global_asax.DateFormat), "PageLoad")

                '*** Load Combos 
                FnFillcombo(CBOCshrID, "CSHID")
                FnFillcombo(CBOCyID, "CY")


                '*** Set Screen Level Global values 
                DENCSHDenmDetl.CyID = Session("evBrCyId")
                TTBCSHClosure.Language = Session("evUsrBrwLang")
                CBOCyID.AutoPostBack = True
                TXTAcctID.AutoPostBack = True


                If Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then ProcViewPgOpenAction()
                If Session("BtnTriggered") IsNot Nothing Then

                    If Session("BtnTriggered") = "btnGetIt" Then '*** this is User initiated From Get it Button 
                        ' The trigger is removed before the action runs, so an action that throws
                        ' does not fire again on the next load.
                        Session.Remove("BtnTriggered")              '*** Remove this session ASAP 
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then

                        '*** Two things to look for 
                        '*** 1. Check the last known OprtnTag for a instance of page with in the application scope 
                        '*** 2. Understand or Check if the page is Child or Parent 
                        '*** If Child, The Process Group and Mode works fine 
                        '*** If Parent , This page either should show the hitrole or the simple cancel 
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")

                        ' The parent's toolbar action is kept under a key prefixed with this
                        ' page's hidden value. Page_PreRender deletes that key on first load, so
                        ' it can only be read here during Load.
                        FnChangeColValues("evOprtnTag", Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"), False)
                        GetEntColFrmStorage()               '*** Getting the EntityColection which could have  been stored from other page Event actions 
                        GetDsfldsFrmSession()

                        ' Dsflds is staged under the plain key for the task and toolbar steps. It
                        ' is read back into dsFlds and the key removed, and the records are pulled
                        ' again so the controls show the result of those steps.
                        Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                        '*** Executing the Mode First 
                        FnExecuteTask(False)                                                                                                               '*** To execute the Group First

                        FnRetriveFromDs()                                                                                                  '*** create a empty reocrds 
                        ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        FnToolbarActions(ToolTxt.Value, True)
                        dsFlds = Session("Dsflds")

                        Session.Remove("Dsflds")

                        FnRetriveFromDs()
                    End If

                End If
                '*** AddNew,Modify,Reverse,View,Autorize,Delete mode actions 
                If Left(FnRtnColValue("evOprtnTag"), 1) <> "V" Then
                    If IsChildPage = True Then                                         '*** for child Page 
                        BtnParent.Visible = True
                        FnInitDataset()
                        FnRetSessionVar()
                    Else
                        BtnClose.Visible = True
                        ' An empty or "Z" toolbar value is handled as a cancel.
                        If ToolTxt.Value = "Z" Or ToolTxt.Value = "" Then 'Cancel button Press as Infomand Comes without ToolbarAction
                            ProcCancelAction()
                        End If
                    End If
                    '*** Function Call for Page initialisation Dropdowns,Session parameters etc..,
                    rtnVal = FnPageInitFuncs()  '*** fun call for dropdwns,sessions or Enabling or disabling controls etc...,

                    ' The page init result is an Object compared to the string "-1". Any other
                    ' value means an error message is shown and page setup stops here.
                    If rtnVal <> "-1" Then
                        '*** this is to show Error Message Immediateley For TxT-ToolBar is taken from the Hidden field 
                        ViewState("IsFromPostBack") = "True"
                        FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                        Exit Sub
                    Else
                        '*** Pulling values from dataset
                        FnRetriveFromDs()
                        '*** The setting the Default OMTask. This will be used if process is called from user driven action. This will no be affected when doprocess is call to execute a mode
                        '*** as ** will be used to do the process when the Mode is executed
                        ViewState("DefaultOMTask") = ViewState("OMTaskGroup")

                        StrLoadScript = "<SCRIPT language='javascript'>" & _
                                                       "function OnLoad(){FnShowDenom();}                          " & _
                                                       "OnLoad()</SCRIPT>"
                        ' Both branches use the key "Approp". Only the first startup script
                        ' registered under a key is emitted, so at most one copy reaches the page.
                        RegisterStartupScript("Approp", StrLoadScript)

                    End If

                End If

            Else
                StrPostScript = "<SCRIPT language='javascript'>" & _
                                            "function OnLoad(){FnShowDenom();}                          " & _
                                            "OnLoad()</SCRIPT>"
                RegisterStartupScript("Approp", StrPostScript)

                FnLoadBsnsOptns()
                FnFormDenomXML(TTBCSHClosure, DENCSHDenmDetl)
                StrDetXmlSchema = ViewState("StrDetXmlSchema")
                StrXmlCaption = ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()

            End If

            '*** END If Page Level Inits for all user actions as well as toolbar routed actions (other than F6)

            AsgnEntColintoStorage()       '***Assigning EntityColection into storage
            ' The entity collection and dataset are written back at the end of every load that
            ' does not fail. Postback handlers run after Load and read this stored state.
            AsgnDsfldsintoSession()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' Every handler in this page follows the same failure path: publish the exception, put
            ' the message in session, redirect to the error page. Nothing after the failing call
            ' runs.
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim StrScript As String
        Dim strScrId As String
        Try

            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                ' On first load the parent toolbar keys are cleared here, after Page_Load has used
                ' them. This stops a later open of the same page from replaying them.
                If Session(strScrId & "PrntTlBarAXN") IsNot Nothing Then Session.Remove(strScrId & "PrntTlBarAXN")
                If Session(strScrId & "CALLED") IsNot Nothing Then Session.Remove(strScrId & "CALLED")
            End If

            ' The task runs here only if no "ExecuteTask" script was registered earlier in the
            ' request, so it does not run twice.
            If Not IsStartupScriptRegistered("ExecuteTask") Then FnExecuteTask(True)

            '*** Call for OnProcessEnd Script
            StrScript = "<script language=JavaScript>"
            StrScript += "fnOnProcessEnd();<"
            StrScript += "/script>"
            RegisterStartupScript("OnProcessEnd", StrScript)
            ' When the lookup text matches the query acronym, the lookup runs here. ACRONYM is
            ' cleared first so BtnParent_ServerClick does not replay it.
            If txtGetIt.Value <> "" And txtGetIt.Value = HDNQryVUAcronym.Value Then
                Session("ACRONYM") = Nothing
                FnGetIt()
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#Region " Button Server Click Event Handler and its Premerge Event"
    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            FnToolbarActions(ToolTxt.Value.Trim, False)
            '*** geting Application Messages if Returns 
            FnCallAppropriation()    '*** call the Order of Mulit Msg Bank usage 
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Dim rtnVal As Object

        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")


            rtnVal = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            '*** this is to show Error Message Immediateley For TxT-ToolBar is taken from the Hidden field 
            If rtnVal <> "-1" Then
                ' The format is "flag#control". btnHdnErrMsg_ServerClick splits it on "#", keeps
                ' the flag and sets focus to the named control.
                ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If


            '*** Pulling values from Dataset to UI controls 
            FnRetriveFromDs()
            '*** Next action is to assign values from OM Side created session during process to ui controls from Session
            FnAssgnSessValFrmOM()
            ' Any special value left by the OM side is sent to the client as a startup script
            ' under the "btnHidden" key.
            If Not FnRtnColValue("evOMSplValue") = "" Then
                RegisterStartupScript("btnHidden", FnRtnColValue("evOMSplValue"))
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region
#Region "Button Server Click Event Handler and its premerge Event"

    Private Sub btnGHUHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
            ' An error-message value of "1" resets both toolbar fields to "Z" before going back to
            ' the previous toolbar action.
            If HdnErrMsgvalue.Value = "1" Then
                ToolTxt.Value = "Z"
                PrevToolTxt.Value = "Z"
                FnChangeToPreTBAction()
            Else
                FnGHUToolBarAction(ToolTxt.Value.Trim, False)
                FnCallAppropriation()
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' A pending acronym is moved into the lookup box and cleared. A client-side click on
            ' btnGetIt then runs the lookup on the next postback instead of going up.
            If Session("ACRONYM") <> Nothing Then
                txtGetIt.Value = Session("ACRONYM")
                Session("ACRONYM") = Nothing
                Dim StrScript As String = "<script language=javascript>document.getElementById('btnGetIt').click();</script>"
                RegisterStartupScript("getAcronym", StrScript)
            Else
                ProcBtnUp()
                ' This is set after going up so that the next first load, at the BtnTriggered
                ' check, restores the parent's toolbar action and dataset; only a child page replays it.
                If IsChildPage = True Then Session("BtnTriggered") = "BtnParent"
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region
#Region "Button Server Click Event Handler and its premerge Event"
    'To allow override. Code added to handle the error message via toolbar 
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            If HdnErrMsgvalue.Value = "Y" Then
                Me.blnAllowOverride = True
                '*** Calling all ToolBar Action in the Event Handler or PageCycle
                '*** is not recomended here because the Toobar behaviour at this state needs be only one 

                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)

                ' On "Y" the previous operation tag is restored before the toolbar action runs
                ' again with override allowed. The hidden value is then cleared so a later
                ' postback does not re-apply the override.
                FnToolbarActions(ToolTxt.Value.Trim, True)


                HdnErrMsgvalue.Value = ""
            Else

                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    If IsChildPage = True Then
                        Session("BtnTriggered") = "BtnUp" '*** BugCode 54785 - Session is set to indicate the object which is being clicked 
                    End If
                    ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If

                Dim StrTmpValues() As String
                If Not IsNothing(ViewState("IsFromEvent")) Then
                    StrTmpValues = ViewState("IsFromEvent").Split("#")
                    ' With one part only the flag is kept. With two parts focus also moves to the
                    ' named control. Values with more "#" are left unchanged.
                    Select Case StrTmpValues.Length
                        Case 0
                            ViewState("IsFromEvent") = "False"
                        Case 1
                            ViewState("IsFromEvent") = StrTmpValues(0)
                        Case 2
                            ViewState("IsFromEvent") = StrTmpValues(0)
                            SetFocus(StrTmpValues(1))
                    End Select
                End If

                ' Here "True" means the message came from a control event. The flag is only reset,
                ' and no toolbar state is rolled back.
                If ViewState("IsFromEvent") <> "True" Then

                    If ToolTxt.Value = "C" Then
                        If Me.FnIsMsgTypeExist(ViewState("StrRtnErrMsg"), "Process") Then
                            ' When a confirm returns a Process message and this page has a child
                            ' page, the current tag is kept in OprtnTagTemp and the previous
                            ' action becomes "M".
                            If blnHasChildPage Then
                                ViewState("OprtnTagTemp") = FnRtnColValue("evOprtnTag")
                                ViewState("PreTBAction") = "M"
                            End If
                        End If
                    End If

                    ' Records are restored first, then the operation tag and toolbar value are set
                    ' back to the previous action before the record is marked as modifiable.
                    FnRetriveFromDs()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                    ToolTxt.Value = ViewState("PreTBAction")
                    FnRecModifyStatus(True)
                    FnChangeToPreTBAction()
                    '*** geting Application Messages if Returns 
                Else
                    ViewState("IsFromEvent") = "False"
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region
End Class
