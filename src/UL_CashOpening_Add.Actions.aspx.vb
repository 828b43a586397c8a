Imports System.Xml
Imports System.Web.UI.WebControls

Partial Public Class UL_CashOpening_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loads the unauthorised record and leaves the screen read-only. A result of "-1" means
    ''' success. Any other value shows the message page for the current toolbar code.
    ''' FnShowNonKeyFlds(False, False) disables the non-key fields and enables the key fields,
    ''' without moving focus. The two calls after it then disable the key fields and the find
    ''' control too, so every field ends up locked.
    ''' </summary>
    Private Sub ProcGetUnauthorised()

        Try

            Dim strRetVal
            strRetVal = FnGetUnauthorised()

            If strRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs() '@ Assign Values To The Fields

                ' Both flags False make a later ProcClearAction skip clearing controls, so the
                ' loaded values stay visible.
                ViewState("ClrKeyFlds") = False '@ We need to
                ViewState("ClrNonKeyFlds") = False '@ Clear the Non Key Fields


                FnShowNonKeyFlds(False, False)
                FnEnableKeyCtls(False)
                FnEnableSubKeyCtls(False)
                FnEnableBtnCtls(True)
            End If
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Approve, reject and confirm share the same flow: save through FnSaveValues, then on "-1"
    ''' reload from the dataset and mark the key and non-key fields for clearing. HdnErrMsgTxt "-1"
    ''' goes with the "N" message page.
    ''' </summary>
    Private Sub ProcApprovalAction()

        Try


            Dim strRetVal = FnSaveValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs() '@ Assign Values To The Fields

                ' ProcClearAction reads these flags. Setting both True makes the next clear reset
                ' the key and non-key fields.
                ViewState("ClrKeyFlds") = True '@ We need to
                ViewState("ClrNonKeyFlds") = True '@ Clear the Non Key Fields

                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
            End If
        Catch
            Throw
        End Try

    End Sub

    Private Sub ProcRejectAction()

        Try
            Dim strRetVal = FnSaveValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs() '@ Assign Values To The Fields

                ViewState("ClrKeyFlds") = True '@ We need to
                ViewState("ClrNonKeyFlds") = True '@ Clear the Non Key Fields

                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
            End If
        Catch
            Throw
        End Try

    End Sub

    Private Sub ProcConfirmAction()

        Try

            Dim strRetVal = FnSaveValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs() '@ Assign Values To The Fields

                ViewState("ClrKeyFlds") = True '@ We need to
                ViewState("ClrNonKeyFlds") = True '@ Clear the Non Key Fields

                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
            End If
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the save actions, a successful execute does not reload the fields or touch the clear
    ''' flags. It only reports through the "E" message page.
    ''' </summary>
    Private Sub ProcExecuteAction()

        Try
            Dim strRetVal = FnExecuteValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("E", True)
            End If

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' A successful delete reloads the fields but leaves ClrKeyFlds and ClrNonKeyFlds as they were,
    ''' so what the next clear does depends on the previous action.
    ''' </summary>
    Private Sub ProcDeleteAction()

        Try

            Dim strRetVal As Object = FnDeleteValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs() '@ Assign Values To The Fields

                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
            End If
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns the screen to an empty entry state. Labels and their matching column values are
    ''' blanked together so the two stay in step. Controls and the dataset are cleared last.
    ''' FnShowNonKeyFlds(False, True) then disables the non-key fields, enables the key fields and
    ''' focuses the first key control.
    ''' </summary>
    Private Sub ProcCancelAction()
        Try

            If IsChildPage = False Then
                FnClearParentFrmCtls()  '@ Clear All Controls in the Form
                FnClearParentFrmKeyCtls()
            End If


            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""

            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)

            Xml2.Visible = False
            ViewState("ClrKeyFlds") = True '@ We need to
            ViewState("ClrNonKeyFlds") = True '@ Clear the Non Key Fields
            ViewState("FocusToCtrl") = Nothing 'To Change Focus To First Control

            ' The session key is the current page tag (position 2 of HdnPageQryStrVal) plus
            ' "PrntTlBarAXN", so only this screen's stored toolbar action is dropped.
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN") = Nothing

            ' The default task group replaces the current one. It is registered under the
            ' "DefaultOMTask" key, so it does not collide with a script registered under "OMTask"
            ' in the same response.
            ViewState("OMTaskGroup") = ViewState("DefaultOMTask")
            If ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"), True)
            End If

            FnChangeColValues("evTaskName", "", False)

            FnClearCtls()
            FnClearDataset()
            FnClearKeyCtls()
            FnShowNonKeyFlds(False, True)
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Clears according to the flags set by the action that ran before it. When both flags are
    ''' True, FnFocusToFirstKCtl registers the "focus" script first. The non-key branch then finds
    ''' it registered and skips its own focus call, so focus stays on the key control. The dataset
    ''' is cleared in every case.
    ''' </summary>
    Private Sub ProcClearAction()

        Try

            If ViewState("ClrKeyFlds") = True Then
                FnClearKeyCtls() '@ Clears the Key Fields

                If IsChildPage = False Then
                    FnClearParentFrmKeyCtls()
                End If

                ' RegisterStartupScript ignores a second script with the same key, so this check
                ' keeps a focus set earlier in the request from being replaced.
                If IsStartupScriptRegistered("focus") = False Then
                    FnFocusToFirstKCtl() '@ Focus To The First Control 
                End If
            End If

            If ViewState("ClrNonKeyFlds") = True Then
                FnClearCtls() '@ Clears the Non Key Fields

                If IsChildPage = False Then
                    FnClearParentFrmCtls()  '@ Clear All Controls in the Form
                End If

                If IsStartupScriptRegistered("focus") = False Then
                    FnFocusToFirstCtl() '@ Focus To The First Control 
                End If
            End If
            FnClearDataset() '@ Clear the dataset Values

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Failure from FnRetValues stops the edit before any field is reloaded or unlocked.
    ''' </summary>
    Private Sub ProcEditAction()


        Try

            Dim strRetVal As Object = FnRetValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Return
            End If

            ' For a record whose modified status is "Y", the toolbar code gets "#D|Y" appended.
            ' For example, ToolTxt "M" gives "M#D|Y".
            If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                HdnDynTlBrChange.Value = ToolTxt.Value & "#D|Y"
            End If

            FnRetriveFromDs()

            ViewState("ClrKeyFlds") = False '@ We need to
            ViewState("ClrNonKeyFlds") = False '@ Clear the Non Key Fields

            ' This enables the non-key fields, disables the key fields and focuses the first
            ' non-key control.
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The controls are cleared before the dataset is copied back, so nothing left from the
    ''' previous record survives. FnClearCtls keeps the opening grid only while ToolTxt is "N".
    ''' </summary>
    Private Sub ProcAddAction()

        Try
            Dim strRetVal As Object = FnRetValues()

            If strRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Return '@ Show the message and Clear all the fields if only its a parent page
            End If

            If IsChildPage = False Then
                FnClearParentFrmCtls()  '@ Clear All Controls in the Form
            End If
            FnClearCtls() '@ Clear the Controls

            FnRetriveFromDs() '@ Assing Values from the dataset to the controls

            ' The key values stay after an add, but the next clear resets the non-key fields.
            ViewState("ClrKeyFlds") = False '@ We need to
            ViewState("ClrNonKeyFlds") = True '@ Clear the Non Key Fields

            FnShowNonKeyFlds(True, True) 'if any fields other than key needs to be shown
            FnEnableBtnCtls(True) 'if any buttons has to bee enabled other than save,cancel,clear

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' On success the entity columns and dataset are stored in session before the view is built.
    ''' DoLdCMenu records whether that load succeeded: "Y" or "N".
    ''' </summary>
    Private Sub ProcMainPgOpenAction()
        Try

            Dim strRetVal As Object
            Dim strPrntOprPg As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) '@ Holds Parent Page Operation Tag, Parent Launch Tag
            Dim strCurPg As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) '@ Holds Current Page Operation Tag, Parent Launch Tag
            Dim strMnuPath As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim strACR As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) '@ Holds the Access Control Right

            strRetVal = FnRetValues() '@ finction to retrieve the active column values

            If strRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                ViewState("DoLdCMenu") = "N"
                Return
            End If

            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
            ViewState("DoLdCMenu") = "Y"


            ProcViewPgOpenAction()

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' ToolTxt is set to "V" first because FnEnableCtls reads it. In "V" mode the grid stays
    ''' editable while the other non-key fields are disabled. FnShowNonKeyFlds(True, False) enables
    ''' the non-key fields and disables the key fields. FnEnableCtls(False) then disables the
    ''' non-key fields again, so only the grid remains usable.
    ''' </summary>
    Private Sub ProcViewPgOpenAction()

        Try
            ToolTxt.Value = "V" 'View action
            FnChangeToPreTBAction() 'call to change the toolbar based on view

            FnRetriveFromDs() '@ Assign Values To The Fields

            ViewState("ClrKeyFlds") = False '@ We need
            ViewState("ClrNonKeyFlds") = False '@ to Show the Key & Non Key Fields

            FnShowNonKeyFlds(True, False) '@ Show the Non key fields
            FnEnableCtls(False)
            FnEnableSubCtls(False)
            FnEnableBtnCtls(True)                   '@ Enableing the buttons

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The screen type comes from ViewState("ScrType") when set. Otherwise it is "Y" for a page
    ''' with a child page and "N" for the rest. It is stored in HdnScrType and passed to both
    ''' toolbar script calls.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()

        Try

            Dim strVal As String
            Dim strScrType As String

            If ViewState("ScrType") <> Nothing Then
                strScrType = CStr(ViewState("ScrType"))
            ElseIf blnHasChildPage = True Then
                strScrType = "Y"
            Else
                strScrType = "N"
            End If
            HdnScrType.Value = Trim(strScrType)

            strVal = "<SCRIPT language='javascript'>objTB.Build('" + Trim(strScrType) + "');objTB.fnChangeTBBtn('" + Trim(strScrType) + "');</SCRIPT>"

            ' The script is registered under a fixed key, so only the first registration in a
            ' response takes effect.
            RegisterStartupScript("ChangeToPreTBAction", strVal)

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' ctrl must be the client id of an element. The script calls focus on the element with that
    ''' id, and the key "focus" is the one ProcClearAction checks.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strVal As String
            strVal = "<SCRIPT language='javascript'>document.getElementById('" + ctrl + "').focus() </SCRIPT>"
            RegisterStartupScript("focus", strVal)
        Catch
            Throw
        End Try
    End Sub

    'To register a sript for starting Operational mapped task group
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)

        Try
            Dim strVal As String
            ' strTaskGroup is placed inside the script tag as it is, so it must already be valid
            ' script.
            strVal = "<SCRIPT language='javascript'>" + strTaskGroup + "</SCRIPT>"
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", strVal)
            Else
                RegisterStartupScript("DefaultOMTask", strVal)
            End If
        Catch
            Throw
        End Try

    End Sub

    'For Clearing all records from OperationalTask dataset
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)

        ' Every row of TBLOMTASK is blanked, not just row 0. With no rows the loop does nothing,
        ' but a missing table throws.
        Try
            Dim iCount As Integer
            Dim Drw As DataRow

            For iCount = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Drw = dsFlds.Tables("TBLOMTASK").Rows(iCount)
                Drw.Item("CTLID") = ""
                Drw.Item("ENABLE") = ""
                Drw.Item("VISIBLE") = ""
                Drw.Item("READONLY") = ""
                Drw.Item("ROWHIDE") = ""
                Drw.Item("CLEARCTL") = ""
                Drw.Item("FOCUSTOCTRL") = ""
                Drw = Nothing
            Next iCount
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Copies each DView row's "Value" into the PageCtlCaption sibling of the matching PageCtlName
    ''' node. Rows with no matching node, or a node without a caption sibling, are skipped.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Dim strPrntOprPg As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
        Try
            Dim IntCnt As Integer

            For IntCnt = 0 To DView.Count - 1
                Dim FetStr As String

                ' Mid strips the parent page tag plus one separator character from "Name". For
                ' example, with tag "ABC" (length 3), Mid starts at position 5, so "ABC_AcctID"
                ' becomes "AcctID".
                FetStr = "DETAIL/Table[PageCtlName='" & Mid(DView.Item(IntCnt).Item("Name"), strPrntOprPg.Length + 2) & "']/PageCtlName" '@ To get the Column Node of Name
                Dim objNodName As XmlNode
                Dim objNodCaptnLst As XmlNodeList
                objNodName = xmlDoc.SelectSingleNode(FetStr)
                If Not IsNothing(objNodName) Then
                    objNodCaptnLst = objNodName.ParentNode.SelectNodes("PageCtlCaption") 'For Getting the Sibling of the Name Node
                    If objNodCaptnLst.Count > 0 Then
                        objNodCaptnLst.Item(0).InnerText = DView.Item(IntCnt).Item("Value")           '@ Assign Caption to Table Column Name 
                    End If
                End If
            Next
        Catch
            Throw
        End Try

    End Sub

    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)

        Try

            ' Each resource key is the parent page tag, "_" and the field name. For example, tag
            ' "ABC" gives "ABC_AcctID". FnAsgnCaptn also receives the English default and the
            ' field name for the same label.
            Dim strPrntOprPg As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            '*** To Read from Resource
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Cash Opening", "PGCaption", objTdll.FNReadResource(strPrntOprPg & "_PGCaption", strlang, "CAPTION"))
            LCHKChkForIDH.Text = FnAsgnCaptn(xmlDoc, "Fetch Transaction", "ChkForIDH", objTdll.FNReadResource(strPrntOprPg & "_ChkForIDH", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Vault Account ID", "AcctID", objTdll.FNReadResource(strPrntOprPg & "_AcctID", strlang, "CAPTION"))
            LTTNInsGrpID.Text = FnAsgnCaptn(xmlDoc, "Transaction ID", "InsGrpID", objTdll.FNReadResource(strPrntOprPg & "_InsGrpID", strlang, "CAPTION"))
            LLBLBusnDt.Text = FnAsgnCaptn(xmlDoc, "Business Date", "BusnDt", objTdll.FNReadResource(strPrntOprPg & "_BusnDt", strlang, "CAPTION"))
            LLBLBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(strPrntOprPg & "_BrID", strlang, "CAPTION"))
            LCBOCyID.Text = FnAsgnCaptn(xmlDoc, "Currency", "CyID", objTdll.FNReadResource(strPrntOprPg & "_CyID", strlang, "CAPTION"))
            LCBOCshrID.Text = FnAsgnCaptn(xmlDoc, "Cashier ID", "CshrID", objTdll.FNReadResource(strPrntOprPg & "_CshrID", strlang, "CAPTION"))




        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Handles the Get Draft ("G"), History ("H") and Get Unauthorised ("U") toolbar codes. Any
    ''' other code does nothing. Each branch writes an audit entry, unless called from the message
    ''' page, then sets evOprtnTag to the code. From view mode ("V") it stores state in session and
    ''' redirects to the add page. From other modes it runs the action in place.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)

        Try

            ' Positions 1 to 4 of HdnPageQryStrVal rebuild the MID, SCR, MPT and ACR query values
            ' used by the redirects below.
            Dim strPrntOprPg As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) '@ Holds Parent Page Operation Tag, Parent Launch Tag
            Dim strCurPg As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) '@ Holds Current Page Operation Tag, Parent Launch Tag
            Dim strMnuPath As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim strACR As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            If ToolTxt.Value.Trim = "G" Then

                If Not blnFrmShowMsg Then
                    ' blnFrmShowMsg True skips the audit entry, so re-entering from the message
                    ' page does not log the same action twice.
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                End If


                If FnRtnColValue("evOprtnTag") = "V" Then
                    ' Records which action was requested under the current page tag plus "CALLED".
                    ' The redirected page can read it back from session.
                    Session.Add(strCurPg & "CALLED", "G")

                    FnChangeColValues("evOprtnTag", "G", False)

                    ' State is saved to session before the redirect, because the redirected
                    ' request starts with fresh page controls.
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage Then
                        ' Passing False to Redirect does not end the response, so execution
                        ' continues back out through this method. Child pages add CHILD=YES to
                        ' keep their child status.
                        Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strPrntOprPg & "&SCR=" & strCurPg & "&MPT=" & strMnuPath & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strPrntOprPg & "&SCR=" & strCurPg & "&MPT=" & strMnuPath, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "G", False)
                    ' Outside view mode the action runs on this page, and the refreshed state is
                    ' stored afterwards.
                    ProcGetDraftAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If

            ElseIf ToolTxt.Value.Trim = "H" Then

                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                End If

                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(strCurPg & "CALLED", "H")

                    FnChangeColValues("evOprtnTag", "H", False)

                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage Then
                        Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strPrntOprPg & "&SCR=" & strCurPg & "&MPT=" & strMnuPath & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strPrntOprPg & "&SCR=" & strCurPg & "&MPT=" & strMnuPath, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "H", False)
                    ProcGetHistoryAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If

            ElseIf ToolTxt.Value.Trim = "U" Then

                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                End If

                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(strCurPg & "CALLED", "U")

                    FnChangeColValues("evOprtnTag", "U", False)

                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage Then
                        Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strPrntOprPg & "&SCR=" & strCurPg & "&MPT=" & strMnuPath & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName + "?ACR=" & strACR & "&MID=" & strPrntOprPg & "&SCR=" & strCurPg & "&MPT=" & strMnuPath, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "U", False)
                    ' In "U" mode ProcGetUnauthorised loads the record and locks every field, as
                    ' traced there.
                    ProcGetUnauthorised()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            End If
        Catch
            Throw
        End Try

    End Function

End Class
