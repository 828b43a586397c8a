' Routes a one-letter toolbar command to an audit record and then to either a redirect or a page
' handler. The current operation tag, read through FnRtnColValue("evOprtnTag") and written through
' FnChangeColValues, decides the route. When the tag is "V", the command is stored in session
' under the screen id plus "CALLED", and the page redirects to StrAddPageName with its menu and
' screen values. Otherwise the matching Proc*Action routine runs in place. For every command, the
' entity columns and dataset fields are saved into storage and session last, unless a branch
' leaves the method early.
Imports System.Web.UI
Partial Class UL_CashOpening_Add
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Action is a single letter such as "F", "V", "D", "N", "M", "Z", "C", "A", "R", "L", "P",
    ''' "H", "G", "U" or "E". Any other letter matches no Case and only reaches the final storage
    ''' save. Passing blnFrmShowMsg as True skips every audit insert below, so a caller that re-runs
    ''' an action does not write a second audit row.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            If blnFrmShowMsg = False And Right(FnRtnColValue("evOprtnTag"), 1) = Action Then
            End If

            'Page Variables Decleration
            Dim strRedirectPgMnId As String
            Dim strRedirectScrId As String
            Dim strRedirectMnuPath As String
            Dim strRedirectACR As String

            ' Saves the last character of the tag before any branch changes it, so "E" can put it
            ' back after executing. For example, a tag of "V" stores "V" here.
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)

            ' Positions 1 to 4 of the hidden page value become the MID, SCR, MPT and ACR query
            ' values. If they returned "10", "20", "Menu" and "1", a redirect would go to
            ' StrAddPageName & "?ACR=1&MID=10&SCR=20&MPT=Menu", and the session key would be
            ' "20CALLED".
            strRedirectPgMnId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            strRedirectScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strRedirectMnuPath = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            strRedirectACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)


            ' Each audit call passes the session's UNQID, the literal "Screen", the user id, the
            ' page's menu id and today's date formatted with Global_asax.DateFormat, plus a label
            ' naming the action.
            Select Case Action
                Case Is = "F"
                    ' The draft branch follows the pattern shared by most cases: audit, then a
                    ' redirect when viewing, else a local handler.
                    If blnFrmShowMsg = False Then
                        'Audit Trail Rec
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Draft")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Session.Add overwrites an existing key, so a screen keeps only the most
                        ' recent command sent from view mode.
                        Session.Add(strRedirectScrId & "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action)
                        ' Storage and session are filled before the redirect, so the reloaded page
                        ' can rebuild its state from them.
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            ' Passing False to Redirect does not end the response, so execution
                            ' continues and also reaches the final storage save after the Select.
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        ' Draft and Confirm pass a third argument of True to FnChangeColValues,
                        ' unlike every other branch.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcDraftAction()
                    End If
                Case Is = "V"
                    If blnFrmShowMsg = False Then
                        'Audit Trail Rec
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "View")
                    End If

                    ' View never redirects. It sets the tag and reopens the main page directly,
                    ' which makes later commands take their redirect branch.
                    FnChangeColValues("evOprtnTag", Action)
                    ProcMainPgOpenAction()
                ' Delete, Add, Modify, Approval, Reject, History, GetDraft, GetUnauthorised and
                ' Execute repeat the view-mode redirect pattern, differing only in the audit
                ' label, the stored letter and the handler.
                Case Is = "D"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Delete")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The letter stored here tells the redirected page which command to carry
                        ' out.
                        Session.Add(strRedirectScrId & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' Outside view mode the tag is changed before ProcDeleteAction runs, so
                        ' the handler sees "D" as the current operation.
                        ProcDeleteAction()
                    End If

                Case Is = "N"
                    If blnFrmShowMsg = False Then
                        'Audit Trail Rec
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Add")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If

                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' The add handler runs only when the page is already out of view mode.
                        ProcAddAction()
                    End If
                Case Is = "M"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Modify")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' ProcEditAction runs with the tag already set to "M".
                        ProcEditAction()
                    End If
                ' Cancel is the only case that checks IsChildPage before the general path and can
                ' leave the method early.
                Case Is = "Z"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Cancel")
                    End If
                    ' ''Add Data To Storage

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        ' In view mode, only a non-child page redirects here. Exit Function then
                        ' skips the final storage save, since storage was just filled.
                        If IsChildPage = False Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                            Exit Function
                        End If
                    End If
                    ' A child page reaches this point whether or not it was in view mode. It
                    ' handles cancel through ProcBtnUp, records "BtnUp" in session, and exits
                    ' without the final storage save.
                    If IsChildPage = True Then
                        ProcBtnUp()
                        Session("BtnTriggered") = "BtnUp"
                        Exit Function
                    Else
                        ' A non-child page that is not in view mode sets the tag to "Z" and runs
                        ' the normal cancel handler.
                        FnChangeColValues("evOprtnTag", Action)
                        ProcCancelAction()
                    End If
                Case Is = "C"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Confirm")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, True)
                        ' Confirm sets its tag with the extra True argument, as Draft does, before
                        ' ProcConfirmAction runs.
                        ProcConfirmAction()
                    End If
                Case Is = "A"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Approval")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' Approval and Reject below follow the same audit, redirect or handler
                        ' steps, with their own letters.
                        ProcApprovalAction()
                    End If
                Case Is = "R"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Reject")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcRejectAction()
                    End If
                ' Clear writes the audit and uses the same view-mode redirect as the other
                ' commands.
                Case Is = "L"
                    If blnFrmShowMsg = False Then
                        'Audit Trail Rec
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If

                    ' Outside view mode, Clear leaves the tag unchanged and calls ProcClearAction
                    ' directly.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        'Added for avoiding multiple popup window in cls from toolbar after implementing child win condition
                        ProcClearAction()
                    End If

                ' Print only writes the audit row and sets the tag. It has no view-mode redirect
                ' and no handler call here.
                Case Is = "P"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then  'Added on 12/12/2014 for avoiding the duplication of Print Action after excuting draft from View ModtButton
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    ' ''Add Data To Storage
                    FnChangeColValues("evOprtnTag", Action)

                ' History, GetDraft and GetUnauthorised each store their own letter under the
                ' screen key before redirecting from view mode.
                Case Is = "H"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' ProcGetHistoryAction runs with the tag already set to "H".
                        ProcGetHistoryAction()
                    End If
                Case Is = "G"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' ProcGetDraftAction runs with the tag already set to "G".
                        ProcGetDraftAction()
                    End If
                Case Is = "U"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ' ProcGetUnauthorised runs with the tag already set to "U".
                        ProcGetUnauthorised()
                    End If
                ' Execute is the only command whose tag is temporary outside view mode.
                Case Is = "E"
                    'Audit Trail Rec
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If

                    ' ''Add Data To Storage
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strRedirectScrId & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strRedirectACR & "&MID=" & strRedirectPgMnId & "&SCR=" & strRedirectScrId & "&MPT=" & strRedirectMnuPath, False)
                        End If
                    Else
                        ' The tag is "E" only while ProcExecuteAction runs.
                        FnChangeColValues("evOprtnTag", Action)
                        ProcExecuteAction()
                        ' Puts back the letter saved in ViewState at the start. For example, a
                        ' page in "N" mode returns to "N" after executing.
                        FnChangeColValues("evOprtnTag", ViewState.Item("PreTBAction"))

                    End If
            End Select

            ' Runs after every branch that does not exit early, including the redirect branches,
            ' because their redirects do not end the response. Any tag change made above is
            ' therefore kept in storage and session.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch
            ' Rethrows the original exception unchanged, so callers see it with its stack trace.
            Throw
        End Try

    End Function
End Class
