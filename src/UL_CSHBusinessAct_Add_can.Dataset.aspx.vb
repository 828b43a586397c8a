' Builds a four-table DataSet of one row each for the cashier business-activity page, fills it
' from the page's controls, and sends it as XML to objOMan to fetch or delete records.
' FnInitDataset defines the tables and must run before FnAssignToDataset, which looks the tables
' up by name but only adds missing rows. Each fetch or delete function follows the same order:
' assign control values, stamp evDateTime, serialize dsFlds with objXmlMsg, call objOMan, load
' element 1 of the reply back into dsFlds, return element 0, then run FnExecuteTask(False).
' dsFlds, objOMan, objXmlMsg, ColnEntVar and the message strings are class-level state shared by
' these steps.
Imports System.Data
Imports System.EventArgs
Imports System.Object

Imports System.Web.UI
Imports System.Web.UI.Page

Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.clsTTCommon

Imports WELNONO.CASHIERS.OM

Partial Public Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

    '<---------------------- Function For Initializing Dataset Variables ---------------------->
    Function FnInitDataset()

        ' DtRow and DtCol are reused for each of the four tables in turn.
        Dim DtRow As DataRow
        Dim DtCol As DataColumnCollection

        Try
            ' A new DataSet replaces any earlier dsFlds, so calling this again discards every
            ' value assigned before.
            dsFlds = New DataSet
            ''--------Comp Header---------
            dsFlds.DataSetName = "DETAIL"

            ' The empty row is added before any columns exist; each column added afterwards gives
            ' that row DBNull until FnAssignToDataset sets a value.
            dsFlds.Tables.Add("CSH_tInstLdgrHdr")
            DtRow = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow
            dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(DtRow)
            DtCol = dsFlds.Tables("CSH_tInstLdgrHdr").Columns

            With DtCol
                .Add("CVType", Type.GetType("System.String"))
                .Add("BusnDt", Type.GetType("System.String"))
                .Add("CshrID", Type.GetType("System.String"))
                ' InsGrpID is the only non-string header column; it receives
                ' TTNInsGrpID.NumericValue.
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

            ''--------Control Filds-------
            dsFlds.Tables.Add("TBLCONTROL")
            DtRow = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(DtRow)
            DtCol = dsFlds.Tables("TBLCONTROL").Columns
            With DtCol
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
                ' OprtnDet_GridRecCnt, HdrCnt and GetGridRowsCnt are Int32, so the values assigned
                ' to them must convert to Int32 or the assignment throws.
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

            ''------Page Specific Control Data/Records----------
            dsFlds.Tables.Add("TBLCONTROLDEF")

            DtRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(DtRow)
            DtCol = dsFlds.Tables("TBLCONTROLDEF").Columns
            With DtCol
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With

            ' TBLOMTASK has one column per control directive (enable, visible, read-only, row
            ' hide, clear, focus); FnAssignToDataset passes it to ProcClearOMTaskDS instead of
            ' filling it from controls.
            dsFlds.Tables.Add("TBLOMTASK")
            DtRow = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(DtRow)
            DtCol = dsFlds.Tables("TBLOMTASK").Columns
            With DtCol
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With

            ' The untyped Function returns the schema XML of all four tables, which callers can
            ' keep as the structure of dsFlds.
            Return dsFlds.GetXmlSchema
        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace intact.
            Throw
        End Try
    End Function
    '<---------------------- Function For Assigning Control Values In DataTable ---------------------->
    Function FnAssignToDataset()
        Dim DRow As DataRow
        Dim dr As DataRow
        Dim drDef As DataRow
        Dim DrControl As DataRow
        Try
            ' The row guard keeps Rows(0) valid even when the table has been emptied, because
            ' every later write goes to row 0 only.
            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                dr = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(dr)
            End If

            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
                ' CBOCVType and CBOCyID must have a selected item; with none, SelectedItem is
                ' Nothing and reading Value throws.
                .Item("CVType") = Me.CBOCVType.SelectedItem.Value
                .Item("BusnDt") = Me.LBLBusnDt.Text
                .Item("CshrID") = Me.LBLCshrID.Text
                .Item("InsGrpID") = Me.TTNInsGrpID.NumericValue
                .Item("CyID") = Me.CBOCyID.SelectedItem.Value
                .Item("DBrID") = Me.DTXTBrID.Text
                .Item("BrID") = Me.TXTBrID.Text
                .Item("DOprID") = Me.DTXTOprID.Text
                .Item("OprID") = Me.TXTOprID.Text
                .Item("DAcctID") = Me.DTXTAcctID.Text
                .Item("AcctID") = Me.TXTAcctID.Text
                .Item("TokenNo") = Me.TXTTokenNum.Text
                .Item("PrdID") = Me.HDNPrdID.Value
            End With


            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                DRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(DRow)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)

                ' The checkbox state goes through FnRtnBlnValue rather than as the raw Checked
                ' Boolean, because the column is a string.
                .Item("ChkForIDH") = FnRtnBlnValue(Me.CHKChkForIDH)

                .Item("OprtnDet_TotXml") = Me.GRDOprtnDet.GetTotXml
                .Item("OprtnDet_DelRows") = Me.GRDOprtnDet.GetDelRows
                .Item("OprtnDet_GridRecCnt") = Me.GRDOprtnDet.GetRecCnt
                .Item("OprtnDet_GetRecNo") = Me.GRDOprtnDet.GetRecNo
                ' Although these denomination members are named Set..., here they are read, and
                ' their current values are copied into the control row.
                .Item("CSHDenmDetl_DenomXml") = Me.DENCSHDenmDetl.SetDenomXml
                .Item("CSHDenmDetl_DenomTot") = Me.DENCSHDenmDetl.SetDenomTot
                .Item("CSHDenmDetl_DenomResult") = Me.DENCSHDenmDetl.GetResult
                .Item("CSHDenmDetl_DenomDet") = Me.DENCSHDenmDetl.DenomDet
                ' The name differs in case from the declared CSHDenmDetl_CshXchg column;
                ' DataColumnCollection lookups fall back to a case-insensitive match, so this
                ' writes to that same column.
                .Item("CSHDenmDetl_CshXChg") = Me.DENCSHDenmDetl.CshXchg

                ' The BO columns and DENCtrl are blanked on every call so that values from an
                ' earlier round trip are never sent again.
                .Item("BOGrdXML") = ""
                .Item("BOTotXML") = ""
                .Item("BOGrdCols") = ""
                .Item("BODynCtrlXML") = ""
                .Item("BODynXML") = ""
                .Item("BODataSrc") = ""

                .Item("DENCtrl") = ""
                If Not (TTBCSHBusnsAct.GetXML = "") And (ToolTxt.Value.Trim() = "C" Or ToolTxt.Value.Trim() = "NF" Or ToolTxt.Value.Trim() = "NC" Or ToolTxt.Value.Trim() = "MC") Then
                End If

                ' OprtnDet_GrdXml and OprtnDetl both take HDNOprtnDetl.Value, so the two columns
                ' always carry the same text.
                .Item("OprtnDet_GrdXml") = Me.HDNOprtnDetl.Value
                .Item("BOXML") = Me.HDNBOXML.Value

                .Item("CSHDenmDetl_GetDenMode") = Me.DENCSHDenmDetl.GetDenMode

                ' Grid state from TTBCSHBusnsAct: header count, totals, deleted records and
                ' approval flags; AppropReq takes ShowPending.
                .Item("HdrCnt") = Me.TTBCSHBusnsAct.GetHdrCnt
                .Item("TotalXML") = Me.TTBCSHBusnsAct.GetTotalXML
                .Item("DeletedRec") = Me.TTBCSHBusnsAct.GetDeletedRec
                .Item("AppropReq") = Me.TTBCSHBusnsAct.ShowPending
                .Item("PendingApp") = Me.TTBCSHBusnsAct.GetPendingApp
                .Item("ActualApp") = Me.TTBCSHBusnsAct.GetActualApp

                .Item("BusnColumns") = Me.TTBCSHBusnsAct.BusnColumns
                .Item("BusnHdnColumns") = Me.TTBCSHBusnsAct.BusnHdnColumns
                .Item("GetGridRowsCnt") = Me.TTBCSHBusnsAct.GetGridRowsCnt
                .Item("OprtnDetl") = Me.HDNOprtnDetl.Value
                .Item("OprtnName") = Me.HDNOprtnName.Value
                .Item("OprBrID") = Me.HDNOprBrID.Value
                .Item("TxnSrc") = Me.HDNTxnSrc.Value
                .Item("OprTag") = Me.HDNOprTag.Value
                .Item("CusID") = Me.HdnCusID.Value
                .Item("IsDenmReq") = Me.HdnIsDenmReq.Value
            End With


            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drDef)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ' TBLCONTROLDEF carries hidden-field values for the page's key, URL, toolbar
                ' change and disable-all state.
                .Item("HDU_PK_ID") = Me.HDN_HDU_PK_ID.Value
                .Item("URL") = Me.HDN_URL.Value
                .Item("DynTlBrChange") = Me.HdnDynTlBrChange.Value
                .Item("DisableAll") = Me.HDNDisableAll.Value
            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                DrControl = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(DrControl)
            End If
            ' ProcClearOMTaskDS receives the whole dataset only after a TBLOMTASK row is known to
            ' exist.
            ProcClearOMTaskDS(dsFlds)

        Catch ex As Exception
            Throw
        End Try

    End Function

    '<----------------- Variable Declaration -----------------


    Function FnGetUnauthorised() As String
        Dim arrString() As String
        Try
            ' Control values are copied in first so the request reflects what is on the page now.
            Call FnAssignToDataset()
            ' evDateTime is the date in Global_asax.DateFormat, two spaces, then
            ' TimeOfDay.ToString, e.g. a date followed by "  14:05:09.1234567".
            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString, False)
            ' FuncSetXMLString turns ColnEntVar and dsFlds into the request XML; FnFetchFrmDB
            ' returns a string array whose element 1 is reply XML and element 0 is the value
            ' handed back to the caller.
            arrString = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            ' The reply is loaded back into dsFlds, so later reads see server values; error text
            ' goes to StrRtnErrMsg.
            Call objXmlMsg.FuncGetXMLString(arrString(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetUnauthorised = arrString(0)
            ' FnExecuteTask runs only after dsFlds has been refilled, so it acts on the returned
            ' values.
            Call FnExecuteTask(False)


        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same steps, in the same order, as FnGetUnauthorised; a change to that order should be made
    ''' in all the fetch functions alike.
    ''' </summary>
    Function FnGetHistoryValues() As String
        Dim arrString() As String
        Try
            Call FnAssignToDataset()
            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString, False)
            arrString = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            Call objXmlMsg.FuncGetXMLString(arrString(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            ' Element 0 of the reply becomes the return value, as in the other fetch functions.
            FnGetHistoryValues = arrString(0)
            Call FnExecuteTask(False)


        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same sequence again, returning element 0 of the FnFetchFrmDB reply after dsFlds is refilled.
    ''' </summary>
    Function FnGetDraftValues() As String
        Dim arrString() As String
        Try
            Call FnAssignToDataset()
            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString, False)
            arrString = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            Call objXmlMsg.FuncGetXMLString(arrString(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetDraftValues = arrString(0)
            Call FnExecuteTask(False)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Public, unlike the fetch functions; it uses FnDeleteFrmDB, which takes no override flag.
    ''' </summary>
    Public Function FnDeleteValues() As String
        Dim arrString() As String
        Try
            Call FnAssignToDataset()
            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString, False)
            ' The request XML is built exactly as for a fetch, so the delete sees the same dataset
            ' contents the page would send.
            arrString = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            ' The delete reply is loaded into dsFlds just as a fetch reply is, before element 0 is
            ' returned.
            Call objXmlMsg.FuncGetXMLString(arrString(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnDeleteValues = arrString(0)
            ' FnExecuteTask(False) follows the delete too, so control directives from the reply
            ' are applied.
            Call FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

End Class
