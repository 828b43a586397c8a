' Copies data between the page's controls and the single-row tables of the shared dataset dsFlds,
' and switches which controls can be edited. FnRetriveFromDs reads the first row of
' CSH_tInstLdgrHdr, TBLCONTROL and TBLCONTROLDEF into labels, text boxes, hidden fields and the
' grid, denomination and business-option controls. FnClearDataset resets those same rows to empty
' strings and zeros. Both methods first add a blank row to any table that has none, so the later
' Rows(0) reads succeed. FnShowNonKeyFlds drives the enable methods in pairs, putting key and
' non-key controls in opposite states, and then moves focus. The mode letter in ToolTxt changes
' how loading, clearing and enabling behave.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports TTUtils
Imports System.Math
Partial Public Class UL_CSHBusinessAct_Add
Inherits System.Web.UI.Page




    ''' <summary>
    ''' Fills the form from dsFlds. dsFlds must already hold tables named CSH_tInstLdgrHdr,
    ''' TBLCONTROL, TBLCONTROLDEF and TBLOMTASK, because each table is looked up by name. The status
    ''' labels are set first from FnRtnColValue, apart from the tables.
    ''' </summary>
    Function FnRetriveFromDs() 'FnRetriveFromDs
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            ' Adds a row when the table is empty so that Rows(0) below does not fail. Columns of a
            ' new row that have no default hold DBNull, and FnChkDBNull is given those values.
            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                Dim drFields As DataRow
                drFields = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(drFields)
            End If
            Dim drCSH_tInstLdgrHdr As DataRow = dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
            ' The old selection is cleared before an item is marked Selected, so that only one
            ' item ends up selected in the drop-down list.
            CBOCVType.ClearSelection()
            CBOCVType.Items.FindByValue(FnChkDBNull(drCSH_tInstLdgrHdr("CVType"), "String")).Selected = True
            LBLBusnDt.Text = FnChkDBNull(drCSH_tInstLdgrHdr("BusnDt"), "String")
            LBLCshrID.Text = FnChkDBNull(drCSH_tInstLdgrHdr("CshrID"), "String")
            ' The only header column read with the "Double" type name. Every other header column
            ' here is read as "String".
            TTNInsGrpID.Text = FnChkDBNull(drCSH_tInstLdgrHdr("InsGrpID"), "Double")
            CBOCyID.ClearSelection()
            CBOCyID.Items.FindByValue(FnChkDBNull(drCSH_tInstLdgrHdr("CyID"), "String")).Selected = True
            ' Each of branch, operation and account has a D-prefixed column and a plain column,
            ' loaded into the DTXT box and the TXT box respectively.
            DTXTBrID.Text = FnChkDBNull(drCSH_tInstLdgrHdr("DBrID"), "String")
            TXTBrID.Text = FnChkDBNull(drCSH_tInstLdgrHdr("BrID"), "String")
            DTXTOprID.Text = FnChkDBNull(drCSH_tInstLdgrHdr("DOprID"), "String")
            TXTOprID.Text = FnChkDBNull(drCSH_tInstLdgrHdr("OprID"), "String")
            DTXTAcctID.Text = FnChkDBNull(drCSH_tInstLdgrHdr("DAcctID"), "String")
            TXTAcctID.Text = FnChkDBNull(drCSH_tInstLdgrHdr("AcctID"), "String")
            TXTTokenNum.Text = FnChkDBNull(drCSH_tInstLdgrHdr("TokenNo"), "String")
            HDNPrdID.Value = FnChkDBNull(drCSH_tInstLdgrHdr("PrdID"), "String")
            ' Clears only the local reference. The row itself stays in dsFlds.
            drCSH_tInstLdgrHdr = Nothing
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drFields As DataRow
                drFields = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drFields)
            End If
            Dim drTBLCONTROL As DataRow = dsFlds.Tables("TBLCONTROL").Rows(0)
            ' TBLCONTROL holds the state of the composite controls (grid XML, totals, deleted
            ' rows, record counts, denomination data, business-option values) and of the hidden
            ' fields. The count columns are read with "Int32" and the rest with "String".
            FnSetBlnValue(CHKChkForIDH, FnChkDBNull(drTBLCONTROL("ChkForIDH"), "String"))
            GRDOprtnDet.GetGridXml = FnChkDBNull(drTBLCONTROL("OprtnDet_GrdXml"), "String")
            GRDOprtnDet.GetTotXml = FnChkDBNull(drTBLCONTROL("OprtnDet_TotXml"), "String")
            GRDOprtnDet.GetDelRows = FnChkDBNull(drTBLCONTROL("OprtnDet_DelRows"), "String")
            GRDOprtnDet.GetRecCnt = FnChkDBNull(drTBLCONTROL("OprtnDet_GridRecCnt"), "Int32")
            GRDOprtnDet.GetRecNo = FnChkDBNull(drTBLCONTROL("OprtnDet_GetRecNo"), "String")
            DENCSHDenmDetl.SetDenomXml = FnChkDBNull(drTBLCONTROL("CSHDenmDetl_DenomXml"), "String")
            DENCSHDenmDetl.SetDenomTot = FnChkDBNull(drTBLCONTROL("CSHDenmDetl_DenomTot"), "String")
            DENCSHDenmDetl.GetResult = FnChkDBNull(drTBLCONTROL("CSHDenmDetl_DenomResult"), "String")
            DENCSHDenmDetl.DenomDet = FnChkDBNull(drTBLCONTROL("CSHDenmDetl_DenomDet"), "String")
            DENCSHDenmDetl.GetDenMode = FnChkDBNull(drTBLCONTROL("CSHDenmDetl_GetDenMode"), "String")
            DENCSHDenmDetl.CshXchg = FnChkDBNull(drTBLCONTROL("CSHDenmDetl_CshXChg"), "String")
            TTBCSHBusnsAct.GetHdrCnt = FnChkDBNull(drTBLCONTROL("HdrCnt"), "Int32")
            TTBCSHBusnsAct.GetTotalXML = FnChkDBNull(drTBLCONTROL("TotalXML"), "String")
            TTBCSHBusnsAct.GetDeletedRec = FnChkDBNull(drTBLCONTROL("DeletedRec"), "String")
            TTBCSHBusnsAct.ShowPending = FnChkDBNull(drTBLCONTROL("AppropReq"), "String")
            TTBCSHBusnsAct.GetPendingApp = FnChkDBNull(drTBLCONTROL("PendingApp"), "String")
            TTBCSHBusnsAct.GetActualApp = FnChkDBNull(drTBLCONTROL("ActualApp"), "String")
            TTBCSHBusnsAct.BusnColumns = FnChkDBNull(drTBLCONTROL("BusnColumns"), "String")
            TTBCSHBusnsAct.BusnHdnColumns = FnChkDBNull(drTBLCONTROL("BusnHdnColumns"), "String")
            TTBCSHBusnsAct.GetGridRowsCnt = FnChkDBNull(drTBLCONTROL("GetGridRowsCnt"), "Int32")
            HDNBOXML.Value = FnChkDBNull(drTBLCONTROL("BOXML"), "String")
            ' Takes the same grid XML as GRDOprtnDet.GetGridXml. The mode "M" block at the end of
            ' this method parses this hidden field.
            HDNOprtnDetl.Value = FnChkDBNull(drTBLCONTROL("OprtnDet_GrdXml"), "String")
            HDNOprtnName.Value = FnChkDBNull(drTBLCONTROL("OprtnName"), "String")
            HDNOprBrID.Value = FnChkDBNull(drTBLCONTROL("OprBrID"), "String")
            HDNTxnSrc.Value = FnChkDBNull(drTBLCONTROL("TxnSrc"), "String")
            HDNOprTag.Value = FnChkDBNull(drTBLCONTROL("OprTag"), "String")
            HdnCusID.Value = FnChkDBNull(drTBLCONTROL("CusID"), "String")
            HdnIsDenmReq.Value = FnChkDBNull(drTBLCONTROL("IsDenmReq"), "String")
            drTBLCONTROL = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drFields As DataRow
                drFields = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drFields)
            End If
            Dim drTBLCONTROLDEF As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            HDN_HDU_PK_ID.Value = FnChkDBNull(drTBLCONTROLDEF("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(drTBLCONTROLDEF("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(drTBLCONTROLDEF("DynTlBrChange"), "String")
            HDNDisableAll.Value = FnChkDBNull(drTBLCONTROLDEF("DisableAll"), "String")
            drTBLCONTROLDEF = Nothing

            ' TBLOMTASK gets a row here but is not read directly. The whole dataset goes to
            ' FnGetOMTaskGroup.
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drFields As DataRow
                drFields = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drFields)
            End If
            FnGetOMTaskGroup(dsFlds)
            Dim dsFromServer As DataSet
            ' Mode "M" with operation-detail XML only. More than one row shows DivGRDOprtnDet,
            ' exactly one row shows the grid inside TTBCSHBusnsAct, and zero rows or no tables
            ' change nothing.
            If (ToolTxt.Value = "M" And HDNOprtnDetl.Value <> "") Then
                FnGridLoad()
                ' Turns the hidden XML into a DataSet. Only the row count of its first table is
                ' checked below.
                dsFromServer = objTdll.FnXMLToDS(HDNOprtnDetl.Value, "")
                If (dsFromServer.Tables.Count <> 0) Then
                    If (dsFromServer.Tables(0).Rows.Count > 1) Then
                        ' The script sets display to '' when the browser has XMLHttpRequest and no
                        ' ActiveXObject, and to 'block' otherwise.
                        Dim scriptstring As String = "<SCRIPT language='javascript'>function OnLoad(){if (window.XMLHttpRequest && !(window.ActiveXObject)){document.getElementById('DivGRDOprtnDet').style.display='';}else{document.getElementById('DivGRDOprtnDet').style.display='block';}} OnLoad() </SCRIPT>"
                        ' With the key "DispGrid", the script is emitted only once per request,
                        ' however many times this runs.
                        Me.Page.RegisterStartupScript("DispGrid", scriptstring)
                    Else
                        If dsFromServer.Tables(0).Rows.Count = 1 Then
                            TTBCSHBusnsAct.HideGrid = TTBusnOptions.TTYesNo.No
                        End If
                    End If
                End If
            End If
        Catch
            ' A bare Throw rethrows the original exception with its stack trace. Every method in
            ' this file ends the same way.
            Throw
        End Try
    End Function 'FnRetriveFromDs
    Function FnClearParentFrmCtls() 'FnClearParentFrmCtls
    End Function 'FnClearParentFrmCtls
    ''' <summary>
    ''' Empties the non-key controls and hidden fields. The key controls are cleared by
    ''' FnClearKeyCtls.
    ''' </summary>
    Function FnClearCtls() 'FnClearCtls
        Try
            GRDOprtnDet.ClearGrid()
            DENCSHDenmDetl.Clear()
            DTXTOprID.Text = ""
            TXTOprID.Text = ""
            DTXTAcctID.Text = ""
            TXTAcctID.Text = ""
            TXTTokenNum.Text = ""
            ' In mode "N" the business-option control keeps its content. Every other mode clears
            ' it.
            If (ToolTxt.Value.Trim() <> "N") Then
                TTBCSHBusnsAct.Clear()
            End If
            HDNPrdID.Value = ""
            HDNBOXML.Value = ""
            HDNOprtnDetl.Value = ""
            HDNOprtnName.Value = ""
            HDNUpdFlag.Value = ""
            HDNTxnSrc.Value = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            ' HDNOprBrID, HDNOprTag, HdnCusID and HdnIsDenmReq are not reset here and keep their
            ' values.
            HDNDisableAll.Value = ""
        Catch
            Throw
        End Try
    End Function 'FnClearCtls
    Function FnClearParentFrmKeyCtls() 'FnClearParentFrmKeyCtls
    End Function 'FnClearParentFrmKeyCtls
    ''' <summary>
    ''' Resets only the type list, the check box and the group ID. The business-date and cashier
    ''' labels keep their text.
    ''' </summary>
    Function FnClearKeyCtls() 'FnClearKeyCtls
        Try
            CBOCVType.ClearSelection()
            ' The check box is set through the same helper, with a string value, that
            ' FnRetriveFromDs uses.
            FnSetBlnValue(CHKChkForIDH, "False")
            TTNInsGrpID.Text = ""
        Catch
            Throw
        End Try
    End Function 'FnClearKeyCtls
    Function FnFocusToFirstCtl() 'FnFocusToFirstCtl
        Try
            If IsChildPage Then
            Else
            End If
        Catch
            Throw
        End Try
    End Function 'FnFocusToFirstCtl
    Function FnEnableParentFrmCtls(ByVal Enabled As Boolean) 'FnEnableParentFrmCtls
    End Function 'FnEnableParentFrmCtls
    ''' <summary>
    ''' Sets the non-key controls to Enabled, with two mode exceptions below.
    ''' </summary>
    Function FnEnableCtls(ByVal Enabled As Boolean) 'FnEnableCtls
        Try
            GRDOprtnDet.Enabled = Enabled
            ' In mode "M" the denomination control stays disabled even when Enabled is True.
            If ToolTxt.Value.Trim = "M" Then
                DENCSHDenmDetl.Enabled = False
            Else
                DENCSHDenmDetl.Enabled = Enabled
            End If
            CBOCyID.Enabled = Enabled
            TXTBrID.Enabled = Enabled
            TXTOprID.Enabled = Enabled
            TXTAcctID.Enabled = Enabled
            TXTTokenNum.Enabled = Enabled
            TTBCSHBusnsAct.Enabled = Enabled
            '''Code modified for Grid to be in enabled state for Update ,Inquiry and Authorisation 
            If ToolTxt.Value.Trim = "U" Or ToolTxt.Value.Trim = "H" Or ToolTxt.Value.Trim = "V" Then
                TTBCSHBusnsAct.EnableGrid = True
            Else
                TTBCSHBusnsAct.EnableGrid = Enabled
            End If
            ' These are HTML controls, so the Disabled property takes the inverse of Enabled.
            BTNBOFill.Disabled = Not Enabled
            btnAddOprtnDet.Disabled = Not Enabled
            Image.Disabled = Not Enabled
        Catch
            Throw
        End Try
    End Function 'FnEnableCtls
    Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean) 'FnEnableParentFrmBtnCtls
    End Function 'FnEnableParentFrmBtnCtls
    ''' <summary>
    ''' Toggles only the two buttons, without touching the other non-key controls.
    ''' </summary>
    Function FnEnableBtnCtls(ByVal Enabled As Boolean) 'FnEnableBtnCtls
        Try
            BTNBOFill.Disabled = Not Enabled
            btnAddOprtnDet.Disabled = Not Enabled
        Catch
            Throw
        End Try
    End Function 'FnEnableBtnCtls
    Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean) 'FnEnableParentFrmKeyCtls
    End Function 'FnEnableParentFrmKeyCtls
    ''' <summary>
    ''' The labels get an Enabled flag too, so they change with the rest of the key controls.
    ''' </summary>
    Function FnEnableKeyCtls(ByVal Enabled As Boolean) 'FnEnableKeyCtls
        Try
            CBOCVType.Enabled = Enabled
            CHKChkForIDH.Enabled = Enabled
            LBLBusnDt.Enabled = Enabled
            LBLCshrID.Enabled = Enabled
            TTNInsGrpID.Enabled = Enabled
        Catch
            Throw
        End Try
    End Function 'FnEnableKeyCtls
    Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean) 'FnEnableParentFrmSubKeyCtls
    End Function 'FnEnableParentFrmSubKeyCtls
    Function FnEnableSubKeyCtls(ByVal Enabled As Boolean) 'FnEnableSubKeyCtls
        Try
            TTFTTNInsGrpID.Disabled = Not Enabled
            ' The class attribute is removed before one is added, so the finder keeps a single
            ' class value: "find" when enabled and "finddisabled" when disabled.
            TTFTTNInsGrpID.Attributes.Remove("Class")
            If Enabled = True Then
                TTFTTNInsGrpID.Attributes.Add("Class", "find")
            Else
                TTFTTNInsGrpID.Attributes.Add("Class", "finddisabled")
            End If
        Catch
            Throw
        End Try
    End Function 'FnEnableSubKeyCtls
    Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean) 'FnEnableParentFrmSubCtls
    End Function 'FnEnableParentFrmSubCtls
    ''' <summary>
    ''' Does the same Disabled and class switch for the branch, account and operation finders.
    ''' </summary>
    Function FnEnableSubCtls(ByVal Enabled As Boolean) 'FnEnableSubCtls
        Try
            TTFTXTBrID.Disabled = Not Enabled
            TTFTXTAcctID.Disabled = Not Enabled
            TTFTXTOprID.Disabled = Not Enabled
            TTFTXTBrID.Attributes.Remove("Class")
            TTFTXTAcctID.Attributes.Remove("Class")
            TTFTXTOprID.Attributes.Remove("Class")
            If Enabled = True Then
                TTFTXTBrID.Attributes.Add("Class", "find")
                TTFTXTAcctID.Attributes.Add("Class", "find")
                TTFTXTOprID.Attributes.Add("Class", "find")
            Else
                TTFTXTBrID.Attributes.Add("Class", "finddisabled")
                TTFTXTAcctID.Attributes.Add("Class", "finddisabled")
                TTFTXTOprID.Attributes.Add("Class", "finddisabled")
            End If
        Catch
            Throw
        End Try
    End Function 'FnEnableSubCtls
    ''' <summary>
    ''' When SetXml is True, copies column CtlName of the first row of table TableName into Hdnxml.
    ''' For example, ("BOXML", "TBLCONTROL", True) puts that column's text in Hdnxml. When SetXml is
    ''' False it does nothing. The table must already have a row.
    ''' </summary>
    Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean) 'FnGetOrSetAddDet
        Try
            If SetXml Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0)(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function 'FnGetOrSetAddDet

    ''' <summary>
    ''' Resets dsFlds to an empty record. Text columns become "" and numeric columns (InsGrpID and
    ''' the three counts) become 0, so the next FnRetriveFromDs shows blanks.
    ''' </summary>
    Function FnClearDataset()
        Try
            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                Dim drFields As DataRow
                drFields = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(drFields)
            End If
            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
                .Item("CVType") = ""
                .Item("BusnDt") = ""
                .Item("CshrID") = ""
                .Item("InsGrpID") = 0
                ' JVNo is reset here although FnRetriveFromDs does not read it.
                .Item("JVNo") = ""
                .Item("CyID") = ""
                .Item("DBrID") = ""
                .Item("BrID") = ""
                .Item("DOprID") = ""
                .Item("OprID") = ""
                .Item("DAcctID") = ""
                .Item("AcctID") = ""
                .Item("TokenNo") = ""
                .Item("PrdID") = ""
            End With
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drFields As DataRow
                drFields = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drFields)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("ChkForIDH") = ""
                .Item("OprtnDet_GrdXml") = ""
                .Item("OprtnDet_TotXml") = ""
                .Item("OprtnDet_DelRows") = ""
                .Item("OprtnDet_GridRecCnt") = 0
                .Item("OprtnDet_GetRecNo") = ""
                .Item("CSHDenmDetl_DenomXml") = ""
                .Item("CSHDenmDetl_DenomTot") = ""
                .Item("CSHDenmDetl_DenomResult") = ""
                .Item("CSHDenmDetl_DenomDet") = ""
                .Item("CSHDenmDetl_GetDenMode") = ""
                .Item("CSHDenmDetl_CshXChg") = ""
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
                ' Resets OprtnDetl, a column FnRetriveFromDs does not read. The hidden
                ' operation-detail field is loaded from OprtnDet_GrdXml, which is reset above.
                .Item("OprtnDetl") = ""
                .Item("OprtnName") = ""
                .Item("OprBrID") = ""
                .Item("TxnSrc") = ""
                .Item("OprTag") = ""
                .Item("CusID") = ""
                .Item("IsDenmReq") = ""
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drFields As DataRow
                drFields = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drFields)
            End If
            ' Only HDU_PK_ID is reset. URL, DynTlBrChange and DisableAll keep whatever the row
            ' held.
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drFields As DataRow
                drFields = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drFields)
            End If
            ' The TBLOMTASK row is reset by ProcClearOMTaskDS, not by the assignments above.
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Shows or hides the non-key fields by enabling one group and disabling the other. For
    ''' example, a True call on a top-level page enables the parent non-key and sub controls,
    ''' disables the parent key and sub-key controls, does the same for this page's controls, and
    ''' then focuses the first non-key control.
    ''' </summary>
    Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True) 'FnShowNonKeyFlds
        Try
            ' On a child page every parent-frame group is disabled, whatever ShwNonKeyflds is.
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
            ' If IsSetFocus is False, the enable states change but focus is left where it is.
            If IsSetFocus Then
                If ShwNonKeyflds Then FnFocusToFirstCtl() Else FnFocusToFirstKCtl()
            End If
        Catch
            Throw
        End Try
    End Function 'FnShowNonKeyFlds
    ''' <summary>
    ''' Both branches do the same thing. Focus goes to the type list only when it is enabled.
    ''' </summary>
    Function FnFocusToFirstKCtl() 'FnFocusToFirstKCtl
        Try
            If IsChildPage Then
                If CBOCVType.Enabled Then
                    SetFocus("CBOCVType")
                End If
            Else
                If CBOCVType.Enabled Then
                    SetFocus("CBOCVType")
                End If
            End If
        Catch
            Throw
        End Try
    End Function 'FnFocusToFirstKCtl
    ''' <summary>
    ''' Builds the business-option controls. It calls FnCreateCtrls before FnBuildGrdProp, the same
    ''' order FnCallAppropriation uses.
    ''' </summary>
    Function FnLoadBsnsOptns() 'FnLoadBsnsOptns
        Try
            With TTBCSHBusnsAct
                .FnCreateCtrls()
                .FnBuildGrdProp()
            End With
        Catch
            Throw
        End Try
    End Function 'FnLoadBsnsOptns
    'Calling the Appropriation and Pending Trn Function
    Private Function FnCallAppropriation()
        ' Queues client scripts that run the appropriation and, when asked, the
        ' pending-transaction display. It then passes account, product, branch and operation to
        ' the business-option control and rebuilds it.
        Try
            Dim scriptstring As String
            ' Each script block defines and immediately calls its own OnLoad, so the shared
            ' function name does not stop either block from running.
            scriptstring = "<SCRIPT language='javascript'>function OnLoad(){FnAppropriate('','TTBCSHBusnsAct');} OnLoad()</SCRIPT>"
            RegisterStartupScript("Approp", scriptstring)
            TTBCSHBusnsAct.GetAcctID = TXTAcctID.Text
            ' ShowPending holds the AppropReq column loaded in FnRetriveFromDs. Only the exact
            ' value "Y" queues the pending script.
            If (TTBCSHBusnsAct.ShowPending = "Y") Then
                Dim scriptstring1 As String
                scriptstring1 = "<SCRIPT language='javascript'>function OnLoad(){FnShowPendingDet('TTBCSHBusnsAct');} OnLoad()</SCRIPT>"
                ' The key differs from "Approp", so both scripts are emitted when both apply.
                RegisterStartupScript("Pending", scriptstring1)
            End If
            ''Adding for Appropriation
            With TTBCSHBusnsAct
                .GetAcctID = TXTAcctID.Text
                .GetPrdID = HDNPrdID.Value
                .BrID = TXTBrID.Text
                .Operation = TXTOprID.Text
                ' The inputs are set before the rebuild so that the controls and grid are created
                ' with the current account, product, branch and operation.
                .FnCreateCtrls()
                .FnBuildGrdProp()
            End With
            ''End
        Catch
            Throw
        End Try
    End Function
End Class
