Imports System.Web
Imports System.Web.Services
Imports System.Xml
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports NormeNia.CommonClasses

Partial Public Class UL_CashClosure_Add
    Inherits System.Web.UI.Page

#Region "ADD Mode"
    '/// Function that creates structure for the tables used in this screen.
    '/// First table would be the header table
    '/// All the control names in the screen would be added as columns in the respective table.
    Function FnInitDataset()
        ' Builds four tables, each holding exactly one row. Only row 0 is ever read or written.
        ' Every column name here must match the names used in FnAssignToDataset, FnRetriveFromDs
        ' and FnClearDataset, because an unknown column name passed to Item raises an error.
        Try
            dsFlds = New DataSet
            Dim dtFlds As DataTable
            Dim drFlds As DataRow
            Dim dcFlds As DataColumnCollection
            'Table 1
            dsFlds.DataSetName = "DETAIL"
            ' The row is added before its columns, so every column added after it starts as DBNull
            ' in that row. Until FnAssignToDataset runs, every field reads as DBNull, which is why
            ' FnRetriveFromDs passes each value through FnChkDBNull.
            dsFlds.Tables.Add("TBLCONTROL")
            drFlds = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(drFlds)
            dcFlds = dsFlds.Tables("TBLCONTROL").Columns
            With dcFlds
                .Add("ChkForIDH", System.Type.GetType("System.String"))
                .Add("CshrID", System.Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomXml", System.Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomTot", System.Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomResult", System.Type.GetType("System.String"))
                .Add("CSHDenmDetl_DenomDet", System.Type.GetType("System.String"))
                .Add("CSHDenmDetl_GetDenMode", System.Type.GetType("System.String"))
                .Add("BOXML", System.Type.GetType("System.String"))
                ' HdrCnt and GetGridRowsCnt are the only Int32 columns, and InsGrpID in the next
                ' table is the only Double. Everything else is stored as a string.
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
            'Table 2
            dsFlds.Tables.Add("CSH_tInstLdgrHdr")
            drFlds = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow
            dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(drFlds)
            dcFlds = dsFlds.Tables("CSH_tInstLdgrHdr").Columns
            With dcFlds
                .Add("CshrID", System.Type.GetType("System.String"))
                .Add("BusnDt", System.Type.GetType("System.String"))
                .Add("CyID", System.Type.GetType("System.String"))
                .Add("InsGrpID", System.Type.GetType("System.Double"))
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("AcctID", System.Type.GetType("System.String"))
                .Add("OprID", System.Type.GetType("System.String"))
                .Add("PrdID", System.Type.GetType("System.String"))
            End With
            'Table 3
            dsFlds.Tables.Add("TBLCONTROLDEF")
            drFlds = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drFlds)
            dcFlds = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dcFlds
                .Add("HDU_PK_ID", System.Type.GetType("System.String"))
            End With
            'Table 4
            dsFlds.Tables.Add("TBLOMTASK")
            drFlds = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(drFlds)
            dcFlds = dsFlds.Tables("TBLOMTASK").Columns
            With dcFlds
                .Add("CTLID", System.Type.GetType("System.String"))
                .Add("ENABLE", System.Type.GetType("System.String"))
                .Add("VISIBLE", System.Type.GetType("System.String"))
                .Add("READONLY", System.Type.GetType("System.String"))
                .Add("ROWHIDE", System.Type.GetType("System.String"))
                .Add("CLEARCTL", System.Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", System.Type.GetType("System.String"))
            End With
        Catch ex As Exception
            ' Throw with no argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Function
    'Assigns values in the screen to the respective datatable columns
    Function FnAssignToDataset()
        Try
            Dim dtFlds0, dtFlds1, dtFlds2, dtFlds3, dtFlds4 As DataRow

            ' This guard recreates row 0 if the table has been emptied since FnInitDataset, so the
            ' With block below always has a row to write to.
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dtFlds0 = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dtFlds0)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)

                .Item("ChkForIDH") = FnRtnBlnValue(CHKChkForIDH)
                .Item("CshrID") = HDNCshrID.Value
                ' Each control property copied here is written back under the same column in
                ' FnRetriveFromDs. A new field needs a column in FnInitDataset and a matching line
                ' here, in FnRetriveFromDs and in FnClearDataset.
                .Item("CSHDenmDetl_DenomXml") = DENCSHDenmDetl.SetDenomXml
                .Item("CSHDenmDetl_DenomTot") = DENCSHDenmDetl.SetDenomTot
                .Item("CSHDenmDetl_DenomResult") = DENCSHDenmDetl.GetResult
                .Item("CSHDenmDetl_DenomDet") = DENCSHDenmDetl.DenomDet
                .Item("CSHDenmDetl_GetDenMode") = DENCSHDenmDetl.GetDenMode
                .Item("BOXML") = TTBCSHClosure.GetXML
                .Item("HdrCnt") = TTBCSHClosure.GetHdrCnt
                .Item("TotalXML") = TTBCSHClosure.GetTotalXML
                .Item("DeletedRec") = TTBCSHClosure.GetDeletedRec
                .Item("AppropReq") = TTBCSHClosure.ShowPending
                .Item("PendingApp") = TTBCSHClosure.GetPendingApp
                .Item("ActualApp") = TTBCSHClosure.GetActualApp
                .Item("BusnColumns") = TTBCSHClosure.BusnColumns
                .Item("BusnHdnColumns") = TTBCSHClosure.BusnHdnColumns
                .Item("GetGridRowsCnt") = TTBCSHClosure.GetGridRowsCnt
                .Item("OprtnName") = HDNOprtnName.Value
                .Item("OprBrID") = HDNOprBrID.Value
                .Item("Login") = HDNLogin.Value
                .Item("TxnSrc") = HDNTxnSrc.Value
                .Item("IsDenmReq") = HdnIsDenmReq.Value
            End With

            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                dtFlds1 = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(dtFlds1)
            End If

            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)

                ' SelectedItem is Nothing when the list has no selection, so a cashier must be
                ' selected before this runs. The currency list below has the same requirement.
                .Item("CshrID") = CBOCshrID.SelectedItem.Value
                .Item("BusnDt") = LBLBusnDt.Text
                .Item("CyID") = CBOCyID.SelectedItem.Value
                .Item("InsGrpID") = TTNInsGrpID.NumericValue
                .Item("BrID") = LBLBrID.Text
                .Item("AcctID") = TXTAcctID.Text
                .Item("OprID") = HDNOprID.Value
                .Item("PrdID") = HDNPrdID.Value
            End With

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dtFlds3 = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dtFlds3)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value
            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dtFlds4 = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dtFlds4)
            End If
            ' The TBLOMTASK row is only ensured here. Its contents are handed to ProcClearOMTaskDS
            ' rather than copied from controls.
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
    '/// Function that assigns the values to the control that is being passed as argument from the controls.
    '/// Populates the screen with values from the datatable.
    Function FnRetriveFromDs()
        Try
            ' The status labels are filled through FnRtnColValue, not from dsFlds, so they are not
            ' restored from the data set.
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            Dim dtFlds0, dtFlds1, dtFlds2, dtFds3, dtFds4 As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dtFlds0 = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dtFlds0)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)

                FnSetBlnValue(CHKChkForIDH, FnChkDBNull(.Item("ChkForIDH"), "String"))
                HDNCshrID.Value = FnChkDBNull(.Item("CshrID"), "String")
                DENCSHDenmDetl.SetDenomXml = FnChkDBNull(.Item("CSHDenmDetl_DenomXml"), "String")
                DENCSHDenmDetl.SetDenomTot = FnChkDBNull(.Item("CSHDenmDetl_DenomTot"), "String")
                DENCSHDenmDetl.GetResult = FnChkDBNull(.Item("CSHDenmDetl_DenomResult"), "String")
                DENCSHDenmDetl.DenomDet = FnChkDBNull(.Item("CSHDenmDetl_DenomDet"), "String")
                DENCSHDenmDetl.GetDenMode = FnChkDBNull(.Item("CSHDenmDetl_GetDenMode"), "String")
                TTBCSHClosure.GetXML = FnChkDBNull(.Item("BOXML"), "String")
                TTBCSHClosure.GetHdrCnt = FnChkDBNull(.Item("HdrCnt"), "Int32")
                TTBCSHClosure.GetTotalXML = FnChkDBNull(.Item("TotalXML"), "String")
                TTBCSHClosure.GetDeletedRec = FnChkDBNull(.Item("DeletedRec"), "String")
                TTBCSHClosure.ShowPending = FnChkDBNull(.Item("AppropReq"), "String")
                TTBCSHClosure.GetPendingApp = FnChkDBNull(.Item("PendingApp"), "String")
                TTBCSHClosure.GetActualApp = FnChkDBNull(.Item("ActualApp"), "String")
                TTBCSHClosure.BusnColumns = FnChkDBNull(.Item("BusnColumns"), "String")
                TTBCSHClosure.BusnHdnColumns = FnChkDBNull(.Item("BusnHdnColumns"), "String")
                TTBCSHClosure.GetGridRowsCnt = FnChkDBNull(.Item("GetGridRowsCnt"), "Int32")
                HDNOprtnName.Value = FnChkDBNull(.Item("OprtnName"), "String")
                HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")
                HDNLogin.Value = FnChkDBNull(.Item("Login"), "String")
                HDNTxnSrc.Value = FnChkDBNull(.Item("TxnSrc"), "String")
                HdnIsDenmReq.Value = FnChkDBNull(.Item("IsDenmReq"), "String")
            End With

            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                dtFlds1 = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(dtFlds1)
            End If

            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)

                CBOCshrID.ClearSelection()
                ' ClearSelection must run first, because a DropDownList raises an error on render
                ' when more than one item has Selected set. The stored CshrID must also match a
                ' list item, since FindByValue returns Nothing when nothing matches and setting
                ' Selected on it throws.
                CBOCshrID.Items.FindByValue(FnChkDBNull(.Item("CshrID"), "String")).Selected = True
                LBLBusnDt.Text = FnChkDBNull(.Item("BusnDt"), "String")
                CBOCyID.ClearSelection()
                ' Same rule as the cashier list: clear the old selection first, and the stored
                ' CyID must be one of the currency values in the list.
                CBOCyID.Items.FindByValue(FnChkDBNull(.Item("CyID"), "String")).Selected = True
                ' InsGrpID is a Double column but is shown as text in the control.
                TTNInsGrpID.Text = FnChkDBNull(.Item("InsGrpID"), "Double")
                LBLBrID.Text = FnChkDBNull(.Item("BrID"), "String")
                TXTAcctID.Text = FnChkDBNull(.Item("AcctID"), "String")
                HDNOprID.Value = FnChkDBNull(.Item("OprID"), "String")
                HDNPrdID.Value = FnChkDBNull(.Item("PrdID"), "String")
            End With

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dtFds3 = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dtFds3)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dtFds4 = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dtFds4)
            End If
            FnGetOMTaskGroup(dsFlds)
        Catch
            Throw
        End Try
    End Function

    '/// Clears the dataset
    Function FnClearDataset()
        Try
            Dim dtFlds0, dtFlds1, dtFlds2, dtFlds3, dtFlds4 As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dtFlds0 = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dtFlds0)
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
                dtFlds1 = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(dtFlds1)
            End If

            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)

                .Item("CshrID") = ""
                .Item("BusnDt") = ""
                .Item("CyID") = ""
                ' InsGrpID is a Double column and HdrCnt and GetGridRowsCnt are Int32 columns, so
                ' they are reset to 0. Assigning an empty string to these typed columns raises an
                ' error instead of clearing them.
                .Item("InsGrpID") = 0
                .Item("BrID") = ""
                .Item("AcctID") = ""
                .Item("OprID") = ""
                .Item("PrdID") = ""
            End With

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dtFlds3 = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dtFlds3)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dtFlds4 = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dtFlds4)
            End If
            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Set/Reset Controls"
    '/// This function would clear all the enabled fields in the parent form
    Function FnClearParentFrmCtls()
        Try
        Catch
            Throw
        End Try
    End Function
    '/// This function would clear all the enabled fields in the screen
    Function FnClearCtls()
        ' Clears only the non-key values. The key fields are cleared separately in FnClearKeyCtls,
        ' and the dataset is left untouched.
        Try
            HDNCshrID.Value = ""
            DENCSHDenmDetl.Clear()
            '/// This below condition is added to check and call the TTBCSHClosure.Clear() method so that
            '/// when Add btn is clicked from the TTBCSHClosure screen, the add button would not be disabled.
            If ToolTxt.Value.Trim <> "N" Then
                TTBCSHClosure.Clear()
            End If

            HDNOprBrID.Value = ""
            HDNLogin.Value = ""
            HDNTxnSrc.Value = ""
            HDN_HDU_PK_ID.Value = ""
        Catch
            Throw
        End Try
    End Function
    '/// This function would clear all the key fields in the parent form
    Function FnClearParentFrmKeyCtls()
        Try
        Catch
            Throw
        End Try
    End Function
    '/// This function would clear all the key fields in the screen
    Function FnClearKeyCtls()
        Try
            FnSetBlnValue(CHKChkForIDH, False)
            TTNInsGrpID.Text = ""
        Catch
            Throw
        End Try
    End Function
    '/// This function would set the focus to the field specified in this function
    Function FnFocusToFirstCtl()
        ' Both branches do the same thing. Focus moves to TXTAcctID only when it is enabled;
        ' otherwise focus is left where it is.
        Try
            If IsChildPage = True Then
                If TXTAcctID.Enabled = True Then
                    SetFocus("TXTAcctID")
                End If
            Else
                If TXTAcctID.Enabled = True Then
                    SetFocus("TXTAcctID")
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    '/// <param name="Enabled">Boolean value. True for enabling controls, False for disabling controls</param>
    '/// This function would enable/disable the non-key fields in the parent form
    Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    '/// <param name="Enabled">Boolean value. True for enabling controls, False for disabling controls</param>
    '/// This function would enable/disable the non-key fields in the screen
    Function FnEnableCtls(ByVal Enabled As Boolean)
        Try
            LBLBrID.Enabled = Enabled
            TXTAcctID.Enabled = Enabled
            DENCSHDenmDetl.Enabled = Enabled
            TTBCSHClosure.Enabled = Enabled
            ' In the U, H and V modes the grid stays enabled even when Enabled is False, so it can
            ' still be used while the rest of the screen is locked. In every other mode the grid
            ' follows Enabled.
            If ToolTxt.Value.Trim = "U" Or ToolTxt.Value.Trim = "H" Or ToolTxt.Value.Trim = "V" Then
                TTBCSHClosure.EnableGrid = True
            Else
                TTBCSHClosure.EnableGrid = Enabled
            End If
        Catch
            Throw
        End Try
    End Function
    '/// <param name="Enabled">Boolean value. True for enabling controls, False for disabling controls</param>
    '/// This function would enable/disable the buttons in the parent form
    Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    '/// <param name="Enabled">Boolean value. True for enabling controls, False for disabling controls</param>
    '/// This function would enable/disable the buttons in the screen
    Function FnEnableBtnCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    '/// <param name="Enabled">Boolean value. True for enabling controls, False for disabling controls</param>
    '/// This function would enable/disable the key fields in the parent form
    Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    '/// <param name="Enabled">Boolean value. True for enabling controls, False for disabling controls</param>
    '/// This function would enable/disable the key fields in the screen
    Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        Try
            CHKChkForIDH.Enabled = Enabled
            CBOCshrID.Enabled = Enabled
            LBLBusnDt.Enabled = Enabled
            CBOCyID.Enabled = Enabled
            TTNInsGrpID.Enabled = Enabled
        Catch
            Throw
        End Try
    End Function
    '/// <param name="Enabled">Boolean value. True for enabling controls, False for disabling controls</param>
    '/// This function would enable/disable the key fields in the sub-screen of the parent form
    Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    '/// <param name="Enabled">Boolean value. True for enabling controls, False for disabling controls</param>
    '/// This function would enable/disable the key fields in the sub-screen
    Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        Try
            ' The Disabled state and the class attribute must agree: "find" when enabled,
            ' "finddisabled" when disabled. The class is removed first so only the new value
            ' remains.
            TTFTTNInsGrpID.Disabled = Not Enabled
            TTFTTNInsGrpID.Attributes.Remove("Class")
            If Enabled Then
                TTFTTNInsGrpID.Attributes.Add("Class", "find")
            Else
                TTFTTNInsGrpID.Attributes.Add("Class", "finddisabled")
            End If

        Catch
            Throw
        End Try
    End Function
    '/// <param name="Enabled">Boolean value. True for enabling controls, False for disabling controls</param>
    '/// This function would enable/disable the non-key fields in the sub-screen of the parent form
    Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    '/// <param name="Enabled">Boolean value. True for enabling controls, False for disabling controls</param>
    '/// This function would enable/disable the non-key fields in the sub-screen
    Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
