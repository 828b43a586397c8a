Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.Mail
Imports System.Security.Cryptography

Imports WELNONOFRW.FRW.TTErrorHandler
Partial Public Class UL_CashClosure_Add
    Inherits System.Web.UI.Page
#Region "Page form Render Events"
    ' **********************************************************************************
    '                       PAGE_UNLOAD
    ' **********************************************************************************
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Runs after the response has been rendered, so clearing these page-level references
        ' cannot change the output; it only drops them at the end of the request.
        Try
            ActionTag = Nothing
            objErr = Nothing
            objTdll = Nothing
            objUIFunctions = Nothing
            StrSeperator = Nothing
            strlang = Nothing
            dsXML = Nothing
            StrErrMsg = Nothing
            blnAllowOverride = Nothing
            StrRtnErrMsg = Nothing
            StrXmlCaption = Nothing
            StrDetXmlSchema = Nothing
            dsFlds = Nothing
            objAudTrl = Nothing
            objSecurity = Nothing
            ObjWELNONO = Nothing
            objXmlMsg = Nothing
            ObjOmMgr = Nothing
            ColnEntVar = Nothing
            objOMan = Nothing
            IsChildPage = Nothing
            blnHasChildPage = Nothing
            StrOpenPageName = Nothing
            StrAddPageName = Nothing
        Catch ex As Exception
            ' Any failure is published, turned into a message in the current language, stored in
            ' session under TTErrMsg, and the user is sent to the shared error page.
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err().Number, Err().Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "Text And Selection Change Events"
    ' ********************************************************************************
    '                    CBOCyID_SELECTEDINDEXCHANGED
    ' ********************************************************************************
    Private Sub CBOCyID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBOCyID.SelectedIndexChanged
        ' Handles a currency selection change: the event routine runs first, and only if it
        ' returns "-1" does the page reload its values and register the child control's client
        ' scripts.
        Try
            ''''''''''''''''''''''Highlights the required field that are left blank''''''''''''
            CBOCyID.Attributes.Add("OnSelectedIndexChanged", "fnOnProcessStart();")
            Dim strChldSpnFunc As String
            Dim rtnVal As Object
            ' The return value is compared as a string, so "-1" means carry on; any other value is
            ' treated as a failure that shows the message page and ends the handler early.
            rtnVal = FnUIEventRtnFuncs("CBOCyID", "SelectedIndexChanged")
            If rtnVal <> "-1" Then
                ' Stores a marker of the form True#<control name> under IsFromEvent, naming the
                ' control whose event failed; ViewState.Add replaces an earlier value under the
                ' same key.
                Me.ViewState.Add("IsFromEvent", "True" + "#" + "CBOCyID")
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            ' On the success path, values are read back from the dataset first and the OM session
            ' values are applied second, before evOMSplValue is checked.
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()
            ' A non-empty evOMSplValue is emitted as a startup script keyed by this control's
            ' name; an empty value registers nothing.
            If FnRtnColValue("evOMSplValue") <> "" Then
                RegisterStartupScript("CBOCyID", FnRtnColValue("evOMSplValue"))
            End If
            ' Calls FnAppropriate on the TTBCSHClosure child control once the page loads in the
            ' browser.
            strChldSpnFunc = "<SCRIPT language='javascript'>function OnLoad(){FnAppropriate('','TTBCSHClosure');} OnLoad()</SCRIPT>"
            RegisterStartupScript("Approp", strChldSpnFunc)

            'showing pending details automatically without doing control trigger
            TTBCSHClosure.GetAcctID = TXTAcctID.Text
            
            ' Only an exact "Y" triggers the automatic pending-details call; any other value,
            ' including empty, leaves the child control to be opened by the user.
            If TTBCSHClosure.ShowPending = "Y" Then
                Dim strStartup As String = "<SCRIPT language='javascript'>function OnLoad(){FnShowPendingDet('TTBCSHClosure');} OnLoad()</SCRIPT>"
                RegisterStartupScript("Pending", strStartup)
            End If
            
            ''''''''''''''''''''''Highlights the required field that are left blank''''''''''''
            SetFocus("CBOCyID")

        Catch ex As Exception
            ' Same error handling as the unload handler: publish, store the message under
            ' TTErrMsg, then redirect.
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err().Number, Err().Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    ' ********************************************************************************
    '                    TXTAcctID_TEXTCHANGED
    ' ********************************************************************************

    Private Sub TXTAcctID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXTAcctID.TextChanged
        ' Follows the same sequence as the currency handler, but for a change of account ID; the
        ' two differ only in the control name used for the event routine, the IsFromEvent marker,
        ' the script key and the focus target.
        Try
            Dim rtnVal As Object
            ''''''''''''''''''''''Highlights the required field that are left blank''''''''''''
            Dim strChldSpnFunc As String
            TXTAcctID.Attributes.Add("OnTextChanged", "fnOnProcessStart();")
            ' The event routine is looked up by control name and event name, so this pair must
            ' match what the routine expects for this textbox.
            rtnVal = FnUIEventRtnFuncs("TXTAcctID", "TextChanged")
            If rtnVal <> "-1" Then
                Me.ViewState.Add("IsFromEvent", "True" + "#" + "TXTAcctID")
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()
            If FnRtnColValue("evOMSplValue") <> "" Then
                RegisterStartupScript("TXTAcctID", FnRtnColValue("evOMSplValue"))
            End If
            strChldSpnFunc = "<SCRIPT language='javascript'>function OnLoad(){FnAppropriate('','TTBCSHClosure');} OnLoad()</SCRIPT>"
            ' Both handlers use the key "Approp", so if both fire in one postback the
            ' FnAppropriate script is registered only once.
            RegisterStartupScript("Approp", strChldSpnFunc)

            ' The account ID is handed to the child control before its ShowPending flag is read.
            TTBCSHClosure.GetAcctID = TXTAcctID.Text

            If TTBCSHClosure.ShowPending = "Y" Then
                'automatically opening pending details without a trigger
                Dim strStartup As String = "<SCRIPT language='javascript'>function OnLoad(){FnShowPendingDet('TTBCSHClosure');} OnLoad()</SCRIPT>"
                RegisterStartupScript("Pending", strStartup)
            End If

            ''''''''''''''''''''''Highlights the required field that are left blank''''''''''''
            SetFocus("TXTAcctID")

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err().Number, Err().Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

#Region "Common Functions"
    ' ********************************************************************************
    '                   PROCINITENTVAR
    ' ********************************************************************************
    Private Sub procInitEntVar()
        ' Builds the array of entity variables: each slot is a Collection holding a value under
        ' the key INNERTEXT and the variable name under the key NAME. Twelve slots come from
        ' session, three from the hidden page value, one from the session ID, one is the literal
        ' "Z", and seven start empty.
        Try
            ' ReDim without Preserve allocates indices 0 to 23 (24 slots) and discards any earlier
            ' contents, so every slot must be filled below.
            ReDim ColnEntVar(23)

            ColnEntVar(0) = New Collection
            ' A missing session entry makes the INNERTEXT item Nothing rather than raising an
            ' error here.
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")

            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")

            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")

            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New Collection
            ' Menu ID, screen ID and access rights (slots 4, 5 and 14) are read from positions 1,
            ' 2 and 4 of HdnPageQryStrVal rather than from session.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection
            ' The operation tag starts as the literal "Z".
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection
            ' Record status, task name, the two OM values and the three modification fields start
            ' as empty strings.
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")

            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")

            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")

            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")

            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")

            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")

            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")

            ColnEntVar(14) = New Collection
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection
            ' The ASP.NET session ID serves as the value of evGenUniqueID, so it is the same for
            ' every request in one browser session.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New Collection
            ColnEntVar(18).Add("", "INNERTEXT")
            ColnEntVar(18).Add("evOMSplValue", "NAME")

            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSessionValue", "NAME")

            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(20).Add("evCmpName", "NAME")

            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add("", "INNERTEXT")
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME")

            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evModifiedBy", "NAME")

            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedDate", "NAME")

        Catch
            ' A bare Throw rethrows with the original stack trace intact, leaving the caller to
            ' handle the error.
            Throw
        End Try
    End Sub
    ' ********************************************************************************
    '                   PROCBTNUP
    ' ********************************************************************************
    

    Private Sub ProcBtnUp()
        Dim dsMenuPathdetl As DataSet
        Dim strLnkUp As String
        Dim lnkOpen As String
        Dim strMnuType As String
        Dim strScrpt As String
        Dim strPageQryStrVal As String

        Try
            ' Asks the OM manager for the menu entry above this screen. The first argument joins
            ' the screen ID, the user ID and the current time of day, so it differs on every call.
            dsMenuPathdetl = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            ' With no table or no rows, nothing is registered and the page stays where it is.
            If dsMenuPathdetl.Tables.Count > 0 AndAlso dsMenuPathdetl.Tables(0).Rows.Count > 0 Then
                With dsMenuPathdetl.Tables(0).Rows(0)
                    ' HdnPageQryStrVal is overwritten with the target row as
                    ' MId|ScrId|MenuPath|AccessRights, so the positional reads 1 to 4 that build
                    ' the link use the target menu's values. It is saved first so it can be put
                    ' back.
                    strPageQryStrVal = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")
                    strLnkUp = FnChkDBNull(.Item("link"), "String")
                    strMnuType = FnChkDBNull(.Item("MnuType"), "String")
                    ' Menu type "M" opens the bare link; every other type gets ACR, MID, SCR and
                    ' MPT appended from positions 4, 1, 2 and 3 of the temporary value.
                    If strMnuType = "M" Then
                        lnkOpen = strLnkUp
                    Else
                        lnkOpen = strLnkUp & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    ' Restores the current page's own value so that later reads of positions 1 to
                    ' 4 refer to this screen again.
                    HdnPageQryStrVal.Value = strPageQryStrVal
                End With

                ' lnkOpen is placed inside a single-quoted JavaScript string that is passed to
                ' FnLinkUp.
                strScrpt = "<SCRIPT language='javascript'>FnLinkUp('" + lnkOpen + "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strScrpt)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ' ********************************************************************************
    '                   PROCBTNCLOSE
    ' ********************************************************************************
    Private Sub ProcBtnClose()
        Dim dsMenuPathdetl As DataSet
        Dim strLnkUp As String
        Dim lnkOpen As String
        Dim strMnuType As String
        Dim strScrpt As String
        Dim strPageQryStrVal As String
        Try
            ' Same steps as ProcBtnUp, except that the menu row comes from FnGetTopMenuDetl and
            ' the script is registered under the key "CloseMenu".
            dsMenuPathdetl = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsMenuPathdetl.Tables.Count > 0 AndAlso dsMenuPathdetl.Tables(0).Rows.Count > 0 Then
                With dsMenuPathdetl.Tables(0).Rows(0)
                    strPageQryStrVal = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")
                    strLnkUp = FnChkDBNull(.Item("link"), "String")
                    strMnuType = FnChkDBNull(.Item("MnuType"), "String")
                    If strMnuType = "M" Then
                        lnkOpen = strLnkUp
                    Else
                        lnkOpen = strLnkUp & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    HdnPageQryStrVal.Value = strPageQryStrVal
                End With
                ' This also navigates through FnLinkUp, so the only difference from the Up button
                ' is which menu row was fetched.
                strscrpt = "<SCRIPT language='javascript'>FnLinkUp('" + lnkOpen + "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", strscrpt)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ' ********************************************************************************
    '                   ASGNENTCOLINTOSTORAGE
    ' ********************************************************************************
    Private Sub AsgnEntColintoStorage()
        ' Keeps the entity array in session under the screen ID followed by "EntColl"; for
        ' example, screen ID 1040 gives the key 1040EntColl. Screens with different IDs therefore
        ' do not overwrite each other's arrays.
        Dim strScrId As String
        Try
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Both branches store the same array reference; Add is used only when no entry exists
            ' yet.
            If Session(strScrId + "EntColl") Is Nothing Then
                Session.Add(strScrId + "EntColl", ColnEntVar)
            Else
                Session(strScrId + "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub
    ' ********************************************************************************
    '                   GETENTCOLFRMSTORAGE
    ' ********************************************************************************
    Private Sub GetEntColFrmStorage()
        Dim strScrId As String
        Try
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Reuses the array stored for this screen if there is one; otherwise builds a fresh
            ' set from the current session values.
            If Session(strScrId + "EntColl") IsNot Nothing Then
                ColnEntVar = Session(strScrId + "EntColl")
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub
    ' ********************************************************************************
    '                   ASGNDSFLDSINTOSESSION
    ' ********************************************************************************
    Private Sub AsgnDsfldsintoSession()
        Dim strScrId As String
        Try
            ' Uses the same per-screen key scheme, with the suffix "Dsflds".
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrId + "Dsflds") Is Nothing Then
                Session.Add(strScrId + "Dsflds", dsFlds)
            Else
                Session(strScrId + "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub
    ' ********************************************************************************
    '                   GETDSFLDSFRMSESSION
    ' ********************************************************************************
    Private Sub GetDsfldsFrmSession()
        Dim strScrId As String
        Try
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' If nothing is stored for this screen, dsFlds keeps whatever value it already holds.
            If Not Session(strScrId + "Dsflds") Is Nothing Then
                dsFlds = Session(strScrId + "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub
    ' ********************************************************************************
    '                   PROCREFRESHSESSIONS
    ' ********************************************************************************
    Private Sub ProcRefreshSessions()
        Try
            ' The browser language takes priority, and the branch's default language is used only
            ' when no browser language is stored in session.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            ' Shows the server's current date, which may differ from the business date shown just
            ' above.
            sbDatePnl.InnerText = Date.Now.Date
            FnRecModifyStatus(False)
        Catch
            Throw
        End Try
    End Sub

    ' ********************************************************************************
    '                   PROCASGNENTVALUES
    ' ********************************************************************************
    Private Sub ProcAsgnEntValues()
        Try
            ' The menu and screen IDs are copied into hidden fields from positions 1 and 2 of the
            ' page value, and the menu path text comes from position 3.
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            ' The bank name and branch name are joined with a hyphen.
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch
            Throw
        End Try
    End Sub
    ' ********************************************************************************
    '                   PROCDRAFTACTION
    ' ********************************************************************************
    Private Sub ProcDraftAction()
        Dim rtnVal As Object
        Try
            ' Saves the form as a draft; "-1" again means success.
            rtnVal = FnSaveValues()
            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else : FnRetriveFromDs()
                Me.ViewState.Add("ClrKeyFlds", True)
                Me.ViewState.Add("ClrNonKeyFlds", True)
                ' Set to "-1" on success, matching the success code used by the event routines.
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
            End If
        Catch
            Throw
        End Try
    End Sub
    ' ********************************************************************************
    '                   PROCGETHISTORYACTION
    ' ********************************************************************************
    Private Sub ProcGetHistoryAction()
        Dim rtnVal As Object
        Try
            ' Loads history values; unlike a draft save, success keeps the fields filled instead
            ' of clearing them.
            rtnVal = FnGetHistoryValues()
            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else : FnRetriveFromDs()
                Me.ViewState.Add("ClrKeyFlds", False)
                Me.ViewState.Add("ClrNonKeyFlds", False)
                ' Non-key fields are shown with a first argument of False; loading a draft below
                ' passes True. This is the only difference between the two loaders.
                FnShowNonKeyFlds(False, True)
                FnEnableBtnCtls(True)
            End If
        Catch
            Throw
        End Try
    End Sub
    ' ********************************************************************************
    '                   PROCGETDRAFTACTION
    ' ********************************************************************************
    Private Sub ProcGetDraftAction()
        Dim rtnVal As Object
        Try
            ' Loads a saved draft into the form; on failure, the message held in ToolTxt is shown
            ' and the fields are left as they are.
            rtnVal = FnGetDraftValues()
            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
            Else
                FnRetriveFromDs()
                Me.ViewState.Add("ClrKeyFlds", False)
                Me.ViewState.Add("ClrNonKeyFlds", False)
                ' Both the draft loader and the history loader enable the button controls after
                ' loading.
                FnShowNonKeyFlds(True, True)
                FnEnableBtnCtls(True)
            End If
        Catch
            Throw
        End Try
    End Sub
#End Region

End Class
