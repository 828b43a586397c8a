Imports System.Data

Imports System.Resources
Imports System.Threading
Imports System.Web.UI.WebControls

Imports Microsoft.VisualBasic

Imports System.Math
Imports TTSEel
Imports WELNONOFRW

Partial Public Class UL_CSHBusinessAct_Add
    Inherits System.Web.UI.Page
#Region "Session ErrManager"
    ''' <summary>
    ''' Clears every page-level field when the page unloads. If that fails, the exception is
    ''' published, an error message is stored in session and the browser is sent to the shared error
    ''' page. strlang is cleared early in the list, so a failure on a later line passes Nothing as
    ''' the language.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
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
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            ' The message goes into session rather than the URL because Response.Redirect ends
            ' this request and the error page is a separate request.
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region
#Region "Image Clicks"

    ''' <summary>
    ''' Passes the branch, product, account and customer ids to the image-detail popup through
    ''' session keys prefixed "Img_", with purpose "A". A startup script then opens
    ''' /Includes/UL_ImageDetl_Add.aspx in a fixed 550 by 450 window that cannot be resized.
    ''' </summary>
    Private Sub Image_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Image.ServerClick
        Try

            Session("Img_Purpose") = "A"
            Session("Img_BrID") = TXTBrID.Text
            Session("Img_PrdID") = HDNPrdID.Value
            Session("Img_AcctID") = TXTAcctID.Text
            Session("Img_CusID") = HdnCusID.Value
            Dim enableScript As String = "<script language='javascript'>" & _
                   "var objAdd=new Object();objAdd=window.open(""/Includes/UL_ImageDetl_Add.aspx"",'Image','height=450," & _
                   "fullscreen=no,width=550,status=yes,toolbar=no,menubar=no,left=50,top=25,resizable=no,location=no');" & _
                    "</script>"
            ' Registration is keyed by "Image", so a second registration under that key in the
            ' same request is ignored.
            RegisterStartupScript("Image", enableScript)

        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Builds the 25 entity variables (indices 0 to 24) for this page. Each is a Collection holding
    ''' the value under key "INNERTEXT" and the variable's name under key "NAME". Values come from
    ''' session, from positions of the pipe-separated hidden query value (1 menu id, 2 screen id, 4
    ''' access rights), or from fixed starting values.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ' ReDim without Preserve discards any previous collections, so this always starts from
            ' a fresh set.
            ReDim ColnEntVar(24)
            ColnEntVar(0) = New Collection
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT", , )
            ColnEntVar(0).Add("evUsrId", "NAME", , )
            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT", , )
            ColnEntVar(1).Add("evJobRole", "NAME", , )
            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT", , )
            ColnEntVar(2).Add("evLogDt", "NAME", , )
            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT", , )
            ColnEntVar(3).Add("evLogTime", "NAME", , )
            ColnEntVar(4) = New Collection
            ' FnRetPageHdnVal reads one position of HdnPageQryStrVal, which holds
            ' MId|ScrId|MenuPath|AccessRights in that order, as ProcBtnUp shows when it builds it.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT", , )
            ColnEntVar(4).Add("evMnuId", "NAME", , )
            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT", , )
            ColnEntVar(5).Add("evScrId", "NAME", , )
            ColnEntVar(6) = New Collection
            ' The operation tag starts as "Z". FnToolbarActions later compares and replaces this
            ' value.
            ColnEntVar(6).Add("Z", "INNERTEXT", , )
            ColnEntVar(6).Add("evOprtnTag", "NAME", , )
            ColnEntVar(7) = New Collection
            ColnEntVar(7).Add("", "INNERTEXT", , )
            ColnEntVar(7).Add("evRecStatus", "NAME", , )
            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT", , )
            ColnEntVar(8).Add("evTaskName", "NAME", , )
            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT", , )
            ColnEntVar(9).Add("evBrId", "NAME", , )
            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT", , )
            ColnEntVar(10).Add("evBrName", "NAME", , )
            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT", , )
            ColnEntVar(11).Add("evBusnsDt", "NAME", , )
            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT", , )
            ColnEntVar(12).Add("evBrCyId", "NAME", , )
            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT", , )
            ColnEntVar(13).Add("evBrDefLangId", "NAME", , )
            ColnEntVar(14) = New Collection
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT", , )
            ColnEntVar(14).Add("evAccessRights", "NAME", , )
            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT", , )
            ColnEntVar(15).Add("evDateTime", "NAME", , )
            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT", , )
            ColnEntVar(16).Add("evUsrBrwLang", "NAME", , )
            ColnEntVar(17) = New Collection
            ' The session id is stored as the generated unique id, so it stays the same for every
            ' page in one browser session.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT", , )
            ColnEntVar(17).Add("evGenUniqueID", "NAME", , )
            ColnEntVar(18) = New Collection
            ColnEntVar(18).Add("", "INNERTEXT", , )
            ColnEntVar(18).Add("evOMSplValue", "NAME", , )
            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT", , )
            ColnEntVar(19).Add("evOMSessionValue", "NAME", , )
            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add(Session("evCmpName"), "INNERTEXT", , )
            ColnEntVar(20).Add("evCmpName", "NAME", , )
            'Collection to store the Page Level Variables to be used in the JavaScript  Function
            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add("", "INNERTEXT", , )
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME", , )
            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT", , )
            ColnEntVar(22).Add("evModifiedBy", "NAME", , )
            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT", , )
            ColnEntVar(23).Add("evModifiedDate", "NAME", , )
            ColnEntVar(24) = New Collection
            ' Converts the session timeout from minutes to milliseconds. For example, a 20-minute
            ' timeout gives 20 * 60 * 1000 = "1200000".
            ColnEntVar(24).Add(CStr(Session.Timeout * 60 * 1000), "INNERTEXT", , )
            ColnEntVar(24).Add("evSessionExp", "NAME", , )
        Catch ex As Exception
            ' Rethrows with the original stack so the caller's handler deals with it.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Moves the user one menu level up. It asks ObjOmMgr for the up-menu row and builds a link
    ''' from that row. It then registers a script that calls FnLinkUp with the link. If no table or
    ''' row comes back, nothing is registered and the page stays where it is.
    ''' </summary>
    Private Sub ProcBtnUp()
        Dim objOM As DataSet
        Dim strMnuLink, strMnuLinkHref, strMnuCllr, strSavePageQryStrVal, strMnuType As String
        Try
            ' The first argument joins the screen code, the user id and the current time of day.
            ' The menu id, user id and job role follow as separate arguments.
            objOM = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If objOM.Tables.Count > 0 AndAlso objOM.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow = objOM.Tables(0).Rows(0)
                ' The hidden value is borrowed so that FnRetPageHdnVal can read the target row's
                ' fields in the same format. It must be restored before the method ends.
                strSavePageQryStrVal = HdnPageQryStrVal.Value
                ' For example, MId 12, ScrId S5, MenuPath P and AccessRights 7 give "12|S5|P|7".
                ' For a type other than "M", the link becomes link?ACR=7&MID=12&SCR=S5&MPT=P.
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String")
                strMnuLinkHref = FnChkDBNull(dr("link"), "String")
                strMnuType = FnChkDBNull(dr("MnuType"), "String")
                ' A menu of type "M" is linked bare; any other type gets the four values as query
                ' parameters.
                If strMnuType = "M" Then
                    strMnuLink = strMnuLinkHref
                Else
                    strMnuLink = strMnuLinkHref & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & _
                                                 "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & _
                                                 "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & _
                                                 "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                ' Restoring the saved value keeps this page's own menu and screen ids. Without it,
                ' session keys and later postbacks would use the target's screen code.
                HdnPageQryStrVal.Value = strSavePageQryStrVal
                dr = Nothing
                strMnuCllr = "<SCRIPT language='javascript'>FnLinkUp('" & strMnuLink & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strMnuCllr)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Works the same way as ProcBtnUp but fetches the top menu row instead. It registers under
    ''' "CloseMenu", so it does not collide with the "UpMenu" script key, although both call
    ''' FnLinkUp.
    ''' </summary>
    Private Sub ProcBtnClose()
        Dim objOM As DataSet
        Dim strMnuLink, strMnuLinkHref, strMnuCllr, strSavePageQryStrVal, strMnuType As String
        Try
            objOM = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If objOM.Tables.Count > 0 AndAlso objOM.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow = objOM.Tables(0).Rows(0)
                strSavePageQryStrVal = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String")
                strMnuLinkHref = FnChkDBNull(dr("link"), "String")
                strMnuType = FnChkDBNull(dr("MnuType"), "String")
                If strMnuType = "M" Then
                    strMnuLink = strMnuLinkHref
                Else
                    strMnuLink = strMnuLinkHref & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & _
                                                 "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & _
                                                 "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & _
                                                 "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = strSavePageQryStrVal
                dr = Nothing
                strMnuCllr = "<SCRIPT language='javascript'>FnLinkUp('" & strMnuLink & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", strMnuCllr)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Saves ColnEntVar in session under the screen code plus "EntColl". The key depends on
    ''' position 2 of the hidden value, so it must be called while that value holds this page's own
    ''' screen code.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim strkey As String
            strkey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strkey & "EntColl") Is Nothing Then
                Session.Add(strkey & "EntColl", ColnEntVar)
            Else
                Session(strkey & "EntColl") = ColnEntVar
            End If
        Catch ex As Exception
            Throw

        End Try

    End Sub
    ''' <summary>
    ''' Loads ColnEntVar back from session for this screen code. If nothing is stored yet, it builds
    ''' a fresh set with procInitEntVar. Because of the key, different screens in one session keep
    ''' separate collections, while two windows of the same screen share one.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Try
            Dim strkey As String
            strkey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strkey & "EntColl") IsNot Nothing Then
                ColnEntVar = Session(strkey & "EntColl")
            Else
                procInitEntVar()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves dsFlds in session under the screen code plus "Dsflds", the counterpart of
    ''' GetDsfldsFrmSession.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim strkey As String

            strkey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strkey & "Dsflds") Is Nothing Then
                Session.Add(strkey & "Dsflds", dsFlds)
            Else
                Session(strkey & "Dsflds") = dsFlds
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Loads dsFlds for this screen code. When nothing is stored, dsFlds is left as it was; unlike
    ''' GetEntColFrmStorage, nothing is rebuilt here.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim strkey As String

            strkey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strkey & "Dsflds") Is Nothing Then
            Else
                dsFlds = Session(strkey & "Dsflds")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Picks the display language and refreshes the date panels. The browser language wins if its
    ''' session entry exists, even as an empty string; otherwise the branch default language is
    ''' used.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        Try
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If

            ' The business date from session is shown separately from the server's calendar date
            ' on the next line, so the two can differ.
            tdBusDt.InnerText = Session("evBusnsDt")

            sbDatePnl.InnerText = Now.Date
            ' Resets the record-modified status to False on each refresh.
            FnRecModifyStatus(False)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Fills the page header from hidden-value positions 1 to 3 and from session. The bank and
    ''' branch names are joined with "-", and the user id is followed by the job role in brackets.
    ''' </summary>
    Private Sub ProcAsgnEntValues()
        Try
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch ex As Exception
            Throw
        End Try

    End Sub

#Region "User Defined Actions - Draft Save, Approval, Reject, Confirm, Verify"

    ''' <summary>
    ''' Saves a draft through FnSaveValues, where "-1" means success. On any other value, the
    ''' message named in ToolTxt is shown and the form is left unchanged. On success, data is
    ''' reloaded from the dataset, both field groups are flagged for clearing, HdnErrMsgTxt is set
    ''' to "-1" and message "N" is shown.
    ''' </summary>
    Private Sub ProcDraftAction()
        Try
            Dim strRetValue = FnSaveValues()
            If strRetValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads history values. On success the fields are kept (both clear flags are False), non-key
    ''' fields are shown with the arguments False, True, and the buttons are enabled.
    ''' </summary>
    Private Sub ProcGetHistoryAction()
        Try
            Dim strRetValue = FnGetHistoryValues()
            If strRetValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(False, True)
                FnEnableBtnCtls(True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Works like ProcGetHistoryAction but calls FnShowNonKeyFlds with True, True.
    ''' </summary>
    Private Sub ProcGetDraftAction()
        Try
            Dim strRetValue = FnGetDraftValues()
            If strRetValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(True, True)
                FnEnableBtnCtls(True)
            End If
        Catch ex As Exception
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' On success, shows non-key fields with False, False and disables both key and sub-key
    ''' controls, while leaving the buttons enabled.
    ''' </summary>
    Private Sub ProcGetUnauthorised()
        Try
            Dim strRetValue = FnGetUnauthorised()
            If strRetValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(False, False)
                FnEnableKeyCtls(False)
                FnEnableSubKeyCtls(False)
                FnEnableBtnCtls(True)
            End If
        Catch ex As Exception
            Throw

        End Try
    End Sub
    ''' <summary>
    ''' Has the same body as ProcDraftAction, ProcRejectAction and ProcConfirmAction. They differ
    ''' only in the evOprtnTag value FnToolbarActions sets before calling them, which FnSaveValues
    ''' runs under.
    ''' </summary>
    Private Sub ProcApprovalAction()
        Try
            Dim strRetValue = FnSaveValues()
            If strRetValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reject follows the same save-and-clear path as Approval; only the operation tag set
    ''' beforehand differs.
    ''' </summary>
    Private Sub ProcRejectAction()
        Try
            Dim strRetValue = FnSaveValues()
            If strRetValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Confirm follows the same path as well. FnToolbarActions passes True as the third argument
    ''' when it sets the tag for Confirm and Draft.
    ''' </summary>
    Private Sub ProcConfirmAction()
        Try
            Dim strRetValue = FnSaveValues()
            If strRetValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

   #End Region

End Class
