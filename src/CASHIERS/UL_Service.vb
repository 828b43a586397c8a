Namespace CASHIERS.OM

    ''' <summary>The business-activity screen as the web service drives it.</summary>
    Public Class UL_CSHBusinessAct_Add
        Inherits Global.WELNONO.UL_CSHBusinessAct_Add

        ''' <summary>The service already holds the entity variables it was posted.</summary>
        Public Sub procInitEntVar()
        End Sub
    End Class

    ''' <summary>The second business-activity screen as its web service drives it.</summary>
    Public Class UL_CSHBusinessAct_Add_can
        Inherits Global.WELNONO.UL_CSHBusinessAct_Add_can

        ''' <summary>The service already holds the entity variables it was posted.</summary>
        Public Sub procInitEntVar()
        End Sub
    End Class

    ''' <summary>
    ''' The dataset of the cash-opening and cash-closure screens (the pages' FnInitDataset) plus
    ''' the TBLCONTROL and header columns the web service writes.
    ''' </summary>
    Friend Class CashScreenDataset
        Public Shared Function FnSchema() As String
            Dim ds As New DataSet("DETAIL")
            FnAddTable(ds, "TBLCONTROL", "ChkForIDH", "CshrID", "CSHDenmDetl_DenomXml", "CSHDenmDetl_DenomTot", "CSHDenmDetl_DenomResult", _
                       "CSHDenmDetl_DenomDet", "CSHDenmDetl_GetDenMode", "BOXML", "HdrCnt:Int32", "TotalXML", "DeletedRec", "AppropReq", _
                       "PendingApp", "ActualApp", "BusnColumns", "BusnHdnColumns", "GetGridRowsCnt:Int32", "OprtnName", "OprBrID", "Login", _
                       "TxnSrc", "IsDenmReq", "DENCtrl", "BOGrdXML", "BOTotXML", "BOGrdCols", "BODynCtrlXML", "BODynXML", "OprtnDet_GrdXml", _
                       "OprtnDet_GetRecNo")
            FnAddTable(ds, "CSH_tInstLdgrHdr", "CshrID", "BusnDt", "CyID", "InsGrpID:Double", "BrID", "AcctID", "OprID", "PrdID", "DAcctID")
            FnAddTable(ds, "TBLCONTROLDEF", "HDU_PK_ID")
            FnAddTable(ds, "TBLOMTASK", "CTLID", "ENABLE", "VISIBLE", "READONLY", "ROWHIDE", "CLEARCTL", "FOCUSTOCTRL")
            Return ds.GetXmlSchema
        End Function

        ''' <summary>Columns are "Name" (String) or "Name:Type" (a System type name).</summary>
        Private Shared Sub FnAddTable(ByVal ds As DataSet, ByVal StrTable As String, ByVal ParamArray Columns() As String)
            Dim dt As DataTable = ds.Tables.Add(StrTable)
            For Each StrCol As String In Columns
                Dim parts() As String = StrCol.Split(":"c)
                dt.Columns.Add(parts(0), Type.GetType("System." & If(parts.Length > 1, parts(1), "String")))
            Next
        End Sub
    End Class

    ''' <summary>The cash-opening screen as the web service drives it.</summary>
    Public Class UL_CashOpening_Add
        Public Function FnInitDataset() As String
            Return CashScreenDataset.FnSchema()
        End Function
        ''' <summary>The page's caption XML (its FnXMLforCaption builds no controls).</summary>
        Public Function FnXMLforCaption() As String
            Return (New Global.WELNONO.UL_CashOpening_Add).FnXMLforCaption()
        End Function
        Public Sub procInitEntVar()
        End Sub
    End Class

    ''' <summary>The cash-closure screen as the web service drives it.</summary>
    Public Class UL_CashClosure_Add
        Public Function FnInitDataset() As String
            Return CashScreenDataset.FnSchema()
        End Function
        ''' <summary>The page's caption XML (its FnXMLforCaption builds no controls).</summary>
        Public Function FnXMLforCaption() As String
            Return (New Global.WELNONO.UL_CashClosure_Add).FnXMLforCaption()
        End Function
        Public Sub procInitEntVar()
        End Sub
    End Class

End Namespace
