Imports System
Imports System.Data
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.EventArgs
Imports System.Object
Imports Microsoft.VisualBasic.Collection


Partial Public Class UL_CashOpening_Add
    Inherits System.Web.UI.Page


#Region "Page Unload"

    ''' <summary>
    ''' Runs at the end of every request and sets each page-level field to Nothing. The next request
    ''' gets them back from Session and ViewState: Page_Load calls GetEntColFrmStorage and
    ''' GetDsfldsFrmSession, and reads IsChildPage from ViewState on postback.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Unload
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
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

#Region "Control Events"

    ''' <summary>
    ''' Runs on the auto-postback that Page_Load turns on for CBOCyID. FnUIEventRtnFuncs is given
    ''' the control name and the event name, and only "-1" lets the change go on to refresh the
    ''' screen.
    ''' </summary>
    Private Sub CBOCyID_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBOCyID.SelectedIndexChanged
        Try

            Dim StrFocusScript As String
            Dim StrPendScript As String
            Dim ReturnValue As Object

            CBOCyID.Attributes.Add("OnSelectedIndexChanged", "fnOnProcessStart();")


            ReturnValue = FnUIEventRtnFuncs("CBOCyID", "SelectedIndexChanged")
            If ReturnValue <> "-1" Then

                ' btnHdnErrMsg_ServerClick later splits this on "#" into the flag "True" and the
                ' control CBOCyID. After the message is closed, focus goes back to the combo and
                ' the toolbar state is not restored.
                Me.ViewState.Item("IsFromEvent") = "True" & "#" & "CBOCyID"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            Else

                ' The dataset is copied back to the controls before the OM session values are
                ' read, the same order btnHidden_ServerClick uses.
                FnRetriveFromDs()
                FnAssgnSessValFrmOM()

                ' evOMSplValue is registered as it stands, so it must already be complete script
                ' markup.
                If FnRtnColValue("evOMSplValue") <> "" Then
                    RegisterStartupScript("CBOCyID", FnRtnColValue("evOMSplValue"))
                End If

                StrFocusScript = "<SCRIPT language='javascript'>function OnLoad(){FnAppropriate('','TTBCSHOpening');} OnLoad()</SCRIPT>"
                RegisterStartupScript("Approp", StrFocusScript)

                ' The control gets the current account text box value on a currency change too, so
                ' it always holds what the user sees in TXTAcctID.
                TTBCSHOpening.GetAcctID = TXTAcctID.Text

                ' The pending-details script is registered only when ShowPending is exactly "Y".
                If TTBCSHOpening.ShowPending = "Y" Then
                    StrPendScript = "<SCRIPT language='javascript'>function OnLoad(){FnShowPendingDet('TTBCSHOpening');} OnLoad()</SCRIPT>"
                    RegisterStartupScript("Pending", StrPendScript)
                End If

                ' Focus goes back to the combo after the round trip, so the user stays where they
                ' were.
                SetFocus("CBOCyID")
            End If


        Catch Ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(Ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, Ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub


    ''' <summary>
    ''' Follows the same steps as CBOCyID_SelectedIndexChanged. The only differences are the control
    ''' name given to FnUIEventRtnFuncs, the script key, the focus target and the flag suffix
    ''' "TXTAcctID".
    ''' </summary>
    Private Sub TXTAcctID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXTAcctID.TextChanged
        Try

            Dim StrFocusScript As String
            Dim StrPendScript As String
            Dim ReturnValue As Object

            TXTAcctID.Attributes.Add("OnTextChanged", "fnOnProcessStart();")


            ReturnValue = FnUIEventRtnFuncs("TXTAcctID", "TextChanged")
            If ReturnValue <> "-1" Then

                ' Gives the flag "True" and puts focus on TXTAcctID once btnHdnErrMsg_ServerClick
                ' splits it on "#".
                Me.ViewState.Item("IsFromEvent") = "True" & "#" & "TXTAcctID"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            Else

                FnRetriveFromDs()
                FnAssgnSessValFrmOM()

                If FnRtnColValue("evOMSplValue") <> "" Then
                    RegisterStartupScript("TXTAcctID", FnRtnColValue("evOMSplValue"))
                End If

                StrFocusScript = "<SCRIPT language='javascript'>function OnLoad(){FnAppropriate('','TTBCSHOpening');} OnLoad()</SCRIPT>"
                RegisterStartupScript("Approp", StrFocusScript)
                TTBCSHOpening.GetAcctID = TXTAcctID.Text
                If TTBCSHOpening.ShowPending = "Y" Then
                    StrPendScript = "<SCRIPT language='javascript'>function OnLoad(){FnShowPendingDet('TTBCSHOpening');} OnLoad()</SCRIPT>"
                    RegisterStartupScript("Pending", StrPendScript)
                End If

                SetFocus("TXTAcctID")
            End If


        Catch Ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(Ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, Ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub


#End Region

#Region "Procedure Handling"
    ''' <summary>
    ''' Builds the entity column array that the rest of the page reads through FnRtnColValue and
    ''' changes through FnChangeColValues. Each entry is a Collection with two keyed items: the
    ''' value under "INNERTEXT" and the column name under "NAME". Page_Load calls it on a first,
    ''' non-view load, and GetEntColFrmStorage calls it when nothing is stored yet.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ' ReDim with upper bound 23 gives indexes 0 to 23, which is 24 entries. A new column
            ' needs this bound raised along with its own entry.
            ReDim ColnEntVar(23)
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
            ' HdnPageQryStrVal holds pipe-joined fields, and FnRetPageHdnVal picks one by
            ' position. The order is the one ProcBtnUp builds: MId|ScrId|MenuPath|AccessRights. So
            ' position 1 is the menu id, 2 the screen id and 4 the access rights.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT", , )
            ColnEntVar(4).Add("evMnuId", "NAME", , )

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT", , )
            ColnEntVar(5).Add("evScrId", "NAME", , )

            ColnEntVar(6) = New Collection
            ' The operation tag starts as "Z". Page_Load only checks whether its first letter is
            ' "V", so a new entity set always takes the fresh-dataset path.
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
            ' Holds the same session id that Page_Load stores in Session("UNQID").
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

            'RecModifyStatus
            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add("", "INNERTEXT", , )
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME", , )


            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT", , )
            ColnEntVar(22).Add("evModifiedBy", "NAME", , )

            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT", , )
            ColnEntVar(23).Add("evModifiedDate", "NAME", , )


        Catch Ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the menu one level up for this screen and user. It then registers a client FnLinkUp
    ''' call to that link. When the lookup returns no table or no row, no script is registered and
    ''' the page stays as it is.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim DsMenuData As DataSet
            Dim StrMenuLink As String
            Dim StrUpdatedLink As String
            Dim StrSavePageQryStrVal As String
            ' The first argument joins the screen id, the user id and the time of day into one
            ' string.
            DsMenuData = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If DsMenuData.Tables.Count > 0 AndAlso DsMenuData.Tables(0).Rows.Count > 0 Then
                With DsMenuData.Tables(0).Rows(0)
                    ' HdnPageQryStrVal is swapped for the row's fields for a moment, so
                    ' FnRetPageHdnVal can read them by position. For example, MId "M1", ScrId
                    ' "S1", MenuPath "P" and AccessRights "A" give "M1|S1|P|A", and position 4
                    ' gives "A". The saved value is put back below so this page keeps its own menu
                    ' data.
                    StrSavePageQryStrVal = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")

                    StrMenuLink = FnChkDBNull(.Item("link"), "String")
                    ' A menu of type "M" uses its link as stored. Any other type gets ACR, MID,
                    ' SCR and MPT query values taken from the swapped fields.
                    If FnChkDBNull(.Item("MnuType"), "String") = "M" Then
                        StrUpdatedLink = StrMenuLink
                    Else
                        StrUpdatedLink = StrMenuLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    ' Must run before the With block ends, because later code on this page reads
                    ' its own menu and screen ids from this field.
                    HdnPageQryStrVal.Value = StrSavePageQryStrVal
                End With
                Dim StrLinkScript As String
                ' The link is placed inside single quotes in the script as it stands.
                StrLinkScript = "<SCRIPT language='javascript'>FnLinkUp('" & StrUpdatedLink & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", StrLinkScript)
            End If
        Catch ex As Exception

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Matches ProcBtnUp step by step, but asks FnGetTopMenuDetl for the top menu and registers
    ''' under "CloseMenu".
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim DsMenuData As DataSet
            Dim StrMenuLink As String
            Dim StrUpdatedLink As String
            Dim StrSavePageQryStrVal As String



            DsMenuData = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If DsMenuData.Tables.Count > 0 AndAlso DsMenuData.Tables(0).Rows.Count > 0 Then
                With DsMenuData.Tables(0).Rows(0)

                    StrSavePageQryStrVal = HdnPageQryStrVal.Value

                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")

                    StrMenuLink = FnChkDBNull(.Item("link"), "String")
                    If FnChkDBNull(.Item("MnuType"), "String") = "M" Then
                        StrUpdatedLink = StrMenuLink
                    Else
                        StrUpdatedLink = StrMenuLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    HdnPageQryStrVal.Value = StrSavePageQryStrVal
                End With
                Dim StrLinkScript As String
                StrLinkScript = "<SCRIPT language='javascript'>FnLinkUp('" & StrUpdatedLink & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrLinkScript)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Stores the entity columns in Session under the screen id followed by "EntColl". Each screen
    ''' id therefore keeps its own copy, which a child page can read using its parent's prefix.
    ''' Page_Load calls this at the end of both the first-load and the postback paths.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim StrStoreName As String
            StrStoreName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrStoreName & "EntColl") Is Nothing Then
                Session.Add(StrStoreName & "EntColl", ColnEntVar)
            Else
                Session(StrStoreName & "EntColl") = ColnEntVar
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the entity columns back under the same key. When none are stored, procInitEntVar
    ''' rebuilds the defaults, so ColnEntVar is never left empty after this call.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Try
            Dim StrStoreName As String
            StrStoreName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrStoreName & "EntColl") Is Nothing = False Then
                ColnEntVar = Session(StrStoreName & "EntColl")
            Else
                procInitEntVar()
            End If
        Catch Ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Stores dsFlds in Session under the screen id followed by "Dsflds", the key
    ''' GetDsfldsFrmSession reads.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim StrStoreName As String
            StrStoreName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrStoreName & "Dsflds") Is Nothing Then
                Session.Add(StrStoreName & "Dsflds", dsFlds)
            Else
                Session(StrStoreName & "Dsflds") = dsFlds
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Leaves dsFlds as it is when no dataset is stored under this screen's key.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim StrStoreName As String
            StrStoreName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrStoreName & "Dsflds") Is Nothing = False Then
                dsFlds = Session(StrStoreName & "Dsflds")
            End If
        Catch Ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The page language comes from the browser language in Session, or from the branch default
    ''' language when that value is missing.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        'A common procedure to refresh all the values to the context as in the page load.
        'This procedure will be called wherever required.

        Try
            'Fields from Session Variables
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            ' The business date from Session and the server's calendar date are shown side by
            ' side, and the two can differ.
            sbDatePnl.InnerText = Now.Date
            FnRecModifyStatus(False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fills the header fields from positions 1 to 3 of HdnPageQryStrVal and from session values.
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

    ''' <summary>
    ''' FnSaveValues returns "-1" on success. Any other value shows the message for the current
    ''' toolbar action and leaves the fields as they are.
    ''' </summary>
    Private Sub ProcDraftAction()
        Try

            Dim ReturnValue As Object

            ReturnValue = FnSaveValues()
            If ReturnValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                ' After a save, both clear flags are set to True and HdnErrMsgTxt is set to "-1".
                ' The message is then shown under "N".
                FnRetriveFromDs()

                'Clear the key field status
                Me.ViewState.Item("ClrKeyFlds") = True

                'Clear the non key field status
                Me.ViewState.Item("ClrNonKeyFlds") = True

                HdnErrMsgTxt.Value = "-1"

                FnShowMsgPage("N", True)

            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' FnGetHistoryValues returns "-1" on success. On success the loaded values are kept on screen,
    ''' because both clear flags are set to False and the buttons are enabled.
    ''' </summary>
    Private Sub ProcGetHistoryAction()
        Try
            Dim ReturnValue As Object

            ReturnValue = FnGetHistoryValues()
            If ReturnValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                FnRetriveFromDs()
                'Set the key field status
                Me.ViewState.Item("ClrKeyFlds") = False
                'Set the non key field status
                Me.ViewState.Item("ClrNonKeyFlds") = False

                ' This False is the only call-level difference from ProcGetDraftAction, which
                ' passes True here.
                FnShowNonKeyFlds(False, True)
                FnEnableBtnCtls(True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Works like ProcGetHistoryAction, but loads the values from FnGetDraftValues and passes True
    ''' as the first argument of FnShowNonKeyFlds.
    ''' </summary>
    Private Sub ProcGetDraftAction()
        Try
            Dim ReturnValue As Object
            ReturnValue = FnGetDraftValues()
            If ReturnValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                FnRetriveFromDs()
                'Set the key field status
                Me.ViewState.Item("ClrKeyFlds") = False
                'Set the non key field status
                Me.ViewState.Item("ClrNonKeyFlds") = False

                FnShowNonKeyFlds(True, True)
                FnEnableBtnCtls(True)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

End Class
