' Code-behind for a cashier business-action page: it carries out the toolbar actions (execute,
' delete, cancel, clear, edit, add), opens the page read-only, loads captions, and answers a
' grid-selection AJAX request with XML. The Edit and Add handlers set the ViewState flags
' ClrKeyFlds and ClrNonKeyFlds, and Cancel sets both to True; a later Clear reads them to decide
' which fields to wipe, so Clear relies on one of these actions having run first. The save and
' fetch routines return "-1" on the path that goes on with the action; any other value shows a
' message page for the current toolbar code held in ToolTxt. Client behaviour (toolbar build,
' focus, OM tasks) is sent as startup scripts registered under fixed keys. The second field of
' HdnPageQryStrVal names the screen and the first names the module.
#Region "Imports"
Imports System.xml
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls.HtmlControl
Imports System.Web.UI.HtmlControls.HtmlTable
Imports System.Web.UI.HtmlControls.HtmlTableRow
Imports System.Web.UI.HtmlControls.HtmlTableCell
Imports System.Web.UI.HtmlControls.HtmlInputText
Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml.Xpath
Imports System.Web.Mail

#End Region

Partial Public Class UL_CSHBusinessAct_Add
    Inherits System.Web.UI.Page

#Region "Variables"
    ''' <summary>
    ''' Language code passed to the resource reader when captions are looked up.
    ''' </summary>
    Dim strlang As String
    'Referring to Dataset(Declare dsFlds as Dataset)
    Private dsFlds As DataSet
    ''' <summary>
    ''' When False, the parent form's controls are cleared as well as this page's own controls.
    ''' </summary>
    Private IsChildPage As Boolean

#End Region

#Region "WebControls & HTML Control"
    ''' <summary>
    ''' Hidden when Cancel runs.
    ''' </summary>
    Protected WithEvents Xml2 As System.Web.UI.WebControls.Xml
    ''' <summary>
    ''' Edit writes the toolbar code plus "#D|Y" here when the fetched record has modified status
    ''' "Y".
    ''' </summary>
    Protected WithEvents HdnDynTlBrChange As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' When this is "Y", Edit enables the buttons but then disables every input and sub-control.
    ''' </summary>
    Protected WithEvents HDNDisableAll As System.Web.UI.HtmlControls.HtmlInputHidden
#End Region

