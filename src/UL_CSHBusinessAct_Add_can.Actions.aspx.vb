' Code-behind for a cashier business-action page: it carries out toolbar actions (save, delete,
' cancel, clear, edit, add, open and view), labels the page's controls, and answers an AJAX call
' that picks one operation's data out of a batch. The actions share ViewState flags: Cancel, Add,
' Edit and View set ClrKeyFlds and ClrNonKeyFlds, and ProcClearAction later reads them to decide
' which controls to reset. Client behaviour is added through keyed startup scripts ("focus",
' "OMTask", "DefaultOMTask", "ChangeToPreTBAction"), so one method's script can decide what a
' later method does. Most actions test a result against "-1" to choose between showing the message
' page and loading the record into the controls.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports OM_CASHIERS.CASHIERSAPP
Imports WELNONOFRW.FRW

Partial Public Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

#Region "Toolbar_Event"

    ''' <summary>
    ''' Any result other than "-1" from FnExecuteValues goes to the message page with the current
    ''' toolbar code. A result of "-1" sets the hidden error field to "-1" and shows message "E"
    ''' with the flag set to True.
    ''' </summary>
    Private Sub ProcExecuteAction()

        Try

            Dim strValue As Object


            strValue = FnExecuteValues() 'Save Fn is Called
            ' strValue is an Object and Option Strict is Off, so this comparison with "-1" is
            ' resolved at run time.
            If strValue <> "-1" Then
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
    ''' Works like ProcExecuteAction. The difference is that a "-1" result first reloads the
    ''' controls from the dataset through FnRetriveFromDs, then shows message "N" instead of "E".
    ''' </summary>
    Private Sub ProcDeleteAction()  'Delete Operation 


        Try
            Dim strValue As Object

            strValue = FnDeleteValues() 'Delete fn is Called
            If strValue <> "-1" Then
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
    ''' Resets the page to its starting state. It blanks the status-bar labels and their stored
    ''' column values and hides Xml2. It sets both clear flags to True, so a later ProcClearAction
    ''' resets both key and non-key controls. It also clears the toolbar action saved in Session and
    ''' re-registers the default task group.
    ''' </summary>
    Private Sub ProcCancelAction()

        Try
            If IsChildPage = False Then
                FnClearParentFrmCtls()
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

            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            ViewState("FocusToCtrl") = Nothing
            ' The session key is built from the screen ID, which is position 2 of
            ' HdnPageQryStrVal, followed by "PrntTlBarAXN". A screen ID of "S1" clears
            ' Session("S1PrntTlBarAXN").
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN") = Nothing


            'Added for OMTask Reset
            ViewState("OMTaskGroup") = ViewState("DefaultOMTask")
            ' When no default task group was stored, no task script is registered. When one is, it
            ' is registered under the "DefaultOMTask" key, because IsFromPB is True.
            If ViewState("OMTaskGroup") <> Nothing Then   'Added for Default OMTask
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
    ''' Only the controls whose flag is True are reset. Cancel sets both flags, Add resets only
    ''' non-key fields, and Edit and View reset neither. The dataset is cleared whatever the flags
    ''' are.
    ''' </summary>
    Private Sub ProcClearAction()

        Try
            If ViewState("ClrKeyFlds") = True Then

                FnClearKeyCtls()
                If IsChildPage = False Then
                    FnClearParentFrmKeyCtls()
                End If
                ' Focus moves to the first key control only if no "focus" script has been
                ' registered yet, so a focus set earlier through SetFocus is kept.
                If IsStartupScriptRegistered("focus") = False Then
                    FnFocusToFirstKCtl()
                End If
            End If

            If ViewState("ClrNonKeyFlds") = True Then

                FnClearCtls()
                If IsChildPage = False Then
                    FnClearParentFrmCtls()
                End If
                ' This is the same check as above. If key fields were cleared and focused first,
                ' the "focus" key may already be taken, and the non-key focus is then skipped.
                If IsStartupScriptRegistered("focus") = False Then
                    FnFocusToFirstCtl()
                End If
            End If
            FnClearDataset()
        Catch
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' A result other than "-1" from FnRetValues shows the message page and stops. A "-1" result
    ''' loads the record into the controls and keeps both groups of fields from being cleared.
    ''' </summary>
    Private Sub ProcEditAction()

        Try
            Dim strValue As Object

            strValue = FnRetValues()
            If strValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            Else
                ' For a record whose modified status is "Y", the hidden toolbar field gets "#D|Y"
                ' appended to the toolbar code. For example, "E" becomes "E#D|Y".
                If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#D|Y"
                End If
                FnRetriveFromDs()
                ViewState("ClrKeyFlds") = False
                ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(True, True)
                FnEnableBtnCtls(True)
                ' When HDNDisableAll is "Y", the record is still loaded and shown but its controls
                ' and sub-controls are disabled.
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
    ''' Loads a new record only when FnRetValues returns "-1". Controls are cleared before
    ''' FnRetriveFromDs fills them. The flags are then set so that a later Clear resets only the
    ''' non-key fields and keeps the keys.
    ''' </summary>
    Private Sub ProcAddAction()

        Try
            Dim strValue As Object

            strValue = FnRetValues() 'Initialize and Load the New Record
            If strValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            If IsChildPage = False Then
                FnClearParentFrmCtls()
            End If
            FnClearCtls()
            FnRetriveFromDs()

            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = True

            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The four values read from HdnPageQryStrVal are not used further in this method. On a "-1"
    ''' result, it stores entity columns and dataset fields, then falls through to
    ''' ProcViewPgOpenAction. DoLdCMenu records which path was taken: "N" on the message path, "Y"
    ''' on success.
    ''' </summary>
    Private Sub ProcMainPgOpenAction()


        Try
            Dim strValue As Object
            Dim strMenuId As String
            Dim strScrId As String
            Dim strTitle As String
            Dim strMenuVal As String

            ' HdnPageQryStrVal holds positional values: 1 menu ID (MID), 2 screen ID (SCR), 3 menu path
            ' (MPT), 4 access rights (ACR).
            strMenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strTitle = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3) 'For Title 
            strMenuVal = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) 'For Menu Validation

            strValue = FnRetValues()
            If strValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                ViewState("DoLdCMenu") = "N"
                Exit Sub
            End If

            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
            ViewState("DoLdCMenu") = "Y"

            ProcViewPgOpenAction() 'Default view for Single Record
        Catch

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' ToolTxt is set to "V" before FnChangeToPreTBAction registers the toolbar script. The record
    ''' is then shown with its controls disabled and only the buttons enabled, and both clear flags
    ''' are False.
    ''' </summary>
    Private Sub ProcViewPgOpenAction()


        Try

            ToolTxt.Value = "V"
            FnChangeToPreTBAction()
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
    ''' The screen type comes from ViewState("ScrType") if it is set. Otherwise it is "Y" when the
    ''' page has a child page, and "N" when it does not. The same trimmed value goes into HdnScrType
    ''' and into the client objTB.Build and fnChangeTBBtn calls.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim strStartupScript As String

            Dim objScrType As String


            If ViewState("ScrType") <> Nothing Then
                objScrType = CType(ViewState("ScrType"), String)
            ElseIf blnHasChildPage = True Then
                objScrType = "Y"
            Else
                objScrType = "N"
            End If


            HdnScrType.Value = Trim(objScrType)
            strStartupScript = "<SCRIPT language='javascript'>" & _
                        "objTB.Build('" & Trim(objScrType) & "');" & _
                        "objTB.fnChangeTBBtn('" & Trim(objScrType) & "');" & _
                      "</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strStartupScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The script runs in the browser and focuses the element only if it is not disabled. It is
    ''' registered under the "focus" key, which ProcClearAction checks. ASP.NET keeps only the first
    ''' script registered under a key, so the first focus request in a postback wins.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)

        Try
            Dim strScript As String

            strScript = "<SCRIPT language='javascript'>" & _
            "if (document.getElementById('" & ctrl & "').disabled== false) " & _
            "{" & _
            "document.getElementById('" & ctrl & "').focus()} " & _
            "</SCRIPT>"
            RegisterStartupScript("focus", strScript)
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' strTaskGroup is placed verbatim as the script body. Separate keys let a task script and a
    ''' default task script both be registered on the same page.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim strStartupScript As String

            strStartupScript = "<SCRIPT language='javascript'>" & _
                strTaskGroup & _
                      "</SCRIPT>"
            If IsFromPB = False Then

                RegisterStartupScript("OMTask", strStartupScript)
            Else

                RegisterStartupScript("DefaultOMTask", strStartupScript)
            End If

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Blanks the control-state columns of every TBLOMTASK row but keeps the rows themselves. An
    ''' empty table gives a last index of -1, so the loop does not run.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim lastRow As Integer
            Dim i As Integer
            lastRow = dsFlds.Tables("TBLOMTASK").Rows.Count - 1
            Dim dr As DataRow
            For i = 0 To lastRow
                dr = dsFlds.Tables("TBLOMTASK").Rows(i)
                dr("CTLID") = ""
                dr("ENABLE") = ""
                dr("VISIBLE") = ""
                dr("READONLY") = ""
                dr("ROWHIDE") = ""
                dr("CLEARCTL") = ""
                dr("FOCUSTOCTRL") = ""
            Next

        Catch
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Overwrites captions in xmlDoc with values from DView. Each row's Name has the menu ID and
    ''' one separator character removed. With menu ID "M01" and Name "M01_BrID", Mid starts at
    ''' position 5 and gives "BrID". The first PageCtlCaption of the matching DETAIL/Table then
    ''' takes the row's Value. Rows with no matching control are skipped.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Dim endstr As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
        Try

            Dim K As Integer
            Dim Cnt As Integer
            Dim xmllist As XmlNodeList
            Dim xmlNode As XmlNode
            Dim strxpath As String


            Cnt = DView.Count - 1
            For K = 0 To Cnt
                strxpath = "DETAIL/Table[PageCtlName='" & Mid(DView(K)("Name"), endstr.Length + 2) & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(strxpath)
                If IsNothing(xmlNode) = False Then
                    xmllist = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmllist.Count > 0 Then
                        xmllist.Item(0).InnerText = DView(K)("Value")
                    End If

                End If

            Next

        Catch
            Throw
        End Try


    End Sub

    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)

        Try
            Dim strCommVal As String
            strCommVal = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            ' Each caption is resolved by FnAsgnCaptn from xmlDoc, a default English text, the
            ' control key, and a resource looked up as menu ID + "_" + key in strlang. The keys do
            ' not always match the label names: LTXTTokenNum uses "TokenNo".
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Cashier Business Action", "PGCaption", objTdll.FNReadResource(strCommVal & "_PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(strCommVal & "_BrID", strlang, "CAPTION"))
            LCBOCyID.Text = FnAsgnCaptn(xmlDoc, "Currency", "CyID", objTdll.FNReadResource(strCommVal & "_CyID", strlang, "CAPTION"))
            LLBLCshrID.Text = FnAsgnCaptn(xmlDoc, "Cashier ID", "CshrID", objTdll.FNReadResource(strCommVal & "_CshrID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Acct. ID", "AcctID", objTdll.FNReadResource(strCommVal & "_AcctID", strlang, "CAPTION"))
            LTXTTokenNum.Text = FnAsgnCaptn(xmlDoc, "Token NO", "TokenNo", objTdll.FNReadResource(strCommVal & "_TokenNo", strlang, "CAPTION"))
            LTTNInsGrpID.Text = FnAsgnCaptn(xmlDoc, "Transaction ID", "InsGrpID", objTdll.FNReadResource(strCommVal & "_InsGrpID", strlang, "CAPTION"))
            LTXTOprID.Text = FnAsgnCaptn(xmlDoc, "Business Operation", "OprID", objTdll.FNReadResource(strCommVal & "_OprID", strlang, "CAPTION"))
            LLBLBusnDt.Text = FnAsgnCaptn(xmlDoc, "Business Date", "BusnDt", objTdll.FNReadResource(strCommVal & "_BusnDt", strlang, "CAPTION"))
            LCHKChkForIDH.Text = FnAsgnCaptn(xmlDoc, "Fetch Transaction", "ChkForIDH", objTdll.FNReadResource(strCommVal & "_ChkForIDH", strlang, "CAPTION"))
            LCBOCVType.Text = FnAsgnCaptn(xmlDoc, "Operation Type", "CVType", objTdll.FNReadResource(strCommVal & "_CVType", strlang, "CAPTION"))


        Catch

            Throw

        End Try

    End Sub
#End Region

#Region "Grid_Event_AJAX"
    ''' <summary>
    ''' strOprtnDet is XML of batch rows, each holding OprtnID, AcctID and an escaped XMLStr. The
    ''' first pass turns the requested record count into a serial number. The second pass picks the
    ''' dataset of the first qualifying row for strOprID and strAcctID. The result is an ITEMDET
    ''' table holding that dataset as BusnsXML and its row count as HdrCnt.
    ''' </summary>
    Public Function FnSelectGridAJAX(ByVal strOprtnDet As String, ByVal strSeldRecCnt As String, ByVal strOprID As String, ByVal strAcctID As String) As String
        Dim dsReqd As DataSet
        Dim strSeldSlNo As String
        Try
            If strOprtnDet <> "" Then
                ' An empty count is treated as "1", so the first serial number is looked for.
                If strSeldRecCnt = "" Then
                    strSeldRecCnt = "1"
                End If
                Dim dsComnGrid As DataSet
                dsComnGrid = objTdll.FnXMLToDS(strOprtnDet, "")
                Dim intCnt As Integer
                For intCnt = 0 To dsComnGrid.Tables(0).Rows.Count - 1
                    Dim dsGrid As DataSet
                    Dim strXML As String
                    Dim strShortXML As String
                    strXML = dsComnGrid.Tables(0).Rows(intCnt).Item("XMLStr")
                    ' The stored XML is entity-escaped, sometimes twice ("&amp;lt;"). Both levels
                    ' are unescaped, and escaped line breaks and tabs are dropped before parsing.
                    strXML = strXML.Replace("&lt;", "<")
                    strXML = strXML.Replace("&gt;", ">")
                    strXML = strXML.Replace("&amp;gt;", ">")
                    strXML = strXML.Replace("&amp;lt;", "<")
                    strXML = strXML.Replace("&amp;quot;", Chr(34))
                    strXML = strXML.Replace("&amp;#xA", "")
                    strXML = strXML.Replace("&amp;#xD", "")
                    strXML = strXML.Replace("&amp;#x9", "")
                    dsGrid = objTdll.FnXMLToDS(strXML, "")
                    ' The first row whose inner InsGrpSlNo equals the requested count supplies the
                    ' serial number. The comparison is late-bound between a String and a cell
                    ' value.
                    If strSeldRecCnt = dsGrid.Tables(0).Rows(0).Item("InsGrpSlNo") Then
                        strSeldSlNo = dsGrid.Tables(0).Rows(0).Item("InsGrpSlNo")
                        Exit For
                    End If
                Next
                ' No row matched in the first pass, so the requested count itself is used as the
                ' serial number.
                If strSeldSlNo Is Nothing Then
                    strSeldSlNo = strSeldRecCnt
                End If

                For intCnt = 0 To dsComnGrid.Tables(0).Rows.Count - 1

                    Dim drComnGrid As DataRow
                    drComnGrid = dsComnGrid.Tables(0).Rows(intCnt)
                    Dim dsGrid As DataSet
                    Dim strXML As String
                    Dim strShortXML As String
                    strXML = dsComnGrid.Tables(0).Rows(intCnt).Item("XMLStr")
                    strXML = strXML.Replace("&lt;", "<")
                    strXML = strXML.Replace("&gt;", ">")
                    strXML = strXML.Replace("&amp;gt;", ">")
                    strXML = strXML.Replace("&amp;lt;", "<")
                    strXML = strXML.Replace("&amp;quot;", Chr(34))
                    strXML = strXML.Replace("&amp;#xA", "")
                    strXML = strXML.Replace("&amp;#xD", "")
                    strXML = strXML.Replace("&amp;#x9", "")

                    dsGrid = objTdll.FnXMLToDS(strXML, "")
                    ' A row qualifies by InsGrpSlNo or by its 1-based position. For example, with
                    ' strSeldSlNo "2", the second row qualifies even if its serial number differs.
                    If strSeldSlNo = dsGrid.Tables(0).Rows(0).Item("InsGrpSlNo") Or strSeldSlNo = intCnt + 1 Then
                        ' A qualifying row is accepted when both operation and account match. If
                        ' the operation differs, the loop moves on to the next row. Exit For is
                        ' reached only after a row has been accepted.
                        If drComnGrid.Item("OprtnID") = strOprID And drComnGrid.Item("AcctID") = strAcctID Then
                            strXML = drComnGrid.Item("XMLStr")
                            strXML = strXML.Replace("&lt;", "<")
                            strXML = strXML.Replace("&gt;", ">")
                            strXML = strXML.Replace("&amp;gt;", ">")
                            strXML = strXML.Replace("&amp;lt;", "<")
                            strXML = strXML.Replace("&amp;quot;", Chr(34))
                            strXML = strXML.Replace("&amp;#xA", "")
                            strXML = strXML.Replace("&amp;#xD", "")
                            strXML = strXML.Replace("&amp;#x9", "")
                            dsReqd = objTdll.FnXMLToDS(strXML, "")
                            '------Added ISIDH condition for checking whether IL account is unhistorical--------------------------------
                        ElseIf drComnGrid.Item("OprtnID") = strOprID And drComnGrid.Item("AcctID") <> strAcctID Then
                            strXML = drComnGrid.Item("XMLStr")
                            ' XMLStr is parsed first only to read IsIDH and Prdid.
                            strXML = strXML.Replace("&lt;", "<")
                            strXML = strXML.Replace("&gt;", ">")
                            strXML = strXML.Replace("&amp;gt;", ">")
                            strXML = strXML.Replace("&amp;lt;", "<")
                            strXML = strXML.Replace("&amp;quot;", Chr(34))
                            strXML = strXML.Replace("&amp;#xA", "")
                            strXML = strXML.Replace("&amp;#xD", "")
                            strXML = strXML.Replace("&amp;#x9", "")
                            dsReqd = objTdll.FnXMLToDS(strXML, "")
                            ' A row whose account differs is still accepted when its inner IsIDH
                            ' is "Y" and its Prdid equals the requested account. For example, with
                            ' strAcctID "P1", a row with IsIDH "Y" and Prdid "P1" is selected.
                            If drComnGrid.Item("OprtnID") = strOprID And dsReqd.Tables(0).Rows(0).Item("IsIDH") = "Y" And strAcctID = dsReqd.Tables(0).Rows(0).Item("Prdid") Then
                                strXML = drComnGrid.Item("XMLStr")
                                strXML = strXML.Replace("&lt;", "<")
                                strXML = strXML.Replace("&gt;", ">")
                                strXML = strXML.Replace("&amp;gt;", ">")
                                strXML = strXML.Replace("&amp;lt;", "<")
                                strXML = strXML.Replace("&amp;quot;", Chr(34))
                                strXML = strXML.Replace("&amp;#xA", "")
                                strXML = strXML.Replace("&amp;#xD", "")
                                strXML = strXML.Replace("&amp;#x9", "")
                                dsReqd = objTdll.FnXMLToDS(strXML, "")
                            Else
                                ' dsReqd was filled only to test the condition, so it is reset
                                ' here. Otherwise a rejected row would be returned if no later row
                                ' is accepted.
                                dsReqd = Nothing
                                GoTo nxt
                            End If

                        Else
                            GoTo nxt
                        End If
                        Exit For
                    Else
nxt:                    Continue For
                    End If

                Next
            End If

            ' No row of the operation and account: the selection is an empty batch.
            If dsReqd Is Nothing Then
                ' The added table has no rows, so HdrCnt below becomes 0.
                dsReqd = New DataSet
                dsReqd.Tables.Add()
            End If
            Dim dsShowGridXml As DataSet = New DataSet
            dsShowGridXml.Tables.Add("Table")
            Dim dccol As DataColumnCollection
            dccol = dsShowGridXml.Tables(0).Columns
            dsShowGridXml.Tables(0).TableName = "ITEMDET"
            Dim dr As DataRow
            Dim intcntr As Integer

            With dccol
                .Add("BusnsXML", System.Type.GetType("System.String"))
                .Add("HdrCnt", System.Type.GetType("System.Int32"))
            End With

            dr = dsShowGridXml.Tables(0).NewRow
            dsShowGridXml.Tables(0).Rows.Add(dr)
            ' intcntr is never assigned, so it is 0 and refers to the single row just added.
            With dsShowGridXml.Tables(0).Rows(intcntr)
                ' BusnsXML holds the selected dataset as rendered by FnXMLInAttrFrmt, and HdrCnt
                ' counts the rows of its first table.
                .Item("BusnsXML") = objTdll.FnXMLInAttrFrmt(dsReqd)
                .Item("HdrCnt") = dsReqd.Tables(0).Rows.Count
            End With
            ' The one-row ITEMDET dataset is returned to the AJAX caller as an XML string.
            Return objTdll.FnDSToXML(dsShowGridXml)

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region

End Class
