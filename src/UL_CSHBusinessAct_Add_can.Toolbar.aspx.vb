' Dispatches a one-letter toolbar action to the matching handler, and writes a screen audit record
' first unless blnFrmShowMsg is True. Most actions branch on the current evOprtnTag column value.
' When that value is "V", the action is recorded in session, the entity columns and dataset fields
' are saved, and the browser is redirected to StrAddPageName using query values read back from
' HdnPageQryStrVal. Otherwise the tag is set to the action and a Proc handler runs in place.
' ViewState("PreTBAction") keeps the tag as it was on entry so the execute path can restore it,
' and the same two storage calls run again after the Select.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports OMCLB
Imports OMDOC
Imports System.Data.SqlClient
Imports CBSCODECommon

Imports WELNONO.P15001COMMON

Imports TTCommon
Imports System.Web

Partial Public Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

#Region "Fn Toolbar Actions"
    ''' <summary>
    ''' Action must be one of the upper-case letters matched by the Select below; blnFrmShowMsg True
    ''' suppresses every audit insert but changes nothing else. No value is returned, so callers see
    ''' only side effects: the evOprtnTag column, session keys, ViewState and possibly a redirect.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        ' Before any branch changes evOprtnTag, its last character is copied into
        ' ViewState("PreTBAction"), and the "E" branch reads it back after executing.
        Try

            'f1 :Redundancy Check
            If blnFrmShowMsg = False And Right(FnRtnColValue("evOprtnTag"), 1) = Action Then
            End If
            'f1 End ----------------------
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)

            ' Positions 1 to 4 of HdnPageQryStrVal are read as module ID, screen name, MPT and
            ' ACR, and every redirect below writes them back as the MID, SCR, MPT and ACR
            ' parameters; position 1 also goes to each audit insert.
            Dim strModID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim strSN As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim strMpt As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim strAcr As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            ' A code not listed here leaves evOprtnTag unchanged, runs no handler, and only
            ' reaches the two storage calls after the Select.
            Select Case Action
                Case "F"
                    ' Each audit insert passes the session's UNQID and evUsrId, the module ID,
                    ' today's date formatted with Global_asax.DateFormat and a label for the
                    ' action, here "Draft"; every branch repeats this with its own label.
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Draft")
                    ' From a "V" tag (the state the "V" branch sets), the action is not carried
                    ' out on this page but handed over through a redirect to StrAddPageName.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The session key is the screen name plus "CALLED", so a screen name of
                        ' "S1" stores "F" under "S1CALLED"; Session.Add replaces any value already
                        ' held under that key.
                        Session.Add(strSN & "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action)
                        ' The tag is changed before the storage calls so the saved values carry
                        ' the new action rather than "V".
                        AsgnEntColintoStorage()

                        ' In every pair in this function AsgnEntColintoStorage runs before
                        ' AsgnDsfldsintoSession; keep that order when adding a branch.
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            ' Passing False to Response.Redirect does not end the response, so
                            ' execution continues past the Select and the two storage calls run a
                            ' second time before the redirect is sent; child pages add CHILD=YES
                            ' to the same URL.
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        ' Only the "F" and "C" branches pass True as the third argument of
                        ' FnChangeColValues; every other branch uses the two-argument form.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcDraftAction()
                    End If
                Case "V"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "View")
                    FnChangeColValues("evOprtnTag", Action)
                    ' "V" never redirects: it always sets the tag to "V" and runs the main page
                    ' handler, which puts the page into the state that makes the other branches
                    ' redirect.
                    ProcMainPgOpenAction()
                Case "D"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Delete")

                    ' Same redirect-or-handle split as "F": from a "V" tag it redirects with "D"
                    ' recorded in session, otherwise it sets the tag and runs the delete handler.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcDeleteAction()
                    End If
                Case "N"

                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Add")

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcAddAction()
                    End If
                Case "M"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Modify")
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcEditAction()
                    End If
                ' "Z" departs from the common pattern: a child page never redirects, and a
                ' non-child page with a "V" tag redirects and leaves at once.
                Case "Z"

                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Cancel")

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = False Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                            ' Exit Function skips the storage calls after the Select; they already
                            ' ran just above, so the "Z" tag is still saved.
                            Exit Function
                        End If
                    End If
                    ' On a child page the cancel becomes a ProcBtnUp call plus
                    ' Session("BtnTriggered") = "BtnUp". Example: a child page with tag "V" first
                    ' sets the tag to "Z" and saves it, then comes here; a child page with any
                    ' other tag arrives with the tag unchanged. Either way the storage calls after
                    ' the Select are skipped.
                    If IsChildPage = True Then
                        ProcBtnUp()
                        Session("BtnTriggered") = "BtnUp"
                        Exit Function
                    Else
                        ' A non-child page whose tag is not "V" sets the tag to "Z", runs the
                        ' cancel handler, then falls through to the storage calls.
                        FnChangeColValues("evOprtnTag", Action)
                        ProcCancelAction()
                    End If

                Case "C"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Confirm")

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcConfirmAction()
                    End If
                Case "A"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Approval")

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcApprovalAction()
                    End If
                Case "R"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Reject")

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcRejectAction()
                    End If
                Case "L"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        ' Unlike the other in-place branches, "L" runs the clear handler without
                        ' changing evOprtnTag, so the tag saved afterwards is whatever it was on
                        ' entry.
                        ProcClearAction()
                    End If
                Case "P"

                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")

                    ' "P" only audits and sets the tag to "P"; it has no "V" redirect and calls no
                    ' handler here.
                    FnChangeColValues("evOprtnTag", Action)
                Case "H"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcGetHistoryAction()
                    End If

                ' "G" and "U" below follow the same split, handing off to the draft-fetch and
                ' unauthorised handlers when the tag is not "V".
                Case "G"

                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcGetDraftAction()
                    End If

                Case "U"

                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcGetUnauthorised()
                    End If
                ' "E" is the only branch that restores the tag after its handler runs.
                Case "E"
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSN & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strAcr & "&MID=" & strModID & "&SCR=" & strSN & "&MPT=" & strMpt, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcExecuteAction()
                        ' The tag goes back to the letter captured in PreTBAction on entry.
                        ' Example: with tag "M" on entry, it becomes "E" while ProcExecuteAction
                        ' runs, then returns to "M", and the storage calls below save "M". Only
                        ' the last character of the entry tag is restored.
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))

                    End If

            End Select
            ' Runs on every path except the two Exit Function exits in "Z"; on redirect paths this
            ' is the second save of the same values.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch
            ' Rethrows with the original stack trace and does no cleanup, so an exception after
            ' FnChangeColValues skips the storage calls above.
            Throw
        End Try
    End Function


#End Region

End Class
