Option Strict Off
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI

'********* Receipts and disbursements

Partial Public Class UL_CSHBusinessAct_Add
    Inherits System.Web.UI.Page

    '****** Denominations

    'Controls defined in the Code Behind file --- START HERE

    'Controls defined in the Code Behind file --- END HERE

    '-----------------------------------------------------------------------------
    ' Fn used when unauthorised button is clicked
    ' Calls the Fn which sets values in the XML Message
    ' Sets the event date in the application date format and time to now's time
    ' Calls the FnFetchFrmDB method of the business object and passes XML and the override flag
    ' XML is got from the method
    ' Args : None
    ' Returns : Error message

    Function FnGetUnauthorised() As String
        ' Assigned only after the business call and the read-back both succeed.
        Dim strTempErrMsg As String
        Dim arrValues() As String
        Try
            FnAssignToDataset()
            ' FnAssignToDataset runs first so the screen values are in dsFlds before
            ' evDateTime is changed. The value is the date in Global_asax.DateFormat, two
            ' spaces, then the TimeSpan text, e.g. "  14:05:09.1234567" after the date; the
            ' fraction is left out when it is zero.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            ' The business object returns at least two strings: element 0 is the error message
            ' handed back to the caller and element 1 is the XML read back into ColnEntVar and
            ' dsFlds. A shorter array throws IndexOutOfRangeException, which the Catch
            ' rethrows.
            arrValues = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            strTempErrMsg = arrValues(0)
            ' FnExecuteTask runs only after the returned XML has been read back into dsFlds,
            ' so it works on the business object's results rather than on the posted values.
            FnExecuteTask(False)
        Catch
            ' Throw without an argument rethrows the original exception with its stack trace;
            ' nothing is returned when any step fails.
            Throw
        End Try
        Return (strTempErrMsg)
    End Function

    '----------------------------------------------------------------------------- 	
    ' Fn used when history button is clicked
    ' Calls the Fn which sets values in the XML Message
    ' Sets the event date in the application date format and time to now's time
    ' Calls the FnFetchFrmDB method of the business object and passes XML and variable which is 
    'set to true if override has to be done
    ' XML is got from the method
    ' Args : None
    ' Returns : Error message

    Function FnGetHistoryValues() As String
        Dim strTempErrMsg As String
        Dim arrValues() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            ' Same steps and same FnFetchFrmDB call as FnGetUnauthorised, with the request
            ' built from the current dsFlds.
            arrValues = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            strTempErrMsg = arrValues(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
        Return (strTempErrMsg)
    End Function

    '----------------------------------------------------------------------------- 	
    ' Fn used when draft button is clicked
    ' Calls the Fn which sets values in the XML Message
    ' Sets the event date in the application date format and time to now's time
    ' Calls the FnFetchFrmDB method of the business object and passes XML and variable which is 
    'set to true if override has to be done
    ' XML is got from the method
    ' Args : None
    ' Returns : Error message

    Function FnGetDraftValues() As String
        Dim strTempErrMsg As String
        Dim arrValues() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            ' Same steps and same FnFetchFrmDB call as FnGetUnauthorised, with the request
            ' built from the current dsFlds.
            arrValues = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            strTempErrMsg = arrValues(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
        Return (strTempErrMsg)
    End Function

    '----------------------------------------------------------------------------- 	
    ' Fn used when Delete button is clicked
    ' Calls the Fn which sets values in the XML Message
    ' Sets the event date in the application date format and time to now's time
    ' Calls the FnDeleteFrmDB method of the business object and passes XML
    ' XML is got from the method
    ' Args : None
    ' Returns : Error message

    Function FnDeleteValues() As String
        Dim strTempErrMsg As String
        Dim arrValues() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            ' Unlike the fetch functions, delete passes no override flag; the result array is
            ' read the same way, element 0 as the error message and element 1 as the XML to
            ' read back.
            arrValues = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            objXmlMsg.FuncGetXMLString(arrValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            strTempErrMsg = arrValues(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
        Return strTempErrMsg
    End Function

    '-----------------------------------------------------------------------------
    ' Fn used for initializing the Dataset
    ' Adds the neccessary tables (one table for each controlling tbl) and fields that are required
    ' Once the Dataset is ready, it sends the Dataset' schema to stylesheet as a string
    ' Args : None 
    ' Returns : DataSet schema as String

    Function FnInitDataset() As Object
        Dim objTableDef As DataColumnCollection
        Dim objRow As DataRow
        Try
            ' Each call replaces dsFlds with a new, empty dataset, so anything assigned or
            ' read back earlier is discarded.
            dsFlds = New DataSet() 					'The main dataset which accepts all table definitions of the page
            ' DataSetName becomes the root element name in the schema and XML produced from
            ' this dataset.
            dsFlds.DataSetName = "DETAIL"

            '*** Defines table that holds Header values ****
            dsFlds.Tables.Add("CSH_tInstLdgrHdr")

            objRow = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow 				'add 1 row to the table created above
            ' The row is added before any columns exist; each column added afterwards gives
            ' this row DBNull, so every table starts with exactly one row for
            ' FnAssignToDataset to fill.
            dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(objRow)
            objTableDef = dsFlds.Tables("CSH_tInstLdgrHdr").Columns

            With objTableDef

                .Add("CVType", Type.GetType("System.String"))
                .Add("BusnDt", Type.GetType("System.String"))
                .Add("CshrID", Type.GetType("System.String"))
                ' Double column filled from TTNInsGrpID.NumericValue; a value that cannot
                ' convert to Double throws on assignment.
                .Add("InsGrpID", Type.GetType("System.Double"))
                .Add("JVNo", Type.GetType("System.String"))
                .Add("CyID", Type.GetType("System.String"))
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DOprID", Type.GetType("System.String"))
                .Add("OprID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("TokenNo", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
            End With

            '*** Defines Control Table ***
            dsFlds.Tables.Add("TBLCONTROL")

            ' TBLCONTROL holds one row of grid, denomination and business-option values sent
            ' with every request.
            objRow = dsFlds.Tables("TBLCONTROL").NewRow 				'add 1 row to the table created above
            dsFlds.Tables("TBLCONTROL").Rows.Add(objRow)
            objTableDef = dsFlds.Tables("TBLCONTROL").Columns

            With objTableDef
                .Add("BOGrdXML", Type.GetType("System.String"))
                .Add("BOTotXML", Type.GetType("System.String"))
                .Add("BOGrdCols", Type.GetType("System.String"))
                .Add("BODynCtrlXML", Type.GetType("System.String"))
                .Add("BODynXML", Type.GetType("System.String"))
                .Add("BODataSrc", Type.GetType("System.String"))
                .Add("DENCtrl", Type.GetType("System.String"))
                .Add("ChkForIDH", Type.GetType("System.String"))
                .Add("OprtnDet_GrdXml", Type.GetType("System.String"))
                .Add("OprtnDet_TotXml", Type.GetType("System.String"))
                .Add("OprtnDet_DelRows", Type.GetType("System.String"))
                ' GRDOprtnDet.GetRecCnt, TTBCSHBusnsAct.GetHdrCnt and GetGridRowsCnt are
                ' stored in Int32 columns; a value that cannot convert to Int32, including an
                ' empty string, throws on assignment.
                .Add("OprtnDet_GridRecCnt", Type.GetType("System.Int32"))
                .Add("OprtnDet_GetRecNo", Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomXml", Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomTot", Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomResult", Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomDet", Type.GetType("System.String"))
                .Add("CSHDenmDetl_GetDenMode", Type.GetType("System.String"))
                .Add("CSHDenmDetl_CshXchg", Type.GetType("System.String"))
                .Add("BOXML", Type.GetType("System.String"))
                .Add("HdrCnt", Type.GetType("System.Int32"))
                .Add("TotalXML", Type.GetType("System.String"))
                .Add("DeletedRec", Type.GetType("System.String"))
                .Add("AppropReq", Type.GetType("System.String"))
                .Add("PendingApp", Type.GetType("System.String"))
                .Add("ActualApp", Type.GetType("System.String"))
                .Add("BusnColumns", Type.GetType("System.String"))
                .Add("BusnHdnColumns", Type.GetType("System.String"))
                .Add("GetGridRowsCnt", Type.GetType("System.Int32"))
                .Add("OprtnDetl", Type.GetType("System.String"))
                .Add("OprtnName", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("TxnSrc", Type.GetType("System.String"))
                .Add("OprTag", Type.GetType("System.String"))
                .Add("CusID", Type.GetType("System.String"))
                .Add("IsDenmReq", Type.GetType("System.String"))
            End With

            '****** End of Control Table Additions ********

            'Dataset definition for the control table which stores values of the page's controls
            dsFlds.Tables.Add("TBLCONTROLDEF")

            ' One row holding hidden-field values for the page's control state.
            objRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(objRow)

            objTableDef = dsFlds.Tables("TBLCONTROLDEF").Columns

            With objTableDef
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With

            'Table for OM Specific tasks
            dsFlds.Tables.Add("TBLOMTASK")

            ' One row for OM-specific control settings; FnAssignToDataset re-creates it if
            ' missing before clearing it.
            objRow = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(objRow)

            objTableDef = dsFlds.Tables("TBLOMTASK").Columns

            With objTableDef
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With

            ' GetXmlSchema returns the XSD text for all four tables; the return type is Object
            ' although the value is a String.
            Return dsFlds.GetXmlSchema 		'Returns a string containing the dataset's schema to the stylesheet
        Catch
            Throw
        End Try
    End Function

    '-----------------------------------------------------------------------------
    ' Fn accepts values of the fields and passes  them to the XML Message
    ' Args : Values from the screen are stored in the tables defined in FnInitDataset

    Function FnAssignToDataset()
        Dim objRow, objRowOMTask As DataRow
        Dim objCtl As DataRow
        Dim objDRow As DataRow
        Try
            ' Every write below targets Rows(0); the guard re-adds one row if the table was
            ' emptied after FnInitDataset. dsFlds must already be initialised, otherwise this
            ' line throws NullReferenceException.
            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                objRow = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(objRow)
            End If

            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
                ' SelectedItem is Nothing when the list has no items, and the line then throws
                ' NullReferenceException; with items but no explicit selection the first item
                ' is used.
                .Item("CVType") = CBOCVType.SelectedItem.Value
                .Item("BusnDt") = LBLBusnDt.Text
                .Item("CshrID") = LBLCshrID.Text
                .Item("InsGrpID") = TTNInsGrpID.NumericValue
                .Item("CyID") = CBOCyID.SelectedItem.Value
                .Item("DBrID") = DTXTBrID.Text
                .Item("BrID") = TXTBrID.Text
                .Item("DOprID") = DTXTOprID.Text
                .Item("OprID") = TXTOprID.Text
                .Item("DAcctID") = DTXTAcctID.Text
                .Item("AcctID") = TXTAcctID.Text
                .Item("TokenNo") = TXTTokenNum.Text
                .Item("PrdID") = HDNPrdID.Value
            End With

            ''------- Control Table -------

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                objDRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(objDRow)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("ChkForIDH") = FnRtnBlnValue(CHKChkForIDH)
                .Item("OprtnDet_TotXml") = GRDOprtnDet.GetTotXml
                .Item("OprtnDet_DelRows") = GRDOprtnDet.GetDelRows
                .Item("OprtnDet_GridRecCnt") = GRDOprtnDet.GetRecCnt
                .Item("OprtnDet_GetRecNo") = GRDOprtnDet.GetRecNo
                .Item("CSHDenmDetl_DenomXml") = DENCSHDenmDetl.SetDenomXml
                .Item("CSHDenmDetl_DenomTot") = DENCSHDenmDetl.SetDenomTot
                .Item("CSHDenmDetl_DenomResult") = DENCSHDenmDetl.GetResult
                .Item("CSHDenmDetl_DenomDet") = DENCSHDenmDetl.DenomDet
                ' The column is defined as CSHDenmDetl_CshXchg; this write finds it only
                ' because DataRow column lookup falls back to a case-insensitive match, which
                ' stops working if a second column differing only in case is added.
                .Item("CSHDenmDetl_CshXChg") = DENCSHDenmDetl.CshXchg
                ' The business-object columns are reset to empty on every call so they carry
                ' only what the business object returns, not values read back by an earlier
                ' call.
                .Item("BOGrdXML") = ""
                .Item("BOTotXML") = ""
                .Item("BOGrdCols") = ""
                .Item("BODynCtrlXML") = ""
                .Item("BODynXML") = ""
                .Item("BODataSrc") = ""
                .Item("DENCtrl") = ""        'Dummy entry used only for Access Rights

                If TTBCSHBusnsAct.GetXML <> "" And (ToolTxt.Value.Trim = "C" Or ToolTxt.Value.Trim = "NF" Or ToolTxt.Value.Trim = "NC" Or ToolTxt.Value.Trim = "MC") Then
                    'If business controls tag is not a history or has some error, for business entities rows.
                End If
                ' The same hidden-field value is stored in both OprtnDet_GrdXml and OprtnDetl.
                .Item("OprtnDet_GrdXml") = HDNOprtnDetl.Value
                .Item("BOXML") = HDNBOXML.Value
                .Item("CSHDenmDetl_GetDenMode") = DENCSHDenmDetl.GetDenMode() 'detail info for denom
                .Item("HdrCnt") = TTBCSHBusnsAct.GetHdrCnt
                .Item("TotalXML") = TTBCSHBusnsAct.GetTotalXML
                .Item("DeletedRec") = TTBCSHBusnsAct.GetDeletedRec
                .Item("AppropReq") = TTBCSHBusnsAct.ShowPending
                .Item("PendingApp") = TTBCSHBusnsAct.GetPendingApp
                .Item("ActualApp") = TTBCSHBusnsAct.GetActualApp
                .Item("BusnColumns") = TTBCSHBusnsAct.BusnColumns
                .Item("BusnHdnColumns") = TTBCSHBusnsAct.BusnHdnColumns
                .Item("GetGridRowsCnt") = TTBCSHBusnsAct.GetGridRowsCnt
                .Item("OprtnDetl") = HDNOprtnDetl.Value
                .Item("OprtnName") = HDNOprtnName.Value
                .Item("OprBrID") = HDNOprBrID.Value
                .Item("TxnSrc") = HDNTxnSrc.Value
                .Item("OprTag") = HDNOprTag.Value
                .Item("CusID") = HdnCusID.Value
                .Item("IsDenmReq") = HdnIsDenmReq.Value
            End With

            '-----Control Definition-----
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                objCtl = dsFlds.Tables("TBLCONTROLDEF").NewRow() 				'add 1 row to the control definition table
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(objCtl)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value
                .Item("URL") = HDN_URL.Value
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value
                .Item("DisableAll") = HDNDisableAll.Value
            End With

            'Table to maintain OM Specific Tasks 
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                objRowOMTask = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(objRowOMTask)
            End If
            ' The single TBLOMTASK row is guaranteed to exist before ProcClearOMTaskDS runs on
            ' the dataset.
            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function

End Class
