Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WELNONOFRW
Imports TTtext.FRW
Imports WELNONO.SAM
Imports WELNONO.CASHIERS.OM


'*******************************************************************************
'  Class             : WELNONO.UL_CashOpening_Add
'  Purpose           : To capture Opening Balance amount & denominations details entered by Cashier; creation screen.
'*******************************************************************************
Partial Public Class UL_CashOpening_Add
	Inherits Page

	'********************************************************************************
	'* Method     : Page_Load
	'* Purpose    : Initial procedures to be processed when page loading
	'* Input      : Source as object and nothing as system.
	'* Output     : Html based UI
	'********************************************************************************'
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		Dim strNoTimeOutMillisecs, strNoTOScrpt As String
		Dim StrMnuValidRes(), StrLogout As String
		Dim xDoc As XmlDocument
		Try

			' Session.Timeout is in minutes and setTimeout takes milliseconds, so 20 minutes gives
			' 20 * 60 * 1000 = 1200000. The client timer starts from this response, so each
			' request restarts the countdown.
			strNoTimeOutMillisecs = Session.Timeout * 60 * 1000
			strNoTOScrpt = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & strNoTimeOutMillisecs & ")</script>"
			RegisterStartupScript("SessionExp", strNoTOScrpt)

			'Checking the user session. If the session expired then it will return to login page.
			If Session("evUsrId") = "" Then
				StrLogout = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
				RegisterStartupScript("Login", StrLogout)
				Exit Sub
			End If

			If Not IsPostBack Then
				FnVerifyChildPage()
				FnInitScrSessions()
			Else
				' Page fields start empty on every request, so on postback the child-page flag is
				' read back from ViewState.
				IsChildPage = ViewState("IsChildPage")
			End If

			' The session id is used as UNQID by the menu check and the audit call that follow.
			Session("UNQID") = Session.SessionID

			'objSecurity is an object of class ClsSecurity used to check the current user got security access for
			'For the specifict screen. If not, mesage will be displayed.
			StrMnuValidRes = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, Session("evBrId"), Session("evJobRole"), StrErrMsg)
			' "-1" means the menu is allowed. Otherwise the message in StrMnuValidRes(1) is shown
			' once and IsFromPostBack is set, so the next load with the flag already "True" goes
			' straight to ProcBtnUp without showing the message again.
			If StrMnuValidRes(0) <> "-1" Then
				If ViewState("IsFromPostBack") = "True" Then
					ProcBtnUp()
					Exit Sub
				Else
					ViewState("IsFromPostBack") = "True"
				End If
				StrRtnErrMsg = StrMnuValidRes(1)
				FnShowMsgPage("PB", False)
				Exit Sub
			End If

			' The screen type in Session is used once. It is copied to ViewState and then cleared,
			' so later postbacks and other pages do not pick it up again.
			If Session("evScrType") <> Nothing And Trim(Session("evScrType")) <> "" Then
				'Getting screen type. It should be seller/buyer for exchange transaction & normal/promotional for encashment transaction  
				ViewState("ScrType") = Trim(Session("evScrType"))
				Session("evScrType") = ""
				HdnScrType.Value = Trim(ViewState("ScrType"))
			End If
			'This function is to get the session values saved in storage and assign those values to respective entity column
			GetEntColFrmStorage()
			'Function to refresh session values. This function is executed until any entity column change value
			ProcRefreshSessions()
			' OM task relative task group will be processed here
			If ViewState("OMTaskGroup") <> Nothing Then ProcRegStartOMTask(ViewState("OMTaskGroup"), False)

			'We are loading the data when postback is false
			If Not IsPostBack Then
				BtnParent.Visible = False
				BtnClose.Visible = False
				'Here goes your code like set the captions & assign the values in dataset.
				If Left(FnRtnColValue("evOprtnTag"), 1) <> "V" Then
					'Function to initialize dataset
					FnInitDataset()
					'Function to initialize the entities column of the screen
					procInitEntVar()
				Else
					'Function to get dataset from session
					GetDsfldsFrmSession()
				End If
				'Function to assign values from entity column to dataset fields
				ProcAsgnEntValues()

				StrXmlCaption = FnXMLforCaption()
				xDoc = New XmlDocument
				xDoc.LoadXml(StrXmlCaption)
				'Function to assign values from dataset fields to XML captions
				ProcAsgnValToCaptn(xDoc)
				StrXmlCaption = xDoc.InnerXml
				objOMan.ScrXmlCaption = StrXmlCaption
				' The caption XML and the schema go into ViewState because objOMan is rebuilt on
				' every request. The postback branch reassigns both from here.
				ViewState("StrXmlCaption") = StrXmlCaption
				'Assign the dataset schema into public variable
				StrDetXmlSchema = dsFlds.GetXmlSchema
				objOMan.ScrXmlSchema = StrDetXmlSchema
				ViewState("StrDetXmlSchema") = StrDetXmlSchema
				objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
				'Load screen specific information of dropdown 
				FnFillcombo(CBOCshrID, "CSHID")
				FnFillcombo(CBOCyID, "CY")
				DENCSHDenmDetl.CyID = Session("evBrCyId")
				TTBCSHOpening.Language = Session("evUsrBrwLang")
				CBOCyID.AutoPostBack = True
				TXTAcctID.AutoPostBack = True

				'If the postback is false, then getting the values from the form and assign into dataset
				If Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then ProcViewPgOpenAction()

				' BtnTriggered is set by BtnParent_ServerClick or btnHdnErrMsg_ServerClick just
				' before ProcBtnUp. It is removed before the branch runs, so the replay happens on
				' one fresh load only.
				If Not Session("BtnTriggered") Is Nothing Then
					If Session("BtnTriggered") = "btnGetIt" Then
						'This function is to load the selected required number data into the text box
						Session.Remove("BtnTriggered")
						FnGetItAction()
					ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
						Session.Remove("BtnTriggered")
						Session.Remove("PrntIDs")
						'Updating the parents operation tag 'U' in the child storage location. So that it can be executed in the child page.
						FnChangeColValues("evOprtnTag", Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"), False)
						GetEntColFrmStorage()
						GetDsfldsFrmSession()
						Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
						FnExecuteTask(False)
						FnRetriveFromDs()
						ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
						FnToolbarActions(ToolTxt.Value, True)
						' The parent's dataset copy replaces the one the toolbar action worked on.
						' It is then taken out of Session so it is used only once.
						dsFlds = Session("Dsflds")
						Session.Remove("Dsflds")
						FnRetriveFromDs()
					End If
				End If

				If Left(FnRtnColValue("evOprtnTag"), 1) <> "V" Then
					BtnParent.Visible = IsChildPage
					If IsChildPage = True Then
						BtnParent.Visible = True
						FnInitDataset()
						FnRetSessionVar()
					Else
						BtnClose.Visible = True
						' On a top-level page, an empty toolbar value or "Z" runs the cancel
						' action first.
						If ToolTxt.Value = "Z" Or ToolTxt.Value = "" Then ProcCancelAction()
					End If

					Dim StrRetVal As Object = FnPageInitFuncs()
					' Any value other than "-1" shows a message and leaves early. That also skips
					' FnRetriveFromDs and the storage writes at the end of this method.
					If StrRetVal <> "-1" Then
						ViewState("IsFromPostBack") = "True"
						FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
						Exit Sub
					End If

					FnRetriveFromDs()
					'Back up default OM task at page load
					ViewState("DefaultOMTask") = ViewState("OMTaskGroup")

					Dim StrPreRenderscript As String

					StrPreRenderscript = "<SCRIPT language='javascript'>function OnLoad(){FnShowDenom();}                          OnLoad()</SCRIPT>"
					RegisterStartupScript("Approp", StrPreRenderscript)
				End If
			Else
				Dim htmlStrClient As String
				' This funcation is to show the hidden web user control on post back event and populate the value for further processing
				htmlStrClient = "<SCRIPT language='javascript'>function OnLoad(){FnShowDenom();}                          OnLoad()</SCRIPT>"
				RegisterStartupScript("Approp", htmlStrClient)
				'Function to populate web user control's business option
				FnLoadBsnsOptns()
				'Function to get XML data format
				FnFormDenomXML(TTBCSHOpening, DENCSHDenmDetl)
				' The captions and schema are restored from ViewState because they are not rebuilt
				' on postback.
				StrDetXmlSchema = ViewState("StrDetXmlSchema")
				StrXmlCaption = ViewState("StrXmlCaption")
				objOMan.ScrXmlCaption = StrXmlCaption
				objOMan.ScrXmlSchema = StrDetXmlSchema

				'This function is to get the session values saved in storage and assign those values to respective entity column
				GetEntColFrmStorage()
				'Function to get dataset from session
				GetDsfldsFrmSession()
			End If

			'Fucntion to asign values from entity column to storage location
			AsgnEntColintoStorage()
			'Fucntion to asign values from dataset to storage location
			AsgnDsfldsintoSession()

		Catch ex As Exception
			FRW.TTErrorHandler.ExceptionManager.Publish(ex)
			Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
			' Response.Redirect ends the response, so nothing after the failing step runs.
			Response.Redirect("/Includes/TTErrPage.aspx")
		End Try

	End Sub

	'********************************************************************************
	'* Method     : Page_PreRender
	'* Purpose    : Remove sessions & showing the control value from session to screen
	'* Input      : Source as object and nothing as system.
	'* Output     : Html based UI
	'********************************************************************************
	Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
		Dim PostStrbtn, StrPrefix As String
		Try
			'Removing the sessions initiated from child page to parent page
			StrPrefix = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
			If Not IsPostBack Then
				' Page_Load has already read these keys by this point, so they can be cleared here
				' without losing the parent's action.
				If Session(StrPrefix & "PrntTlBarAXN") Is Nothing = False Then Session.Remove(StrPrefix & "PrntTlBarAXN")
				If Session(StrPrefix & "CALLED") Is Nothing = False Then Session.Remove(StrPrefix & "CALLED")
			End If

			' FnExecuteTask(True) is skipped when a script under the key "ExecuteTask" is already
			' registered in this request.
			If IsStartupScriptRegistered("ExecuteTask") = False Then FnExecuteTask(True)
			PostStrbtn = "<script language=JavaScript>"
			PostStrbtn += "fnOnProcessEnd();<"
			PostStrbtn += "/script>"
			RegisterStartupScript("OnProcessEnd", PostStrbtn)

			'This property is to show the value into the screen after postback for the controls. Which are enabled true.
			'txtGetIt is control of getid. You are showing the value of getit into the control txtGetit.
			If txtGetIt.Value <> "" And txtGetIt.Value = HDNQryVUAcronym.Value Then
				' ACRONYM is cleared first so that a later BtnParent click does not take the
				' pending-acronym branch.
				Session("ACRONYM") = Nothing
				FnGetIt()
			End If
		Catch ex As Exception
			FRW.TTErrorHandler.ExceptionManager.Publish(ex)
			Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
			Response.Redirect("/Includes/TTErrPage.aspx")
		End Try
	End Sub

	'********************************************************************************
	'* Method     : btnToolHidden_ServerClick
	'* Purpose    : On click this button, toolbar action will be captured and call appropriation will take control.
	'* Input      : Source as object and nothing as system.
	'* Output     : Html based UI
	'********************************************************************************
	Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
		Try
			FnToolbarActions(ToolTxt.Value.Trim, False)
			FnCallAppropriation()
		Catch ex As Exception
			FRW.TTErrorHandler.ExceptionManager.Publish(ex)
			Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
			Response.Redirect("/Includes/TTErrPage.aspx")
		End Try
	End Sub


	'********************************************************************************
	'* Method     : btnHidden_ServerClick
	'* Purpose    : Here used for OM layer call and load from entity column to dataset column
	'* Input      : Source as object and nothing as system.
	'* Output     : Html based UI
	'********************************************************************************
	Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
		Dim StrFnCall As Object
		Try
			'On Click manual postback this function will call
			btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
			StrFnCall = FnUIEventRtnFuncs("btnHidden", "ServerClick")
			' "-1" means the event passed. Otherwise the flag records that the message came from
			' btnHidden, so btnHdnErrMsg_ServerClick only clears it instead of restoring the
			' toolbar.
			If StrFnCall <> "-1" Then
				ViewState("IsFromEvent") = "True#btnHidden"
				FnShowMsgPage(ToolTxt.Value.Trim, False)
				FnGetOMTaskGroup(dsFlds)
				Exit Sub
			Else
				FnRetriveFromDs()
				FnAssgnSessValFrmOM()
				' The value is registered as it stands, so it must already be complete script
				' markup.
				If FnRtnColValue("evOMSplValue") <> "" Then
					RegisterStartupScript("btnHidden", FnRtnColValue("evOMSplValue"))
				End If
			End If
		Catch ex As Exception
			FRW.TTErrorHandler.ExceptionManager.Publish(ex)
			Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
			Response.Redirect("/Includes/TTErrPage.aspx")
		End Try
	End Sub

	'********************************************************************************
	'* Method     : btnGHUHidden_ServerClick
	'* Purpose    : On click this button, toolbar action will be captured and call appropriation will take control.
	'* Input      : Source as object and nothing as system.
	'* Output     : Html based UI
	'********************************************************************************
	Private Sub btnGHUHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
		Try
			' "1" resets both the current and the previous toolbar action to "Z" before reverting,
			' so no toolbar action runs.
			If HdnErrMsgvalue.Value = "1" Then
				ToolTxt.Value = "Z"
				PrevToolTxt.Value = "Z"
				FnChangeToPreTBAction()
				Exit Sub
			Else
				FnGHUToolBarAction(ToolTxt.Value.Trim, False)
				FnCallAppropriation()
			End If
		Catch ex As Exception
			FRW.TTErrorHandler.ExceptionManager.Publish(ex)
			Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
			Response.Redirect("/Includes/TTErrPage.aspx")
		End Try
	End Sub

	'********************************************************************************
	'* Method     : BtnParent_ServerClick
	'* Purpose    : This server is to close the current page and show the parent page 
	'* Input      : Source as object and nothing as system.
	'* Output     : Show the parent page
	'********************************************************************************
	Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
		Try
			' A value chosen in the popup is still pending. It is copied into txtGetIt and
			' btnGetIt is clicked on the client, which posts back to btnGetIt_ServerClick.
			If Session("ACRONYM") <> Nothing Then
				' Here NewgetScript assign the selected required value of the popup in to the get id value of the control.
				txtGetIt.Value = Session("ACRONYM")
				Session("ACRONYM") = Nothing
				Dim NewGetScript As String = "<script language=javascript>document.getElementById('btnGetIt').click();</script>"
				RegisterStartupScript("getAcronym", NewGetScript)
			Else
				'Child page will trigger Ok button action
				ProcBtnUp()
				' This is read on the next non-postback load, where the parent's toolbar action is
				' replayed; only a child page replays it.
				If IsChildPage = True Then Session("BtnTriggered") = "BtnParent"
			End If
		Catch ex As Exception
			FRW.TTErrorHandler.ExceptionManager.Publish(ex)
			Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
			Response.Redirect("/Includes/TTErrPage.aspx")
		End Try
	End Sub

	'********************************************************************************
	'* Method     : BtnClose_ServerClick
	'* Purpose    : This server is to close the current page and show the parent page 
	'* Input      : Source as object and nothing as system.
	'* Output     : Show the parent page
	'********************************************************************************
	Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
		Try
			ProcBtnClose()
		Catch ex As Exception
			FRW.TTErrorHandler.ExceptionManager.Publish(ex)
			Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
			Response.Redirect("/Includes/TTErrPage.aspx")
		End Try
	End Sub

	'********************************************************************************
	'* Method     : btnGetIt_ServerClick
	'* Purpose    : Here on click btngetit server control will call the function fngetit.
	'* 'txtGetit'/this text box will be used get the value of getid. 
	'* Input      : Source as object and nothing as system.
	'* Output     : showing the getid button value into the txtGetIt control
	'********************************************************************************
	Private Sub btnGetIt_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
		Try
			FnGetIt()
		Catch ex As Exception
			FRW.TTErrorHandler.ExceptionManager.Publish(ex)
			Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
			Response.Redirect("/Includes/TTErrPage.aspx")
		End Try
	End Sub

	'********************************************************************************
	'* Method     : btnHdnErrMsg_ServerClick
	'* Purpose    : When trying to discard the changes, then operation tag will get changes. To identify the operation tag changes
	'* btnHdnErrMsg will be postback and will call.
	'* Input      : Source as object and nothing as system.
	'* Output     : Show confirmation message. If overriding is allowed then update the changes and show the changes into the page 
	'********************************************************************************
	Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
		Dim StrErrMsgvalue As String
		Dim StrFocusCtl() As String
		Try
			StrErrMsgvalue = HdnErrMsgvalue.Value
			' "Y" confirms the override. The operation tag returns to the saved previous action,
			' and the hidden value is cleared so a later postback does not reuse "Y".
			If StrErrMsgvalue = "Y" Then
				'overriding of changes is allowed 
				blnAllowOverride = True
				'Toolbar related status update should happen here
				FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
				FnToolbarActions(ToolTxt.Value.Trim, True)
				HdnErrMsgvalue.Value = ""
			ElseIf ViewState("IsFromPostBack") = "True" Then
				'Validation message
				'Function to Show the Toolbar action
				ProcBtnUp()
				' Only a child page replays the parent action on its next load.
				If IsChildPage = True Then Session("BtnTriggered") = "BtnUp"
				ViewState("IsFromPostBack") = "False"
				Exit Sub
			Else
				If Not IsNothing(ViewState("IsFromEvent")) Then
					' The part before "#" becomes the flag and the part after is the control to
					' focus. For example, "True#btnHidden" set by btnHidden_ServerClick gives the
					' flag "True" and puts focus on btnHidden.
					StrFocusCtl = ViewState("IsFromEvent").Split("#")
					If StrFocusCtl.Length = 0 Then
						ViewState("IsFromEvent") = "False"
					ElseIf StrFocusCtl.Length = 1 Then
						ViewState("IsFromEvent") = StrFocusCtl(0)
					ElseIf StrFocusCtl.Length = 2 Then
						ViewState("IsFromEvent") = StrFocusCtl(0)
						SetFocus(StrFocusCtl(1))
					End If
				End If
				' The flag is "True" only when the message came from a UI event, and then it is
				' just cleared.
				If ViewState("IsFromEvent") <> "True" Then
					If ToolTxt.Value = "C" Then
						'To show the existing record in edit mode but Window should not act like edit page
						If FnIsMsgTypeExist(ViewState("StrRtnErrMsg"), "Process") Then
							' Only pages with child pages save the current tag and switch the
							' previous action to "M". Lines below then apply that action.
							If blnHasChildPage Then
								ViewState("OprtnTagTemp") = FnRtnColValue("evOprtnTag")
								ViewState("PreTBAction") = "M"
							End If
						End If
					End If
					FnRetriveFromDs()
					FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
					ToolTxt.Value = ViewState("PreTBAction")
					FnRecModifyStatus(True)
					FnChangeToPreTBAction()
				Else
					ViewState("IsFromEvent") = "False"
				End If
			End If
		Catch ex As Exception
			FRW.TTErrorHandler.ExceptionManager.Publish(ex)
			Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
			Response.Redirect("/Includes/TTErrPage.aspx")
		End Try
	End Sub

End Class
