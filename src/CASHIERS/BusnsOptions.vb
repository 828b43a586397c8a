Namespace WELNONOGEN

    ''' <summary>Builds the denomination control's markup for the amounts to count.</summary>
    Public Class CyDenom
        ''' <summary>
        ''' One section (tbody) per ITEMDET of DenomDet: the currency's denominations (table
        ''' denomination), each with a count input, then the counted total and the difference from
        ''' the Amount. DBNull or "" gives an empty table. Element ids start with CtrlID; the page
        ''' script (FnDenomCalc in cashier.js) keeps the totals and the control's hidden fields.
        ''' CyID (the branch currency) does not change the layout.
        ''' </summary>
        Public Function FnLaodCyCtrlAJAX(ByVal DenomDet As Object, ByVal CyID As String, ByVal CtrlID As String, Optional ByVal Enabled As Boolean = True) As String
            Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Dim StrDet As String = ""
            If Not IsDBNull(DenomDet) AndAlso DenomDet IsNot Nothing Then StrDet = CStr(DenomDet).Trim
            Dim Ctl As String = HttpUtility.HtmlAttributeEncode(CtrlID)
            Dim StrDis As String = If(Enabled, "", " disabled='disabled'")
            Dim sb As New StringBuilder
            sb.Append("<table id='").Append(Ctl).Append("_DenTbl' class='cydenom' data-ctrl='").Append(Ctl).Append("'>")
            If StrDet <> "" Then
                Dim XDoc As New System.Xml.XmlDocument
                XDoc.LoadXml(StrDet)
                For Each XItem As System.Xml.XmlElement In XDoc.DocumentElement.SelectNodes("ITEMDET")
                    Dim Cy As String = FnItemValue(XItem, "CyID")
                    Dim Amount As Decimal = 0
                    Decimal.TryParse(FnItemValue(XItem, "Amount"), Globalization.NumberStyles.Float, Inv, Amount)
                    Dim StrAmt As String = Amount.ToString("0.##", Inv)
                    Dim CyAt As String = HttpUtility.HtmlAttributeEncode(Cy)
                    sb.Append("<tbody class='dency' data-cy='").Append(CyAt).Append("' data-amount='").Append(StrAmt).Append("'>")
                    sb.Append("<tr class='THeading'><td colspan='3'>").Append(HttpUtility.HtmlEncode(Cy & " " & FnItemValue(XItem, "TxnType"))).Append(" : ").Append(StrAmt).Append("</td></tr>")
                    sb.Append("<tr class='denhead'><td>Denomination</td><td>Count</td><td>Value</td></tr>")
                    Dim DsDen As DataSet = DAL_WELNONO.clsWELNONO.FnGetDataSet("select denom from denomination where cyid = @p0 order by denom desc", Cy)
                    For Each DrDen As DataRow In DsDen.Tables(0).Rows
                        Dim StrDen As String = CDec(DrDen("denom")).ToString("0.##", Inv)
                        Dim StrId As String = Ctl & "_" & CyAt & "_" & StrDen.Replace(".", "_")
                        sb.Append("<tr><td class='TDNameAdd'>").Append(StrDen).Append("</td>")
                        sb.Append("<td class='TDValueAdd'><input type='text' id='").Append(StrId).Append("_CNT' class='dencnt textfocusout' size='8' maxlength='9' data-cy='").Append(CyAt).Append("' data-denom='").Append(StrDen).Append("'")
                        sb.Append(" onkeypress=""fnNumkeypress(this,0,1,999999999,'N',event);"" oninput=""fnNumonly(this,'N',event);FnDenomCalc(this);"" onchange=""FnDenomCalc(this);""").Append(StrDis).Append(" /></td>")
                        sb.Append("<td class='denval' id='").Append(StrId).Append("_VAL'>0</td></tr>")
                    Next
                    sb.Append("<tr class='dentot'><td>Counted</td><td colspan='2' id='").Append(Ctl).Append("_").Append(CyAt).Append("_TOT'>0</td></tr>")
                    sb.Append("<tr class='dendif'><td>Difference</td><td colspan='2' id='").Append(Ctl).Append("_").Append(CyAt).Append("_DIF'>").Append(StrAmt).Append("</td></tr>")
                    sb.Append("</tbody>")
                Next
            End If
            sb.Append("</table>")
            Return sb.ToString
        End Function

        ''' <summary>An ITEMDET value, written as an attribute or as a child element.</summary>
        Private Function FnItemValue(ByVal XItem As System.Xml.XmlElement, ByVal StrName As String) As String
            If XItem.HasAttribute(StrName) Then Return XItem.GetAttribute(StrName)
            Dim XChild As System.Xml.XmlNode = XItem.SelectSingleNode(StrName)
            If XChild Is Nothing Then Return ""
            Return XChild.InnerText
        End Function
    End Class

End Namespace

''' <summary>The business options of an operation: its GL heads and grid layout.</summary>
Public Class clsTTBusnsOptions
    ''' <summary>
    ''' The business-options grid of the operation, from its GL heads: one row (none when the
    ''' operation has no GL heads) whose XMLDet1 + XMLDet2 + XMLDet3 is an empty grid row
    ''' (&lt;Table&gt;&lt;CyID/&gt;&lt;Option&gt;txnoption&lt;/Option&gt;one element per GL head&lt;TxnAmount/&gt;&lt;/Table&gt;)
    ''' and XMLID names the grid's data ("XML" + operation).
    ''' </summary>
    Public Function Fn_SAM_sGetGridXML(ByVal StrKey As String, ByVal OprID As String, ByVal MnuId As String) As DataSet
        Dim dsHeads As DataSet = DAL_WELNONO.clsWELNONO.FnGetDataSet("select o.txnoption, g.glheadname from operation o join glhead g on g.oprid = o.oprid where o.oprid = @p0 order by g.slno", OprID)
        Dim ds As New DataSet
        Dim dt As DataTable = ds.Tables.Add("Table")
        dt.Columns.Add("XMLDet1", GetType(String))
        dt.Columns.Add("XMLDet2", GetType(String))
        dt.Columns.Add("XMLDet3", GetType(String))
        dt.Columns.Add("XMLID", GetType(String))
        If dsHeads.Tables(0).Rows.Count > 0 Then
            Dim StrHeads As String = ""
            For Each dr As DataRow In dsHeads.Tables(0).Rows
                StrHeads = StrHeads & "<" & dr("glheadname") & "></" & dr("glheadname") & ">"
            Next
            dt.Rows.Add("<Table><CyID></CyID><Option>" & System.Security.SecurityElement.Escape(CStr(dsHeads.Tables(0).Rows(0)("txnoption"))) & "</Option>", StrHeads, "<TxnAmount></TxnAmount></Table>", "XML" & OprID)
        End If
        Return ds
    End Function
    ''' <summary>The GL heads of the operation, in order: column GLHeadName.</summary>
    Public Function Fn_SAM_sSelOprsOptions(ByVal StrKey As String, ByVal OprID As String) As DataSet
        Return DAL_WELNONO.clsWELNONO.FnGetDataSet("select glheadname as ""GLHeadName"" from glhead where oprid = @p0 order by slno", OprID)
    End Function
    ''' <summary>
    ''' The grid columns of the business columns ("AcctID,CyID", or entries already written as
    ''' "Caption:width:align:field"): "Caption:width:align:field," each; "" for none or DBNull.
    ''' </summary>
    Public Function Fn_BuildClmStr(ByVal BusnColumns As Object) As String
        If BusnColumns Is Nothing OrElse IsDBNull(BusnColumns) Then Return ""
        Dim StrCols As String = ""
        For Each StrCol As String In CStr(BusnColumns).Split(","c)
            StrCol = Trim(StrCol)
            If StrCol = "" Then Continue For
            If StrCol.Contains(":") Then
                StrCols = StrCols & StrCol & ","
            Else
                StrCols = StrCols & StrCol.Replace("_", " ") & ":100px:Left:" & StrCol & ","
            End If
        Next
        Return StrCols
    End Function
    ''' <summary>
    ''' The header of the business-options grid GridID: a table with one th per column of
    ''' Columns ("Caption:width:align:field,…"), its data named by CtrlXML ("#id").
    ''' </summary>
    Public Function Fn_BOCtrlXML(ByVal GridID As String, ByVal Columns As String, ByVal CtrlXML As String, Optional ByVal X As String = "", Optional ByVal Y As String = "", Optional ByVal Z As String = "") As String
        Dim StrHead As String = ""
        For Each StrCol As String In Columns.Split(","c)
            Dim parts() As String = StrCol.Split(":"c)
            If parts.Length < 4 Then Continue For
            StrHead = StrHead & "<th id='" & GridID & "_" & parts(3) & "' data-field='" & parts(3) & "' style='width:" & parts(1) & ";text-align:" & LCase(parts(2)) & "'>" & System.Security.SecurityElement.Escape(parts(0)) & "</th>"
        Next
        Return "<table id='" & GridID & "' class='THeading' width='100%' border='1' data-src='" & CtrlXML & "'><tr>" & StrHead & "</tr></table>"
    End Function
End Class
