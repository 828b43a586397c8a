' Handles the toolbar actions of a cash closure entry page and the page setup that goes with them.
' Each action routine calls a data function and continues only when it returns "-1". On any other
' value it shows the message page for the current ToolTxt action and stops. On success it reloads
' controls from the dataset and sets which controls are shown or enabled. The ViewState flags
' ClrKeyFlds and ClrNonKeyFlds, set by each action, tell ProcClearAction which control groups to
' wipe on a later clear. Client-side behaviour comes from startup scripts registered under fixed
' keys and from hidden inputs.
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Xml
Imports WELNONOFRW
Imports System.Web.UI.webcontrols
Imports System.Data
Imports System.Math

Partial Public Class UL_CashClosure_Add
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Language code passed to objTdll.FNReadResource when label captions are loaded in
    ''' ProcAsgnValToCaptn.
    ''' </summary>
    Dim strlang As String
    Dim dsFlds As DataSet
    ''' <summary>
    ''' When False, the cancel, clear and add paths also clear the parent form's controls; when
    ''' True, the get draft, history and unauthorised redirects add CHILD=YES to the query string.
    ''' </summary>
    Dim IsChildPage As Boolean

    Protected WithEvents Xml2 As Global.System.Web.UI.WebControls.Xml
    ''' <summary>
    ''' ProcEditAction fills this with the toolbar action plus a suffix when the record is flagged
    ''' as modified, so the client toolbar can adjust its buttons.
    ''' </summary>
    Protected WithEvents HdnDynTlBrChange As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Packed page values read through FnRetPageHdnVal: piece 1 goes out as MID and is the module
    ''' code or page-name prefix, piece 2 goes out as SCR and is the screen id, piece 3 goes out as
    ''' MPT and piece 4 goes out as ACR.
    ''' </summary>
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds the current toolbar action code ("G", "H", "U", "V" and others). It is also what
    ''' FnShowMsgPage receives when an action fails.
    ''' </summary>
    Protected WithEvents ToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' The success paths set this to "-1" before showing the message page, mirroring the return
    ''' value the data functions use for success.
    ''' </summary>
    Protected WithEvents HdnErrMsgTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents sbModifiedBy As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents LTXTAcctID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LLBLBusnDt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LCBOCyID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LLBLBrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTTNInsGrpID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LCHKChkForIDH As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LCBOCshrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Loads an unauthorised record into the form. Key and sub-key controls stay disabled and
    ''' button controls are enabled. Both clear flags are set to False, so a later clear leaves the
    ''' loaded data alone.
    ''' </summary>
    Private Sub ProcGetUnauthorised()
        Try
            Dim rtnVal As Object
            'Get Unauthorised Process Function for the Current Form
            '----- First update the Datasets and retrieve the ChangingFields and then get and set value to the various

            rtnVal = FnGetUnauthorised()
            ' "-1" is the success value from FnGetUnauthorised; anything else shows the message
            ' page for the current action and skips the reload.
            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            'The retrieving function is put in the library function
            FnRetriveFromDs()
            '-- Enable the Respective Fields 
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(False, False)
            FnEnableKeyCtls(False)
            FnEnableSubKeyCtls(False)
            FnEnableBtnCtls(True)
            '----- End Update Notings and Retrieve the ChangingFields

        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Approval saves through FnSaveValues and reloads the dataset. It then sets both clear flags
    ''' so the next clear empties the whole form, and shows the message page with "N".
    ''' </summary>
    Private Sub ProcApprovalAction()
        Try
            Dim rtnVal As Object
            '--------   Submit the value to the Business Object which calls into the Data Objects
            rtnVal = FnSaveValues()

            ' Failure leaves the clear flags untouched, so the form keeps whatever clear behaviour
            ' the previous action set.
            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            '----- End Update Notings and Retrieve the ChangingFields
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("N", True)
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same path as ProcApprovalAction: save, reload, set both clear flags, then show
    ''' the "N" message page.
    ''' </summary>
    Private Sub ProcRejectAction()
        Try
            Dim rtnVal As Object
            '----- First update the Datasets and retrieve the ChangingFields and then get and set value to the various

            rtnVal = FnSaveValues()

            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            'The retrieving function is put in the library function
            FnRetriveFromDs()
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            '----- End Update Notings and Retrieve the ChangingFields
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("N", True)
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same save, reload, flag and message sequence as approval and reject.
    ''' </summary>
    Private Sub ProcConfirmAction()
        Try
            Dim rtnVal As Object
            '----- First update the Datasets and retrieve the ChangingFields and then get and set value to the various

            rtnVal = FnSaveValues()

            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            'The retrieving function is put in the library function
            FnRetriveFromDs()
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            '----- End Update Notings and Retrieve Changed Fields

            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("N", True)
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the save actions, execution neither reloads from the dataset nor changes the clear
    ''' flags, and it shows the message page with "E" instead of "N".
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim rtnVal As Object
            rtnVal = FnExecuteValues()

            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("E", True)
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The dataset is reloaded after deletion, but the clear flags keep the values set by the
    ''' previous action.
    ''' </summary>
    Private Sub ProcDeleteAction()
        Try
            Dim rtnVal As Object

            rtnVal = FnDeleteValues()

            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            'The retrieving function is put in the library function
            FnRetriveFromDs()
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("N", True)
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Resets the page to its blank state: parent-form controls (for a top-level page), audit cells
    ''' and their dataset columns, the task name, all controls, the dataset and the key controls.
    ''' </summary>
    Private Sub ProcCancelAction()
        Try
            If IsChildPage = False Then
                FnClearParentFrmCtls()
                FnClearParentFrmKeyCtls()
            End If

            ' Clear all the audit fields.

            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""
            ' The audit columns are blanked in the dataset as well as on screen, so a later reload
            ' from the dataset does not bring the old audit values back.
            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)
            ' end of audit changes
            Xml2.Visible = False
            ViewState("ClrKeyFlds") = True 'Enabled the Key Fields
            ViewState("ClrNonKeyFlds") = True
            ViewState("FocusToCtrl") = Nothing
            ' The session key is the screen id (piece 2 of HdnPageQryStrVal) followed by
            ' "PrntTlBarAXN", so only this screen's stored toolbar action is cleared.
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN") = Nothing
            ' The task group goes back to the default one. It is re-registered under the
            ' "DefaultOMTask" script key so it can run alongside any "OMTask" script already
            ' registered in this response.
            ViewState("OMTaskGroup") = ViewState("DefaultOMTask")
            If ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"), True)
            End If
            FnChangeColValues("evTaskName", "", False)
            Call FnClearCtls()
            Call FnClearDataset()
            Call FnClearKeyCtls()
            FnShowNonKeyFlds(False, True)
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Clears only the control groups whose ViewState flags are True. Example: after ProcAddAction
    ''' sets ClrKeyFlds to False and ClrNonKeyFlds to True, only non-key controls are cleared and
    ''' focus moves to the first non-key control. The dataset is cleared in every case.
    ''' </summary>
    Private Sub ProcClearAction()
        Try
            If ViewState("ClrKeyFlds") = True Then
                FnClearKeyCtls()
                If IsChildPage = False Then
                    FnClearParentFrmKeyCtls()
                End If
                ' The focus check skips the default focus when a "focus" script, for example from
                ' SetFocus, is already registered, so the earlier target wins.
                If IsStartupScriptRegistered("focus") = False Then
                    FnFocusToFirstKCtl()
                End If
            End If
            If ViewState("ClrNonKeyFlds") = True Then
                FnClearCtls()
                If IsChildPage = False Then
                    FnClearParentFrmCtls()
                End If
                If IsStartupScriptRegistered("focus") = False Then
                    FnFocusToFirstCtl()
                End If
            End If
            Call FnClearDataset()
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fetches a record for editing. Non-key fields are shown, both clear flags are set to False,
    ''' and buttons are enabled; key controls are not re-enabled here.
    ''' </summary>
    Private Sub ProcEditAction()
        Try
            Dim rtnVal As Object
            '----- First update the Datasets and retrieve the ChangingFields and then get and set value to the various
            rtnVal = FnRetValues()
            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                ' A record whose evRecModifiedStatus is "Y" appends "#D|Y" to the action code in
                ' HdnDynTlBrChange for the client toolbar.
                HdnDynTlBrChange.Value = ToolTxt.Value & "#D|Y"
            End If
            'The retrieving function is put in the library function
            FnRetriveFromDs()
            '-- Enable the Respective Fields 
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)
            '----- End Update Notings and Retrieve the ChangingFields
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Starts a new entry. After a successful fetch, the non-key controls (and the parent's for a
    ''' top-level page) are emptied before the dataset is reloaded into them. The flags are then set
    ''' so a later clear resets only non-key fields.
    ''' </summary>
    Private Sub ProcAddAction()
        Try
            Dim rtnVal As Object
            '--------   Submit the value to the Business Object which calls into the Data Objects
            rtnVal = FnRetValues()

            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            If IsChildPage = False Then
                FnClearParentFrmCtls()
            End If
            FnClearCtls()
            FnRetriveFromDs()
            '-- Enable the Respective Fields
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = True
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the main page. The page is built only if FnRetValues returns "-1"; state is then
    ''' stored through AsgnEntColintoStorage and AsgnDsfldsintoSession and view mode opens.
    ''' DoLdCMenu records "Y" or "N" for whether the page loaded.
    ''' </summary>
    Private Sub ProcMainPgOpenAction()
        ' In Toolbar Page Already Getting For Access Rights
        Try
            Dim strMnPgPth, strACR, strQsTr As String
            Dim rtnVal As Object
            Dim PrevstrSCR As String

            strQsTr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            PrevstrSCR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strMnPgPth = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            strACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            rtnVal = FnRetValues()

            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                ViewState("DoLdCMenu") = "N"
                Exit Sub
            End If
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
            ViewState("DoLdCMenu") = "Y"
            ProcViewPgOpenAction()
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' View mode: ToolTxt is set to "V" before the toolbar script is built, so the client toolbar
    ''' rebuilds for viewing. All controls, including sub-controls, are disabled; only buttons stay
    ''' enabled.
    ''' </summary>
    Private Sub ProcViewPgOpenAction()
        Try
            ToolTxt.Value = "V"
            FnChangeToPreTBAction()
            FnRetriveFromDs()
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, False)
            FnEnableCtls(False)
            FnEnableSubCtls(False)
            FnEnableBtnCtls(True)
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the screen type in this order: a ViewState "ScrType" value, then "Y" if
    ''' blnHasChildPage is True, otherwise "N". The choice is written to HdnScrType and passed to
    ''' the client toolbar's Build and fnChangeTBBtn calls.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim TBScript, tmpScrType As String
            If Not ViewState("ScrType") = Nothing Then
                tmpScrType = ViewState("ScrType")
            ElseIf blnHasChildPage Then
                tmpScrType = "Y"
            Else
                tmpScrType = "N"
            End If
            HdnScrType.Value = Trim(tmpScrType)
            TBScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(tmpScrType) & "');objTB.fnChangeTBBtn('" & Trim(tmpScrType) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", TBScript)
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub
    'Error msg Focus postion
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            ' The control id is placed directly inside the script text. It is registered under the
            ' "focus" key that ProcClearAction checks before setting its own default focus.
            Dim focusScript As String = "<SCRIPT language='javascript'>" & "document.getElementById('" & ctrl & "').focus() </SCRIPT>"
            RegisterStartupScript("focus", focusScript)
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Wraps caller-supplied script text in a script block. IsFromPB selects the "DefaultOMTask"
    ''' key instead of "OMTask", so a default task and a normal task can both be registered in one
    ''' response.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim TaskScript As String = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", TaskScript)
            Else
                RegisterStartupScript("DefaultOMTask", TaskScript)
            End If
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Blanks the seven control-state columns in every row of TBLOMTASK while leaving the rows in
    ''' place. With zero rows UBnd is -1 and the loop does not run. The parameter name hides the
    ''' class field of the same name.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim index, UBnd As Integer
            UBnd = dsFlds.Tables("TBLOMTASK").Rows.Count - 1
            For index = 0 To UBnd
                With dsFlds.Tables("TBLOMTASK").Rows(index)
                    .Item("CTLID") = ""
                    .Item("ENABLE") = ""
                    .Item("VISIBLE") = ""
                    .Item("READONLY") = ""
                    .Item("ROWHIDE") = ""
                    .Item("CLEARCTL") = ""
                    .Item("FOCUSTOCTRL") = ""
                End With
            Next
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Dim strModuleCode As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
        Try
            Dim dvRow, Ubnd As Integer
            Dim xmlNodeList As XmlNodeList
            Dim xmlNode As XmlNode
            Dim XPthStr As String
            Ubnd = DView.Count - 1
            For dvRow = 0 To Ubnd
                ' Removes the module-code prefix and one separator character from the view row's
                ' Name. Example: with module code "ABC" (length 3) and Name "ABC_AcctID", Mid
                ' starts at position 5 and returns "AcctID", which is matched against PageCtlName.
                XPthStr = "DETAIL/Table[PageCtlName='" & Mid(DView.Item(dvRow).Item("Name"), strModuleCode.Length + 2) & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(XPthStr)
                If Not IsNothing(xmlNode) Then
                    ' Only the first PageCtlCaption under the matching Table node is overwritten
                    ' with the row's Value; names with no matching node are skipped.
                    xmlNodeList = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNodeList.Count > 0 Then
                        xmlNodeList.Item(0).InnerText = DView.Item(dvRow).Item("Value")
                    End If
                End If
            Next

        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim strPgName As String
            strPgName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            ' Each label gets its caption from FnAsgnCaptn, given the XML, built-in English text,
            ' the control key and the resource entry named by page prefix, underscore and key in
            ' the current language.
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Cash Closure", "PGCaption", objTdll.FNReadResource(strPgName + "_PGCaption", strlang, "CAPTION"))
            LCHKChkForIDH.Text = FnAsgnCaptn(xmlDoc, "Fetch Transaction", "ChkForIDH", objTdll.FNReadResource(strPgName + "_ChkForIDH", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Vault Acct. ID", "AcctID", objTdll.FNReadResource(strPgName + "_AcctID", strlang, "CAPTION"))
            LTTNInsGrpID.Text = FnAsgnCaptn(xmlDoc, "Transaction ID", "InsGrpID", objTdll.FNReadResource(strPgName + "_InsGrpID", strlang, "CAPTION"))
            LLBLBusnDt.Text = FnAsgnCaptn(xmlDoc, "Business Date", "BusnDt", objTdll.FNReadResource(strPgName + "_BusnDt", strlang, "CAPTION"))
            LLBLBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(strPgName + "_BrID", strlang, "CAPTION"))
            LCBOCyID.Text = FnAsgnCaptn(xmlDoc, "Currency", "CyID", objTdll.FNReadResource(strPgName + "_CyID", strlang, "CAPTION"))
            LCBOCshrID.Text = FnAsgnCaptn(xmlDoc, "Cashier", "CshrID", objTdll.FNReadResource(strPgName + "_CshrID", strlang, "CAPTION"))

        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Handles get draft ("G"), history ("H") and get unauthorised ("U") the same way. When the
    ''' operation tag is "V", it stores the action in session under the screen id plus "CALLED",
    ''' saves state and redirects to StrAddPageName. Otherwise it runs the matching routine in place
    ''' and then saves state.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False) As Object
        Try
            Dim strQsTr, strMnPgPth, strACR As String
            strQsTr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim strScrId As String
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strMnPgPth = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            strACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            If ToolTxt.Value.Trim = "G" Then
                ' The audit entry is skipped when the call comes from the message page, so
                ' returning through it does not log the action twice.
                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                End If
                If FnRtnColValue("evOprtnTag") = "V" Then
                    ' The session entry and evOprtnTag are set before the state is saved, so the
                    ' redirected page sees the requested action.
                    Session.Add(strScrId & "CALLED", "G")
                    FnChangeColValues("evOprtnTag", "G", False)
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage Then
                        ' Passing False to Response.Redirect lets the current request finish
                        ' instead of ending it immediately.
                        Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strQsTr & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strQsTr & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "G", False)
                    ' Already outside view mode, so the draft is loaded on this page without a
                    ' redirect, and the state is then saved again.
                    ProcGetDraftAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf ToolTxt.Value.Trim = "H" Then
                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                End If
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(strScrId & "CALLED", "H")
                    FnChangeColValues("evOprtnTag", "H", False)
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage Then
                        Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strQsTr & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strQsTr & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "H", False)
                    ' The history request follows the same in-place path as get draft, with
                    ' evOprtnTag set to "H" first.
                    ProcGetHistoryAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf ToolTxt.Value.Trim = "U" Then
                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                End If
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(strScrId & "CALLED", "U")
                    FnChangeColValues("evOprtnTag", "U", False)
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage Then
                        Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strQsTr & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strQsTr & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "U", False)
                    ' ProcGetUnauthorised exits early on a failed fetch, but the state is still
                    ' saved afterwards.
                    ProcGetUnauthorised()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            End If
        Catch
            'CRITICAL ERROR
            Throw
        End Try
    End Function

End Class
