' Merges the rows of one entry's XML into an operations grid and totals the grid's amounts per
' currency. The grid keys rows on account and currency and sums repeated amounts. FnAddtoGridAJAX
' takes both XML strings and returns the combined grid and totals as one XML document. FnAddtoGrid
' does the same work from page controls, keeping state between postbacks in the hidden fields
' hdnBOXML (pipe-separated entry XML) and hdnOprtnDetl (grid XML). FnFillBOGrd removes one
' operation's rows from both hidden stores, and FnGridLoad and FnDisableGridBtn register client
' startup scripts. All XML and DataSet conversion goes through objTdll.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW
Imports TTtext.FRW
Imports OM_CASHIERS.OM_CASHIERS


Partial Public Class UL_CSHBusinessAct_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Web method form of FnAddtoGrid. strGetXML is the entry to add and strGrdXML is the grid XML
    ''' already shown, which may be empty. It returns one ITEMDET row holding the per-currency
    ''' totals XML and the combined grid XML, so the caller gets both results in a single response.
    ''' </summary>
    <System.Web.Services.WebMethod()> Public Function FnAddtoGridAJAX(ByVal strGetXML As String, ByVal strGrdXML As String) As String
        Dim dsText As DataSet
        Dim dsDenom As DataSet
        Dim dsAddGrd As DataSet
        Dim dtTable As DataTable
        Dim dtColmns As DataColumnCollection
        Dim dRow As DataRow
        Dim strOptn As String
        Dim dvTab As DataView
        Dim intloop As Integer
        Dim intCName As Integer
        Dim strCyId As String
        Dim strTxnId As String
        Dim dsGrdAdd As DataSet
        Dim dtTblGrd As DataTable
        Dim dtColgrd As DataColumnCollection
        Dim drGrdrow As DataRow
        Dim intGrdCnt As Integer
        Dim dvGrdTab As DataView
        Dim strActnme As String
        Dim strDelflag As String
        Dim dtCmppTab As DataTable
        Dim boolFind As Boolean
        Dim strXML As String
        Dim drDenrow As DataRow
        Dim intDenCnt As Integer
        Dim dtDenom As DataTable
        Dim dtColDen As DataColumnCollection
        Dim int1 As Integer
        Dim boolrecFind As Boolean
        Dim dblAmount As Double
        Dim drrAddGrd As DataRow
        Dim intrGrd As Integer
        Dim dscomp As DataSet
        Dim strGrdaddXML As String
        Dim strDsXML As String
        Dim dtDsTable As DataTable
        Dim dtColmnsAdd As DataColumnCollection
        Dim drgrdrowAdd As DataRow
        Dim intCNTAdd As Integer
        Dim int2, int3, int4 As Integer
        Dim dtrComp, dtrGrd, dtrDenom As DataRow
        Dim dsdenomCmpr As DataSet
        Try
            boolFind = False
            ' Each row read below must have TxnAmount, AcctID, CyID, BrID, OprID and PrdID
            ' columns, plus either OprtnName or DTXTAOprtnID. Row 0 must also have Option. A
            ' missing column throws when Item is read.
            dscomp = objTdll.FnXMLToDS(strGetXML, "")

            ' All grid columns are strings and the table is named ITEMDET, so its XML rows have
            ' the same shape as the existing grid rows they are spliced into.
            dsGrdAdd = New DataSet
            dsGrdAdd.Tables.Add("Table")
            dtColmns = dsGrdAdd.Tables(0).Columns
            dsGrdAdd.Tables(0).TableName = "ITEMDET"
            With dtColmns
                .Add("OprtnName", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("Cy", Type.GetType("System.String"))
                .Add("XMLStr", Type.GetType("System.String"))
                .Add("OprtnID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
            End With

            ' Example: entry rows A/USD 100, A/USD 50 and B/USD 20. The first is added as row 0
            ' with 100. The second matches row 0, so row 0 becomes 150. The third has no match and
            ' is added as row 1 with 20.
            For intGrdCnt = 0 To dscomp.Tables(0).Rows.Count - 1
                If dsGrdAdd.Tables(0).Rows.Count > 0 Then
                    boolFind = False
                    ' A blank amount becomes "0" here only when the grid already has rows. For the
                    ' first row, the IIf below turns a blank amount into 0.
                    If dscomp.Tables(0).Rows(intGrdCnt).Item("TxnAmount") = "" Then
                        dscomp.Tables(0).Rows(intGrdCnt).Item("TxnAmount") = "0"
                    End If
                    For intCName = 0 To dsGrdAdd.Tables(0).Rows.Count - 1
                        ' A row matches only when both the account and the currency are equal. The
                        ' same account in two currencies gives two rows.
                        If dscomp.Tables(0).Rows(intGrdCnt)("AcctID") = dsGrdAdd.Tables(0).Rows(intCName)("AcctID") And dscomp.Tables(0).Rows(intGrdCnt)("CyID") = dsGrdAdd.Tables(0).Rows(intCName)("Cy") Then
                            dblAmount = CType(dscomp.Tables(0).Rows(intGrdCnt)("TxnAmount"), Double) + CType(dsGrdAdd.Tables(0).Rows(intCName)("Amount"), Double)

                            boolFind = True
                            Exit For
                        Else
                            ' Each miss resets dblAmount to the entry's own amount, so after a
                            ' full scan without a match it holds just that amount.
                            dblAmount = IIf(dscomp.Tables(0).Rows(intGrdCnt)("TxnAmount") = "", 0, dscomp.Tables(0).Rows(intGrdCnt)("TxnAmount"))
                        End If
                    Next

                Else
                    dblAmount = IIf(dscomp.Tables(0).Rows(intGrdCnt)("TxnAmount") = "", 0, dscomp.Tables(0).Rows(intGrdCnt)("TxnAmount"))
                End If

                If boolFind = False Then
                    drrAddGrd = dsGrdAdd.Tables(0).NewRow()
                    dsGrdAdd.Tables(0).Rows.Add(drrAddGrd)
                    ' intrGrd starts at 0 and counts only added rows, so it is the index of the
                    ' row added just above.
                    With dsGrdAdd.Tables(0).Rows(intrGrd)
                        ' The displayed operation name comes from OprtnName when the entry has
                        ' that column, otherwise from DTXTAOprtnID.
                        If dscomp.Tables(0).Columns.Contains("OprtnName") Then
                            .Item("OprtnName") = dscomp.Tables(0).Rows(intGrdCnt).Item("OprtnName")
                        Else
                            .Item("OprtnName") = dscomp.Tables(0).Rows(intGrdCnt).Item("DTXTAOprtnID")
                        End If
                        .Item("BrID") = dscomp.Tables(0).Rows(intGrdCnt).Item("BrID")
                        .Item("AcctID") = dscomp.Tables(0).Rows(intGrdCnt).Item("AcctID")
                        .Item("Amount") = dblAmount
                        .Item("Cy") = dscomp.Tables(0).Rows(intGrdCnt).Item("CyID")
                        ' Every row added in this call stores the whole entry dataset as XML, not
                        ' only its own row.
                        .Item("XMLStr") = objTdll.FnDSToXML(dscomp)
                        .Item("OprtnID") = dscomp.Tables(0).Rows(intGrdCnt).Item("OprID")
                        .Item("PrdID") = dscomp.Tables(0).Rows(intGrdCnt).Item("PrdID")
                        .Item("GrdRecStatus") = ""
                        ' strOptn is taken from the first entry row. It is set only when a row is
                        ' added, and it later fills TxnType in the totals.
                        strOptn = dscomp.Tables(0).Rows(0).Item("Option")
                    End With
                    intrGrd = intrGrd + 1
                Else
                    ' A repeat of an account and currency adds no row; its amount is added to the
                    ' matching row, which intCName still points at after the Exit For.
                    dsGrdAdd.Tables(0).Rows(intCName).Item("Amount") = dblAmount

                End If

            Next

            ' The new rows are appended to the old grid XML as text. Old and new rows are not
            ' merged by account, so the same account and currency can appear twice in the combined
            ' grid.
            strGrdaddXML = ""
            If strGrdXML = "" Then

                strGrdaddXML = strGrdaddXML + objTdll.FnXMLInAttrFrmt(dsGrdAdd)
            Else
                strGrdaddXML = strGrdXML
                Dim strgrdAddval As String

                ' Dropping the opening tag leaves the new rows followed by the closing tag.
                ' Putting that text in place of the old closing tag puts the new rows before one
                ' closing tag.
                strgrdAddval = (objTdll.FnXMLInAttrFrmt(dsGrdAdd)).Replace("<NewDataSet>", "")
                ' An empty grid arrives as a self-closed root, which has no closing tag to
                ' replace, so the opening tag is put back in front of the new rows.
                If strGrdaddXML = "<NewDataSet/>" Then
                    strGrdaddXML = "<NewDataSet>" + strgrdAddval
                Else

                    strGrdaddXML = (strGrdaddXML).Replace("</NewDataSet>", strgrdAddval)

                End If
            End If

            dsDenom = New DataSet

            dsDenom.Tables.Add("Table")
            dtColmns = dsDenom.Tables(0).Columns
            dsDenom.Tables(0).TableName = "ITEMDET"
            ' intCName is reused as the index of the next totals row to add, so it must restart at
            ' 0.
            intCName = 0
            dsDenom.DataSetName = "DenomDet"
            boolFind = False
            With dtColmns
                .Add("CyID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("DenAmt", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
            End With


            ' The combined grid is parsed again so the totals cover both the earlier rows and the
            ' ones just added.
            dsAddGrd = objTdll.FnXMLToDS(strGrdaddXML, "")
            For intrGrd = 0 To dsAddGrd.Tables(0).Rows.Count - 1
                If dsDenom.Tables(0).Rows.Count > 0 Then
                    boolFind = False
                    ' This only detects whether the currency already has a totals row. The amount
                    ' is added to that row by the loop under the Else branch further down.
                    For intDenCnt = 0 To dsDenom.Tables(0).Rows.Count - 1
                        If dsAddGrd.Tables(0).Rows(intrGrd).Item("Cy") = dsDenom.Tables(0).Rows(intDenCnt).Item("CyID") Then
                            dblAmount = CType(dsAddGrd.Tables(0).Rows(intrGrd).Item("Amount"), Double) + dblAmount
                            boolFind = True
                            Exit For
                        Else
                            dblAmount = CType(dsAddGrd.Tables(0).Rows(intrGrd).Item("Amount"), Double)
                        End If
                    Next

                Else
                    dblAmount = CType(dsAddGrd.Tables(0).Rows(intrGrd).Item("Amount"), Double)
                End If

                ' Example: grid rows USD 150, USD 20 and EUR 5 give totals USD 170 and EUR 5, each
                ' with DenAmt 0.
                If boolFind = False Then
                    drrAddGrd = dsDenom.Tables(0).NewRow()
                    dsDenom.Tables(0).Rows.Add(drrAddGrd)
                    With dsDenom.Tables(0).Rows(intCName)
                        .Item("CyID") = dsAddGrd.Tables(0).Rows(intrGrd).Item("Cy")
                        .Item("Amount") = dblAmount
                        .Item("DenAmt") = "0"
                        .Item("TxnType") = strOptn
                    End With
                    intCName = intCName + 1
                Else
                    For int1 = 0 To dsDenom.Tables(0).Rows.Count - 1
                        If dsAddGrd.Tables(0).Rows(intrGrd).Item("Cy") = dsDenom.Tables(0).Rows(int1).Item("CyID") Then
                            dsDenom.Tables(0).Rows(int1).Item("Amount") = CType(dsDenom.Tables(0).Rows(int1).Item("Amount"), Double) + CType(dsAddGrd.Tables(0).Rows(intrGrd).Item("Amount"), Double)
                            ' DenAmt is reset to 0 each time a currency's amount grows.
                            dsDenom.Tables(0).Rows(int1).Item("DenAmt") = 0
                        End If
                    Next
                End If
            Next
            ' The output is a single-row wrapper with one column for the totals XML and one for
            ' the grid XML.
            dsAddGrd = New DataSet
            dsAddGrd.Tables.Add("Table")
            dtColmns = dsAddGrd.Tables(0).Columns
            dsAddGrd.Tables(0).TableName = "ITEMDET"
            intCName = 0
            boolFind = False
            With dtColmns
                .Add("CSHDenmDetl_DenomDet", Type.GetType("System.String"))
                .Add("OprtnDet_GrdXml", Type.GetType("System.String"))
            End With

            drrAddGrd = dsAddGrd.Tables(0).NewRow()
            dsAddGrd.Tables(0).Rows.Add(drrAddGrd)
            With dsAddGrd.Tables(0).Rows(intCName)
                .Item("CSHDenmDetl_DenomDet") = objTdll.FnXMLInAttrFrmt(dsDenom)
                .Item("OprtnDet_GrdXml") = strGrdaddXML

            End With

            Return objTdll.FnDSToXML(dsAddGrd)
        Catch ex As Exception
            ' Throw without an argument rethrows and keeps the original stack trace.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Postback form of the grid merge. It reads the entry from TTBCSHBusnsAct and the grid from
    ''' GRDOprtnDet, then writes the merged grid and totals back to the page. It also records the
    ''' entry in hdnBOXML, which FnFillBOGrd later reads.
    ''' </summary>
    Private Function FnAddtoGrid()
        Dim dsText As DataSet
        Dim dsDenom As DataSet
        Dim dsAddGrd As DataSet
        Dim dtTable As DataTable
        Dim dtColmns As DataColumnCollection
        Dim dRow As DataRow
        Dim strOptn As String
        Dim dvTab As DataView
        Dim intloop As Integer
        Dim intCName As Integer
        Dim strCyId As String
        Dim strTxnId As String
        Dim dsGrdAdd As DataSet
        Dim dtTblGrd As DataTable
        Dim dtColgrd As DataColumnCollection
        Dim drGrdrow As DataRow
        Dim intGrdCnt As Integer
        Dim dvGrdTab As DataView
        Dim strActnme As String
        Dim strDelflag As String
        Dim dtCmppTab As DataTable
        Dim boolFind As Boolean
        Dim strXML As String
        Dim drDenrow As DataRow
        Dim intDenCnt As Integer
        Dim dtDenom As DataTable
        Dim dtColDen As DataColumnCollection
        Dim int1 As Integer
        Dim boolrecFind As Boolean
        Dim dblAmount As Double
        Dim drrAddGrd As DataRow
        Dim intrGrd As Integer
        Dim dscomp As DataSet
        Dim strGrdaddXML As String
        Dim strDsXML As String
        Dim dtDsTable As DataTable
        Dim dtColmnsAdd As DataColumnCollection
        Dim drgrdrowAdd As DataRow
        Dim intCNTAdd As Integer
        Dim int2, int3, int4 As Integer
        Dim dtrComp, dtrGrd, dtrDenom As DataRow
        Dim dsdenomCmpr As DataSet

        Try
            boolFind = False

            ' hdnBOXML holds one entry XML per add, joined with "|". When hdnUpdFlag is "Y", the
            ' list is replaced with only the current entry instead of being extended.
            If hdnUpdFlag.Value = "Y" Then

                hdnBOXML.Value = TTBCSHBusnsAct.GetXML
            ElseIf hdnBOXML.Value = "" Then
                hdnBOXML.Value = TTBCSHBusnsAct.GetXML
            Else
                hdnBOXML.Value = hdnBOXML.Value & "|" & TTBCSHBusnsAct.GetXML
            End If
            dscomp = objTdll.FnXMLToDS(TTBCSHBusnsAct.GetXML, "")

            dsGrdAdd = New DataSet
            dsGrdAdd.Tables.Add("Table")
            dtColmns = dsGrdAdd.Tables(0).Columns
            dsGrdAdd.Tables(0).TableName = "ITEMDET"
            With dtColmns
                .Add("OprtnName", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("Cy", Type.GetType("System.String"))
                .Add("XMLStr", Type.GetType("System.String"))
                .Add("OprtnID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
            End With

            ' Same account and currency merge as in FnAddtoGridAJAX, over the entry rows just
            ' parsed.
            For intGrdCnt = 0 To dscomp.Tables(0).Rows.Count - 1
                If dsGrdAdd.Tables(0).Rows.Count > 0 Then
                    boolFind = False
                    If dscomp.Tables(0).Rows(intGrdCnt).Item("TxnAmount") = "" Then
                        dscomp.Tables(0).Rows(intGrdCnt).Item("TxnAmount") = "0"
                    End If
                    For intCName = 0 To dsGrdAdd.Tables(0).Rows.Count - 1
                        If dscomp.Tables(0).Rows(intGrdCnt)("AcctID") = dsGrdAdd.Tables(0).Rows(intCName)("AcctID") And dscomp.Tables(0).Rows(intGrdCnt)("CyID") = dsGrdAdd.Tables(0).Rows(intCName)("Cy") Then
                            dblAmount = CType(dscomp.Tables(0).Rows(intGrdCnt)("TxnAmount"), Double) + CType(dsGrdAdd.Tables(0).Rows(intCName)("Amount"), Double)

                            boolFind = True
                            Exit For
                        Else
                            dblAmount = IIf(dscomp.Tables(0).Rows(intGrdCnt)("TxnAmount") = "", 0, dscomp.Tables(0).Rows(intGrdCnt)("TxnAmount"))
                        End If
                    Next

                Else
                    dblAmount = IIf(dscomp.Tables(0).Rows(intGrdCnt)("TxnAmount") = "", 0, dscomp.Tables(0).Rows(intGrdCnt)("TxnAmount"))
                End If

                If boolFind = False Then
                    drrAddGrd = dsGrdAdd.Tables(0).NewRow()
                    dsGrdAdd.Tables(0).Rows.Add(drrAddGrd)
                    With dsGrdAdd.Tables(0).Rows(intrGrd)
                        If dscomp.Tables(0).Columns.Contains("OprtnName") Then
                            .Item("OprtnName") = dscomp.Tables(0).Rows(intGrdCnt).Item("OprtnName")
                        Else
                            .Item("OprtnName") = dscomp.Tables(0).Rows(intGrdCnt).Item("DTXTAOprtnID")
                        End If
                        .Item("BrID") = dscomp.Tables(0).Rows(intGrdCnt).Item("BrID")
                        .Item("AcctID") = dscomp.Tables(0).Rows(intGrdCnt).Item("AcctID")
                        .Item("Amount") = dblAmount
                        .Item("Cy") = dscomp.Tables(0).Rows(intGrdCnt).Item("CyID")
                        .Item("XMLStr") = objTdll.FnDSToXML(dscomp)
                        .Item("OprtnID") = dscomp.Tables(0).Rows(intGrdCnt).Item("OprID")
                        .Item("PrdID") = dscomp.Tables(0).Rows(intGrdCnt).Item("PrdID")
                        .Item("GrdRecStatus") = ""
                        strOptn = dscomp.Tables(0).Rows(0).Item("Option")
                    End With
                    intrGrd = intrGrd + 1
                Else
                    dsGrdAdd.Tables(0).Rows(intCName).Item("Amount") = dblAmount

                End If

            Next

            ' The grid's current XML is copied to hdnOprtnDetl, the new rows are spliced in, and
            ' the result is written back to the grid below.
            hdnOprtnDetl.Value = GRDOprtnDet.GetGridXml

            If hdnOprtnDetl.Value = "" Then
                hdnOprtnDetl.Value = hdnOprtnDetl.Value & objTdll.FnXMLInAttrFrmt(dsGrdAdd)
            Else

                Dim strgrdAddval As String

                strgrdAddval = (objTdll.FnXMLInAttrFrmt(dsGrdAdd)).Replace("<NewDataSet>", "")

                If hdnOprtnDetl.Value = "<NewDataSet/>" Then
                    hdnOprtnDetl.Value = "<NewDataSet>" & strgrdAddval
                Else
                    hdnOprtnDetl.Value = hdnOprtnDetl.Value.Replace("</NewDataSet>", strgrdAddval)
                End If

            End If
            ' The grid is given the spliced XML before the totals are built, so the grid and the
            ' totals describe the same rows.
            GRDOprtnDet.GetGridXml = hdnOprtnDetl.Value
            dsDenom = New DataSet

            dsDenom.Tables.Add("Table")
            dtColmns = dsDenom.Tables(0).Columns
            dsDenom.Tables(0).TableName = "ITEMDET"
            intCName = 0
            dsDenom.DataSetName = "DenomDet"
            boolFind = False
            With dtColmns
                .Add("CyID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("DenAmt", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
            End With


            ' Totals are recomputed from the full grid each time, not added to earlier totals.
            dsAddGrd = objTdll.FnXMLToDS(hdnOprtnDetl.Value, "")
            For intrGrd = 0 To dsAddGrd.Tables(0).Rows.Count - 1
                If dsDenom.Tables(0).Rows.Count > 0 Then
                    boolFind = False
                    For intDenCnt = 0 To dsDenom.Tables(0).Rows.Count - 1
                        If dsAddGrd.Tables(0).Rows(intrGrd).Item("Cy") = dsDenom.Tables(0).Rows(intDenCnt).Item("CyID") Then
                            dblAmount = CType(dsAddGrd.Tables(0).Rows(intrGrd).Item("Amount"), Double) + dblAmount
                            boolFind = True
                            Exit For
                        Else
                            dblAmount = CType(dsAddGrd.Tables(0).Rows(intrGrd).Item("Amount"), Double)
                        End If
                    Next

                Else
                    dblAmount = CType(dsAddGrd.Tables(0).Rows(intrGrd).Item("Amount"), Double)
                End If

                If boolFind = False Then
                    drrAddGrd = dsDenom.Tables(0).NewRow()
                    dsDenom.Tables(0).Rows.Add(drrAddGrd)
                    With dsDenom.Tables(0).Rows(intCName)
                        .Item("CyID") = dsAddGrd.Tables(0).Rows(intrGrd).Item("Cy")
                        .Item("Amount") = dblAmount
                        .Item("DenAmt") = "0"
                        .Item("TxnType") = strOptn
                    End With
                    intCName = intCName + 1
                Else
                    For int1 = 0 To dsDenom.Tables(0).Rows.Count - 1
                        If dsAddGrd.Tables(0).Rows(intrGrd).Item("Cy") = dsDenom.Tables(0).Rows(int1).Item("CyID") Then
                            dsDenom.Tables(0).Rows(int1).Item("Amount") = CType(dsDenom.Tables(0).Rows(int1).Item("Amount"), Double) + CType(dsAddGrd.Tables(0).Rows(intrGrd).Item("Amount"), Double)
                            dsDenom.Tables(0).Rows(int1).Item("DenAmt") = 0
                        End If
                    Next
                End If
            Next
            DENCSHDenmDetl.DenomDet = objTdll.FnXMLInAttrFrmt(dsDenom)
            ' Registers the client script that reloads the grid from its XML.
            FnGridLoad()
            Dim strActualApp, strDeletedRec As String
            ' GetActualApp and GetDeletedRec are read before Clear() and written back after it, so
            ' the control keeps these two values whatever Clear resets.
            TTBCSHBusnsAct.GetXML = ""
            strActualApp = TTBCSHBusnsAct.GetActualApp
            strDeletedRec = TTBCSHBusnsAct.GetDeletedRec
            TTBCSHBusnsAct.Clear()
            TTBCSHBusnsAct.GetActualApp = strActualApp
            TTBCSHBusnsAct.GetDeletedRec = strDeletedRec

            ' The account fields are emptied so the next entry starts blank. Focus then goes to
            ' the operation field.
            TXTAcctID.Text = ""
            DTXTAcctID.Text = ""

            SetFocus("TXTOprID")
        Catch ex As Exception

            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the inner XML of the first element named TagName, or "" when none exists. Malformed
    ''' input makes LoadXml throw.
    ''' </summary>
    Private Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim xmlDoc As System.Xml.XmlDocument
        Dim elemList As System.Xml.XmlNodeList
        xmlDoc = New System.Xml.XmlDocument()
        ' With no resolver, external resources such as DTDs or entities referenced by the XML are
        ' not fetched.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(Str)
        elemList = xmlDoc.GetElementsByTagName(TagName)
        If elemList.Count > 0 Then
            Return elemList.Item(0).InnerXml
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Removes every row of the operation in TXTOprID from both hidden stores. The grid store
    ''' matches on OprtnID and the entry store matches on OprID.
    ''' </summary>
    Private Function FnFillBOGrd()
        Dim dsDelBO As DataSet
        Dim dsCancBO As DataSet
        Dim strBOXml As String
        Dim intCtr As Integer
        Dim drBORw As DataRow
        Try
            If hdnOprtnDetl.Value <> "" Then

                strBOXml = hdnOprtnDetl.Value
                dsDelBO = objTdll.FnXMLToDS(strBOXml, "")
                ' Going backward keeps the indexes of rows not yet visited valid when a deleted
                ' row leaves the collection.
                For intCtr = dsDelBO.Tables(0).Rows.Count - 1 To 0 Step -1
                    drBORw = dsDelBO.Tables(0).Rows(intCtr)
                    If drBORw.Item("OprtnID") = TXTOprID.Text Then
                        drBORw.Delete()
                    End If
                Next
                If dsDelBO.Tables.Count > 0 Then
                    If dsDelBO.Tables(0).Rows.Count > 0 Then

                        hdnOprtnDetl.Value = objTdll.FnDSToXML(dsDelBO)
                    Else
                        ' With no rows left the store becomes "", which FnAddtoGrid treats as a
                        ' grid with nothing to splice into.
                        hdnOprtnDetl.Value = ""
                    End If
                Else
                    hdnOprtnDetl.Value = ""
                End If

            End If
            If hdnBOXML.Value <> "" Then

                ' Each piece between "|" separators is one entry added by FnAddtoGrid and is
                ' filtered on its own.
                Dim strtemp() As String = hdnBOXML.Value.Split("|")

                ' The store is rebuilt from the pieces that still have rows, and empty pieces are
                ' dropped.
                hdnBOXML.Value = ""
                Dim i As Integer
                For i = 0 To strtemp.Length - 1
                    dsCancBO = objTdll.FnXMLToDS(strtemp(i), "")
                    For intCtr = dsCancBO.Tables(0).Rows.Count - 1 To 0 Step -1
                        drBORw = dsCancBO.Tables(0).Rows(intCtr)
                        If drBORw.Item("OprID") = TXTOprID.Text Then
                            drBORw.Delete()
                        End If
                    Next
                    ' The "|" separator goes only between kept pieces, so the rebuilt value never
                    ' starts with one.
                    If hdnBOXML.Value <> "" Then
                        If dsCancBO.Tables.Count > 0 Then

                            If dsCancBO.Tables(0).Rows.Count > 0 Then
                                hdnBOXML.Value = hdnBOXML.Value & "|" & objTdll.FnDSToXML(dsCancBO)
                            End If
                        End If
                    Else

                        If dsCancBO.Tables.Count > 0 Then
                            If dsCancBO.Tables(0).Rows.Count > 0 Then

                                hdnBOXML.Value = objTdll.FnDSToXML(dsCancBO)

                            End If
                        End If
                    End If
                Next

            End If


        Catch Ex As Exception

            Throw

        End Try

    End Function


    ''' <summary>
    ''' Registers a startup script that calls gridLoad on GRDOprtnDet. The mapping string pairs each
    ''' page control with a grid column as control.column, with pairs separated by colons.
    ''' </summary>
    Private Function FnGridLoad()
        Try
            Dim strNonTrnxGrd As String
            strNonTrnxGrd = "<SCRIPT language='javascript'>function OnLoad(){" & _
                "gridLoad('GRDOprtnDet','OprtnDet','TXTBrID.BrID:HDNOprtnName.OprtnName:CBOCyID.Cy:TXTAcctID.AcctID:TXTOprID.OprtnID:HDNPrdID.PrdID:hdnGrdRecStatus.GrdRecStatus','btnAddToGRDOprtnDet','N'); aftergridLoad('GRDOprtnDet',event);" & _
                "} " & _
                "OnLoad() </SCRIPT>"
            ' Under the key "GrdLoad", the script is registered once per request even if this
            ' method runs more than once.
            Page.RegisterStartupScript("GrdLoad", strNonTrnxGrd)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Registers a startup script that calls fnDisableGrdBtn when the page loads.
    ''' </summary>
    Private Function FnDisableGridBtn()
        Try

            Dim strdisable As String
            strdisable = "<SCRIPT language='javascript'>function OnLoad(){fnDisableGrdBtn();} OnLoad() </SCRIPT>"
            Page.RegisterStartupScript("DisGrid", strdisable)
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnAddGridRow()
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
