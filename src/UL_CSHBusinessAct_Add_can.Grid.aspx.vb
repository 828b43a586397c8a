' Merges a cash business-activity entry's rows into an operation grid and totals that grid by
' currency. It comes in two variants: FnAddtoGridAJAX works on XML strings passed in and returns
' both results in one XML record, while FnAddtoGrid reads and writes page controls and hidden
' fields directly. Both first collapse input rows that share AcctID and CyID into one ITEMDET row
' with a summed Amount, then splice those rows into the existing grid XML before its closing
' NewDataSet tag, then reparse the whole grid to build per-currency totals with DenAmt zeroed.
' HDNBOXML keeps each entered payload in a pipe-separated list, and FnFillBOGrd filters that list
' and the grid XML by operation ID.
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls

Partial Public Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' strGetXML is the entry's XML; strGrdXML is the current grid XML, which may be "" or the
    ''' empty "&lt;NewDataSet/&gt;". Returns one ITEMDET row whose CSHDenmDetl_DenomDet column holds
    ''' the per-currency totals and whose OprtnDet_GrdXml column holds the merged grid XML.
    ''' </summary>
    Function FnAddtoGridAJAX(ByVal strGetXML As String, ByVal strGrdXML As String) As String
        Dim dblAmount As Double
        Dim intCnt As Integer
        Dim intCnt1 As Integer
        Dim intCnt2 As Integer
        ' Set from the Option column of the first input row whenever a grid row is added; it stays
        ' Nothing if the input has no rows, and it later fills TxnType on every currency total.
        Dim strCSHTxnType As String

        'For 'C'
        Dim funFound As Boolean = False
        Dim funXmlDs As DataSet
        Dim funDs As DataSet
        Dim funDr As DataRow
        Dim funcols As DataColumnCollection
        Dim funitem As DataRow
        Dim dsret As String
        Try
            funFound = False

            ' Call fn to convert XML to DS

            funXmlDs = objTdll.FnXMLToDS(strGetXML, "")   'defined in common 'strClnt

            'Create a DataTable using a DataSet
            funDs = New DataSet
            ' Every column is typed String, so Amount is held as text and goes through CDbl
            ' whenever it is summed.
            funDs.Tables.Add("Table")

            'Reference columns in the DataTable
            funcols = funDs.Tables(0).Columns

            ' To set name of table
            funDs.Tables(0).TableName = "ITEMDET"

            ' In column collection, use 'Add' method to add columns to be in DataTable
            With funcols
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

            ' Amount addition according to acctID

            For intCnt = 0 To funXmlDs.Tables(0).Rows.Count - 1

                ' Rows with the same AcctID and CyID are merged. For example, inputs (A, USD,
                ' 100), (A, USD, 50), (B, USD, 20) give two grid rows: (A, USD, 150) and (B, USD,
                ' 20).
                If funDs.Tables(0).Rows.Count > 0 Then

                    funFound = False

                    ' A blank TxnAmount is written back as "0" so that CDbl below does not fail on
                    ' an empty string. This only happens once funDs has a row; the first row is
                    ' covered by the IIf in the Else branch instead.
                    If funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount") = "" Then
                        funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount") = "0"
                    End If
                    ' Exit For leaves intCnt2 on the matching row, and the merge branch further
                    ' down relies on that index.
                    For intCnt2 = 0 To funDs.Tables(0).Rows.Count - 1
                        If funXmlDs.Tables(0).Rows(intCnt).Item("AcctID") = funDs.Tables(0).Rows(intCnt2).Item("AcctID") And _
                        funXmlDs.Tables(0).Rows(intCnt).Item("CyID") = funDs.Tables(0).Rows(intCnt2).Item("Cy") Then

                            dblAmount = CDbl(funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount")) + CDbl(funDs.Tables(0).Rows(intCnt2).Item("Amount"))

                            funFound = True
                            Exit For
                        End If
                        ' Each non-matching row resets dblAmount to the input amount, so if the
                        ' scan ends without a match, the new grid row starts from this row's own
                        ' value.
                        dblAmount = IIf(funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount") = "", 0, funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount"))
                    Next
                Else
                    'DT0140 - added to change condition 27-Sep-2011
                    dblAmount = IIf(funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount") = "", 0, funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount"))

                End If

                If funFound = False Then

                    funDr = funDs.Tables(0).NewRow
                    funDs.Tables(0).Rows.Add(funDr)
                    ' intCnt1 counts the rows added so far, so it is always the index of the row
                    ' just appended.
                    funitem = funDs.Tables(0).Rows(intCnt1)
                    'DTXTAOprtnID
                    If funXmlDs.Tables(0).Columns.Contains("OprtnName") Then
                        ' The operation name comes from OprtnName when the input has that column,
                        ' otherwise from DTXTAOprtnID.
                        funitem("OprtnName") = funXmlDs.Tables(0).Rows(intCnt)("OprtnName")
                    Else
                        funitem("OprtnName") = funXmlDs.Tables(0).Rows(intCnt)("DTXTAOprtnID")

                    End If

                    funitem("BrID") = funXmlDs.Tables(0).Rows(intCnt)("BrID")
                    funitem("AcctID") = funXmlDs.Tables(0).Rows(intCnt)("AcctID")
                    funitem("Amount") = dblAmount
                    funitem("Cy") = funXmlDs.Tables(0).Rows(intCnt)("CyID")
                    ' Holds the whole input set serialized as it stands at this point, not just
                    ' the current row.
                    funitem("XMLStr") = objTdll.FnDSToXML(funXmlDs)
                    funitem("OprtnID") = funXmlDs.Tables(0).Rows(intCnt)("OprID")
                    funitem("PrdID") = funXmlDs.Tables(0).Rows(intCnt)("PrdID")
                    funitem("GrdRecStatus") = ""
                    ' Always read from the first input row, whichever row is being added.
                    strCSHTxnType = funXmlDs.Tables(0).Rows(0).Item("Option")
                    funitem = Nothing

                    intCnt1 = intCnt1 + 1
                Else
                    ' A merged amount goes to the matching row, which intCnt2 still points at.
                    funDs.Tables(0).Rows(intCnt2).Item("Amount") = dblAmount

                End If
            Next

            Dim strTagXml As String
            strTagXml = ""
            ' With no grid yet, the new rows become the grid. Otherwise the new rows, minus their
            ' opening NewDataSet tag, are placed before the grid's closing tag. This relies on
            ' FnXMLInAttrFrmt output starting with <NewDataSet> and ending with </NewDataSet>.
            If strGrdXML = "" Then
                strTagXml = strTagXml & objTdll.FnXMLInAttrFrmt(funDs)
            Else
                strTagXml = strGrdXML
                Dim strGrdRec As String
                ' Bug 1258:UAT Editable grid having the wrong total.
                strGrdRec = objTdll.FnXMLInAttrFrmt(funDs).Replace("<NewDataSet>", "")
                ' The self-closed empty grid has no closing tag to replace, so the opening tag is
                ' restored and the new rows, which keep their own closing tag, are appended.
                If strTagXml = "<NewDataSet/>" Then
                    strTagXml = "<NewDataSet>" & strGrdRec
                Else
                    ' Grid "<NewDataSet>[old rows]</NewDataSet>" becomes "<NewDataSet>[old
                    ' rows][new rows]</NewDataSet>", with one closing tag left.
                    strTagXml = strTagXml.Replace("</NewDataSet>", strGrdRec)
                End If
            End If
            'conversion of XML to DS
            Dim ds As DataSet
            ds = New DataSet
            ds.Tables.Add("Table")
            'To create columns in a DS table
            Dim cols As DataColumnCollection
            cols = ds.Tables(0).Columns
            ds.Tables(0).TableName = "ITEMDET"
            intCnt1 = 0
            ' The DataSet and table names set the element names in the totals XML that the
            ' denomination detail consumes.
            ds.DataSetName = "DenomDet"
            funFound = False
            'To add columns
            With cols
                .Add("CyID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("DenAmt", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
            End With
            ' The combined grid is reparsed, so the totals cover both the earlier rows and the
            ' rows just added.
            funDs = objTdll.FnXMLToDS(strTagXml, "")   'defined in common 'strClnt
            Dim rw As DataRow
            Dim dr As DataRow
            ' Totals are per currency only, across all accounts. For example, grid amounts USD
            ' 100, EUR 50, USD 30 give USD 130 and EUR 50.
            For intCnt = 0 To funDs.Tables(0).Rows.Count - 1
                If ds.Tables(0).Rows.Count > 0 Then
                    funFound = False
                    For intCnt2 = 0 To ds.Tables(0).Rows.Count - 1
                        If funDs.Tables(0).Rows(intCnt).Item("Cy") = ds.Tables(0).Rows(intCnt2).Item("CyID") Then
                            dblAmount = CDbl(funDs.Tables(0).Rows(intCnt).Item("Amount")) + dblAmount

                            funFound = True
                            Exit For
                        End If
                        ' Until a match is found, dblAmount holds this row's own amount, which is
                        ' what a new currency row starts with.
                        dblAmount = funDs.Tables(0).Rows(intCnt).Item("Amount")
                    Next
                Else
                    dblAmount = funDs.Tables(0).Rows(intCnt).Item("Amount")
                End If

                ' A currency row is added only when none matches, so each CyID appears once in ds.
                If funFound = False Then

                    dr = ds.Tables(0).NewRow
                    ds.Tables(0).Rows.Add(dr)
                    rw = ds.Tables(0).Rows(intCnt1)
                    rw("CyID") = funDs.Tables(0).Rows(intCnt)("Cy")
                    rw("Amount") = dblAmount
                    rw("DenAmt") = "0"
                    rw("TxnType") = strCSHTxnType
                    rw = Nothing

                    intCnt1 = intCnt1 + 1
                Else
                    ' A merge adds this grid row's amount to the stored total and resets DenAmt to
                    ' 0, so any denomination split must be entered again.
                    For intCnt2 = 0 To ds.Tables(0).Rows.Count - 1
                        If funDs.Tables(0).Rows(intCnt).Item("Cy") = ds.Tables(0).Rows(intCnt2).Item("CyID") Then
                            ds.Tables(0).Rows(intCnt2).Item("Amount") = CDbl(ds.Tables(0).Rows(intCnt2).Item("Amount")) + CDbl(funDs.Tables(0).Rows(intCnt).Item("Amount"))
                            ds.Tables(0).Rows(intCnt2).Item("DenAmt") = 0
                        End If
                    Next
                End If

            Next
            Dim dsXml As DataSet
            dsXml = New DataSet
            dsXml.Tables.Add("Table")
            Dim colxml As DataColumnCollection
            colxml = dsXml.Tables(0).Columns
            dsXml.Tables(0).TableName = "ITEMDET"
            intCnt1 = 0
            With colxml
                .Add("CSHDenmDetl_DenomDet", Type.GetType("System.String"))
                .Add("OprtnDet_GrdXml", Type.GetType("System.String"))
            End With
            Dim r As DataRow

            ' Wraps both results in a single row so they can be returned as one XML string.
            r = dsXml.Tables(0).NewRow
            dsXml.Tables(0).Rows.Add(r)
            Dim rr As DataRow = dsXml.Tables(0).Rows(intCnt1)
            rr("CSHDenmDetl_DenomDet") = objTdll.FnXMLInAttrFrmt(ds)
            rr("OprtnDet_GrdXml") = strTagXml
            rr = Nothing
            Return objTdll.FnDSToXML(dsXml)


        Catch
            ' A bare Throw rethrows the exception with its stack trace intact.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same pipeline as FnAddtoGridAJAX, but it reads the entry from TTBCSHBusnsAct and the grid
    ''' from GRDOprtnDet, writes the results back to the grid, HDNOprtnDetl and DENCSHDenmDetl, then
    ''' resets the entry control for the next record.
    ''' </summary>
    Private Function FnAddtoGrid()
        Dim dblAmount As Double
        Dim intCnt As Integer
        Dim intCnt1 As Integer
        Dim intCnt2 As Integer
        Dim strCSHTxnType As String

        'For 'C'
        Dim funFound As Boolean = False
        Dim funXmlDs As DataSet
        Dim funDs As DataSet
        Dim funDr As DataRow
        Dim funcols As DataColumnCollection
        Dim funitem As DataRow


        Try

            funFound = False

            'Bug 47627 - Multiple debit/credit for same BO was not getting added to the xml
            If HDNUpdFlag.Value = "Y" Then  'if record is edited
                ' When a record is being edited, the whole HDNBOXML list is replaced by the
                ' current payload. New entries are appended after a "|", which is the separator
                ' FnFillBOGrd splits on.
                HDNBOXML.Value = TTBCSHBusnsAct.GetXML
            Else
                If HDNBOXML.Value = "" Then 'store BO record
                    HDNBOXML.Value = TTBCSHBusnsAct.GetXML
                Else
                    HDNBOXML.Value = HDNBOXML.Value & "|" & TTBCSHBusnsAct.GetXML 'strclnt
                End If
            End If

            ' Call fn to convert XML to DS

            funXmlDs = objTdll.FnXMLToDS(TTBCSHBusnsAct.GetXML, "")   'defined in common 'strClnt

            'Create a DataTable using a DataSet
            funDs = New DataSet
            funDs.Tables.Add("Table")

            'Reference columns in the DataTable
            funcols = funDs.Tables(0).Columns

            ' To set name of table
            funDs.Tables(0).TableName = "ITEMDET"

            ' In column collection, use 'Add' method to add columns to be in DataTable
            With funcols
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

            ' Amount addition according to acctID

            For intCnt = 0 To funXmlDs.Tables(0).Rows.Count - 1

                If funDs.Tables(0).Rows.Count > 0 Then
                    funFound = False
                    'BOV/020 If value is blank then default will be set as 0
                    If funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount") = "" Then
                        funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount") = "0"
                    End If
                    For intCnt2 = 0 To funDs.Tables(0).Rows.Count - 1
                        If funXmlDs.Tables(0).Rows(intCnt).Item("AcctID") = funDs.Tables(0).Rows(intCnt2).Item("AcctID") And _
                        funXmlDs.Tables(0).Rows(intCnt).Item("CyID") = funDs.Tables(0).Rows(intCnt2).Item("Cy") Then

                            dblAmount = CDbl(funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount")) + CDbl(funDs.Tables(0).Rows(intCnt2).Item("Amount"))

                            funFound = True
                            Exit For
                        End If
                        dblAmount = IIf(funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount") = "", 0, funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount"))
                    Next
                Else
                    'DT0140 - added to change condition 27-Sep-2011
                    dblAmount = IIf(funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount") = "", 0, funXmlDs.Tables(0).Rows(intCnt).Item("TxnAmount"))

                End If

                If funFound = False Then

                    funDr = funDs.Tables(0).NewRow
                    funDs.Tables(0).Rows.Add(funDr)
                    funitem = funDs.Tables(0).Rows(intCnt1)
                    'DTXTAOprtnID
                    If funXmlDs.Tables(0).Columns.Contains("OprtnName") Then
                        funitem("OprtnName") = funXmlDs.Tables(0).Rows(intCnt)("OprtnName")
                    Else
                        funitem("OprtnName") = funXmlDs.Tables(0).Rows(intCnt)("DTXTAOprtnID")

                    End If

                    funitem("BrID") = funXmlDs.Tables(0).Rows(intCnt)("BrID")
                    funitem("AcctID") = funXmlDs.Tables(0).Rows(intCnt)("AcctID")
                    funitem("Amount") = dblAmount
                    funitem("Cy") = funXmlDs.Tables(0).Rows(intCnt)("CyID")
                    funitem("XMLStr") = objTdll.FnDSToXML(funXmlDs)
                    funitem("OprtnID") = funXmlDs.Tables(0).Rows(intCnt)("OprID")
                    funitem("PrdID") = funXmlDs.Tables(0).Rows(intCnt)("PrdID")
                    funitem("GrdRecStatus") = ""
                    ' Always read from the first input row, whichever row is being added.
                    strCSHTxnType = funXmlDs.Tables(0).Rows(0).Item("Option")
                    funitem = Nothing

                    intCnt1 = intCnt1 + 1
                Else
                    ' intCnt2 still points at the matching row, because the scan stopped there.
                    funDs.Tables(0).Rows(intCnt2).Item("Amount") = dblAmount

                End If
            Next

            'MAKING TAG XML 
            HDNOprtnDetl.Value = GRDOprtnDet.GetGridXml()
            Dim strGrdXml As String

            ' Same splice as in FnAddtoGridAJAX. An empty hidden field means the new rows become
            ' the whole grid.
            If HDNOprtnDetl.Value = "" Then
                HDNOprtnDetl.Value = HDNOprtnDetl.Value & objTdll.FnXMLInAttrFrmt(funDs)   'creating in tag xml format
            Else
                strGrdXml = objTdll.FnXMLInAttrFrmt(funDs).Replace("<NewDataSet>", "")
                If HDNOprtnDetl.Value = "<NewDataSet/>" Then
                    HDNOprtnDetl.Value = "<NewDataSet>" & strGrdXml
                Else
                    HDNOprtnDetl.Value = HDNOprtnDetl.Value.Replace("</NewDataSet>", strGrdXml)
                End If
            End If
            ' Writing the merged XML back keeps the grid control and HDNOprtnDetl in step.
            GRDOprtnDet.GetGridXml = HDNOprtnDetl.Value

            'conversion of XML to DS
            Dim ds As DataSet
            ds = New DataSet
            ds.Tables.Add("Table")
            'To create columns in a DS table
            Dim cols As DataColumnCollection
            cols = ds.Tables(0).Columns
            ds.Tables(0).TableName = "ITEMDET"
            intCnt1 = 0
            ds.DataSetName = "DenomDet"
            funFound = False
            'To add columns
            With cols
                .Add("CyID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("DenAmt", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
            End With
            funDs = objTdll.FnXMLToDS(HDNOprtnDetl.Value, "")   'defined in common 'strClnt
            Dim rw As DataRow
            Dim dr As DataRow
            For intCnt = 0 To funDs.Tables(0).Rows.Count - 1
                If ds.Tables(0).Rows.Count > 0 Then
                    funFound = False
                    For intCnt2 = 0 To ds.Tables(0).Rows.Count - 1
                        If funDs.Tables(0).Rows(intCnt).Item("Cy") = ds.Tables(0).Rows(intCnt2).Item("CyID") Then
                            dblAmount = CDbl(funDs.Tables(0).Rows(intCnt).Item("Amount")) + dblAmount
                            funFound = True
                            Exit For
                        End If
                        dblAmount = funDs.Tables(0).Rows(intCnt).Item("Amount")
                    Next
                Else
                    dblAmount = funDs.Tables(0).Rows(intCnt).Item("Amount")
                End If

                If funFound = False Then

                    dr = ds.Tables(0).NewRow
                    ds.Tables(0).Rows.Add(dr)
                    rw = ds.Tables(0).Rows(intCnt1)
                    rw("CyID") = funDs.Tables(0).Rows(intCnt)("Cy")
                    rw("Amount") = dblAmount
                    rw("DenAmt") = "0"
                    rw("TxnType") = strCSHTxnType
                    rw = Nothing

                    intCnt1 = intCnt1 + 1
                Else
                    For intCnt2 = 0 To ds.Tables(0).Rows.Count - 1
                        If funDs.Tables(0).Rows(intCnt).Item("Cy") = ds.Tables(0).Rows(intCnt2).Item("CyID") Then
                            ds.Tables(0).Rows(intCnt2).Item("Amount") = CDbl(ds.Tables(0).Rows(intCnt2).Item("Amount")) + CDbl(funDs.Tables(0).Rows(intCnt).Item("Amount"))
                            ds.Tables(0).Rows(intCnt2).Item("DenAmt") = 0
                        End If
                    Next
                End If

            Next
            ' The per-currency totals replace the denomination control's data each time a row is
            ' added.
            DENCSHDenmDetl.DenomDet = objTdll.FnXMLInAttrFrmt(ds)

            'updating Grid
            FnGridLoad()

            ' The entry payload is cleared after use, so the next add starts from fresh input.
            TTBCSHBusnsAct.GetXML = "" 'strClnt

            'to store static varibale values
            Dim ActualApp As String = TTBCSHBusnsAct.GetActualApp
            Dim DeletedRec As String = TTBCSHBusnsAct.GetDeletedRec

            'clear values
            TTBCSHBusnsAct.Clear()

            'assign back static varibale values 
            TTBCSHBusnsAct.GetActualApp = ActualApp
            TTBCSHBusnsAct.GetDeletedRec = DeletedRec

            TXTAcctID.Text = "" 'strClnt
            DTXTAcctID.Text = ""

            ' Focus goes back to the operation ID field for the next entry.
            SetFocus("TXTOprID")


        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the inner XML, including any child markup, of the first element named TagName, or ""
    ''' when there is none. LoadXml throws if Str is not well-formed XML.
    ''' </summary>
    Private Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim srDoc As XmlDocument
        srDoc = New XmlDocument
        srDoc.LoadXml(Str)
        Dim Nodes As XmlNodeList
        Nodes = srDoc.GetElementsByTagName(TagName)
        If Nodes.Count > 0 Then
            Return Nodes(0).InnerXml
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Removes every row for the operation in TXTOprID from both the grid XML and each
    ''' pipe-separated payload in HDNBOXML, so the operation can be re-entered without duplicates.
    ''' </summary>
    Private Function FnFillBOGrd()
        Try

            Dim GrdXml As String
            If HDNOprtnDetl.Value <> "" Then
                'search and delete users business object from the GrdXml
                GrdXml = HDNOprtnDetl.Value
                Dim ds As DataSet
                ds = objTdll.FnXMLToDS(GrdXml, "")
                ' Iterating from the end keeps the remaining indices valid if Delete removes a row
                ' outright.
                For Cnt As Integer = ds.Tables(0).Rows.Count - 1 To 0 Step -1
                    Dim row As DataRow = ds.Tables(0).Rows(Cnt)
                    ' Grid rows carry the operation ID as OprtnID, while entry payloads carry it
                    ' as OprID, which is mapped to OprtnID when the grid rows are built.
                    If row.Item("OprtnID") = TXTOprID.Text Then
                        row.Delete()
                    End If
                Next
                If ds.Tables.Count > 0 Then
                    If ds.Tables(0).Rows.Count > 0 Then
                        HDNOprtnDetl.Value = objTdll.FnDSToXML(ds)
                    Else
                        ' A grid with no rows left is stored as "", which FnAddtoGrid treats as
                        ' having no grid yet.
                        HDNOprtnDetl.Value = ""
                    End If
                Else
                    HDNOprtnDetl.Value = ""
                End If
            End If

            If HDNBOXML.Value <> "" Then
                Dim tmpXmlGrd() As String = HDNBOXML.Value.Split("|")
                ' The list is rebuilt from the split pieces, so it is cleared before the loop.
                HDNBOXML.Value = ""
                Dim ds As DataSet
                For I As Integer = 0 To tmpXmlGrd.Length - 1
                    ds = objTdll.FnXMLToDS(tmpXmlGrd(I), "")
                    For Cnt As Integer = ds.Tables(0).Rows.Count - 1 To 0 Step -1
                        Dim row As DataRow = ds.Tables(0).Rows(Cnt)
                        If row.Item("OprID") = TXTOprID.Text Then
                            row.Delete()
                        End If
                    Next
                    ' The first surviving payload gets no leading separator, and payloads left
                    ' with no rows are dropped from the list.
                    If HDNBOXML.Value <> "" Then
                        If ds.Tables.Count > 0 Then
                            If ds.Tables(0).Rows.Count > 0 Then
                                HDNBOXML.Value = HDNBOXML.Value & "|" & objTdll.FnDSToXML(ds)
                            End If
                        End If
                    Else
                        If ds.Tables.Count > 0 Then
                            If ds.Tables(0).Rows.Count > 0 Then
                                HDNBOXML.Value = objTdll.FnDSToXML(ds)
                            End If
                        End If
                    End If
                Next
            End If

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Registers a client-side OnLoad that reloads GRDOprtnDet and then calls aftergridLoad.
    ''' </summary>
    Private Function FnGridLoad()

        Try
            Dim strGridObjNm As String
            Dim strOnLoadScript As String
            strGridObjNm = "GRDOprtnDet"
            strOnLoadScript = "<SCRIPT language='javascript'>"
            ' Each "control.column" pair, separated by ":", links a page control to a grid column.
            ' The column names must match the ITEMDET columns built in FnAddtoGrid.
            strOnLoadScript = strOnLoadScript & "function OnLoad(){gridLoad('" & strGridObjNm & "','OprtnDet','TXTBrID.BrID:HDNOprtnName.OprtnName:CBOCyID.Cy:TXTAcctID.AcctID:TXTOprID.OprtnID:HDNPrdID.PrdID:hdnGrdRecStatus.GrdRecStatus','btnAddToGRDOprtnDet','N'); aftergridLoad('" & strGridObjNm & "',event);}  </SCRIPT>"
            ' Scripts registered under the same key are kept only once per request, so repeated
            ' calls in one postback add one copy.
            Page.RegisterStartupScript("GrdLoad", strOnLoadScript)
        Catch objException As Exception
            'finish with exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Registers a client-side OnLoad that calls fnDisableGrdBtn, under its own key "DisGrid".
    ''' </summary>
    Private Function FnDisableGridBtn()

        Try

            Dim strOnLoadScript As String

            strOnLoadScript = "<SCRIPT language='javascript'>"
            strOnLoadScript = strOnLoadScript & "function OnLoad(){fnDisableGrdBtn();} </SCRIPT>"

            Page.RegisterStartupScript("DisGrid", strOnLoadScript)

        Catch
            Throw
        End Try

    End Function

    Private Function FnAddGridRow()
        Try


        Catch
            Throw
        End Try
    End Function
End Class