#End Region

    '/// This function sets the Xml value to the hidden field XML from the dataset
    '/// <param name="CtlName">Name of the control</param>
    '/// <param name="TableName"> TableName of the control</param>
    '/// <param name="SetXml">The value is set only if this is True</param>
    Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml Then
                ' TableName and CtlName must name a table and column created in FnInitDataset.
                ' When SetXml is False, Hdnxml keeps whatever value it already had.
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0)(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function

    '/// <param name="ShwNonKeyflds">Boolean value - True for showing non key fields in the screen and vice-versa</param>
    '/// <param name="IsSetFocus">Boolean value - True for setting the focus to the first enabled field</param>
    '/// Controls the show/hide of fields in the screen
    Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)
        Try

            ' On a child page every parent-form group is disabled whatever ShwNonKeyflds is.
            ' Otherwise the parent's non-key and key groups take opposite states. The parent-form
            ' functions called here have empty bodies in this class, so only the screen-level
            ' calls below change any control.
            If IsChildPage = True Then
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
            ' Key and non-key fields always take opposite states. Showing the non-key fields locks
            ' the key fields, and hiding them unlocks the keys so a new record can be chosen.
            FnEnableKeyCtls(Not ShwNonKeyflds)
            FnEnableSubKeyCtls(Not ShwNonKeyflds)
            ' Focus is set only after all the enable calls above, because FnFocusToFirstCtl and
            ' FnFocusToFirstKCtl move focus only to a control that is already enabled.
            If IsSetFocus = True Then
                If ShwNonKeyflds Then
                    FnFocusToFirstCtl()
                Else
                    FnFocusToFirstKCtl()

                End If
            End If

        Catch
            Throw
        End Try
    End Function
