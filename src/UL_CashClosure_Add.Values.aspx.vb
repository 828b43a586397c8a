' This partial page class for a cash closure form turns task-property rows into client script,
' reloads drop-down lists, groups denomination amounts by currency, and passes the form's data to
' a back-end object to save, fetch and delete. The data path is fixed: FnAssignToDataset fills
' dsFlds, objXmlMsg turns ColnEntVar and dsFlds into an XML string, and the back-end call returns
' a string array. Element 1 of that array is parsed back into dsFlds, FnExecuteTask runs, and
' element 0 is returned. ViewState keeps the task script, the focus control and a parked toolbar
' value across postbacks. Session carries the parent page action, a one-time primary key and pairs
' pushed from the back end.
#Region "Namespace"
Imports System.Data
Imports System.Web.UI.WebControls
Imports WELNONO.CASHIERS.OM
Imports WELNONOFRW
Imports System.Xml
Imports System.Web.UI.HtmlControls
#End Region

Partial Public Class UL_CashClosure_Add
    Inherits System.Web.UI.Page

#Region "Private Variables"

#End Region

#Region "Controls"

#End Region

#Region "Control To Internal Control Events"

#End Region

#Region "Other Routines"

    ''' ****************************************************************
    ''' <method>
    '''     FnOMTaskGroupsProp 
    ''' </method>
    ''' <remarks>
    '''     To populate OM Task Properties data
    ''' </remarks>
    ''' <returns>
    ''' </returns>
    ''' ****************************************************************
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        ' Each TBLOMTASK row with a non-empty CTLID adds one line,
        ' FnTaskGroupsProp('id','enable','visible','readonly','rowhide','clear'), ending in CRLF.
        ' The flag values are passed through FnChkDBNull, trimmed and lowercased, while the
        ' control id is only trimmed. For example, CTLID " TXTA " with ENABLE "Y" yields
        ' FnTaskGroupsProp('TXTA','y',...).
        Try
            Dim datrow As DataRow
            Dim StrJscode As String = ""
            Dim intcnt As Integer

            For intcnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                datrow = dsFlds.Tables("TBLOMTASK").Rows(intcnt)
                Dim strctrlID As String = Trim(FnChkDBNull(datrow("CTLID"), "String"))
                Dim StrEnable As String = LCase(Trim(FnChkDBNull(datrow("ENABLE"), "String")))
                Dim StrVisible As String = LCase(Trim(FnChkDBNull(datrow("VISIBLE"), "String")))
                Dim StrReadOnly As String = LCase(Trim(FnChkDBNull(datrow("READONLY"), "String")))
                Dim StrRowHide As String = LCase(Trim(FnChkDBNull(datrow("ROWHIDE"), "String")))
                Dim strCtrlClear As String = LCase(Trim(FnChkDBNull(datrow("CLEARCTL"), "String")))
                Dim StrFocusToCtrl As String = Trim(FnChkDBNull(datrow("FOCUSTOCTRL"), "String"))

                ' A row with an empty control id is skipped entirely, so any focus target it names
                ' is ignored too.
                If strctrlID <> "" Then
                    StrJscode += "FnTaskGroupsProp('" & strctrlID & "','" & StrEnable & "','" & StrVisible & "','" & StrReadOnly & "','" & StrRowHide & "','" & strCtrlClear & "')" & vbCrLf
                    ' When several rows name a focus control, each one overwrites
                    ' ViewState("FocusToCtrl") and calls SetFocus again, so the last such row
                    ' decides.
                    If StrFocusToCtrl <> "" Then
                        ViewState("FocusToCtrl") = StrFocusToCtrl
                        SetFocus(StrFocusToCtrl)
                    End If
                End If
                datrow = Nothing
            Next
            ' When no row qualifies the result is an empty string, and FnGetOMTaskGroup then
            ' registers nothing.
            Return StrJscode
        Catch
            Throw
        End Try
    End Function

    ''' ****************************************************************
    ''' <method> 
    '''     FnGetOMTaskGroup 
    ''' </method>
    ''' <remarks>
    '''     Add <script> tag around java script code to do various user interactions on web form
    ''' </remarks>
    ''' <returns>
    ''' </returns>
    ''' ****************************************************************
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        ' Both branches store the script in ViewState("OMTaskGroup"). They differ only in the flag
        ' given to ProcRegStartOMTask, which is True when a startup script keyed "OMTask" is
        ' already registered.
        Try
            Dim StrJScode As String = FnOMTaskGroupsProp(dsFlds)
            If StrJScode <> "" Then
                If Not (IsStartupScriptRegistered("OMTask")) Then
                    ViewState("OMTaskGroup") = StrJScode
                    ProcRegStartOMTask(StrJScode, False)
                Else
                    ViewState("OMTaskGroup") = StrJScode
                    ProcRegStartOMTask(StrJScode, True)
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Finds the first DETAIL/Table element whose PageCtlName equals StrName and sets the text of
    ''' its first PageCtlCaption to ResValue, changing xmlDoc in place. It returns ResValue only
    ''' when that write happened; otherwise it returns strCaptn.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim blnRetStat As Boolean = False
            Dim xmlNdlst As XmlNodeList
            Dim xmlNd As XmlNode
            Dim XPthStr As String

            ' In VB a string compared with Nothing also matches "", so a Nothing or empty ResValue
            ' leaves the document unchanged and returns strCaptn.
            If ResValue <> Nothing Then
                XPthStr = "DETAIL/Table[PageCtlName='" & StrName & "']"
                XPthStr = XPthStr & "/PageCtlName"
                xmlNd = xmlDoc.SelectSingleNode(XPthStr)
                If Not IsNothing(xmlNd) Then
                    xmlNdlst = xmlNd.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNdlst.Count > 0 Then
                        xmlNdlst.Item(0).InnerText = ResValue
                        blnRetStat = True
                    End If
                End If
            End If
            If blnRetStat = True Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' evOMSessionValue holds comma-separated key|value pairs, and each pair is copied into
    ''' Session. For example, "A|1,B|2" sets Session("A")="1" and Session("B")="2". When a key
    ''' repeats, the later pair overwrites the earlier one.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            If FnRtnColValue("evOMSessionValue") <> "" Then
                Dim StrTempArry() As String = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                Dim IntArryCnt As Integer = StrTempArry.Length - 1
                Dim StrTempPrAc() As String
                Dim intcnt As Integer
                For intcnt = 0 To IntArryCnt
                    ' Empty entries, entries with an empty key and entries with no "|" are
                    ' skipped. Any text after a second "|" is dropped.
                    If StrTempArry(intcnt) <> "" Then
                        StrTempPrAc = FnSplit(StrTempArry(intcnt), "|")
                        If StrTempPrAc.Length > 1 And StrTempPrAc(0) <> "" Then
                            Session(StrTempPrAc(0)) = StrTempPrAc(1)
                        End If
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

    'Purpose : Split the String value based on the splitter 
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Return Split(Value, Splitter)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' To Handle Page Specific Tasks on Control Events
    ''' </summary>
    ''' <param name="CtlID">Identified by...</param>
    ''' <remarks>
    ''' Add any page specific functionality based on control events.
    ''' </remarks>
    ''' <returns></returns>
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        ' Only the cashier and currency combo ids reload a list; any other id does nothing.
        Try
            Select Case CtlID
                Case "CBOCshrID"
                    FnFillcombo(CBOCshrID, "CSHID")
                Case "CBOCyID"
                    FnFillcombo(CBOCyID, "CY")
            End Select
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' HdnDynTlBrChange holds a '#'-separated value whose first part is compared with the mode in
    ''' ToolTxt. On a normal call, a value whose first part differs from the current mode is parked
    ''' in ViewState("DynTlBar") and the hidden field is cleared. On the error-message path, a
    ''' parked value whose first part matches the mode is moved back and the parked copy is cleared.
    ''' For example, "M#x" with mode "Z" is parked, then restored once the error path runs with mode
    ''' "M".
    ''' </summary>
    Private Function FnRecModifyStatus(Optional ByVal IsFrmErrMsg As Boolean = False)
        Try
            Dim arrModifyRecStaus() As String
            If IsFrmErrMsg = False Then 'If the function is not been called from the Errror Message.It checks for the record status before fetching like Deleted,Ondisk and all 
                ' An empty hidden field is left untouched.
                If HdnDynTlBrChange.Value <> "" Then
                    arrModifyRecStaus = Split(HdnDynTlBrChange.Value, "#")
                    If arrModifyRecStaus(0) <> ToolTxt.Value Then 'If the function hasn't been called from the Error Message.Then get the Toolbar
                        ViewState("DynTlBar") = HdnDynTlBrChange.Value
                        HdnDynTlBrChange.Value = ""
                    End If
                End If
            Else
                Dim arrRecStatus() As String
                If ViewState("DynTlBar") <> "" Then
                    arrRecStatus = Split(ViewState("DynTlBar"), "#")
                    If arrRecStatus(0) = ToolTxt.Value Then
                        HdnDynTlBrChange.Value = ViewState("DynTlBar")
                        ViewState("DynTlBar") = ""
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Asks the back end for the list named by strPurpose, sending dsFlds and ColnEntVar as XML. It
    ''' then rebuilds the control with a "&lt;Select&gt;" item of empty value at the top.
    ''' </summary>
    Private Function FnFillcombo(ByVal ctrlName As DropDownList, ByVal strPurpose As String)
        Try
            Dim dsCB As DataSet
            Dim StrTempCBHId As String = "<Select>"
            Dim strCBVI = ""
            Dim intCnt As Integer

            ' evDateTime is stamped as the date in Global_asax.DateFormat, two spaces and the time
            ' of day before the request is serialised.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            dsCB = objTdll.FnXMLToDS(objOMan.FnRtnListItem(strPurpose, objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)))

            ' The current selection is captured here because Items.Clear below discards it.
            If Not IsNothing(ctrlName.SelectedItem) Then
                StrTempCBHId = ctrlName.SelectedItem.Text
                strCBVI = ctrlName.SelectedItem.Value
            End If

            ctrlName.Items.Clear()
            ctrlName.Items.Add(New ListItem("<Select>", ""))
            Dim Rowscount As Integer

            ' When the reply has no tables or no rows, the list holds only the "<Select>" item.
            If dsCB.Tables.Count > 0 Then
                Dim CBHdt As DataTable = dsCB.Tables(0)
                If CBHdt.Rows.Count > 0 Then
                    Rowscount = CBHdt.Rows.Count - 1
                    For intCnt = 0 To Rowscount
                        ' With two or more columns, column 0 is the text and column 1 the value;
                        ' with one column it is used for both. For example, a row ("USD","1")
                        ' gives text USD and value 1.
                        If CBHdt.Columns.Count > 1 Then '64469
                            ctrlName.Items.Add(New ListItem(CBHdt.Rows(intCnt).Item(0), CBHdt.Rows(intCnt).Item(1)))
                        Else
                            ctrlName.Items.Add(New ListItem(CBHdt.Rows(intCnt).Item(0), CBHdt.Rows(intCnt).Item(0)))
                        End If
                    Next
                End If
                CBHdt = Nothing
            End If

            ' The previously selected value is kept when the reloaded list still has it.
            If Not ctrlName.Items.FindByValue(FnChkDBNull(strCBVI, "String")) Is Nothing Then ctrlName.Items.FindByValue(FnChkDBNull(strCBVI, "String")).Selected = True

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs only when denomination is required and objDenom is given. It merges the rows of
    ''' objBOCtrl.GetXML into one ITEMDET row per CyID that sums TxnAmount, sets DenAmt to "0" and
    ''' takes TxnType from the Option of the first row seen for that currency. The result is written
    ''' to objDenom.DenomDet. For example, rows USD 100, EUR 50 and USD 25 become USD 125 and EUR
    ''' 50.
    ''' </summary>
    Private Function FnFormDenomXML(ByVal objBOCtrl As TTBusnOptions, Optional ByVal objDenom As CyDenom = Nothing)
        Try
            Dim dsDenom As DataSet
            Dim dsDenomGrpd As DataSet
            Dim dcDenomCol As DataColumnCollection
            Dim blnCpyPresent As Boolean
            Dim dblDenomAmt As Double
            Dim dblDenomTol As Double

            If objBOCtrl.IsDenomReq = TTBusnOptions.TTYesNo.Yes And Not IsNothing(objDenom) Then
                If objBOCtrl.GetXML <> "" Then
                    dsDenomGrpd = New DataSet()
                    dsDenomGrpd.Tables.Add("Table")
                    dcDenomCol = dsDenomGrpd.Tables(0).Columns
                    dsDenomGrpd.Tables(0).TableName = "ITEMDET"
                    Dim intDenomGrpdRw As Integer = 0
                    dsDenomGrpd.DataSetName = "DenomDet"
                    With dcDenomCol
                        .Add("CyID", System.Type.GetType("System.String"))
                        .Add("Amount", System.Type.GetType("System.String"))
                        .Add("DenAmt", System.Type.GetType("System.String"))
                        .Add("TxnType", System.Type.GetType("System.String"))
                    End With
                    dcDenomCol = Nothing

                    dsDenom = objTdll.FnXMLToDS(objBOCtrl.GetXML)
                    ' TxnAmount must convert with CDbl; a value that cannot convert throws, and
                    ' the error is rethrown.
                    For Denomintcnt As Integer = 0 To dsDenom.Tables(0).Rows.Count - 1
                        Dim datrow As DataRow
                        If dsDenomGrpd.Tables(0).Rows.Count > 0 Then
                            blnCpyPresent = False
                            ' This scan only decides blnCpyPresent. The running sum it leaves in
                            ' dblDenomAmt is used only for a new currency, and in that case it
                            ' equals this row's TxnAmount.
                            For intCpyCnt As Integer = 0 To dsDenomGrpd.Tables(0).Rows.Count - 1
                                If dsDenom.Tables(0).Rows(Denomintcnt).Item("CyID") = dsDenomGrpd.Tables(0).Rows(intCpyCnt).Item("CyID") Then
                                    dblDenomAmt = CDbl(dsDenom.Tables(0).Rows(Denomintcnt).Item("TxnAmount")) + dblDenomAmt
                                    blnCpyPresent = True
                                    Exit For
                                Else
                                    dblDenomAmt = CDbl(dsDenom.Tables(0).Rows(Denomintcnt).Item("TxnAmount"))
                                End If
                            Next
                        Else
                            dblDenomAmt = CDbl(dsDenom.Tables(0).Rows(Denomintcnt).Item("TxnAmount"))
                        End If
                        ' A currency not yet grouped gets a new row. Rows are only added here, so
                        ' intDenomGrpdRw always equals the index of the row just added.
                        If Not blnCpyPresent Then
                            datrow = dsDenomGrpd.Tables(0).NewRow
                            dsDenomGrpd.Tables(0).Rows.Add(datrow)
                            With dsDenomGrpd.Tables(0).Rows(intDenomGrpdRw)
                                .Item("CyID") = dsDenom.Tables(0).Rows(Denomintcnt).Item("CyID")
                                .Item("Amount") = dblDenomAmt
                                .Item("DenAmt") = "0"
                                .Item("TxnType") = dsDenom.Tables(0).Rows(Denomintcnt).Item("Option")
                            End With
                            intDenomGrpdRw = intDenomGrpdRw + 1
                        Else
                            ' The columns are strings, so each merge converts the stored Amount
                            ' with CDbl, adds the row's TxnAmount and stores the result back.
                            For intCpyCnt As Integer = 0 To dsDenomGrpd.Tables(0).Rows.Count - 1
                                If dsDenom.Tables(0).Rows(Denomintcnt).Item("CyID") = dsDenomGrpd.Tables(0).Rows(intCpyCnt).Item("CyID") Then
                                    dsDenomGrpd.Tables(0).Rows(intCpyCnt).Item("Amount") = CDbl(dsDenomGrpd.Tables(0).Rows(intCpyCnt).Item("Amount")) + CDbl(dsDenom.Tables(0).Rows(Denomintcnt).Item("TxnAmount"))
                                    dsDenomGrpd.Tables(0).Rows(intCpyCnt).Item("DenAmt") = "0"
                                End If
                            Next
                        End If
                    Next
                    objDenom.DenomDet = objTdll.FnXMLInAttrFrmt(dsDenomGrpd)
                End If
            End If

        Catch
            Throw
        End Try

    End Function
#End Region

#Region "Public Routines"

    ''' <summary>
    ''' Splits KeyWords on StrSeperator. Positions 3 to 8 fill the branch, checkbox, operator,
    ''' business date and group fields; position 5 and anything past 8 are ignored. It then looks up
    ''' the cashier for that date, group, branch and operator.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim dsRetChksmry As DataSet 'Ds to hold the data
            Dim StrArry() As String 'Different value splitted
            Dim IntArryCnt As Integer 'Count the number of splited words
            Dim intCnt As Integer
            Dim strtemp As String

            ' The cashier list is loaded first so the lookup result can be found in it. If the
            ' returned id is not listed, FindByValue gives Nothing, and setting Selected throws.
            FnFillcombo(CBOCshrID, "CSHID")
            StrArry = Split(KeyWords, StrSeperator)
            IntArryCnt = StrArry.Length - 1
            'GetValues
            For intCnt = 3 To IntArryCnt
                Select Case intCnt
                    Case 3
                        HDNOprBrID.Value = StrArry(3)
                    Case 4
                        FnSetBlnValue(CHKChkForIDH, StrArry(4))
                    Case 5
                    Case 6
                        HDNOprID.Value = StrArry(6)
                    Case 7
                        LBLBusnDt.Text = StrArry(7)
                    Case 8
                        TTNInsGrpID.Text = StrArry(8)
                End Select
            Next

            Dim strBSFn() As String
            ' The cashier id is taken from the first cell of the first row of the first table in
            ' element 1 of the reply.
            strBSFn = objOMan.Fn_CSH_sCSelCSHRID(LBLBusnDt.Text, TTNInsGrpID.Text, HDNOprBrID.Value, HDNOprID.Value)
            dsRetChksmry = objTdll.FnXMLToDS(strBSFn(1))
            CBOCshrID.ClearSelection()
            CBOCshrID.Items.FindByValue(dsRetChksmry.Tables(0).Rows(0)(0)).Selected = True

            ' Position 2 is the mode: "C" becomes "M", empty becomes "Z", and anything else is
            ' used as given. With fewer than three parts the mode is "Z".
            If StrArry.Length > 2 Then
                strtemp = StrArry(2)
                If strtemp = "C" Then
                    ToolTxt.Value = "M"
                ElseIf strtemp = "" Then
                    ToolTxt.Value = "Z"
                Else
                    ToolTxt.Value = StrArry(2)
                End If
                ' A stored primary key means the page opens on a record: business options are
                ' loaded, the toolbar action runs for the chosen mode and pending items are shown.
                If Not Session("PRIMARYKEY") Is Nothing Then
                    HDN_HDU_PK_ID.Value = Session("PRIMARYKEY")
                    BtnParent.Visible = True
                    HDNQryVUAcronym.Value = Session("ACRONYM")
                    FnLoadBsnsOptns()
                    FnFormDenomXML(TTBCSHClosure)
                    FnToolbarActions(ToolTxt.Value, True)
                    TTBCSHClosure.ShowPending = "Y"
                End If
                ' The key is cleared whether or not it was present, so a later load cannot reuse
                ' it.
                Session("PRIMARYKEY") = Nothing
            Else
                ToolTxt.Value = "Z"
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Stores the first character of the operation tag as ParentPgAction, taking
    ''' ViewState("OprtnTagTemp") before the evOprtnTag column, and maps "G" to "N". For example,
    ''' "GX" gives "N" and "M1" gives "M".
    ''' </summary>
    Public Function FnAsgnSessionVar()
        Try
            If ViewState("OprtnTagTemp") <> Nothing Then
                If Left(ViewState("OprtnTagTemp"), 1) = "G" Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = Left(ViewState("OprtnTagTemp"), 1)
                End If
            Else
                If Left(FnRtnColValue("evOprtnTag"), 1) = "G" Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = Left(FnRtnColValue("evOprtnTag"), 1)
                End If
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Puts the mode saved by FnAsgnSessionVar back into ToolTxt and evOprtnTag, then calls
    ''' FnAssignToDataset so dsFlds carries it.
    ''' </summary>
    Public Function FnRetSessionVar()
        Try
            ToolTxt.Value = Session("ParentPgAction")
            FnChangeColValues("evOprtnTag", ToolTxt.Value, False)
            FnAssignToDataset()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' FnAssignToDataset must run first so the XML sent holds the form's current values. Element 1
    ''' of the reply is parsed into dsFlds before FnExecuteTask runs, and element 0 is returned.
    ''' </summary>
    Public Function FnSaveValues()
        Try
            Dim StrRtnVal() As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtnVal = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteTask(False) 'Execute Task
            Return StrRtnVal(0)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The body matches FnGetUnauthorised, FnGetHistoryValues and FnGetDraftValues line for line,
    ''' so what is fetched depends only on the values already in dsFlds and ColnEntVar.
    ''' </summary>
    Public Function FnRetValues() As String
        Try
            Dim StrRtnVal() As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtnVal = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteTask(False) 'Execute Task
            Return StrRtnVal(0)
        Catch
            Throw
        End Try
    End Function

    Public Function FnGetUnauthorised() As String
        Try
            Dim StrRtnVal() As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtnVal = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteTask(False) 'Execute Task
            Return StrRtnVal(0)
        Catch
            Throw
        End Try
    End Function

    Public Function FnGetHistoryValues() As String
        Try
            Dim StrRtnVal() As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtnVal = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteTask(False) 'Execute Task
            Return StrRtnVal(0)
        Catch
            Throw
        End Try
    End Function

    Public Function FnGetDraftValues() As String
        Try
            Dim StrRtnVal() As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtnVal = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteTask(False) 'Execute Task
            Return StrRtnVal(0)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The delete call follows the same send, parse and execute order but does not pass
    ''' blnAllowOverride.
    ''' </summary>
    Public Function FnDeleteValues() As String
        Try
            Dim StrRtnVal() As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtnVal = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            objXmlMsg.FuncGetXMLString(StrRtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteTask(False) 'Execute Task
            Return StrRtnVal(0)
        Catch
            Throw
        End Try
    End Function

#End Region
End Class