#Region "Subs (Toolbar Button Actions)"

    ''' <summary>
    ''' The execute routine's result decides the message: "-1" sets the error marker and shows the
    ''' "E" message page, and any other value shows the page for the current toolbar code.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim strExecValue As Object
            strExecValue = FnExecuteValues() 'Execute Function
            If strExecValue <> "-1" Then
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
    ''' On "-1" the record is reloaded from the dataset before the "N" message page is shown.
    ''' </summary>
    Private Sub ProcDeleteAction()
        Try
            Dim strDelValue As Object
            strDelValue = FnDeleteValues() 'Delete Function
            If strDelValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                FnRetriveFromDs()
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Puts the page back to its empty key-entry state. The ViewState flags it sets make the next
    ''' Clear wipe both key and non-key fields.
    ''' </summary>
    Private Sub ProcCancelAction()
        Try
            If Not IsChildPage Then
                FnClearParentFrmCtls() 'Function for the clear parent controls
                FnClearParentFrmKeyCtls() 'Function for the clear parent key controls
            End If
            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""
            ' The status bar text and the matching entity columns are both blanked, so the two
            ' stay in step.
            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)
            Xml2.Visible = False
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            ViewState("FocusToCtrl") = Nothing
            ' Drops the parent toolbar action kept in session. The key is the screen name plus
            ' "PrntTlBarAXN".
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN") = Nothing

            ' Restores the default OM task script. In this late-bound test an empty string counts
            ' the same as Nothing, so an empty default registers nothing.
            ViewState("OMTaskGroup") = ViewState("DefaultOMTask")
            If ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"), True)
            End If

            FnChangeColValues("evTaskName", "", False)
            FnClearCtls() 'Function for the clear Controls
            FnClearDataset() 'Function for the clear dataset
            FnClearKeyCtls() 'Function for the clear Key Controls
            ' The non-key fields are hidden last, after every control and the dataset have been
            ' cleared.
            FnShowNonKeyFlds(False, True) 'Function to call to hide the non key fields
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Which fields are wiped depends on the flags the last Cancel, Edit or Add left in ViewState.
    ''' After Add only the non-key fields go, after Cancel both go, and after Edit neither does. The
    ''' dataset is cleared in every case.
    ''' </summary>
    Private Sub ProcClearAction()
        Try
            If ViewState("ClrKeyFlds") = True Then '[ClrKeyFlds flag is set to true in ProcCancelAction itself]
                FnClearKeyCtls() 'Function for the clear Key Controls
                If Not IsChildPage Then
                    FnClearParentFrmKeyCtls() 'Function for the clear parent key controls
                End If
                ' Focus is moved only if no "focus" script was registered earlier in this request,
                ' so an earlier SetFocus call takes priority.
                If Not IsStartupScriptRegistered("focus") Then
                    FnFocusToFirstKCtl() 'Function to set the focus to the first key control
                End If
            End If
            If ViewState("ClrNonKeyFlds") = True Then '[ClrNonKeyFlds flag is set to true in ProcCancelAction and to false in ProcEdit]
                FnClearCtls() 'Function for the clear Controls
                If Not IsChildPage Then
                    FnClearParentFrmCtls() 'Function for the clear parent controls
                End If
                If Not IsStartupScriptRegistered("focus") Then
                    FnFocusToFirstCtl() 'Function to set the focus to the first control
                End If
            End If
            FnClearDataset() 'Function for the clear dataset
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' On the "-1" path the record is shown with its non-key fields visible and editable. Both
    ''' clear flags are set to False so a later Clear keeps the loaded values.
    ''' </summary>
    Private Sub ProcEditAction()
        Try
            Dim strEditValue As Object
            strEditValue = FnRetValues() 'Call Function for Edit
            If strEditValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#D|Y"
                End If
                FnRetriveFromDs()
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(True, True)
                FnEnableBtnCtls(True) 'Enable button functions
                ' Runs after the buttons are enabled, so a record marked disable-all stays
                ' readable but cannot be edited.
                If HDNDisableAll.Value = "Y" Then
                    FnEnableCtls(False)
                    FnEnableSubCtls(False)
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' On the "-1" path the non-key controls are cleared before the dataset is copied back into the
    ''' controls. ClrNonKeyFlds stays True so a later Clear also empties them.
    ''' </summary>
    Private Sub ProcAddAction()
        Try
            Dim strAddValue As Object
            strAddValue = FnRetValues() 'Function for the Add
            If strAddValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                If Not IsChildPage Then
                    FnClearParentFrmCtls() 'Function for the clear parent controls
                End If
                FnClearCtls() 'Function for the clear Controls
                FnRetriveFromDs()
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = True
                FnShowNonKeyFlds(True, True)
                FnEnableBtnCtls(True) 'Enable button functions
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Subs (Page Open Action)"


    ''' <summary>
    ''' Fetches the record on first open. If the fetch fails, a message page is shown and the
    ''' context menu flag is set to "N". Otherwise the entity values and the dataset are stored
    ''' first, because the view-mode open then reads them back.
    ''' </summary>
    Private Sub ProcMainPgOpenAction()
        Try
            Dim strModuleName, strScreenName, strComponentID, strPageParam As String
            Dim strRetValue As Object

            strModuleName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            strScreenName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strComponentID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            strPageParam = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)


            strRetValue = FnRetValues() 'Call Function for Edit
            If strRetValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                ViewState("DoLdCMenu") = "N"
            Else
                AsgnEntColintoStorage() 'Function for the Assign storage values
                AsgnDsfldsintoSession() 'Function for the Assign dataset
                ViewState("DoLdCMenu") = "Y"
                ' Runs only after storage and session have been filled.
                ProcViewPgOpenAction() 'Funtion to open the view page
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the record in view mode: the toolbar code becomes "V" and every control is disabled
    ''' while the buttons stay enabled.
    ''' </summary>
    Private Sub ProcViewPgOpenAction() 'Page Open Action-R/O fields
        Try
            ToolTxt.Value = "V"
            FnChangeToPreTBAction() 'Change the toolbar action when page first open
            FnRetriveFromDs()
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, False)
            FnEnableCtls(False)
            FnEnableSubCtls(False)
            FnEnableBtnCtls(True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the screen type: a value saved in ViewState wins, otherwise "Y" when the page has a
    ''' child page and "N" when it does not. The same value goes into a hidden field and into a
    ''' script that rebuilds the client toolbar.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim ScrTBbuild As String
            Dim ScrType As String
            If ViewState("ScrType") <> Nothing Then
                ScrType = ViewState("ScrType")
            Else
                If blnHasChildPage = True Then
                    ScrType = "Y"
                Else
                    ScrType = "N"
                End If
            End If
            HdnScrType.Value = Trim(ScrType)
            ScrTBbuild = "<SCRIPT language='javascript'>objTB.Build('" & Trim(ScrType) & "');objTB.fnChangeTBBtn('" & Trim(ScrType) & "');" & "</SCRIPT>"
            ' ASP.NET keeps only the first script registered under a key, so the toolbar is
            ' rebuilt at most once per request.
            RegisterStartupScript("ChangeToPreTBAction", ScrTBbuild)
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Function & Procedure to SetFocus() & Default OMTask"

    ''' <summary>
    ''' The emitted script checks the element's disabled state in the browser before focusing it.
    ''' Registering under "focus" is what ProcClearAction tests for.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim s As String
            s = "<SCRIPT language='javascript'>if (document.getElementById('" + ctrl + "').disabled== false) {document.getElementById('" + ctrl + "').focus()} </SCRIPT>"
            RegisterStartupScript("focus", s)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' strTaskGroup is placed unchanged inside a script tag. The two keys let a normal OM task and
    ''' the default OM task both be emitted in one request.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim strStartScript As String = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strStartScript)
            Else
                RegisterStartupScript("DefaultOMTask", strStartScript)
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Subs for clearing value in Data set"

    ''' <summary>
    ''' Blanks the seven control-setting columns of every TBLOMTASK row but keeps the rows
    ''' themselves. A table with no rows is left as it is.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim intCnt As Integer
            For intCnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(intCnt)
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
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies caption values from the view into the matching PageCtlCaption nodes of the DETAIL
    ''' XML.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim strComp, strTblName, strXpath As String
            Dim Node As XmlNode
            Dim NodList As XmlNodeList
            Dim intCnt As Integer
            'Table name - Prefix
            strTblName = "DETAIL"
            strComp = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            For intCnt = 0 To DView.Count - 1
                ' Row names carry the module name and one separator before the control name. For
                ' example, with module "ABC" and name "ABC_BrID", Mid from position 5 gives
                ' "BrID", and the XPath becomes DETAIL/Table[PageCtlName='BrID']/PageCtlName.
                strXpath = strTblName & "/Table" & "[PageCtlName='" & Mid(DView(intCnt)("Name"), strComp.Length + 2) & "']" & "/" & "PageCtlName"
                Node = xmlDoc.SelectSingleNode(strXpath)
                ' Rows with no matching control node are skipped without error. Only the first
                ' caption node of a match is overwritten.
                If Not IsNothing(Node) Then
                    NodList = Node.ParentNode.SelectNodes("PageCtlCaption")
                    If NodList.Count > 0 Then
                        NodList.Item(0).InnerText = DView(intCnt)("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Sub to assign the Sscreen Values"

    ''' <summary>
    ''' Each label gets its caption from FnAsgnCaptn. The call receives the English default, the
    ''' control key, and the resource text found under module_key for the current language.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim strModuleName As String
            strModuleName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Cashier Business Action", "PGCaption", objTdll.FNReadResource(strModuleName & "_" & "PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(strModuleName & "_" & "BrID", strlang, "CAPTION"))
            LCBOCyID.Text = FnAsgnCaptn(xmlDoc, "Currency", "CyID", objTdll.FNReadResource(strModuleName & "_" & "CyID", strlang, "CAPTION"))
            LLBLCshrID.Text = FnAsgnCaptn(xmlDoc, "Cashier ID", "CshrID", objTdll.FNReadResource(strModuleName & "_" & "CshrID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Acct. ID", "AcctID", objTdll.FNReadResource(strModuleName & "_" & "AcctID", strlang, "CAPTION"))
            LTXTTokenNum.Text = FnAsgnCaptn(xmlDoc, "Token NO", "TokenNo", objTdll.FNReadResource(strModuleName & "_" & "TokenNo", strlang, "CAPTION"))
            LTTNInsGrpID.Text = FnAsgnCaptn(xmlDoc, "Transaction ID", "InsGrpID", objTdll.FNReadResource(strModuleName & "_" & "InsGrpID", strlang, "CAPTION"))
            LTXTOprID.Text = FnAsgnCaptn(xmlDoc, "Business Operation", "OprID", objTdll.FNReadResource(strModuleName & "_" & "OprID", strlang, "CAPTION"))
            LLBLBusnDt.Text = FnAsgnCaptn(xmlDoc, "Business Date", "BusnDt", objTdll.FNReadResource(strModuleName & "_" & "BusnDt", strlang, "CAPTION"))
            LCHKChkForIDH.Text = FnAsgnCaptn(xmlDoc, "Fetch Transaction", "ChkForIDH", objTdll.FNReadResource(strModuleName & "_" & "ChkForIDH", strlang, "CAPTION"))
            LCBOCVType.Text = FnAsgnCaptn(xmlDoc, "Operation Type", "CVType", objTdll.FNReadResource(strModuleName & "_" & "CVType", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

#End Region

    'GridSelect
Public Function FnSelectGridAJAX(ByVal strOprtnDet As String, ByVal strSeldRecCnt As String, ByVal strOprID As String, ByVal strAcctID As String) As String
        Try
            Dim strStringRead As String
            Dim strlkUpID As String
            Dim objdsStrng As DataSet
            Dim objdsRstrnt As DataSet
            Dim objdsDet As DataSet = Nothing
            Dim objTran_Cashflow_Ds As DataSet
            Dim Cntr As Integer
            Dim dr As DataRow
            Dim objdr As DataRow
            Dim dtColumns As DataColumnCollection
            ' An empty operation list skips both searches, so the result is an empty batch with
            ' HdrCnt 0.
            If Not strOprtnDet = "" Then
                If strSeldRecCnt = "" Then
                    ' With no selection given, the first record ("1") is targeted.
                    strSeldRecCnt = "1"
                End If
                ' Each row of the operation list holds an operation ID, an account ID and an
                ' escaped XML record in XMLStr.
                objdsDet = objTdll.FnXMLToDS(strOprtnDet, "")
                Dim i As Integer
                For i = 0 To objdsDet.Tables(0).Rows.Count - 1
                    strStringRead = objdsDet.Tables(0).Rows(i)("XMLStr")
                    ' Unescapes the stored XML text before it is parsed. For example,
                    ' "&lt;Row&gt;" becomes "<Row>". Encoded tab, CR and LF markers are removed.
                    strStringRead = strStringRead.Replace("&lt;", "<")
                    strStringRead = strStringRead.Replace("&gt;", ">")
                    strStringRead = strStringRead.Replace("&amp;gt;", ">")
                    strStringRead = strStringRead.Replace("&amp;lt;", "<")
                    strStringRead = strStringRead.Replace("&amp;quot;", Chr(34))
                    strStringRead = strStringRead.Replace("&amp;#xA", "")
                    strStringRead = strStringRead.Replace("&amp;#xD", "")
                    strStringRead = strStringRead.Replace("&amp;#x9", "")
                    objdsStrng = objTdll.FnXMLToDS(strStringRead, "")
                    ' Only the first row of each decoded record is examined. A match fixes the
                    ' lookup ID to that record's InsGrpSlNo.
                    If strSeldRecCnt = objdsStrng.Tables(0).Rows(0)("InsGrpSlNo") Then
                        strlkUpID = objdsStrng.Tables(0).Rows(0)("InsGrpSlNo")
                        Exit For
                    End If
                Next
                If strlkUpID Is Nothing Then
                    ' No record carried the requested serial number, so the requested value is
                    ' used as the lookup ID as is.
                    strlkUpID = strSeldRecCnt
                End If
                For i = 0 To objdsDet.Tables(0).Rows.Count - 1
                    objdr = objdsDet.Tables(0).Rows(i)

                    strStringRead = objdsDet.Tables(0).Rows(i)("XMLStr")
                    strStringRead = strStringRead.Replace("&lt;", "<")
                    strStringRead = strStringRead.Replace("&gt;", ">")
                    strStringRead = strStringRead.Replace("&amp;gt;", ">")
                    strStringRead = strStringRead.Replace("&amp;lt;", "<")
                    strStringRead = strStringRead.Replace("&amp;quot;", Chr(34))
                    strStringRead = strStringRead.Replace("&amp;#xA", "")
                    strStringRead = strStringRead.Replace("&amp;#xD", "")
                    strStringRead = strStringRead.Replace("&amp;#x9", "")
                    objdsStrng = objTdll.FnXMLToDS(strStringRead, "")
                    ' A row qualifies by its serial number or by its one-based position; the
                    ' string lookup ID is compared numerically with i + 1. For example, with
                    ' lookup "1" the first row qualifies even when its serial number differs. VB's
                    ' Or evaluates both sides here.
                    If strlkUpID = objdsStrng.Tables(0).Rows(0)("InsGrpSlNo") Or strlkUpID = (i + 1) Then
                        ' An exact operation and account match is taken at once and ends the
                        ' search.
                        If objdr("OprtnID") = strOprID And objdr("AcctID") = strAcctID Then
                            strStringRead = objdr("XMLStr")
                            strStringRead = strStringRead.Replace("&lt;", "<")
                            strStringRead = strStringRead.Replace("&gt;", ">")
                            strStringRead = strStringRead.Replace("&amp;gt;", ">")
                            strStringRead = strStringRead.Replace("&amp;lt;", "<")
                            strStringRead = strStringRead.Replace("&amp;quot;", Chr(34))
                            strStringRead = strStringRead.Replace("&amp;#xA", "")
                            strStringRead = strStringRead.Replace("&amp;#xD", "")
                            strStringRead = strStringRead.Replace("&amp;#x9", "")
                            objdsRstrnt = objTdll.FnXMLToDS(strStringRead, "")
                            Exit For
                        ElseIf objdr("OprtnID") = strOprID And objdr("AcctID") <> strAcctID Then
                            strStringRead = objdr("XMLStr")
                            strStringRead = strStringRead.Replace("&lt;", "<")
                            strStringRead = strStringRead.Replace("&gt;", ">")
                            strStringRead = strStringRead.Replace("&amp;gt;", ">")
                            strStringRead = strStringRead.Replace("&amp;lt;", "<")
                            strStringRead = strStringRead.Replace("&amp;quot;", Chr(34))
                            strStringRead = strStringRead.Replace("&amp;#xA", "")
                            strStringRead = strStringRead.Replace("&amp;#xD", "")
                            strStringRead = strStringRead.Replace("&amp;#x9", "")
                            objdsRstrnt = objTdll.FnXMLToDS(strStringRead, "")

                            If objdr("OprtnID") = strOprID And objdsRstrnt.Tables(0).Rows(0).Item("IsIDH") = "Y" And strAcctID = objdsRstrnt.Tables(0).Rows(0).Item("Prdid") Then
                                strStringRead = objdr("XMLStr")
                                strStringRead = strStringRead.Replace("&lt;", "<")
                                strStringRead = strStringRead.Replace("&gt;", ">")
                                strStringRead = strStringRead.Replace("&amp;gt;", ">")
                                strStringRead = strStringRead.Replace("&amp;lt;", "<")
                                strStringRead = strStringRead.Replace("&amp;quot;", Chr(34))
                                strStringRead = strStringRead.Replace("&amp;#xA", "")
                                strStringRead = strStringRead.Replace("&amp;#xD", "")
                                strStringRead = strStringRead.Replace("&amp;#x9", "")
                                objdsRstrnt = objTdll.FnXMLToDS(strStringRead, "")
                                Exit For
                            Else
                                ' A failed candidate is discarded so it cannot become the result,
                                ' and the search moves on to later rows.
                                objdsRstrnt = Nothing
                            End If
                        End If
                    End If
                Next
            End If
            ' No row of the operation and account: the selection is an empty batch.
            If objdsRstrnt Is Nothing Then
                ' With no match, a dataset holding one empty table is used, so the code below can
                ' still read Tables(0) and report a count of 0.
                objdsRstrnt = New DataSet
                objdsRstrnt.Tables.Add()
            End If
            objTran_Cashflow_Ds = New DataSet 'new to reset the dataset

            'Create a table
            objTran_Cashflow_Ds.Tables.Add("Table")

            'Assign the newly created tables column to the local object dtColumns
            dtColumns = objTran_Cashflow_Ds.Tables(0).Columns

            'Set the table name
            objTran_Cashflow_Ds.Tables(0).TableName = "ITEMDET"
            ' The result table always has exactly one row, so Cntr stays 0.
            Cntr = 0 'Counter to get the row
            'Add Column content to one local str variable
            With dtColumns
                .Add("BusnsXML", System.Type.GetType("System.String"))
                .Add("HdrCnt", System.Type.GetType("System.Int32"))
            End With

            dr = objTran_Cashflow_Ds.Tables(0).NewRow
            objTran_Cashflow_Ds.Tables(0).Rows.Add(dr)

            With objTran_Cashflow_Ds.Tables(0).Rows(Cntr)

                ' BusnsXML carries the chosen record in attribute format. HdrCnt is the number of
                ' rows in its first table, which is 0 for the empty batch.
                .Item("BusnsXML") = objTdll.FnXMLInAttrFrmt(objdsRstrnt)
                .Item("HdrCnt") = objdsRstrnt.Tables(0).Rows.Count
            End With
            ' The one-row ITEMDET table is serialised back to XML and returned to the client.
            Return objTdll.FnDSToXML(objTran_Cashflow_Ds)
        Catch Ex As Exception
            Throw
        End Try
    End Function

End Class
