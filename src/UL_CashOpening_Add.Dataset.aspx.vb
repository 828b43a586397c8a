' Moves the state of a cash-opening entry form between its web controls and the DataSet field
' dsFlds, which keeps exactly one row in each of four tables: form and child-control state, the
' ledger header keys, a primary-key holder, and a per-control task table. FnInitDataset builds the
' tables, FnAssignToDataset copies controls into row 0 of each, FnRetriveFromDs copies row 0 back
' into the controls, and FnClearDataset blanks them, all using the same column names, so a column
' added in one place must be added in all four. The enable, clear and focus functions switch the
' form between editing the key fields (cashier, currency, group) and the remaining fields, with
' FnShowNonKeyFlds calling them in matching pairs. FnLoadBsnsOptns passes the chosen keys to
' TTBCSHOpening before asking it to build its controls and grid.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports WELNONO.QUAMELIXDBCSHTrans
Imports WELNONO.EXD32CSH
Imports WELNONO.EXD32CSH.QUAMELIXWCSHOpening
Imports WELNONO.EXD32CSH.QUAMELIXTTBCSHOpening
Imports System.Web.UI.HtmlControls
Imports WELNONO.TTBase

Partial Public Class UL_CashOpening_Add

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Replaces dsFlds with a new set, so any values held in the old one are lost. Each table gets
    ''' its single row before its columns are added; ADO.NET extends existing rows with each new
    ''' column, leaving those cells DBNull until FnAssignToDataset or FnClearDataset writes them,
    ''' which is why FnRetriveFromDs reads every cell through FnChkDBNull.
    ''' </summary>
    Function FnInitDataset()
        Try
            dsFlds = New DataSet()
            Dim dtrowsadd As DataRow
            Dim dtcolsadd As DataColumnCollection
            ' If the set is written out as XML, DataSetName becomes the root element name.
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")
            dtrowsadd = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(dtrowsadd)
            dtcolsadd = dsFlds.Tables("TBLCONTROL").Columns
            With dtcolsadd
                .Add("ChkForIDH", Type.GetType("System.String"))
                .Add("CshrID", Type.GetType("System.String"))
                ' The five CSHDenmDetl_ columns hold the state of the DENCSHDenmDetl control, and
                ' the columns from BOXML to GetGridRowsCnt hold the state of TTBCSHOpening, so
                ' both can be rebuilt from this row.
                .Add("CSHDenmDetl_DenomXml", System.Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomTot", System.Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomResult", System.Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomDet", System.Type.GetType("System.String"))
                .Add("CSHDenmDetl_GetDenMode", System.Type.GetType("System.String"))
                .Add("BOXML", System.Type.GetType("System.String"))
                ' HdrCnt and GetGridRowsCnt are Int32, unlike the string columns around them;
                ' FnClearDataset must write 0 to them, because assigning "" to an Int32 column
                ' fails conversion.
                .Add("HdrCnt", System.Type.GetType("System.Int32"))
                .Add("TotalXML", System.Type.GetType("System.String"))
                .Add("DeletedRec", System.Type.GetType("System.String"))
                .Add("AppropReq", System.Type.GetType("System.String"))
                .Add("PendingApp", System.Type.GetType("System.String"))
                .Add("ActualApp", System.Type.GetType("System.String"))
                .Add("BusnColumns", System.Type.GetType("System.String"))
                .Add("BusnHdnColumns", System.Type.GetType("System.String"))
                .Add("GetGridRowsCnt", System.Type.GetType("System.Int32"))
                .Add("OprtnName", System.Type.GetType("System.String"))
                .Add("OprBrID", System.Type.GetType("System.String"))
                .Add("Login", System.Type.GetType("System.String"))
                .Add("TxnSrc", System.Type.GetType("System.String"))
                .Add("IsDenmReq", System.Type.GetType("System.String"))
            End With

            ' Header row of the entry; CshrID, CyID and InsGrpID are the key fields that
            ' FnEnableKeyCtls toggles together.
            dsFlds.Tables.Add("CSH_tInstLdgrHdr")
            dtrowsadd = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow()
            dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(dtrowsadd)
            dtcolsadd = dsFlds.Tables("CSH_tInstLdgrHdr").Columns
            With dtcolsadd
                .Add("CshrID", Type.GetType("System.String"))
                .Add("BusnDt", Type.GetType("System.String"))
                .Add("CyID", Type.GetType("System.String"))
                ' InsGrpID is a Double. It is filled from TTNInsGrpID.NumericValue and cleared
                ' with 0 rather than "".
                .Add("InsGrpID", Type.GetType("System.Double"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLCONTROLDEF")
            dtrowsadd = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dtrowsadd)
            dtcolsadd = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dtcolsadd
                ' The only column is HDU_PK_ID, copied to and from the hidden field HDN_HDU_PK_ID.
                .Add("HDU_PK_ID", Type.GetType("System.String"))
            End With

            ' This file only ensures the task table has a row. Its flag columns are filled and
            ' applied by ProcClearOMTaskDS and FnGetOMTaskGroup, which receive the whole set.
            dsFlds.Tables.Add("TBLOMTASK")
            dtrowsadd = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(dtrowsadd)
            dtcolsadd = dsFlds.Tables("TBLOMTASK").Columns
            With dtcolsadd
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With

        Catch Ex As Exception
            ' Rethrows the caught exception unchanged with its stack trace, so callers see the
            ' original failure; the same pattern is used in every function below.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Copies the current control values into row 0 of each table, the reverse of FnRetriveFromDs.
    ''' Each Rows.Count guard adds a row when a table is empty, so the Rows(0) access after it never
    ''' fails on an empty table.
    ''' </summary>
    Function FnAssignToDataset()
        Try
            Dim rowCurrent As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                rowCurrent = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rowCurrent)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                ' The checkbox is stored through FnRtnBlnValue in a string column and restored
                ' with FnSetBlnValue in FnRetriveFromDs.
                .Item("ChkForIDH") = FnRtnBlnValue(CHKChkForIDH)
                .Item("CshrID") = HDNCshrID.Value
                ' Whatever the Set/Get prefixes of these DENCSHDenmDetl and TTBCSHOpening members
                ' suggest, each one is read here and assigned in FnRetriveFromDs, so all of them
                ' must support both directions.
                .Item("CSHDenmDetl_DenomXml") = DENCSHDenmDetl.SetDenomXml
                .Item("CSHDenmDetl_DenomTot") = DENCSHDenmDetl.SetDenomTot
                .Item("CSHDenmDetl_DenomResult") = DENCSHDenmDetl.GetResult
                .Item("CSHDenmDetl_DenomDet") = DENCSHDenmDetl.DenomDet
                .Item("CSHDenmDetl_GetDenMode") = DENCSHDenmDetl.GetDenMode
                .Item("BOXML") = TTBCSHOpening.GetXML
                .Item("HdrCnt") = TTBCSHOpening.GetHdrCnt
                .Item("TotalXML") = TTBCSHOpening.GetTotalXML
                .Item("DeletedRec") = TTBCSHOpening.GetDeletedRec
                .Item("AppropReq") = TTBCSHOpening.ShowPending
                .Item("PendingApp") = TTBCSHOpening.GetPendingApp
                .Item("ActualApp") = TTBCSHOpening.GetActualApp
                .Item("BusnColumns") = TTBCSHOpening.BusnColumns
                .Item("BusnHdnColumns") = TTBCSHOpening.BusnHdnColumns
                .Item("GetGridRowsCnt") = TTBCSHOpening.GetGridRowsCnt
                .Item("OprtnName") = HDNOprtnName.Value
                .Item("OprBrID") = HDNOprBrID.Value
                .Item("Login") = HDNLogin.Value
                .Item("TxnSrc") = HDNTxnSrc.Value
                .Item("IsDenmReq") = HdnIsDenmReq.Value
            End With

            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                rowCurrent = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow()
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(rowCurrent)
            End If

            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
                ' Both combos need a selected item; if SelectedItem is Nothing this line throws a
                ' NullReferenceException, which the Catch passes on to the caller.
                .Item("CshrID") = CBOCshrID.SelectedItem.Value
                .Item("BusnDt") = LBLBusnDt.Text
                .Item("CyID") = CBOCyID.SelectedItem.Value
                ' NumericValue goes into the Double column, whereas FnRetriveFromDs restores the
                ' value through TTNInsGrpID.Text.
                .Item("InsGrpID") = TTNInsGrpID.NumericValue
                .Item("BrID") = LBLBrID.Text
                .Item("AcctID") = TXTAcctID.Text
                .Item("OprID") = HDNOprID.Value
                .Item("PrdID") = HDNPrdID.Value
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                rowCurrent = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rowCurrent)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                rowCurrent = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rowCurrent)
            End If
            ' The task table is reset only after its row has been ensured.
            ProcClearOMTaskDS(dsFlds)

        Catch Ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Restores every control from row 0 of each table, using the same column names as
    ''' FnAssignToDataset. It first fills the status-bar texts from FnRtnColValue, then adds an
    ''' empty row to any table that has none, so restoring from an empty table resets the controls
    ''' rather than failing.
    ''' </summary>
    Function FnRetriveFromDs()
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            Dim Row As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Row = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(Row)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                ' FnChkDBNull is given the expected type of each cell so that DBNull cells, left
                ' over from FnInitDataset, reach the controls as usable values.
                FnSetBlnValue(CHKChkForIDH, FnChkDBNull(.Item("ChkForIDH"), "String"))
                HDNCshrID.Value = (FnChkDBNull(.Item("CshrID"), "String"))
                DENCSHDenmDetl.SetDenomXml = (FnChkDBNull(.Item("CSHDenmDetl_DenomXml"), "String"))
                DENCSHDenmDetl.SetDenomTot = (FnChkDBNull(.Item("CSHDenmDetl_DenomTot"), "String"))
                DENCSHDenmDetl.GetResult = (FnChkDBNull(.Item("CSHDenmDetl_DenomResult"), "String"))
                DENCSHDenmDetl.DenomDet = (FnChkDBNull(.Item("CSHDenmDetl_DenomDet"), "String"))
                DENCSHDenmDetl.GetDenMode = (FnChkDBNull(.Item("CSHDenmDetl_GetDenMode"), "String"))
                TTBCSHOpening.GetXML = (FnChkDBNull(.Item("BOXML"), "String"))
                ' The two Int32 columns are read with "Int32" so the grid's count properties get
                ' numbers rather than strings.
                TTBCSHOpening.GetHdrCnt = (FnChkDBNull(.Item("HdrCnt"), "Int32"))
                TTBCSHOpening.GetTotalXML = (FnChkDBNull(.Item("TotalXML"), "String"))
                TTBCSHOpening.GetDeletedRec = (FnChkDBNull(.Item("DeletedRec"), "String"))
                TTBCSHOpening.ShowPending = (FnChkDBNull(.Item("AppropReq"), "String"))
                TTBCSHOpening.GetPendingApp = (FnChkDBNull(.Item("PendingApp"), "String"))
                TTBCSHOpening.GetActualApp = (FnChkDBNull(.Item("ActualApp"), "String"))
                TTBCSHOpening.BusnColumns = (FnChkDBNull(.Item("BusnColumns"), "String"))
                TTBCSHOpening.BusnHdnColumns = (FnChkDBNull(.Item("BusnHdnColumns"), "String"))
                TTBCSHOpening.GetGridRowsCnt = (FnChkDBNull(.Item("GetGridRowsCnt"), "Int32"))
                HDNOprtnName.Value = (FnChkDBNull(.Item("OprtnName"), "String"))
                HDNOprBrID.Value = (FnChkDBNull(.Item("OprBrID"), "String"))
                HDNLogin.Value = (FnChkDBNull(.Item("Login"), "String"))
                HDNTxnSrc.Value = (FnChkDBNull(.Item("TxnSrc"), "String"))
                HdnIsDenmReq.Value = (FnChkDBNull(.Item("IsDenmReq"), "String"))
            End With

            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                Row = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow()
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(Row)
            End If
            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
                ' The selection is cleared first so that only the stored value ends up selected.
                CBOCshrID.ClearSelection()
                ' FindByValue returns Nothing when no item has the stored value, for example when
                ' CshrID is "" after FnClearDataset, and setting Selected on Nothing throws a
                ' NullReferenceException; the same holds for CBOCyID below.
                CBOCshrID.Items.FindByValue(FnChkDBNull(.Item("CshrID"), "String")).Selected = True
                LBLBusnDt.Text = (FnChkDBNull(.Item("BusnDt"), "String"))
                CBOCyID.ClearSelection()
                CBOCyID.Items.FindByValue(FnChkDBNull(.Item("CyID"), "String")).Selected = True
                ' The Double is written back through Text, while FnAssignToDataset reads
                ' NumericValue.
                TTNInsGrpID.Text = (FnChkDBNull(.Item("InsGrpID"), "Double"))
                LBLBrID.Text = (FnChkDBNull(.Item("BrID"), "String"))
                TXTAcctID.Text = (FnChkDBNull(.Item("AcctID"), "String"))
                HDNOprID.Value = (FnChkDBNull(.Item("OprID"), "String"))
                HDNPrdID.Value = (FnChkDBNull(.Item("PrdID"), "String"))
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Row = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(Row)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = (FnChkDBNull(.Item("HDU_PK_ID"), "String"))
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Row = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(Row)
            End If
            ' Hands the whole set to FnGetOMTaskGroup after the task table's row has been ensured.
            FnGetOMTaskGroup(dsFlds)
        Catch Ex As Exception
            Throw
        End Try
    End Function
    Function FnClearParentFrmCtls()
        Try

        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Clears the non-key values. In tool mode "N" (compared after trimming, so " N" also counts)
    ''' the TTBCSHOpening grid keeps its contents, while the denomination control is always cleared.
    ''' </summary>
    Function FnClearCtls()
        Try
            HDNCshrID.Value = ""
            DENCSHDenmDetl.Clear()
            If ToolTxt.Value.Trim() <> "N" Then
                TTBCSHOpening.Clear()
            End If
            HDNLogin.Value = ""
            HDNTxnSrc.Value = ""
            HDN_HDU_PK_ID.Value = ""
        Catch Ex As Exception
            Throw
        End Try
    End Function
    Function FnClearParentFrmKeyCtls()
        Try

        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Resets only the checkbox, the cashier selection and the group number; CBOCyID keeps its
    ''' selection and LBLBusnDt its text.
    ''' </summary>
    Function FnClearKeyCtls()
        Try
            FnSetBlnValue(CHKChkForIDH, False)
            CBOCshrID.ClearSelection()
            TTNInsGrpID.Text = ""
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Both branches do the same thing: focus moves to TXTAcctID only when it is enabled, and
    ''' otherwise focus is left unchanged.
    ''' </summary>
    Function FnFocusToFirstCtl()
        Try
            If IsChildPage Then
                If TXTAcctID.Enabled Then
                    SetFocus("TXTAcctID")
                End If
            Else
                If TXTAcctID.Enabled Then
                    SetFocus("TXTAcctID")
                End If
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function
    Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        Try

        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns the non-key controls on or off together. In tool modes "U", "H" and "V" the grid is
    ''' forced on whatever Enabled is. For example, with ToolTxt "U" and Enabled False,
    ''' TTBCSHOpening is disabled but EnableGrid is still True.
    ''' </summary>
    Function FnEnableCtls(ByVal Enabled As Boolean)
        Try
            LBLBrID.Enabled = Enabled
            TXTAcctID.Enabled = Enabled
            DENCSHDenmDetl.Enabled = Enabled
            TTBCSHOpening.Enabled = Enabled
            If ToolTxt.Value.Trim() = "U" Or ToolTxt.Value.Trim() = "H" Or ToolTxt.Value.Trim() = "V" Then
                TTBCSHOpening.EnableGrid = True
            Else
                TTBCSHOpening.EnableGrid = Enabled
            End If

        Catch Ex As Exception
            Throw
        End Try
    End Function
    Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)
        Try

        Catch Ex As Exception
            Throw
        End Try
    End Function
    Function FnEnableBtnCtls(ByVal Enabled As Boolean)
        Try

        Catch Ex As Exception
            Throw

        End Try
    End Function
    Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean)
        Try

        Catch Ex As Exception
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Key controls are always switched together, and FnShowNonKeyFlds passes them the opposite
    ''' flag to FnEnableCtls.
    ''' </summary>
    Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        Try
            CHKChkForIDH.Enabled = Enabled
            CBOCshrID.Enabled = Enabled
            LBLBusnDt.Enabled = Enabled
            CBOCyID.Enabled = Enabled
            TTNInsGrpID.Enabled = Enabled
        Catch Ex As Exception
            Throw

        End Try
    End Function
    Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        Try

        Catch Ex As Exception
            Throw

        End Try
    End Function
    ''' <summary>
    ''' TTFTTNInsGrpID's disabled state follows the key controls, and its CSS class is swapped
    ''' between find and finddisabled so that it looks the same way it behaves.
    ''' </summary>
    Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        Try
            TTFTTNInsGrpID.Disabled = Not Enabled
            TTFTTNInsGrpID.Attributes.Remove("Class")
            If Enabled Then
                TTFTTNInsGrpID.Attributes.Add("Class", "find")
            Else
                TTFTTNInsGrpID.Attributes.Add("Class", "finddisabled")
            End If


        Catch Ex As Exception
            Throw
        End Try
    End Function
    Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)
        Try

        Catch Ex As Exception
            Throw

        End Try
    End Function
    Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try

        Catch Ex As Exception
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Only the SetXml=True branch does anything: it copies one cell of row 0 into Hdnxml. The
    ''' table must exist with at least one row, and the cell must not be DBNull, or the assignment
    ''' throws.
    ''' </summary>
    Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Blanks every cell instead of removing rows, so row 0 still exists for the readers. The Int32
    ''' and Double columns get 0, because "" cannot be converted to those types.
    ''' </summary>
    Function FnClearDataset()
        Try
            Dim rowCurrent As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                rowCurrent = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rowCurrent)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("ChkForIDH") = ""
                .Item("CshrID") = ""
                .Item("CSHDenmDetl_DenomXml") = ""
                .Item("CSHDenmDetl_DenomTot") = ""
                .Item("CSHDenmDetl_DenomResult") = ""
                .Item("CSHDenmDetl_DenomDet") = ""
                .Item("CSHDenmDetl_GetDenMode") = ""
                .Item("BOXML") = ""
                .Item("HdrCnt") = 0
                .Item("TotalXML") = ""
                .Item("DeletedRec") = ""
                .Item("AppropReq") = ""
                .Item("PendingApp") = ""
                .Item("ActualApp") = ""
                .Item("BusnColumns") = ""
                .Item("BusnHdnColumns") = ""
                .Item("GetGridRowsCnt") = 0
                .Item("OprtnName") = ""
                .Item("OprBrID") = ""
                .Item("Login") = ""
                .Item("TxnSrc") = ""
                .Item("IsDenmReq") = ""
            End With
            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                rowCurrent = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow()
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(rowCurrent)
            End If
            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
                .Item("CshrID") = ""
                .Item("BusnDt") = ""
                .Item("CyID") = ""
                .Item("InsGrpID") = 0
                .Item("BrID") = ""
                .Item("AcctID") = ""
                .Item("OprID") = ""
                .Item("PrdID") = ""
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                rowCurrent = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rowCurrent)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                rowCurrent = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rowCurrent)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Switches the form between key mode and non-key mode. With ShwNonKeyflds True, FnEnableCtls
    ''' and FnEnableSubCtls get True and the key functions get False; with False it is the reverse.
    ''' On a child page all four parent-form functions get False, whatever the flag.
    ''' </summary>
    Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)
        Try
            If IsChildPage Then
                FnEnableParentFrmCtls(False)
                FnEnableParentFrmSubCtls(False)
                FnEnableParentFrmKeyCtls(False)
                FnEnableParentFrmSubKeyCtls(False)
            Else
                FnEnableParentFrmCtls(ShwNonKeyflds)
                FnEnableParentFrmSubCtls(ShwNonKeyflds)
                FnEnableParentFrmKeyCtls(Not ShwNonKeyflds)
                FnEnableParentFrmSubKeyCtls(Not ShwNonKeyflds)
            End If
            FnEnableCtls(ShwNonKeyflds)
            FnEnableSubCtls(ShwNonKeyflds)
            FnEnableKeyCtls(Not ShwNonKeyflds)
            FnEnableSubKeyCtls(Not ShwNonKeyflds)
            ' When IsSetFocus is True, focus follows the mode: TXTAcctID in non-key mode,
            ' CBOCshrID in key mode, and each only if that control is enabled.
            If IsSetFocus Then
                If ShwNonKeyflds Then
                    FnFocusToFirstCtl()
                Else
                    FnFocusToFirstKCtl()
                End If
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' As in FnFocusToFirstCtl, both branches are the same and focus moves only if CBOCshrID is
    ''' enabled.
    ''' </summary>
    Function FnFocusToFirstKCtl()
        Try
            If IsChildPage Then
                If CBOCshrID.Enabled Then
                    SetFocus("CBOCshrID")
                End If
            Else
                If CBOCshrID.Enabled Then
                    SetFocus("CBOCshrID")
                End If
            End If

        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Passes the chosen currency, operation, account, product and branch to TTBCSHOpening,
    ''' together with the business date and operating branch from session and the menu and screen
    ''' IDs taken as parts 1 and 2 of HdnPageQryStrVal. It needs a currency to be selected.
    ''' </summary>
    Function FnLoadBsnsOptns()
        Try
            With TTBCSHOpening
                .Currency = CBOCyID.SelectedItem.Value
                .Operation = HDNOprID.Value
                .GetAcctID = TXTAcctID.Text
                .GetPrdID = HDNPrdID.Value
                .BrID = LBLBrID.Text
                .GetBusnsDt = Session("evBusnsDt")
                .GetOprBrID = Session("evBrID")
                .GetMnuID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
                .ScreenID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
                ' FnCreateCtrls and FnBuildGrdProp run after all the properties are set, so the
                ' controls and grid are built from the values above.
                .FnCreateCtrls()
                .FnBuildGrdProp()
            End With

        Catch Ex As Exception
            Throw
        End Try
    End Function

 End Class