#Region "Key Enable/Disable Func,Set Focus Fun"
    'Set focus to key control
    Function FnFocusToFirstKCtl()
        Try
            If IsChildPage = True Then

                ' Focus moves to the cashier list only when it is enabled, so
                ' FnEnableKeyCtls(True) has to run before this.
                If CBOCshrID.Enabled = True Then
                    SetFocus("CBOCshrID")
                End If
            Else

                If CBOCshrID.Enabled = True Then
                    SetFocus("CBOCshrID")
                End If
            End If
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "Business Options Method"

    ''' <summary>
    ''' Copies the selected currency, account, product, branch and session values into the grid
    ''' before FnCreateCtrls and FnBuildGrdProp run. Those two calls come last so they see the
    ''' values set above. A currency must be selected, because SelectedItem is Nothing otherwise.
    ''' </summary>
    Function FnLoadBsnsOptns()
        Try

            With TTBCSHClosure
                .Currency = CBOCyID.SelectedItem.Value
                .Operation = HDNOprID.Value
                .GetAcctID = TXTAcctID.Text
                .GetPrdID = HDNPrdID.Value
                .BrID = LBLBrID.Text
                .GetBusnsDt = Session("evBusnsDt")
                .GetOprBrID = Session("evBrID")
                ' Position 1 of HdnPageQryStrVal feeds GetMnuID and position 2 feeds ScreenID.
                .GetMnuID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
                .ScreenID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
                .FnCreateCtrls()
                .FnBuildGrdProp()
            End With
        Catch
            Throw
        End Try
    End Function

#End Region

End Class
