' Moves a cash business-activity entry between the page's controls and the dsFlds DataSet, whose
' header and control tables are read and written only at their first row. FnRetriveFromDs fills
' controls from those rows and FnClearDataset blanks the same rows. Both first add an empty row to
' any table that has none, so Rows(0) can always be read. The enable methods split the screen into
' key controls (type, check box, group ID and its finder) and non-key controls, and
' FnShowNonKeyFlds sets the two groups to opposite states. The hidden ToolTxt value steers several
' steps: "M" changes grid loading and the denomination control, "N" skips clearing the activity
' control, and "U", "H" and "V" keep its grid enabled.
Imports System.Data.SqlClient
Imports TTSqlTools
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls

Partial Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills controls from row 0 of each table in a fixed order: first header fields, then grid,
    ''' denomination and activity state from TBLCONTROL, then page settings from TBLCONTROLDEF, and
    ''' last the OM task group. Each column value goes through FnChkDBNull with a type name before
    ''' CStr or CInt.
    ''' </summary>
    Public Function FnRetriveFromDs()

        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            ' An empty table gets one new row so that Rows(0) below exists. That row holds the
            ' column defaults, and FnChkDBNull receives those values.
            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                Dim drw As DataRow
                drw = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow()
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(drw)
            End If
            Dim drwTypCodHdr As DataRow
            drwTypCodHdr = dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
            With drwTypCodHdr
                CBOCVType.ClearSelection()
                ' FindByValue returns Nothing when no list item has the stored value, so setting
                ' Selected would then raise an exception that the Catch passes on. ClearSelection
                ' first ensures only one item ends up selected.
                CBOCVType.Items.FindByValue(CStr(FnChkDBNull(.Item("CVType"), "String"))).Selected = True
                LBLBusnDt.Text = CStr(FnChkDBNull(.Item("BusnDt"), "String"))
                LBLCshrID.Text = CStr(FnChkDBNull(.Item("CshrID"), "String"))
                ' InsGrpID is checked as "Double" rather than "String" and is then shown as text.
                TTNInsGrpID.Text = CStr(FnChkDBNull(.Item("InsGrpID"), "Double"))
                CBOCyID.ClearSelection()
                CBOCyID.Items.FindByValue(CStr(FnChkDBNull(.Item("CyID"), "String"))).Selected = True
                DTXTBrID.Text = CStr(FnChkDBNull(.Item("DBrID"), "String"))
                TXTBrID.Text = CStr(FnChkDBNull(.Item("BrID"), "String"))
                DTXTOprID.Text = CStr(FnChkDBNull(.Item("DOprID"), "String"))
                TXTOprID.Text = CStr(FnChkDBNull(.Item("OprID"), "String"))
                DTXTAcctID.Text = CStr(FnChkDBNull(.Item("DAcctID"), "String"))
                TXTAcctID.Text = CStr(FnChkDBNull(.Item("AcctID"), "String"))
                TXTTokenNum.Text = CStr(FnChkDBNull(.Item("TokenNo"), "String"))
                HDNPrdID.Value = CStr(FnChkDBNull(.Item("PrdID"), "String"))
            End With
            drwTypCodHdr = Nothing


            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drwTypCodDet As DataRow
                drwTypCodDet = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drwTypCodDet)
            End If
            Dim drwTypCodDet1 As DataRow
            drwTypCodDet1 = dsFlds.Tables("TBLCONTROL").Rows(0)
            With drwTypCodDet1
                FnSetBlnValue(CHKChkForIDH, CStr(FnChkDBNull(.Item("ChkForIDH"), "String")))
                ' The operation grid is restored from five TBLCONTROL columns. GridRecCnt goes
                ' through CInt, so after the null check it must hold a number.
                GRDOprtnDet.GetGridXml = CStr(FnChkDBNull(.Item("OprtnDet_GrdXml"), "String"))
                GRDOprtnDet.GetTotXml = CStr(FnChkDBNull(.Item("OprtnDet_TotXml"), "String"))
                GRDOprtnDet.GetDelRows = CStr(FnChkDBNull(.Item("OprtnDet_DelRows"), "String"))
                GRDOprtnDet.GetRecCnt = CInt(FnChkDBNull(.Item("OprtnDet_GridRecCnt"), "Int32"))
                GRDOprtnDet.GetRecNo = CStr(FnChkDBNull(.Item("OprtnDet_GetRecNo"), "String"))


                DENCSHDenmDetl.SetDenomXml = CStr(FnChkDBNull(.Item("CSHDenmDetl_DenomXml"), "String"))
                DENCSHDenmDetl.SetDenomTot = CStr(FnChkDBNull(.Item("CSHDenmDetl_DenomTot"), "String"))
                DENCSHDenmDetl.GetResult = CStr(FnChkDBNull(.Item("CSHDenmDetl_DenomResult"), "String"))
                DENCSHDenmDetl.DenomDet = CStr(FnChkDBNull(.Item("CSHDenmDetl_DenomDet"), "String"))
                DENCSHDenmDetl.GetDenMode = CStr(FnChkDBNull(.Item("CSHDenmDetl_GetDenMode"), "String"))
                DENCSHDenmDetl.CshXchg = CStr(FnChkDBNull(.Item("CSHDenmDetl_CshXChg"), "String"))

                TTBCSHBusnsAct.GetHdrCnt = CInt(FnChkDBNull(.Item("HdrCnt"), "Int32"))
                TTBCSHBusnsAct.GetTotalXML = CStr(FnChkDBNull(.Item("TotalXML"), "String"))
                TTBCSHBusnsAct.GetDeletedRec = CStr(FnChkDBNull(.Item("DeletedRec"), "String"))
                TTBCSHBusnsAct.ShowPending = CStr(FnChkDBNull(.Item("AppropReq"), "String"))
                TTBCSHBusnsAct.GetPendingApp = CStr(FnChkDBNull(.Item("PendingApp"), "String"))
                TTBCSHBusnsAct.GetActualApp = CStr(FnChkDBNull(.Item("ActualApp"), "String"))
                TTBCSHBusnsAct.BusnColumns = CStr(FnChkDBNull(.Item("BusnColumns"), "String"))
                TTBCSHBusnsAct.BusnHdnColumns = CStr(FnChkDBNull(.Item("BusnHdnColumns"), "String"))
                TTBCSHBusnsAct.GetGridRowsCnt = CInt(FnChkDBNull(.Item("GetGridRowsCnt"), "Int32"))
                HDNBOXML.Value = CStr(FnChkDBNull(.Item("BOXML"), "String"))
                ' HDNOprtnDetl gets the same grid XML as GRDOprtnDet.GetGridXml, and the mode "M"
                ' step below reads it back from this hidden field.
                HDNOprtnDetl.Value = CStr(FnChkDBNull(.Item("OprtnDet_GrdXml"), "String"))
                HDNOprtnName.Value = CStr(FnChkDBNull(.Item("OprtnName"), "String"))
                HDNOprBrID.Value = CStr(FnChkDBNull(.Item("OprBrID"), "String"))
                HDNTxnSrc.Value = CStr(FnChkDBNull(.Item("TxnSrc"), "String"))
                HDNOprTag.Value = CStr(FnChkDBNull(.Item("OprTag"), "String"))
                HdnCusID.Value = CStr(FnChkDBNull(.Item("CusID"), "String"))
                HdnIsDenmReq.Value = CStr(FnChkDBNull(.Item("IsDenmReq"), "String"))


            End With
            drwTypCodDet1 = Nothing
            ' TBLCONTROLDEF follows the same add-a-row-if-empty rule before its first row is read.
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drw As DataRow
                drw = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drw)
            End If
            Dim drwTypCodHdrDef As DataRow
            drwTypCodHdrDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            With drwTypCodHdrDef
                HDN_HDU_PK_ID.Value = CStr(FnChkDBNull(.Item("HDU_PK_ID"), "String"))
                HDN_URL.Value = CStr(FnChkDBNull(.Item("URL"), "String"))
                HdnDynTlBrChange.Value = CStr(FnChkDBNull(.Item("DynTlBrChange"), "String"))
                HDNDisableAll.Value = CStr(FnChkDBNull(.Item("DisableAll"), "String"))


            End With
            drwTypCodHdrDef = Nothing


            ' TBLOMTASK also gets a row if it is empty, and then FnGetOMTaskGroup receives the
            ' whole DataSet.
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim rwLabel As DataRow
                rwLabel = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rwLabel)
            End If
            FnGetOMTaskGroup(dsFlds)

            Dim dsGrid As DataSet
            ' The grid is reloaded and its rows are counted only in mode "M" with grid XML
            ' present. More than one row registers a startup script that shows DivGRDOprtnDet,
            ' exactly one row sets HideGrid to No, and zero rows change nothing. For example, XML
            ' that yields 3 rows shows the div, while XML that yields 1 row changes HideGrid
            ' instead.
            If ToolTxt.Value = "M" And HDNOprtnDetl.Value <> "" Then
                FnGridLoad()
                dsGrid = objTdll.FnXMLToDS(HDNOprtnDetl.Value, "")
                ' Tables.Count is an Integer used as a condition, so any nonzero count counts as
                ' True. This guards Tables(0) when the XML produces no tables.
                If dsGrid.Tables.Count Then
                    If dsGrid.Tables(0).Rows.Count > 1 Then
                        Dim strscript As String
                        ' The script defines OnLoad and clears the inline display value in
                        ' browsers with XMLHttpRequest but no ActiveXObject; in all other browsers
                        ' it sets display to block.
                        strscript = "<SCRIPT language='javascript'>function OnLoad(){if (window.XMLHttpRequest && !(window.ActiveXObject)){document.getElementById('DivGRDOprtnDet').style.display='';}else{document.getElementById('DivGRDOprtnDet').style.display='block';}}  </SCRIPT>"
                        Page.RegisterStartupScript("DispGrid", strscript)
                    ElseIf dsGrid.Tables(0).Rows.Count = 1 Then
                        TTBCSHBusnsAct.HideGrid = TTBusnOptions.TTYesNo.No
                    End If
                End If

            End If
        Catch
            ' Throw with no argument passes the same exception up unchanged. Every method here
            ' uses this pattern, so errors reach the caller.
            Throw
        End Try
    End Function


    Public Function FnClearParentFrmCtls()
        Try

        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Blanks non-key controls and hidden fields but leaves the key controls, which FnClearKeyCtls
    ''' handles, and the dataset, which FnClearDataset handles.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            GRDOprtnDet.ClearGrid()
            DENCSHDenmDetl.Clear()
            DTXTOprID.Text = ""
            TXTOprID.Text = ""
            DTXTAcctID.Text = ""
            TXTAcctID.Text = ""
            TXTTokenNum.Text = ""
            ' The activity control is cleared in every mode except "N". Trim makes a padded "N "
            ' count as "N".
            If ToolTxt.Value.Trim <> "N" Then : TTBCSHBusnsAct.Clear()
            End If
            HDNPrdID.Value = ""
            HDNBOXML.Value = ""
            HDNOprtnDetl.Value = ""
            HDNOprtnName.Value = ""
            HDNUpdFlag.Value = ""

            HDNTxnSrc.Value = ""
            HDN_HDU_PK_ID.Value = "" 'temp
            HDN_URL.Value = "" 'temp
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""

        Catch
            Throw
        End Try
    End Function
    Public Function FnClearParentFrmKeyCtls()
        Try
        Catch
            Throw
        End Try

    End Function

    Public Function FnClearKeyCtls()
        Try
            CBOCVType.ClearSelection()
            ' CStr(False) gives the text "False", since FnSetBlnValue takes the value as a string,
            ' as it does in FnRetriveFromDs.
            FnSetBlnValue(CHKChkForIDH, CStr(False))
            TTNInsGrpID.Text = ""
        Catch
            Throw
        End Try
    End Function

    Public Function FnFocusToFirstCtl()
        Try
            If IsChildPage = True Then
            Else
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableCtls(ByVal Enabled As Boolean)
        Try
            GRDOprtnDet.Enabled = Enabled
            ' In mode "M" the denomination control stays disabled even when Enabled is True; in
            ' other modes it follows Enabled.
            If ToolTxt.Value.Trim = "M" Then : DENCSHDenmDetl.Enabled = False : Else : DENCSHDenmDetl.Enabled = Enabled
            End If
            CBOCyID.Enabled = Enabled
            TXTBrID.Enabled = Enabled
            TXTOprID.Enabled = Enabled
            TXTAcctID.Enabled = Enabled
            TXTTokenNum.Enabled = Enabled
            TTBCSHBusnsAct.Enabled = Enabled
            ' Modes "U", "H" and "V" force the activity grid on whatever Enabled is. For example,
            ' Enabled=False in mode "V" leaves TTBCSHBusnsAct.Enabled False but EnableGrid True.
            If ToolTxt.Value.Trim = "U" Or ToolTxt.Value.Trim = "H" Or ToolTxt.Value.Trim = "V" Then : TTBCSHBusnsAct.EnableGrid = True
            Else : TTBCSHBusnsAct.EnableGrid = Enabled
            End If
            ' These are HTML controls with a Disabled property, so the flag is inverted.
            BTNBOFill.Disabled = Not Enabled
            btnAddOprtnDet.Disabled = Not Enabled
            Image.Disabled = Not Enabled
        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableBtnCtls(ByVal Enabled As Boolean)
        Try
            BTNBOFill.Disabled = Not Enabled
            btnAddOprtnDet.Disabled = Not Enabled
        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean)

        Try
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Key controls include the two labels, so they change state together with the type, check box
    ''' and group ID.
    ''' </summary>
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        Try

            CBOCVType.Enabled = Enabled
            CHKChkForIDH.Enabled = Enabled
            LBLBusnDt.Enabled = Enabled
            LBLCshrID.Enabled = Enabled
            TTNInsGrpID.Enabled = Enabled

        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try

    End Function
    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        Try
            ' Removing Class and then adding it leaves one class value: "find" when enabled and
            ' "finddisabled" when not.
            TTFTTNInsGrpID.Disabled = Not Enabled
            TTFTTNInsGrpID.Attributes.Remove("Class")
            If Enabled = True Then : TTFTTNInsGrpID.Attributes.Add("Class", "find")
            Else : TTFTTNInsGrpID.Attributes.Add("Class", "finddisabled")
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try
            ' The finder buttons for branch, account and operation follow the same
            ' Disabled-and-class pattern as the group ID finder.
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
    End Function
    ''' <summary>
    ''' Only SetXml=True does anything: it copies the CtlName column of row 0 of TableName into
    ''' Hdnxml. A missing row or column, or a DBNull that CStr cannot convert, raises an exception
    ''' that is passed on.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml = True Then : Hdnxml.Value = CStr(dsFlds.Tables(TableName).Rows(0).Item(CtlName))
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Resets the same rows that FnRetriveFromDs reads, adding a row to any empty table first.
    ''' Number columns (InsGrpID, OprtnDet_GridRecCnt, HdrCnt, GetGridRowsCnt) become 0 and the rest
    ''' become empty strings, so a later FnRetriveFromDs reads non-null values.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            If dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Count <= 0 Then
                Dim drw As DataRow
                drw = dsFlds.Tables("CSH_tInstLdgrHdr").NewRow()
                dsFlds.Tables("CSH_tInstLdgrHdr").Rows.Add(drw)
            End If

            Dim drwTypCodHdr As DataRow
            drwTypCodHdr = dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
            With drwTypCodHdr
                .Item("CVType") = ""
                .Item("BusnDt") = ""
                .Item("CshrID") = ""
                .Item("InsGrpID") = 0
                ' JVNo is blanked here, although FnRetriveFromDs does not read it into a control.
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
            drwTypCodHdr = Nothing
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drw As DataRow
                drw = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drw)
            End If

            Dim drwTypCodDet As DataRow
            drwTypCodDet = dsFlds.Tables("TBLCONTROL").Rows(0)
            With drwTypCodDet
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
                ' OprtnDetl is a separate column from OprtnDet_GrdXml, which is the column
                ' FnRetriveFromDs copies into HDNOprtnDetl.
                .Item("OprtnDetl") = ""
                .Item("OprtnName") = ""
                .Item("OprBrID") = ""
                .Item("TxnSrc") = ""
                .Item("OprTag") = ""
                .Item("CusID") = ""
                .Item("IsDenmReq") = ""
            End With
            drwTypCodDet = Nothing
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drw As DataRow
                drw = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drw)
            End If

            Dim drwTypCodHdrDef As DataRow
            drwTypCodHdrDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            ' Only HDU_PK_ID is reset, so URL, DynTlBrChange and DisableAll keep their values in
            ' this row.
            With drwTypCodHdrDef
                .Item("HDU_PK_ID") = ""

            End With
            drwTypCodHdrDef = Nothing

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim rwLabel As DataRow
                rwLabel = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rwLabel)
            End If

            ' ProcClearOMTaskDS runs only after TBLOMTASK is sure to have a row.
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' ShwNonKeyflds=True enables the non-key controls and disables the key controls, and False
    ''' does the reverse. On a child page the parent-frame groups are all disabled regardless of the
    ''' flag. When IsSetFocus is True, focus goes to the first control of the group just enabled.
    ''' </summary>
    Public Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)
        Try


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
            FnEnableKeyCtls(Not ShwNonKeyflds)
            FnEnableSubKeyCtls(Not ShwNonKeyflds)
            If IsSetFocus = True Then
                If ShwNonKeyflds = True Then
                    'to set the focus on first enabled control
                    FnFocusToFirstCtl()
                Else
                    FnFocusToFirstKCtl()
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Focuses CBOCVType only when it is enabled, on a child page or not, because SetFocus is
    ''' skipped otherwise.
    ''' </summary>
    Public Function FnFocusToFirstKCtl()
        Try
            If IsChildPage = True Then
                If CBOCVType.Enabled = True Then
                    SetFocus("CBOCVType")
                End If
            Else
                If CBOCVType.Enabled = True Then
                    SetFocus("CBOCVType")
                End If
            End If

        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Builds the activity control from its current properties, calling FnCreateCtrls before
    ''' FnBuildGrdProp. FnCallAppropriation calls the same pair after setting account, product,
    ''' branch and operation.
    ''' </summary>
    Public Function FnLoadBsnsOptns()
        Try
            With TTBCSHBusnsAct
                .FnCreateCtrls()
                .FnBuildGrdProp()

            End With


        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Registers a client OnLoad that calls FnAppropriate for TTBCSHBusnsAct. It then passes
    ''' account, product, branch and operation to that control before it builds its controls and
    ''' grid, so the build uses the values now on the page.
    ''' </summary>
    Private Function FnCallAppropriation()
        Try
            Dim strAppropriatescript As String
            strAppropriatescript = "<SCRIPT language='javascript'>function OnLoad(){FnAppropriate('','TTBCSHBusnsAct');} </SCRIPT>"
            RegisterStartupScript("Approp", strAppropriatescript)
            TTBCSHBusnsAct.GetAcctID = TXTAcctID.Text
            Dim strPendingScript As String
            ' The pending-items script is added only when AppropReq, loaded into ShowPending, is
            ' exactly "Y". It runs where it stands, so the OnLoad defined above is kept.
            If TTBCSHBusnsAct.ShowPending = "Y" Then
                strPendingScript = "<SCRIPT language='javascript'>FnShowPendingDet('TTBCSHBusnsAct');</SCRIPT>"
                RegisterStartupScript("Pending", strPendingScript)
            End If

            With TTBCSHBusnsAct
                ' GetAcctID is set again here together with the other inputs, right before the
                ' build.
                .GetAcctID = TXTAcctID.Text
                .GetPrdID = HDNPrdID.Value

                .BrID = TXTBrID.Text
                .Operation = TXTOprID.Text

                .FnCreateCtrls()
                .FnBuildGrdProp()
            End With

        Catch
            Throw
        End Try
    End Function


End Class
