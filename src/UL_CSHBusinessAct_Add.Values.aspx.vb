' Moves values between this page's controls, session state, view state and a field dataset (dsFlds
' with ColnEntVar), and hands that dataset to objOMan for saving, fetching and list lookups. Small
' helpers turn checkboxes into "Y"/"N" and back, replace DB nulls, strip line breaks and split
' delimited strings. When opened from a parent, FnGetItAction reads session entries scoped by a
' hidden page value and passes the stored key string to ProcRetKeyFldValFrmSes, which fills
' controls, selects the operation type and sets the toolbar action. Task rows are turned into a
' client script call list kept in view state, and business-option XML rows are grouped by currency
' for a denomination object. Every Catch block rethrows the exception unchanged.
Imports System
Imports System.Xml
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ObjectsMn

Imports TransactionsCSH
Imports TTCommon
Imports Evbelia.Accounts
Imports TTCurrency

Partial Public Class UL_CSHBusinessAct_Add
    Inherits System.Web.UI.Page

   
    ''' <summary>
    ''' Ctrl is late bound, so any object with a Checked property works and anything else fails at
    ''' run time. A checked control gives "Y"; an unchecked one gives "N".
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String        'Function to return boolean values Y/N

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
    ''' Only the exact string "Y" checks the control; "y", "N", an empty string or any other value
    ''' clears it.
    ''' </summary>
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)         'Function to Set Boolean values to checkbox 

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
    ''' StrType is trimmed and compared case-insensitively, so " string " matches String. A DBNull
    ''' becomes "" for String and 0 for Int16, Int32, Int64 and Double; other type names leave a
    ''' DBNull untouched.
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)           'Function to check the dbNull of the values

        Dim blnVar As Boolean

        Try
            Select Case UCase(Trim(StrType))
                Case UCase("String")                  'CHECKING THE TYPE TO bE STRING

                    blnVar = IsDBNull(strValue)
                    If blnVar = True Then
                        strValue = ""
                    End If
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")    'CHECKING THE TYPE TO bE integer 16/32/64 and Double

                    blnVar = IsDBNull(strValue)
                    If blnVar = True Then
                        strValue = 0
                    End If
            End Select

            ' Line breaks are removed for every type, and the value comes back as text. For
            ' example, a DBNull Int32 becomes 0 and is returned as "0". CrLf pairs are removed
            ' first, then lone Cr and Lf, so "a" & vbCrLf & "b" gives "ab".
            strValue = Replace(strValue, vbCrLf, "")                    'removing the Carriage return 
            strValue = Replace(strValue, vbCr, "")                      'removing the Carriage return 
            strValue = Replace(strValue, vbLf, "")                      'removing the Carriage return 
            Return Trim(strValue)
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' A missing CHILD query value means the page is not a child page, and "YES" and "NO" set the
    ''' flag explicitly. Any other value keeps whatever IsChildPage already held.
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
            ' The flag is kept in view state for postbacks and rendered into a hidden field.
            ViewState("IsChildPage") = IsChildPage
            HDNVUIsChildPage.Value = IsChildPage
        Catch
            Throw
        End Try
    End Function
    Private Function FnGetItAction()

        Try
            ' Session entries for this page are scoped by a prefix that FnRetPageHdnVal derives
            ' from the hidden query string value.
            Dim strpgMnKey As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Both the PrntTlBarAXN and CALLED entries must exist. The parent's toolbar action is
            ' written to evOprtnTag before the CALLED key string is applied, so the tag is already
            ' set while the controls are filled.
            If Session(strpgMnKey & "PrntTlBarAXN") IsNot Nothing Then
                If Session(strpgMnKey & "CALLED") IsNot Nothing Then
                    FnChangeColValues("evOprtnTag", CType(Session(strpgMnKey & "PrntTlBarAXN"), String), False)
                    ProcRetKeyFldValFrmSes(Session(strpgMnKey & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds one FnTaskGroupsProp(...) call per TBLOMTASK row that has a CTLID, each ending in
    ''' CrLf. Rows without a control ID are skipped, and an empty table gives "". For example, CTLID
    ''' TXT1 with ENABLE "Y" and blanks elsewhere yields FnTaskGroupsProp('TXT1','y','','','','').
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String

        Try
            Dim intTaskCnt As Integer
            Dim intTaskDtls As Integer
            Dim strInsCtlID As String
            Dim strEnable As String
            Dim strVisible As String
            Dim strReadOnly As String
            Dim strRowHide As String
            Dim strClearCtrl As String
            Dim strFocsToCtrl As String
            Dim strReqFieldVal As String
            Dim strModifySt As String
            Dim strObjectClassType As String

            strModifySt = ""
            For intTaskDtls = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1       'Reading Task Specific Details
                strReqFieldVal = ""
                With dsFlds.Tables("TBLOMTASK").Rows(intTaskDtls)
                    strInsCtlID = Trim(FnChkDBNull(.Item("CTLID"), "String"))                           'Reading "CTLID"
                    strEnable = LCase(Trim(FnChkDBNull(.Item("ENABLE"), "String")))
                    strVisible = LCase(Trim(FnChkDBNull(.Item("VISIBLE"), "String")))
                    strReadOnly = LCase(Trim(FnChkDBNull(.Item("READONLY"), "String")))
                    strRowHide = LCase(Trim(FnChkDBNull(.Item("ROWHIDE"), "String")))
                    strClearCtrl = LCase(Trim(FnChkDBNull(.Item("CLEARCTL"), "String")))
                    strFocsToCtrl = Trim(FnChkDBNull(.Item("FOCUSTOCTRL"), "String"))

                    If strInsCtlID <> "" Then
                        strModifySt = strModifySt & "FnTaskGroupsProp('" & _
                                        strInsCtlID & "','" & _
                                        strEnable & "','" & _
                                        strVisible & "','" & _
                                        strReadOnly & "','" & _
                                        strRowHide & "','" & _
                                        strClearCtrl & "')" & vbCrLf

                        ' When several rows name a focus control, each one calls SetFocus and
                        ' overwrites FocusToCtrl. The last such row's value is what stays in view
                        ' state.
                        If strFocsToCtrl <> "" Then
                            ViewState("FocusToCtrl") = strFocsToCtrl
                            SetFocus(strFocsToCtrl)

                        End If
                    End If
                End With
            Next
            Return strModifySt
        Catch
            Throw
        End Try
    End Function
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)

        Try
            Dim strOMTaskGrop As String
            strOMTaskGrop = FnOMTaskGroupsProp(dsFlds)                                '         Calling FnTaskGroupsProp function
            ' Nothing is registered when no row produced a call. Both branches store the script in
            ' view state, and ProcRegStartOMTask gets True only when a startup script keyed OMTask
            ' is already registered.
            If strOMTaskGrop <> "" Then                                               '  If it has the Task Properties 
                If IsStartupScriptRegistered("OMTask") = False Then
                    ViewState("OMTaskGroup") = strOMTaskGrop
                    ProcRegStartOMTask(strOMTaskGrop, False)
                Else
                    ViewState("OMTaskGroup") = strOMTaskGrop
                    ProcRegStartOMTask(strOMTaskGrop, True)
                End If
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Finds the DETAIL/Table entry whose PageCtlName equals StrName and writes ResValue into its
    ''' first PageCtlCaption child, changing xmlDoc in place. ResValue is returned only when that
    ''' write happens; otherwise strCaptn is returned unchanged.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String

        Dim blnReply As Boolean
        Dim StrXPath As String
        Dim Redxml As XmlNodeList
        Dim RedtheNode As XmlNode

        Try
            blnReply = False
            ' In VB string comparison Nothing equals "", so an empty ResValue is treated like a
            ' missing one and skips the lookup.
            If ResValue <> Nothing Then
                StrXPath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                RedtheNode = xmlDoc.SelectSingleNode(StrXPath)
                If Not IsNothing(RedtheNode) Then
                    Redxml = RedtheNode.ParentNode.SelectNodes("PageCtlCaption")
                    If Redxml.Count > 0 Then
                        Redxml.Item(0).InnerText = ResValue
                        blnReply = True
                    End If
                End If
            End If
            If blnReply = True Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try

    End Function
  
  
    Private Function FnAssgnSessValFrmOM()

        Dim Rowcnt As Integer
        Dim CalCntr As Integer
        Dim AryListVal() As String
        Dim SessVarival() As String
        Try
            ' evOMSessionValue holds comma-separated name|value pairs, and each pair with a
            ' non-empty name sets that session entry. For "A|1,,B|2,|3", A becomes "1" and B
            ' becomes "2", while the empty entry and the nameless "|3" are skipped. Only the first
            ' two pipe parts are used, so "C|x|y" stores "x".
            If FnRtnColValue("evOMSessionValue") <> "" Then
                AryListVal = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For Rowcnt = 0 To AryListVal.Length - 1
                    If AryListVal(Rowcnt) <> "" Then
                        SessVarival = FnSplit(AryListVal(Rowcnt), "|")
                        If SessVarival.Length > 1 And SessVarival(0) <> "" Then
                            Session(SessVarival(0)) = SessVarival(1)
                        End If
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Wraps the VB Split function. An empty Value gives a single-element array holding "", which
    ''' is why callers test elements for "" instead of relying on the array length.
    ''' </summary>
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()

        Try
            Return Split(Value, Splitter)
        Catch
            Throw
        End Try

    End Function
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            ' Reloads a combo box's list by control ID: CBOCVType uses purpose "CVT" and CBOCyID
            ' uses "CY". Any other ID does nothing.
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
    Private Function FnRecModifyStatus(Optional ByVal IsFrmErrMsg As Boolean = False)

        Try
            Dim aryToolNChk() As String
            Dim aryToolNChkBclr() As String
            ' HdnDynTlBrChange holds a '#'-separated value whose first part is compared with the
            ' current action in ToolTxt. On a normal call, a pending value for a different action
            ' is moved into view state and the hidden field is cleared. On an error-message call,
            ' a stored value whose first part matches the current action is moved back. For
            ' example, with ToolTxt "M" and hidden "N#x", the value is parked; a later error call
            ' while ToolTxt is "N" restores it.
            If IsFrmErrMsg = False Then
                If HdnDynTlBrChange.Value <> "" Then
                    aryToolNChk = Split(HdnDynTlBrChange.Value, "#")
                    If aryToolNChk(0) <> ToolTxt.Value Then
                        ViewState("DynTlBar") = HdnDynTlBrChange.Value
                        HdnDynTlBrChange.Value = ""
                    End If
                End If
            Else
                ' A missing view state entry equals "" here, so it skips the restore.
                If ViewState("DynTlBar") <> "" Then
                    aryToolNChkBclr = Split(ViewState("DynTlBar"), "#")
                    If aryToolNChkBclr(0) = ToolTxt.Value Then
                        HdnDynTlBrChange.Value = ViewState("DynTlBar")
                        ViewState("DynTlBar") = ""
                    End If
                End If
            End If

        Catch
            Throw
        End Try
    End Function
  
    Private Function FnFillcombo(ByVal ctrlName As DropDownList, ByVal strPurpose As String)

        'Purpose of this sub routine is to ..filling caption value to combo box
        Try
            Dim dsGetType As DataSet
            Dim intRow As Integer
            Dim intLoop As Integer
            Dim strCmbText As String = "<Select>"
            Dim strCmbValue As String = ""

            ' evDateTime is stamped with the current date in Global_asax.DateFormat plus the time
            ' of day before dsFlds is serialised for the list request.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)

            dsGetType = objTdll.FnXMLToDS(objOMan.FnRtnListItem(strPurpose, objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)), "")
            ' The current selection is remembered before the list is cleared so it can be
            ' reselected after the reload.
            If Not IsNothing(ctrlName.SelectedItem) Then
                strCmbText = ctrlName.SelectedItem.Text
                strCmbValue = ctrlName.SelectedItem.Value
            End If
            ctrlName.Items.Clear()
            ctrlName.Items.Add(New ListItem("<Select>", ""))                                '  Reading value from dataset(dsgettype) 
            If dsGetType.Tables.Count > 0 Then                                               '  and inserting to its respective ctrlname (combobox). 
                With dsGetType.Tables(0)
                    If .Rows.Count > 0 Then
                        For intLoop = 0 To .Rows.Count - 1
                            ' With two or more columns, the first column is the item text and the
                            ' second is its value. A single-column result uses the same column for
                            ' both.
                            If .Columns.Count > 1 Then
                                ctrlName.Items.Add(New ListItem(.Rows(intLoop).Item(0), .Rows(intLoop).Item(1)))
                            Else
                                ctrlName.Items.Add(New ListItem(.Rows(intLoop).Item(0), .Rows(intLoop).Item(0)))
                            End If
                        Next
                    End If
                End With
            End If
            ' The old selection is restored only if its value still exists in the new list. With
            ' no earlier selection, the empty value matches the "<Select>" item.
            If Not ctrlName.Items.FindByValue(FnChkDBNull(strCmbValue, "String")) Is Nothing Then ctrlName.Items.FindByValue(FnChkDBNull(strCmbValue, "String")).Selected = True                    'selecting the combovalue while changing the comlanguage
        Catch
            Throw
        End Try
    End Function
    Private Function FnFormDenomXML(ByVal objBOCtrl As TTBusnOptions, Optional ByVal objDenom As CyDenom = Nothing)

        Try
            Dim dsXML As DataSet
            Dim dsDetails As DataSet
            Dim drDenom As DataRow
            Dim dcDenom As DataColumnCollection
            Dim intCount As Integer
            Dim intDetCount As Integer
            Dim intDenCnt As Integer
            Dim blnCyDtls As Boolean
            Dim dblTotal As Double


            ' Work happens only when the options require denominations, a denomination object is
            ' given and GetXML is not empty. Rows of that XML are grouped by CyID into an ITEMDET
            ' table of a DenomDet dataset, and the table is stored in objDenom.DenomDet in
            ' attribute format.
            If objBOCtrl.IsDenomReq = TTBusnOptions.TTYesNo.Yes And Not IsNothing(objDenom) Then
                If objBOCtrl.GetXML <> "" Then
                    dsDetails = New DataSet
                    dsDetails.Tables.Add("Table")
                    dcDenom = dsDetails.Tables(0).Columns
                    dsDetails.Tables(0).TableName = "ITEMDET"
                    intDetCount = 0

                    dsDetails.DataSetName = "DenomDet"
                    With dcDenom
                        .Add("CyID", System.Type.GetType("System.String"))
                        .Add("Amount", System.Type.GetType("System.String"))
                        .Add("DenAmt", System.Type.GetType("System.String"))
                        .Add("TxnType", System.Type.GetType("System.String"))
                    End With

                    dsXML = objTdll.FnXMLToDS(objBOCtrl.GetXML, "")

                    If dsXML.Tables.Count > 0 Then
                        For intCount = 0 To dsXML.Tables(0).Rows.Count - 1

                            If dsDetails.Tables(0).Rows.Count > 0 Then
                                blnCyDtls = False
                                For intDenCnt = 0 To dsDetails.Tables(0).Rows.Count - 1
                                    ' For example, take rows CY1 100, CY2 50 and CY1 30. CY1 and
                                    ' CY2 each get a new row (Amount 100 and 50). The third row
                                    ' matches CY1, so the else branch below adds 30, giving CY1 an
                                    ' Amount of 130. TxnAmount must convert with CDbl, or the
                                    ' exception is rethrown.
                                    If dsXML.Tables(0).Rows(intCount).Item("CyID") = dsDetails.Tables(0).Rows(intDenCnt).Item("CyID") Then
                                        dblTotal = CDbl(dsXML.Tables(0).Rows(intCount).Item("TxnAmount")) + dblTotal
                                        blnCyDtls = True
                                        Exit For
                                    Else
                                        dblTotal = CDbl(dsXML.Tables(0).Rows(intCount).Item("TxnAmount"))
                                    End If
                                Next
                            Else
                                dblTotal = CDbl(dsXML.Tables(0).Rows(intCount).Item("TxnAmount"))
                            End If

                            If Not blnCyDtls Then   'if cydetails no present add the new row for the attached cy
                                drDenom = dsDetails.Tables(0).NewRow
                                dsDetails.Tables(0).Rows.Add(drDenom)

                                ' Rows are added only here, so intDetCount always indexes the row
                                ' just added.
                                With dsDetails.Tables(0).Rows(intDetCount)
                                    .Item("CyID") = dsXML.Tables(0).Rows(intCount).Item("CyID")
                                    .Item("Amount") = dblTotal
                                    .Item("DenAmt") = "0"
                                    ' TxnType comes from the first row seen for a currency, and
                                    ' later rows for that currency do not change it.
                                    .Item("TxnType") = dsXML.Tables(0).Rows(intCount).Item("Option")
                                End With
                                intDetCount += 1
                            Else 'if cydetails present add the amount for the attached cy
                                For intDenCnt = 0 To dsDetails.Tables(0).Rows.Count - 1
                                    If dsXML.Tables(0).Rows(intCount).Item("CyID") = dsDetails.Tables(0).Rows(intDenCnt).Item("CyID") Then
                                        ' The columns are typed String, so Amount is stored as
                                        ' text and converted back with CDbl before each addition.
                                        dsDetails.Tables(0).Rows(intDenCnt).Item("Amount") = CDbl(dsDetails.Tables(0).Rows(intDenCnt).Item("Amount")) + CDbl(dsXML.Tables(0).Rows(intCount).Item("TxnAmount"))
                                        dsDetails.Tables(0).Rows(intDenCnt).Item("DenAmt") = "0"
                                    End If
                                Next
                            End If
                        Next

                        objDenom.DenomDet = objTdll.FnXMLInAttrFrmt(dsDetails)
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    Private Function FnChangeAttribute(ByVal StrXML As String) As String
        Dim dsHdnCtlName As DataSet
        Dim dcHdnCtlName As DataColumn

        Try
            ' Blank or whitespace-only input returns "". Otherwise every column of the first table
            ' is mapped to Element, so GetXml writes those columns as child elements for the whole
            ' dataset.
            If Trim(StrXML) <> "" Then
                dsHdnCtlName = objTdll.FnXMLToDS(StrXML, "")

                For Each dcHdnCtlName In dsHdnCtlName.Tables(0).Columns
                    dcHdnCtlName.ColumnMapping = MappingType.Element
                Next

                StrXML = dsHdnCtlName.Tables(0).DataSet.GetXml
            Else
                StrXML = ""
            End If

            Return StrXML
        Catch
            Throw
        End Try
    End Function
   
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)

        Try

            Dim AryLstKeyVal() As String
            Dim dsRtnValue As DataSet
            Dim strKeyFields() As String
            Dim intRow As Integer

            ' The operation type list is reloaded first so the OprType returned below can be
            ' selected from it.
            FnFillcombo(CBOCVType, "CVT")

            ' KeyWords is split on StrSeperator. Parts 0 and 1 are not read here, part 2 is the
            ' toolbar action and parts 3 to 8 fill fields by position; part 5 is skipped, and any
            ' parts past 8 are ignored.
            AryLstKeyVal = Split(KeyWords, StrSeperator)

            For intRow = 3 To AryLstKeyVal.Length - 1
                Select Case intRow
                    Case 3
                        HDNOprBrID.Value = AryLstKeyVal(3)
                    Case 4 '' -->INCLUDEINHOMECCY
                        FnSetBlnValue(CHKChkForIDH, AryLstKeyVal(4))
                    Case 5 '' -->OPRACCID
                    Case 6 '' -->OPRID
                        TXTOprID.Text = AryLstKeyVal(6)
                    Case 7 '' -->BUSNDT
                        LBLBusnDt.Text = AryLstKeyVal(7)
                    Case 8 '' -->INSGRPID
                        TTNInsGrpID.Text = AryLstKeyVal(8)
                End Select
            Next



            ' The second element of the returned array is XML. The first row's OprType picks the
            ' CBOCVType item, so at least one row and a matching list value are required, or the
            ' Selected call fails on Nothing.
            strKeyFields = objOMan.Fn_CSH_sCSelCSHRID(LBLBusnDt.Text, TTNInsGrpID.Text, HDNOprBrID.Value, TXTOprID.Text)  '' -->BUSNDT,INSGRPID,OPRBRID,OPRID
            dsRtnValue = objTdll.FnXMLToDS(strKeyFields(1), "")

            CBOCVType.ClearSelection()
            CBOCVType.Items.FindByValue(dsRtnValue.Tables(0).Rows(0)("OprType")).Selected = True

            If AryLstKeyVal.Length > 2 Then
                ' Action "C" becomes "M", an empty action becomes "Z" and anything else is used as
                ' given. With fewer than three parts, the action is "Z".
                Select Case AryLstKeyVal(2)
                    Case "C"
                        ToolTxt.Value = "M"
                    Case ""
                        ToolTxt.Value = "Z"
                    Case Else
                        ToolTxt.Value = AryLstKeyVal(2)
                End Select
                ' With a PRIMARYKEY in session, the parent button is shown, business options are
                ' loaded and the toolbar action is run. The session key is cleared afterwards in
                ' either case, so a later load does not reuse it.
                If Not Session("PRIMARYKEY") Is Nothing Then              'Checking if the session var for PRIMARYKEY is set
                    HDN_HDU_PK_ID.Value = Session("PRIMARYKEY")
                    BtnParent.Visible = True
                    HDNQryVUAcronym.Value = Session("ACRONYM")
                    FnLoadBsnsOptns()
                    FnFormDenomXML(TTBCSHBusnsAct, Nothing)
                    FnToolbarActions(ToolTxt.Value, True)
                    TTBCSHBusnsAct.ShowPending = "Y"
                End If
                Session("PRIMARYKEY") = Nothing
            Else
                ToolTxt.Value = "Z"
            End If

        Catch
            Throw
        End Try
    End Function
    Public Function FnAsgnSessionVar()

        Try
            ' An empty string also equals Nothing here, so OprtnTagTemp is used only when it has
            ' content; otherwise the evOprtnTag column is used. Only the first letter is stored,
            ' with "G" stored as "N": "GX" gives "N" and "MOD" gives "M".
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
  
    Public Function FnRetSessionVar()
        Try
            ' Puts the ParentPgAction saved by FnAsgnSessionVar back into ToolTxt and evOprtnTag,
            ' then calls FnAssignToDataset.
            ToolTxt.Value = Session("ParentPgAction")
            FnChangeColValues("evOprtnTag", ToolTxt.Value, False)
            FnAssignToDataset()
        Catch
            Throw
        End Try
    End Function
    Public Function FnSaveValues()

        Dim arrstrErrMsg() As String
        Try
            ' FnAssignToDataset runs and evDateTime is stamped before dsFlds is serialised.
            ' Element 1 of the reply goes to FuncGetXMLString with ColnEntVar and dsFlds, element
            ' 0 is returned, and FnExecuteTask(False) runs last.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            arrstrErrMsg = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrstrErrMsg(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnSaveValues = arrstrErrMsg(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

    Public Function FnRetValues() As String

        Dim arrstrErrMsg() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            ' Follows the same order as FnSaveValues but calls FnFetchFrmDB, and element 0 of the
            ' reply is the return value.
            arrstrErrMsg = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrstrErrMsg(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnRetValues = arrstrErrMsg(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

   

End Class
