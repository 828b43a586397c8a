' Handles the page's toolbar buttons, each identified by a one-letter action code. The current
' mode is kept in the "evOprtnTag" column, read through FnRtnColValue and written through
' FnChangeColValues. For most codes the method first writes an audit row. If the page is in view
' mode ("V"), it records the requested action in Session, saves entity and dataset state, and
' redirects to StrAddPageName with the query values taken from HdnPageQryStrVal. Otherwise it sets
' the new tag and calls the matching Proc handler. Each path that does not exit early then saves
' the page state to storage and Session again.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls


Imports WELNONOFRW.FRW
Imports BE.FRW
Imports DAL.FRW
Imports BL.FRW
Imports BE
Imports DAL
Imports TTFTR
Imports OMDTR
Imports OM.EVREFFRW

Imports OM
Imports OMIssProfile
Imports CASHIERSENTMOD
Imports System.Data.SqlClient
Imports System.Data.Linq
Imports System.Xml.Serialization
Imports TTCTM

Partial Public Class UL_CSHBusinessAct_Add
    Inherits System.Web.UI.Page


#Region "Functions"

#Region "Tool Bar Functions"

    ''' <summary>
    ''' Routes one toolbar action code to its handler. blnFrmShowMsg = True suppresses the audit
    ''' row, for calls that come from a message prompt rather than a direct click. Codes not listed
    ''' in the Select do nothing beyond the final state saves. Nothing is assigned to the function's
    ''' result.
    ''' </summary>
    Private Function FnToolbarActions(Action As String, Optional blnFrmShowMsg As Boolean = False)
        Try

            If blnFrmShowMsg = False And Right(FnRtnColValue("evOprtnTag"), 1) = Action Then
            End If

            ' Keeps the last character of the tag from before this action. The "E" branch uses it
            ' to put the tag back after ProcExecuteAction, so it must be saved before any branch
            ' changes the tag.
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)


            ' Positions 1 to 3 of the hidden query value are sent back as MID, SCR and MPT in
            ' every redirect URL built below. strScreenCodeVal is also the prefix of the Session
            ' key that records the action.
            Dim strMnuIdVal As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) ''Mediscreen
            Dim strScreenCodeVal As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) ''SCRSSCITMTYM
            Dim strMAPTNValue As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3) ''MAPTN00000

            ' Position 4 is sent back as ACR. It comes first in the rebuilt query string even
            ' though it is read last.
            Dim strACRNCODE As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            ' Every branch except "P" follows the same pattern: write an audit row, then either go
            ' through the view-mode redirect or set the tag and call the handler. "F" and "C" pass
            ' True as the third argument of FnChangeColValues in their non-view path, while the
            ' others pass False.
            Select Case Action
                Case "F"
                    ' Audit rows are written before any mode check, so an action that ends in a
                    ' redirect is still recorded once.
                    If blnFrmShowMsg = False Then
                        ' Each audit row holds the menu id and today's date without a
                        ' time, formatted with Global_asax.DateFormat. The label written is a
                        ' word, not the letter; for example "A" is recorded as "Approval".
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                               "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Draft")
                    End If

                    ' In view mode the action is not run here. It is handed to the add page
                    ' through Session and a redirect, after the current state is saved.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The key is the screen code followed by "CALLED", and its value is the
                        ' action letter. Screen code S gives key "SCALLED" with value "F".
                        Session.Add(strScreenCodeVal & "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action, False)
                        ' State is saved before the redirect so that the freshly loaded add page
                        ' can rebuild the record from storage and Session.
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        ' Child pages add "&CHILD=YES" to the URL. Apart from that, the two URLs
                        ' are the same.
                        If IsChildPage = True Then
                            ' With endResponse False the request keeps running after the redirect
                            ' is set. Control therefore leaves the Select and reaches the state
                            ' saves at the end of the method.
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        ' Outside view mode the tag changes to "F" and the draft handler runs on
                        ' this page.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcDraftAction()
                    End If
                ' View never redirects. It only sets the tag to "V" and reopens the main page
                ' through ProcMainPgOpenAction.
                Case "V"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                            "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "View")
                    End If
                    FnChangeColValues("evOprtnTag", Action, False)
                    ProcMainPgOpenAction()
                ' Delete follows the common pattern, with ProcDeleteAction as the handler outside
                ' view mode.
                Case "D"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                            "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Delete")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcDeleteAction()
                    End If
                ' Add follows the common pattern. Outside view mode it sets the tag to "N" and
                ' calls ProcAddAction.
                Case "N"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                                            "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Add")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcAddAction()
                    End If
                ' Modify follows the common pattern. Outside view mode it sets the tag to "M" and
                ' calls ProcEditAction.
                Case "M"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                           "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Modify")
                    End If

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcEditAction()
                    End If
                ' Cancel is the only branch that returns early, and its behaviour depends on both
                ' the view-mode tag and IsChildPage.
                Case "Z"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                            "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Cancel")
                    End If
                    ' In view mode the action is recorded and state is saved whatever the page
                    ' kind. Only a non-child page is redirected.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = False Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                            ' Returning here skips the final saves. They already ran a few lines
                            ' above, before the redirect.
                            Exit Function
                        End If
                    End If
                    ' A child page never calls ProcCancelAction. It runs ProcBtnUp, marks
                    ' Session("BtnTriggered") as "BtnUp" and returns without the final saves. A
                    ' child page in view mode reaches this point with its tag already set to "Z".
                    If IsChildPage = True Then
                        ProcBtnUp()
                        Session("BtnTriggered") = "BtnUp"
                        Exit Function
                    Else
                        ' Only a non-child page that is not in view mode reaches this line. It
                        ' sets the tag to "Z" and cancels.
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcCancelAction()
                    End If
                ' Confirm follows the common pattern. Like "F", its non-view path passes True to
                ' FnChangeColValues before ProcConfirmAction.
                Case "C"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                                          "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Confirm")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcConfirmAction()
                    End If
                ' Approval follows the common pattern. Outside view mode it calls
                ' ProcApprovalAction with the tag set to "A".
                Case "A"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                            "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Approval")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcApprovalAction()
                    End If
                ' Reject follows the common pattern. Outside view mode it sets the tag to "R" and
                ' calls ProcRejectAction.
                Case "R"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                           "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Reject")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcRejectAction()
                    End If
                ' Clear follows the common pattern for view mode.
                Case "L"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                            "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        ' Unlike the other handlers, Clear does not change the tag here. A page in
                        ' mode "M" stays in "M" after its fields are cleared.
                        ProcClearAction()
                    End If
                ' Print has no view-mode redirect and no handler in this method. It only records
                ' the audit row and sets the tag to "P" before the final saves.
                Case "P"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                            "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action, False)
                ' History follows the common pattern. Outside view mode it calls
                ' ProcGetHistoryAction with the tag set to "H".
                Case "H"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                            "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetHistoryAction()
                    End If
                ' GetDraft follows the common pattern. Outside view mode it calls
                ' ProcGetDraftAction with the tag set to "G".
                Case "G"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                            "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetDraftAction()
                    End If
                ' GetUnauthorised follows the common pattern. Outside view mode it calls
                ' ProcGetUnauthorised with the tag set to "U".
                Case "U"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                         "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetUnauthorised()
                    End If
                ' Execute is the only action whose tag is temporary.
                Case "E"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                            "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strScreenCodeVal & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACRNCODE & "&MID=" & strMnuIdVal & "&SCR=" & strScreenCodeVal & "&MPT=" & strMAPTNValue, False)
                        End If
                    Else
                        ' The tag is "E" only while ProcExecuteAction runs, so the handler can see
                        ' that execution is in progress.
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcExecuteAction()
                        ' Restores the mode saved at entry. A page in "M" goes to "E" for the
                        ' execute step and then back to "M". The view-mode branch above does not
                        ' restore it, so a redirected Execute leaves the tag as "E".
                        FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"), False)
                    End If

            End Select

            ' Saves the possibly changed tag and fields once the action has run. Redirecting
            ' branches also reach this point because their redirects do not end the response, so
            ' their state is saved a second time.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch
            ' Any exception from a handler, the audit call or a redirect is passed to the caller
            ' unchanged. The final saves are then skipped.
            Throw
        End Try
    End Function
#End Region


#End Region

End Class
