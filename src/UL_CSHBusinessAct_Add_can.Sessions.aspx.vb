Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Util
Imports System.Web.HttpServerUtility
Imports System.Web.HttpRequest
Imports System.Web.HttpApplication

Imports System.Data.OleDb
Imports System.Xml.XPath
Imports System.Xml.Xsl


Imports TTConfiguration = TTStringLibrary.TTConfiguration
Imports TTXMLMsg = TTStringLibrary.TTXMLMsg
Imports TTRTMgr = TTStringLibrary.TTRTMgr
Imports OMIMPLEMENTION = OM_CASHIERS.OMIMPLEMENTION
Imports TTAML = TTStringLibrary.TTAML

Imports TTException = WELNONOFRW.FRW.TTErrorHandler.TTException
Imports ExceptionManager = WELNONOFRW.FRW.TTErrorHandler.ExceptionManager

Partial Public Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Clears every page-level field at unload. If that fails, the exception is published, an error
    ''' message is built and stored in Session("TTErrMsg"), and the browser is sent to the shared
    ''' error page. The same catch pattern appears in Image_ServerClick.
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
            ExceptionManager.Publish(ex)
            ' Err.Number and Err.Description are filled from the caught exception by the VB
            ' runtime. They are passed to GetErrMsg together with the current language and the
            ' exception itself.
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    ''' <summary>
    ''' Writes the current branch, product, account and customer values into Img_-prefixed Session
    ''' keys with purpose "A". It then queues a script that opens the image detail page in a 550 by
    ''' 450 popup. The Session writes come first so the values outlive this request; the popup only
    ''' opens after the browser loads the response.
    ''' </summary>
    Private Sub Image_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Image.ServerClick

        Try
            Session("Img_Purpose") = "A"
            Session("Img_BrID") = TXTBrID.Text
            Session("Img_PrdID") = HDNPrdID.Value
            Session("Img_AcctID") = TXTAcctID.Text
            Session("Img_CusID") = HdnCusID.Value
            Dim script As String = "<script language='javascript'>var objAdd=new Object();objAdd=window.open(""/Includes/UL_ImageDetl_Add.aspx"",'Image',"
            script += "'height=450,fullscreen=no,width=550,status=yes,toolbar=no,menubar=no,left=50,top=25,resizable=no,location=no');</script>"
            ' RegisterStartupScript keeps only the first script registered under a given key in
            ' one request, so a second "Image" registration in the same postback would be ignored.
            RegisterStartupScript("Image", script)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the entity-variable array sent to the business layer. Each slot is a Collection
    ''' holding a value under key "INNERTEXT" and its variable name under key "NAME". Values come
    ''' from Session, from positions 1, 2 and 4 of the pipe-separated HdnPageQryStrVal, or from
    ''' fixed starting values such as "Z" or an empty string.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ' An upper bound of 24 gives 25 slots, indices 0 to 24. ReDim without Preserve
            ' discards any collection already held in ColnEntVar.
            ReDim ColnEntVar(24)

            ColnEntVar(0) = New Collection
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
            ' HdnPageQryStrVal holds "menu id|screen id|menu path|access rights", the same order
            ' ProcBtnUp builds. Position 1 is therefore the menu id, 2 the screen id and 4 the
            ' access rights.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection
            ' The operation tag starts as "Z"; the record status, task name and modification
            ' fields start empty until the business layer returns values.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection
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
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")  'ACR
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection
            ' The ASP.NET session id serves as the unique id, so every request in the same session
            ' sends the same value.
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

            ColnEntVar(24) = New Collection
            ' Session.Timeout is in minutes and is converted to milliseconds. For example, 20
            ' minutes gives 20 * 60 * 1000 = 1200000, stored as the string "1200000".
            ColnEntVar(24).Add(CStr(Session.Timeout * 60 * 1000), "INNERTEXT")
            ColnEntVar(24).Add("evSessionExp", "NAME")

        Catch
            ' A bare Throw passes the exception to the caller unchanged, with its stack trace
            ' kept.
            Throw  ' Module level handler will catch this error and display 
        End Try
    End Sub

    ''' <summary>
    ''' Finds the parent menu entry for the current screen and queues client script that navigates
    ''' there. A row of type "M" uses its link as is. Any other type gets the query string built
    ''' from the row's own four values. For example, link "P.aspx" with row 10|S1|Path|R gives
    ''' "P.aspx?ACR=R&amp;MID=10&amp;SCR=S1&amp;MPT=Path".
    ''' </summary>
    Private Sub ProcBtnUp()

        Dim dsMenu As DataSet
        Dim drMenu As DataRow
        Dim strTmp, PrevPageQry, StrMPath As String
        Dim strMnuType As String
        Dim strX As String

        Try
            ' The first argument joins the screen id, user id and the current time of day, so it
            ' differs on each call. The menu id, user id and job role are passed separately.
            dsMenu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            ' If the call returns no table or no rows, no script is registered and the page stays
            ' where it is.
            If dsMenu.Tables.Count > 0 AndAlso dsMenu.Tables(0).Rows.Count > 0 Then
                drMenu = dsMenu.Tables(0).Rows(0)
                PrevPageQry = HdnPageQryStrVal.Value
                ' The row's values are written into the hidden field for now only because
                ' FnRetPageHdnVal reads them from there by position.
                HdnPageQryStrVal.Value = FnChkDBNull(drMenu("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drMenu("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drMenu("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drMenu("AccessRights"), "String")
                strTmp = FnChkDBNull(drMenu("link"), "String")
                strMnuType = FnChkDBNull(drMenu("MnuType"), "String")
                If strMnuType = "M" Then
                    StrMPath = strTmp
                Else
                    StrMPath = strTmp + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                ' Restoring the saved value keeps the page's own menu, screen and access values
                ' for later steps. Without it, the rest of the request would act as the parent
                ' screen.
                HdnPageQryStrVal.Value = PrevPageQry
                drMenu = Nothing
                ' StrMPath is placed inside single quotes in the script passed to FnLinkUp.
                strX = "<SCRIPT language='javascript'>FnLinkUp('" + StrMPath + "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strX)
            End If

        Catch ex As Exception
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Works like ProcBtnUp but asks for the top menu entry and registers under "CloseMenu". Both
    ''' methods can therefore queue a script in one request, and both navigate through the same
    ''' client FnLinkUp.
    ''' </summary>
    Private Sub ProcBtnClose()

        Dim dsMenu As DataSet
        Dim drMenu As DataRow
        Dim strTmp, PrevPageQry, StrMPath As String
        Dim strMnuType As String
        Dim strX As String

        Try
            dsMenu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsMenu.Tables.Count > 0 AndAlso dsMenu.Tables(0).Rows.Count > 0 Then
                drMenu = dsMenu.Tables(0).Rows(0)
                PrevPageQry = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(drMenu("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drMenu("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drMenu("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drMenu("AccessRights"), "String")
                strTmp = FnChkDBNull(drMenu("link"), "String")
                strMnuType = FnChkDBNull(drMenu("MnuType"), "String")
                If strMnuType = "M" Then
                    StrMPath = strTmp
                Else
                    StrMPath = strTmp + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = PrevPageQry
                drMenu = Nothing
                strX = "<SCRIPT language='javascript'>FnLinkUp('" + StrMPath + "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", strX)
            End If

        Catch ex As Exception
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Keys the entity collection by screen id plus "EntColl", so screens open in the same session
    ''' keep separate copies. Add is used when the key is absent, plain assignment otherwise.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Dim strScrID As String

        Try
            strScrID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrID + "EntColl") Is Nothing Then
                Session.Add(strScrID + "EntColl", ColnEntVar)
            Else
                Session(strScrID + "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Restores the entity collection saved for this screen. When none is stored, it builds a fresh
    ''' one through procInitEntVar, so ColnEntVar is always filled after this call.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Dim strScrID As String
        Try
            strScrID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(strScrID + "EntColl") Is Nothing Then
                ColnEntVar = Session(strScrID + "EntColl")
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Stores the field dataset under screen id plus "Dsflds", using the same per-screen keying as
    ''' the entity collection.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Dim strScrID As String
        Try
            strScrID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrID + "Dsflds") Is Nothing Then
                Session.Add(strScrID + "Dsflds", dsFlds)
            Else
                Session(strScrID + "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike GetEntColFrmStorage, there is no fallback here. When nothing is stored, dsFlds keeps
    ''' whatever value it already had.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Dim strScrID As String
        Try
            strScrID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(strScrID + "Dsflds") Is Nothing Then
                dsFlds = Session(strScrID + "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the language from the browser language stored in Session, falling back to the branch
    ''' default. It then refreshes the business date, today's date and the record-modified status
    ''' shown on the page.
    ''' </summary>
    Private Sub ProcRefreshSessions()

        Try
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            sbDatePnl.InnerText = Now.Date
            FnRecModifyStatus(False)

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Copies the menu and screen ids from the pipe-separated hidden value into their own hidden
    ''' fields. It then fills the header with the menu path, bank and branch name, company, product
    ''' and user with job role.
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

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' FnSaveValues returns an Object, so the comparison with "-1" is made at run time. Any other
    ''' result shows the message from ToolTxt. On "-1" the page reloads from the dataset, marks key
    ''' and non-key fields for clearing through ViewState, sets HdnErrMsgTxt to "-1" and shows
    ''' message "N".
    ''' </summary>
    Private Sub ProcDraftAction()
        Dim strRes As Object

        Try
            strRes = FnSaveValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True
                'Here check the error msg
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)

            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads history values. On any result other than "-1" the message is shown and nothing else
    ''' runs. Otherwise the fields are filled from the dataset and kept rather than cleared, non-key
    ''' fields are shown with first flag False, and buttons are enabled.
    ''' </summary>
    Private Sub ProcGetHistoryAction()
        Dim strRes As Object
        Try
            strRes = FnGetHistoryValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Return
            End If

            FnRetriveFromDs()
            Me.ViewState("ClrKeyFlds") = False
            Me.ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(False, True)
            FnEnableBtnCtls(True)


        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ProcGetHistoryAction. The only difference is that FnShowNonKeyFlds gets True as
    ''' its first argument.
    ''' </summary>
    Private Sub ProcGetDraftAction()
        Dim strRes As Object
        Try
            strRes = FnGetDraftValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Return
            End If

            FnRetriveFromDs()
            Me.ViewState("ClrKeyFlds") = False
            Me.ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the history load, but key and sub-key controls are also disabled. The fetched
    ''' record is shown with its identifying fields locked.
    ''' </summary>
    Private Sub ProcGetUnauthorised()
        Dim strRes As Object
        Try
            strRes = FnGetUnauthorised()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Return
            End If

            FnRetriveFromDs()
            Me.ViewState("ClrKeyFlds") = False
            Me.ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(False, False)
            FnEnableKeyCtls(False)
            FnEnableSubKeyCtls(False)
            FnEnableBtnCtls(True)

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same save-and-clear sequence as ProcDraftAction. Which operation FnSaveValues
    ''' carries out is not chosen in this method.
    ''' </summary>
    Private Sub ProcApprovalAction()
        Dim strRes As Object

        Try
            strRes = FnSaveValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True
                'Here check the error msg
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)

            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same save-and-clear sequence as ProcDraftAction and ProcApprovalAction, with the
    ''' same "-1" test on FnSaveValues.
    ''' </summary>
    Private Sub ProcRejectAction()
        Dim strRes As Object

        Try
            strRes = FnSaveValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True
                'Here check the error msg
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)

            End If
        Catch
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Identical to the draft, approval and reject handlers. A change to the post-save clearing
    ''' steps has to be made in all four to keep them alike.
    ''' </summary>
    Private Sub ProcConfirmAction()
        Dim strRes As Object

        Try
            strRes = FnSaveValues()
            If strRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True
                'Here check the error msg
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)

            End If
        Catch
            Throw
        End Try
    End Sub

End Class
