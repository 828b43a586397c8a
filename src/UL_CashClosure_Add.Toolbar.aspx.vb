' Handles a toolbar click on the cash closure add page by routing its one-letter action code to
' the matching handler. Unless the caller passes blnFrmShowMsg as True, an audit trail row is
' written first. The current operation tag, read with FnRtnColValue and set with
' FnChangeColValues, decides the path. In view mode ("V") most actions record the code in session
' under the screen id plus "CALLED" and redirect to StrAddPageName using the menu values held in
' the hidden query field. Otherwise the matching Proc routine runs in place. Before dispatch, the
' last character of the previous tag is saved in ViewState so the execute branch can restore it,
' and entity columns and dataset fields are saved after the Select except on the cancel paths that
' exit early.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports TTFW_Generic_Transaction = WELNONOFRW.FRW.GlobTTFnctns
Imports GlobFunctions = WELNONOFRW.FRW.Functions
Imports Global_asax
Imports System.Web
Partial Public Class UL_CashClosure_Add
    Inherits System.Web.UI.Page

#Region " <<<<<<<<<<<<<<< Sub - Toolbar Actions Trigerred Based on its OperationTag >>>>>>>>>>>>>>> "

    '---- This Function Will : Return -> VOID ( <empty> ) ---
    '---- Inputs -------------------
    '----    i.  -> Action 
    '----    ii. -> ByVal blnFrmShowMsg As Boolean 
    '----------------------------------------------
    '---> If any input argument is NOT getting used in this function ; 
    '---> It is just to keep same syntax as other ToolBar Action functions.
    '----------------------------------------------
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)

        '---- Variable Declarations 
        Dim strMnuID As String
        ' strScrId is the screen id from slot 2. It forms part of the session key and is also sent as
        ' SCR.
        Dim strScrId As String
        Dim scrid As String
        ' strMnPgPth is the menu path from slot 3 and is sent as MPT in every redirect.
        Dim strMnPgPth As String ' To Be used for specifying redirect item!
        ' strACR holds the access rights from slot 4 and is sent as ACR in every redirect.
        Dim strACR As String 'For specifying the menu item though call coming from GroupMenu.aspx page!
        Dim gdteCurDate As DateTime

        ' An exception from an audit call, a redirect or a Proc routine skips the storage calls
        ' after the Select, and the Catch rethrows it to the caller unchanged.
        Try
            If ((blnFrmShowMsg = False) And (Right(FnRtnColValue("evOprtnTag"), 1) = Action)) Then
            End If
            ' Saves only the last character of the tag as it was before this click, before any
            ' branch changes it. The execute branch reads it back: a tag of "M" before execute is
            ' saved here as "M", becomes "E" while ProcExecuteAction runs, then is set back to
            ' "M".
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            ' The hidden query value holds the slots read here: 1 is the menu id (sent as MID),
            ' 2 the screen id (SCR), 3 the menu path (MPT), and 4 the access rights (ACR).
            strMnuID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            '00000 New Part 00000
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strMnPgPth = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            strACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            '00000 End New Part 00000

            '---- Check Action
            Select Case Action
                '------ FOR ACTION :> FOR DRAFT APPROVAL
                Case "F"
                    ' In every branch the audit row is written only when blnFrmShowMsg is False,
                    ' so calls that pass True log nothing. The row holds the unique session id,
                    ' the user id, the menu id from slot 1, today's date formatted with
                    ' DateFormat, and a label for the action, here "Draft".
                    If (blnFrmShowMsg = False) Then
                        ' TRAIL !!! 
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Draft")
                    End If

                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' In view mode the action does not run here. Its letter is stored in
                        ' session under the screen id plus "CALLED", so screen id "S1" gives the
                        ' key "S1CALLED", and the page reloads, where that key can be read back.
                        ' Session.Add overwrites any value already under the same key.
                        Session.Add(strScrId + "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action, False)
                        ' Entity columns and dataset fields are saved before the redirect so the
                        ' reloaded page can rebuild its data from storage and session rather than
                        ' from this request.
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            ' A redirect with endResponse False does not stop the request, so
                            ' execution continues past the Select and the storage calls at the end
                            ' run a second time. With slots m, s, p and a the target is
                            ' StrAddPageName?ACR=a&MID=m&SCR=s&MPT=p, and a child page adds
                            ' &CHILD=YES.
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' Outside view mode the draft runs in place. The in-place calls of the
                        ' draft and confirm branches are the only ones in this function that pass
                        ' True as the third argument when setting the tag.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcDraftAction()
                    End If
                    '---- FOR ACTION :> FOR VIEW 
                Case "V"
                    ' View never redirects. Whatever the current mode, it sets the tag to "V" and
                    ' calls ProcMainPgOpenAction, which puts the page in the mode the other
                    ' branches test for.
                    If (blnFrmShowMsg = False) Then
                        ' TRAIL !!!
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "View")
                    End If
                    FnChangeColValues("evOprtnTag", Action, False)
                    ProcMainPgOpenAction()
                    '---- FOR ACTION :> FOR DELETE
                Case "D"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL !!!
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Delete")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Delete uses the same view-mode handoff as draft, with "D" as the session
                        ' marker, so the reloaded page receives the delete request rather than
                        ' this one.
                        Session.Add(strScrId + "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' Outside view mode the tag becomes "D" before ProcDeleteAction runs, so
                        ' any code that reads the tag during the delete sees "D".
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcDeleteAction()
                    End If
                    '---- FOR ACTION :> FOR ADD
                Case "N"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL !!!
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Add")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Add from view mode records "N" and reloads the page. ProcAddAction is
                        ' only reached when the page is already in another mode.
                        Session.Add(strScrId + "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' The tag is set to "N" before ProcAddAction, keeping the same
                        ' set-then-handle order as the other in-place branches.
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcAddAction()
                    End If
                    '---- FOR ACTION :> FOR MODIFY
                Case "M"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL !!! 
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Modify")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Modify from view mode hands off with marker "M". Both redirect forms
                        ' differ only in the CHILD flag.
                        Session.Add(strScrId + "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' ProcEditAction runs with the tag already set to "M".
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcEditAction()
                    End If
                    '---- FOR ACTION :> FOR CANCEL
                Case "Z"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL !!!
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Cancel")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Cancel differs from the other handoffs. In view mode it saves state and
                        ' redirects only for a non-child page, then exits at once, so the closing
                        ' storage calls do not repeat. A child page in view mode has its marker
                        ' and state saved but falls through to the child handling below.
                        Session.Add(strScrId + "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = False) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                            Exit Function
                        End If
                    End If

                    ' On a child page, cancel never calls ProcCancelAction and never sets the tag
                    ' to "Z" here. It calls ProcBtnUp, sets "BtnUp" in session under BtnTriggered,
                    ' and exits before the storage calls at the end.
                    If IsChildPage = True Then
                        ProcBtnUp()
                        Session("BtnTriggered") = "BtnUp"
                        Exit Function
                    End If

                    ' Only a non-child page that was not in view mode reaches this in-place
                    ' cancel.
                    FnChangeColValues("evOprtnTag", Action, False)
                    ProcCancelAction()
                    '----FOR ACTION :> FOR CONFIRM
                Case "C"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL ??
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Confirm")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Confirm from view mode passes False when setting the tag, while the
                        ' in-place path below passes True.
                        Session.Add(strScrId + "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' ProcConfirmAction runs after the tag is set to "C".
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcConfirmAction()
                    End If
                    '---- FOR ACTION :> FOR Approve  =Authorize= 
                Case "A"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL ??
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Approval")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Approval from view mode hands off with marker "A". The audit label for
                        ' this branch is "Approval".
                        Session.Add(strScrId + "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' ProcApprovalAction runs in place with the tag set to "A".
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcApprovalAction()
                    End If
                    '---- FOR ACTION :> FOR REJECT 
                Case "R"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL ??
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Reject")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Reject from view mode hands off with marker "R" and reloads
                        ' StrAddPageName.
                        Session.Add(strScrId + "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' ProcRejectAction runs in place with the tag set to "R".
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcRejectAction()
                    End If
                    '---- FOR ACTION :> FOR CLEAR
                Case "L"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL ??
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Clear")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Clear from view mode sets the tag to "L" and hands off with marker "L",
                        ' like the other branches.
                        Session.Add(strScrId + "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' Clear outside view mode calls ProcClearAction without setting the tag to
                        ' "L", so the tag keeps the value it had before the click.
                        ProcClearAction()
                    End If
                    '---- FOR ACTION :> FOR PRINT
                Case "P"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL !!! 
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Print")
                    End If
                    ' Print logs the action and sets the tag to "P". No print routine or redirect
                    ' is called in this branch, so the storage calls after the Select are its only
                    ' other effect.
                    FnChangeColValues("evOprtnTag", Action, False)
                Case "H"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL ??
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "History")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' History from view mode hands off with marker "H".
                        Session.Add(strScrId + "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' ProcGetHistoryAction runs in place with the tag set to "H".
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetHistoryAction()
                    End If
                    '---- FOR ACTION :> FOR GET DRAFT 
                Case "G"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL ??
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "GetDraft")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Get draft from view mode hands off with marker "G". The audit label is
                        ' "GetDraft".
                        Session.Add(strScrId + "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' ProcGetDraftAction runs in place with the tag set to "G".
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetDraftAction()
                    End If

                    '---- FOR ACTION :> FOR GET UNAUTHORISED
                Case "U"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL ??
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "GetUnauthorised")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Get unauthorised from view mode hands off with marker "U". The audit
                        ' label is "GetUnauthorised".
                        Session.Add(strScrId + "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        ' ProcGetUnauthorised runs in place with the tag set to "U".
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetUnauthorised()
                    End If

                    '---- FOR ACTION :> FOR EXECUTE
                Case "E"
                    If (blnFrmShowMsg = False) Then
                        'TRAIL !!! 
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "Execute")
                    End If
                    ' Confirmation Message Call
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' Execute from view mode hands off with marker "E". On this path the tag
                        ' stays "E" after the redirect, because the restore below is only on the
                        ' in-place path.
                        Session.Add(strScrId + "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage = True) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMnuID & "&SCR=" & strScrId & "&MPT=" & strMnPgPth, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcExecuteAction()
                        ' Sets the tag back to the character saved in ViewState at the start, so
                        ' after an in-place execute the page is in its earlier mode rather than
                        ' "E".
                        FnChangeColValues("evOprtnTag", CStr(ViewState("PreTBAction")), False)
                    End If
            End Select

            ' Runs after every branch, including the redirecting ones. It is skipped only by the
            ' cancel paths that exit early. For an action code that matches no Case, nothing is
            ' logged, the tag is unchanged, and these two saves are all that happens.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch
            ' Throw with no operand rethrows the caught exception and keeps its original stack
            ' trace.
            Throw
        End Try

    End Function

#End Region

End Class
