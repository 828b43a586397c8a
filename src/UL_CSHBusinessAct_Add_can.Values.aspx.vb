' Code-behind for one page that moves values between its controls and the shared field dataset
' dsFlds, reloads drop-down lists, builds client-side control-state script, and sends the screen's
' data through objOMan to be saved or fetched. A calling page leaves a toolbar action and a key
' string in session under this screen's ID. FnGetItAction picks them up, and
' ProcRetKeyFldValFrmSes spreads the key parts into controls, queries a record to preselect the
' operation type and sets the toolbar mode in ToolTxt. FnSaveValues and FnRetValues share one
' round trip: copy the controls into dsFlds, stamp evDateTime, serialize, call the server, read
' the reply back into the same dataset, then run FnExecuteTask. ViewState keys such as
' OMTaskGroup, FocusToCtrl, DynTlBar and IsChildPage carry state between postbacks, and each
' method's catch block only rethrows.
Imports System
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.web.UI.WebControls
Imports WELNONO.FINmanager
Imports System.Data
Imports WELNONO.XmlMsg
Imports System.Web
Imports System.Configuration
Imports System.Web.Security
Imports WELNONO.clsTTDll
Imports WELNONO.EbizFrameWork
Imports System.Xml

Partial Public Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Ctrl is late-bound, so any object with a Checked property works, and one without it fails at
    ''' run time. A checked box gives "Y" and anything else gives "N", which matches the flag format
    ''' that FnSetBlnValue reads back.
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String

        Try

            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Only the value "Y" checks the control. Any other value, including an empty string or "N",
    ''' clears it. The function returns no value.
    ''' </summary>
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The type name is trimmed and compared in upper case, so " int32 " matches. DBNull becomes ""
    ''' for String and 0 for the numeric names. After that, every line-break character is removed
    ''' and the result is trimmed, so " A" &amp; vbCrLf &amp; "B " comes back as "AB", and a numeric
    ''' DBNull comes back as "0".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue, ByVal StrType)
        Try

            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then strValue = 0
            End Select
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            FnChkDBNull = Trim(strValue)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A missing CHILD parameter means not a child page, "YES" means a child page, and "NO" means
    ''' not. Any other value leaves IsChildPage as it was. The result is copied to ViewState for
    ''' later postbacks and to a hidden field for client script.
    ''' </summary>
    Private Function FnVerifyChildPage()
        Try
            If Request.QueryString("CHILD") Is Nothing Then
                IsChildPage = False
            Else
                If Request.QueryString("CHILD") = "YES" Then
                    IsChildPage = True
                ElseIf Request.QueryString("CHILD") = "NO" Then
                    IsChildPage = False
                End If
            End If
            ViewState("IsChildPage") = IsChildPage
            HDNVUIsChildPage.Value = IsChildPage

        Catch
            Throw
        End Try
    End Function

    Private Function FnGetItAction()
        Try
            Dim strScrID As String
            ' Part 2 of the hidden query value is this screen's ID, under which the calling page stored
            ' its session keys. They are read only when both the toolbar action and the called key are present.
            strScrID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrID & "PrntTlBarAXN") IsNot Nothing Then
                If Session(strScrID & "CALLED") IsNot Nothing Then
                    ' The parent's toolbar action is written into the evOprtnTag column first, and
                    ' then the stored key string is unpacked into this page's controls.
                    FnChangeColValues("evOprtnTag", Session(strScrID & "PrntTlBarAXN"), False)
                    ProcRetKeyFldValFrmSes(Session(strScrID & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Emits one FnTaskGroupsProp(...) script call per TBLOMTASK row that has a non-empty CTLID,
    ''' each ending with CRLF. The flag columns are lower-cased and the IDs are not. For example,
    ''' CTLID "TXTOprID" with ENABLE "N" and VISIBLE "Y" gives
    ''' FnTaskGroupsProp('TXTOprID','n','y','','',''). When there are no usable rows, the string is
    ''' never assigned and Nothing is returned.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Dim OMTaskGroup As String
        Try

            Dim enable, ControlFocusID, CtlID, HideRow, ctlVisible, readonlyProp, clearCtl As String
            Dim iRowCount As Integer
            Dim RowGroup As DataRow
            For iRowCount = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                RowGroup = dsFlds.Tables("TBLOMTASK").Rows(iRowCount)
                CtlID = Trim(FnChkDBNull(RowGroup("CTLID"), "String"))
                enable = LCase(Trim(FnChkDBNull(RowGroup("ENABLE"), "String")))
                ctlVisible = LCase(Trim(FnChkDBNull(RowGroup("VISIBLE"), "String")))
                readonlyProp = LCase(Trim(FnChkDBNull(RowGroup("READONLY"), "String")))
                HideRow = LCase(Trim(FnChkDBNull(RowGroup("ROWHIDE"), "String")))
                clearCtl = LCase(Trim(FnChkDBNull(RowGroup("CLEARCTL"), "String")))
                ControlFocusID = Trim(FnChkDBNull(RowGroup("FOCUSTOCTRL"), "String"))

                If CtlID <> "" Then
                    OMTaskGroup = OMTaskGroup & "FnTaskGroupsProp('" & CtlID & "','" & enable & "','" & ctlVisible & "','" & readonlyProp & "','" & HideRow & "','" & clearCtl & "')" & vbCrLf
                    ' A focus target counts only on a row that also has a CTLID. When several rows
                    ' name one, each overwrites ViewState("FocusToCtrl"), so the last such row is
                    ' the one stored.
                    If ControlFocusID <> "" Then
                        ViewState("FocusToCtrl") = ControlFocusID
                        SetFocus(ControlFocusID)
                    End If
                End If

                RowGroup = Nothing
            Next
            Return OMTaskGroup

        Catch
            Throw
        End Try
    End Function

    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Dim OMTaskGroup As String
        Try
            OMTaskGroup = FnOMTaskGroupsProp(dsFlds)
            ' In VB a Nothing string equals "", so an empty result from FnOMTaskGroupsProp skips
            ' registration entirely.
            If OMTaskGroup <> "" Then
                ' The script is kept in ViewState either way. The flag passed to
                ' ProcRegStartOMTask tells it whether a startup script under the key "OMTask" is
                ' already on the page.
                If Not IsStartupScriptRegistered("OMTask") Then
                    ViewState("OMTaskGroup") = OMTaskGroup
                    ProcRegStartOMTask(OMTaskGroup, False)
                Else
                    ViewState("OMTaskGroup") = OMTaskGroup
                    ProcRegStartOMTask(OMTaskGroup, True)
                End If
            End If
        Catch
            Throw
        End Try
    End Function

#Region "ASSIGN CAPTIONS"
    ''' <summary>
    ''' Looks for the DETAIL/Table element whose PageCtlName equals StrName and writes ResValue into
    ''' its first PageCtlCaption, changing xmlDoc in place. The return value is ResValue only when
    ''' that write happened, and strCaptn otherwise.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As System.Xml.XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Dim bln_IsCaptionAssigned As Boolean
        Dim retCctionnodelist As XmlNodeList
        Dim RetCaptnnode As XmlNode

        Try
            bln_IsCaptionAssigned = False

            ' Comparing a string with Nothing treats Nothing as "", so an empty ResValue also
            ' leaves the document untouched and returns strCaptn.
            If ResValue <> Nothing Then
                RetCaptnnode = xmlDoc.SelectSingleNode("DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName")
                If Not IsNothing(RetCaptnnode) Then
                    retCctionnodelist = RetCaptnnode.ParentNode.SelectNodes("PageCtlCaption")
                    If retCctionnodelist.Count > 0 Then
                        retCctionnodelist.Item(0).InnerText = ResValue
                        bln_IsCaptionAssigned = True
                    End If
                End If

            End If
            If bln_IsCaptionAssigned Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try

    End Function
#End Region

#Region "Assign Session Values from OM"
    Private Function FnAssgnSessValFrmOM()
        Try
            If FnRtnColValue("evOMSessionValue") <> "" Then
                ' Parts after the second one in an entry are dropped, so "A|1|2" sets Session("A")
                ' to "1". Because commas and pipes are the separators, neither keys nor values can
                ' contain them.
                Dim splitSessvalues() As String = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                Dim ilndex As Integer

                ' The session string has the form "key|value,key|value". Blank entries and entries
                ' with a blank key or no "|" are skipped.
                For ilndex = 0 To splitSessvalues.Length - 1
                    If splitSessvalues(ilndex) <> "" Then
                        Dim splitvalues() As String
                        splitvalues = FnSplit(splitSessvalues(ilndex), "|")
                        If splitvalues.Length > 1 And splitvalues(0) <> "" Then
                            Session(splitvalues(0)) = splitvalues(1)
                        End If
                    End If
                Next ilndex
            End If

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "FnSplit"
    ''' <summary>
    ''' Uses VB's Split, so the whole Splitter string is the delimiter. An empty Value yields a
    ''' single empty element rather than an empty array, which is why callers test each element for
    ''' "".
    ''' </summary>
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try

            FnSplit = Split(Value, Splitter)

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Ctl Spec Attributes"
    ''' <summary>
    ''' Only these two control IDs cause work: each reloads its list with the purpose code CVT or
    ''' CY. Any other ID does nothing.
    ''' </summary>
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Select Case CtlID
                Case "CBOCVType"
                    FnFillcombo(CBOCVType, "CVT")
                Case "CBOCyID"
                    FnFillcombo(CBOCyID, "CY")
            End Select

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Record Modification Check"
    ''' <summary>
    ''' On a normal call, a pending toolbar change whose first '#' part differs from the current
    ''' mode in ToolTxt is moved into ViewState, and the hidden field is cleared. On the error path
    ''' the move is reversed, but only when the stashed mode matches ToolTxt. For example, "M#..."
    ''' is stashed while ToolTxt is "Z", and restored later once ToolTxt is "M".
    ''' </summary>
    Private Function FnRecModifyStatus(Optional ByVal IsFrmErrMsg As Boolean = False)
        Try
            Dim strAryTlBarStsOne, strAryTlBarStsTwo As String()
            If IsFrmErrMsg = False Then
                If HdnDynTlBrChange.Value <> "" Then
                    strAryTlBarStsOne = Split(HdnDynTlBrChange.Value, "#")
                    If strAryTlBarStsOne(0) <> ToolTxt.Value Then
                        ViewState("DynTlBar") = HdnDynTlBrChange.Value
                        HdnDynTlBrChange.Value = ""
                    End If
                End If
            Else
                If ViewState("DynTlBar") <> "" Then
                    strAryTlBarStsTwo = Split(ViewState("DynTlBar"), "#")
                    If strAryTlBarStsTwo(0) = ToolTxt.Value Then
                        HdnDynTlBrChange.Value = ViewState("DynTlBar")
                        ViewState("DynTlBar") = ""
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Fill Combo"
    Private Function FnFillcombo(ByVal ctrlName As DropDownList, ByVal strPurpose As String)
        Try
            Dim strListItemOld, strListItemValueOld As String
            Dim dstListItem As DataSet
            Dim iCount, iRowCount As Integer
            Dim dtListItem As DataTable

            strListItemOld = "<Select>" : strListItemValueOld = ""
            ' evDateTime is refreshed before dsFlds is serialized, so the list request carries the
            ' current time.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            dstListItem = objTdll.FnXMLToDS(objOMan.FnRtnListItem(strPurpose, objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)), "")
            ' The selection is captured before Items.Clear, because clearing the list discards it.
            If Not IsNothing(ctrlName.SelectedItem) Then
                strListItemOld = ctrlName.SelectedItem.Text
                strListItemValueOld = ctrlName.SelectedItem.Value
            End If
            ctrlName.Items.Clear()
            ' The "<Select>" entry with an empty value is always first. If the reply has no
            ' tables, the list holds only that entry.
            ctrlName.Items.Add(New ListItem("<Select>", ""))
            If dstListItem.Tables.Count > 0 Then
                dtListItem = dstListItem.Tables(0)
                If dtListItem.Rows.Count > 0 Then
                    For iRowCount = 0 To dtListItem.Rows.Count - 1
                        ' A two-column reply gives text from column 0 and value from column 1. A
                        ' one-column reply uses column 0 for both.
                        If dtListItem.Columns.Count > 1 Then
                            ctrlName.Items.Add(New ListItem(dtListItem.Rows(iRowCount)(0), dtListItem.Rows(iRowCount)(1)))
                        Else
                            ctrlName.Items.Add(New ListItem(dtListItem.Rows(iRowCount)(0), dtListItem.Rows(iRowCount)(0)))
                        End If
                    Next
                End If
                dtListItem = Nothing
            End If
            ' This keeps the earlier selection across the reload. When nothing was selected, or the
            ' reloaded list no longer has it, "<Select>" stays selected.
            If Not ctrlName.Items.FindByValue(FnChkDBNull(strListItemValueOld, "String")) Is Nothing Then ctrlName.Items.FindByValue(FnChkDBNull(strListItemValueOld, "String")).Selected = True

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "FORMATING XML FOR DENOMDET"
    ''' <summary>
    ''' Groups the rows of objBOCtrl.GetXML by CyID into an ITEMDET table and stores the result in
    ''' objDenom.DenomDet. Amount is the sum of TxnAmount, DenAmt is "0", and TxnType comes from the
    ''' Option of the first row seen for that currency. For example, rows (USD 100), (EUR 50), (USD
    ''' 25) give USD 125 and EUR 50. Without an objDenom the method does nothing.
    ''' </summary>
    Private Function FnFormDenomXML(ByVal objBOCtrl As TTBusnOptions, Optional ByVal objDenom As CyDenom_can = Nothing)
        Try
            Dim dsSum As DataSet
            Dim RegDs As DataSet
            Dim rRow As DataRow

            ' The denomination XML is built only when the options require denominations and a
            ' denomination control is passed. Otherwise objDenom keeps its current DenomDet.
            If (objBOCtrl.IsDenomReq = TTBusnOptions.TTYesNo.Yes) And Not (IsNothing(objDenom)) Then
                If objBOCtrl.GetXML <> "" Then
                    RegDs = New DataSet : Dim pRow As DataRow
                    RegDs.Tables.Add("Table")
                    RegDs.Tables(0).TableName = "ITEMDET"
                    Dim intStartRow As Integer : intStartRow = 0
                    Dim i, x As Integer
                    Dim TotalAmt As Double
                    Dim FlgFndRow As Boolean
                    RegDs.DataSetName = "DenomDet"
                    With RegDs.Tables(0).Columns
                        .Add("CyID", Type.GetType("System.String"))
                        .Add("Amount", Type.GetType("System.String"))
                        .Add("DenAmt", Type.GetType("System.String"))
                        .Add("TxnType", Type.GetType("System.String"))
                    End With
                    dsSum = objTdll.FnXMLToDS(objBOCtrl.GetXML, "")
                    If dsSum.Tables.Count > 0 Then
                        For i = 0 To dsSum.Tables(0).Rows.Count - 1
                            ' The inner loop only decides whether the currency already has a row.
                            ' When it does, the sum is applied in the loop below. When it does
                            ' not, TotalAmt ends up holding the current row's own amount.
                            If RegDs.Tables(0).Rows.Count > 0 Then
                                FlgFndRow = False
                                For x = 0 To RegDs.Tables(0).Rows.Count - 1
                                    If dsSum.Tables(0).Rows(i)("CyID") = RegDs.Tables(0).Rows(x)("CyID") Then
                                        TotalAmt = dsSum.Tables(0).Rows(i)("TxnAmount") + TotalAmt
                                        FlgFndRow = True
                                        Exit For
                                    Else
                                        TotalAmt = dsSum.Tables(0).Rows(i)("TxnAmount")
                                    End If
                                Next
                            Else
                                TotalAmt = dsSum.Tables(0).Rows(i)("TxnAmount")
                            End If
                            If FlgFndRow = False Then
                                rRow = RegDs.Tables(0).NewRow
                                RegDs.Tables(0).Rows.Add(rRow)
                                ' intStartRow always equals the index of the row just added,
                                ' because it grows by one with each new row.
                                pRow = RegDs.Tables(0).Rows(intStartRow)
                                pRow("CyID") = dsSum.Tables(0).Rows(i)("CyID")
                                pRow("Amount") = TotalAmt
                                pRow("DenAmt") = "0"
                                pRow("TxnType") = dsSum.Tables(0).Rows(i)("Option")
                                pRow = Nothing
                                intStartRow = intStartRow + 1
                            Else
                                For x = 0 To RegDs.Tables(0).Rows.Count - 1
                                    If dsSum.Tables(0).Rows(i)("CyID") = RegDs.Tables(0).Rows(x)("CyID") Then
                                        RegDs.Tables(0).Rows(x)("Amount") = CDbl(RegDs.Tables(0).Rows(x)("Amount")) + CDbl(dsSum.Tables(0).Rows(i)("TxnAmount"))
                                        RegDs.Tables(0).Rows(x)("DenAmt") = "0"
                                    End If
                                Next
                            End If
                        Next
                        objDenom.DenomDet = objTdll.FnXMLInAttrFrmt(RegDs)
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "REGY"

    ''' <summary>
    ''' Parses the XML and maps every column of the first table to Element, so GetXml writes those
    ''' values as child elements. Blank or whitespace-only input returns "" without being parsed.
    ''' </summary>
    Private Function FnChangeAttribute(ByVal StrXML As String) As String
        Try
            If Trim(StrXML) <> "" Then
                Dim dsChgHdrXML As DataSet : Dim col As DataColumn
                dsChgHdrXML = objTdll.FnXMLToDS(StrXML, "")
                For Each col In dsChgHdrXML.Tables(0).Columns
                    col.ColumnMapping = System.Data.MappingType.Element
                Next
                StrXML = dsChgHdrXML.Tables(0).DataSet.GetXml
            Else
                StrXML = ""
            End If
            Return StrXML
        Catch
            Throw
        End Try
    End Function

#End Region

    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Dim dsReadXmlCuac As DataSet
        Try
            ' The operation-type list must be loaded before FindByValue below can select the
            ' record's OprType.
            FnFillcombo(CBOCVType, "CVT") 'need this for setting default value
            Dim sSplitP1(), sSplitP2() As String
            sSplitP1 = Split(KeyWords, StrSeperator)
            Dim i As Integer

            ' Parts 0 to 2 are not copied into controls, and part 2 is read later to set the mode.
            ' Part 5 is ignored, and so are parts after 8.
            For i = 3 To sSplitP1.Length - 1
                Select Case i
                    Case 3
                        HDNOprBrID.Value = sSplitP1(3)
                    Case 4
                        FnSetBlnValue(CHKChkForIDH, sSplitP1(4))
                    Case 5

                    Case 6
                        TXTOprID.Text = sSplitP1(6)
                    Case 7
                        LBLBusnDt.Text = sSplitP1(7)
                    Case 8
                        TTNInsGrpID.Text = sSplitP1(8)
                End Select
            Next

            ' The business date, group, branch and operator just filled in form the query. Element
            ' 1 of the result is XML whose first row supplies OprType.
            sSplitP2 = objOMan.Fn_CSH_sCSelCSHRID(LBLBusnDt.Text, TTNInsGrpID.Text, HDNOprBrID.Value, TXTOprID.Text)
            dsReadXmlCuac = objTdll.FnXMLToDS(sSplitP2(1), "")
            CBOCVType.ClearSelection()
            ' If OprType is not among the loaded items, FindByValue returns Nothing and the
            ' selection throws, and the exception is rethrown to the caller.
            CBOCVType.Items.FindByValue(dsReadXmlCuac.Tables(0).Rows(0)("OprType")).Selected = True
            If sSplitP1.Length > 2 Then
                ' Part 2 sets the toolbar mode: "C" becomes "M", an empty part becomes "Z", and
                ' any other value is used as-is. A key with fewer than three parts also gets "Z".
                Select Case sSplitP1(2)
                    Case "C"
                        ToolTxt.Value = "M"
                    Case ""
                        ToolTxt.Value = "Z"
                    Case Else
                        ToolTxt.Value = sSplitP1(2)
                End Select
                If Not Session("PRIMARYKEY") Is Nothing Then
                    HDN_HDU_PK_ID.Value = Session("PRIMARYKEY")
                    BtnParent.Visible = True
                    HDNQryVUAcronym.Value = Session("ACRONYM")
                    FnLoadBsnsOptns()
                    FnFormDenomXML(TTBCSHBusnsAct)
                    FnToolbarActions(ToolTxt.Value, True)
                    TTBCSHBusnsAct.ShowPending = "Y"
                End If
                ' PRIMARYKEY is cleared whether or not it was used, so it is applied at most once.
                Session("PRIMARYKEY") = Nothing
            Else
                ToolTxt.Value = "Z"
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Saves the first character of the operation tag as the parent page action.
    ''' ViewState("OprtnTagTemp") is used if present, otherwise evOprtnTag, and "G" is mapped to
    ''' "N". For example, "GXX" stores "N" and "MXX" stores "M". FnRetSessionVar reads the value
    ''' back.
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
    ''' Restores the action saved by FnAsgnSessionVar into ToolTxt and evOprtnTag, then copies the
    ''' controls into dsFlds so the dataset matches the restored mode.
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
    ''' Returns element 0 of the server reply. Element 1 is XML that is read back into dsFlds and
    ''' ColnEntVar before FnExecuteTask runs, so the task step sees the saved values.
    ''' </summary>
    Public Function FnSaveValues()
        Dim RtnValues As String()
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            RtnValues = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(RtnValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnSaveValues = RtnValues(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Follows the same round trip as FnSaveValues, but calls the fetch method instead of the save
    ''' method. The fetched XML refills dsFlds before FnExecuteTask runs.
    ''' </summary>
    Public Function FnRetValues() As String
        Dim RtnValues As String()
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            RtnValues = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(RtnValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnRetValues = RtnValues(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
End Class
