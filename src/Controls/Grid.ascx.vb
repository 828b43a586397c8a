Imports System.Xml

''' <summary>
''' The operations grid: rows of GetGridXml (&lt;NewDataSet&gt;&lt;ITEMDET OprtnName BrID AcctID Amount Cy
''' XMLStr OprtnID PrdID GrdRecStatus/&gt;…&lt;/NewDataSet&gt;), the selected row and the deleted rows.
''' The values live in hidden inputs, so the posted values are there before the page's Load and
''' the page script can change them (grid.js: gridRender, gridRowClick).
''' </summary>
Public Class Grid
    Inherits System.Web.UI.UserControl

    Protected WithEvents hdnGridXml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTotXml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDelRows As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnRecNo As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnRecCnt As System.Web.UI.HtmlControls.HtmlInputHidden

    Public Property GetGridXml() As String
        Get
            Return hdnGridXml.Value
        End Get
        Set(ByVal value As String)
            hdnGridXml.Value = value
        End Set
    End Property
    Public Property GetTotXml() As String
        Get
            Return hdnTotXml.Value
        End Get
        Set(ByVal value As String)
            hdnTotXml.Value = value
        End Set
    End Property
    Public Property GetDelRows() As String
        Get
            Return hdnDelRows.Value
        End Get
        Set(ByVal value As String)
            hdnDelRows.Value = value
        End Set
    End Property
    ''' <summary>The selected row, 1-based ("" = none).</summary>
    Public Property GetRecNo() As String
        Get
            Return hdnRecNo.Value
        End Get
        Set(ByVal value As String)
            hdnRecNo.Value = value
        End Set
    End Property
    Public Property GetRecCnt() As Integer
        Get
            ' Val reads the leading number and gives 0 for blank or non-numeric text, so a fresh
            ' grid reports 0 rows instead of throwing. CInt then rounds any fraction.
            Return CInt(Val(hdnRecCnt.Value))
        End Get
        Set(ByVal value As Integer)
            hdnRecCnt.Value = CStr(value)
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            Return CBool(If(ViewState("Enabled"), True))
        End Get
        Set(ByVal value As Boolean)
            ViewState("Enabled") = value
        End Set
    End Property

    ''' <summary>
    ''' All five inputs are reset. The count set to 0 here is recomputed anyway by OnPreRender from
    ''' the now empty XML.
    ''' </summary>
    Public Sub ClearGrid()
        GetGridXml = ""
        GetTotXml = ""
        GetDelRows = ""
        GetRecNo = ""
        GetRecCnt = 0
    End Sub

    ''' <summary>The rows of a grid XML, each as its column values (attribute or element form).</summary>
    Public Shared Function FnGridRows(ByVal StrXml As String) As List(Of Dictionary(Of String, String))
        Dim rows As New List(Of Dictionary(Of String, String))
        ' Blank or whitespace-only XML gives an empty list without parsing. Non-blank XML that is
        ' malformed makes LoadXml throw.
        If Trim(StrXml) = "" Then Return rows
        Dim doc As New XmlDocument
        ' With no resolver, the document does not fetch external resources such as DTDs while it
        ' loads.
        doc.XmlResolver = Nothing
        doc.LoadXml(StrXml)
        ' Each element child of the root is one row, whatever its name; whitespace, text and
        ' comments between rows are skipped. For example, <NewDataSet><ITEMDET BrID="1"/><ITEMDET
        ' BrID="2"/></NewDataSet> gives two rows.
        For Each node As XmlNode In doc.DocumentElement.ChildNodes
            If node.NodeType <> XmlNodeType.Element Then Continue For
            ' Keys ignore case, so "Amount" and "AMOUNT" read the same column.
            Dim row As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each att As XmlAttribute In node.Attributes
                row(att.Name) = att.Value
            Next
            ' Child elements are read after the attributes, so an element wins over an attribute
            ' of the same name. For example, <ITEMDET Amount="5"><Amount>7</Amount></ITEMDET>
            ' yields Amount 7.
            For Each child As XmlNode In node.ChildNodes
                If child.NodeType = XmlNodeType.Element Then row(child.Name) = child.InnerText
            Next
            rows.Add(row)
        Next
        Return rows
    End Function

    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        MyBase.OnPreRender(e)
        ' The count is taken after the base PreRender, from the XML as posted or as changed by the
        ' page's events. The hidden input then carries the current count to the script.
        GetRecCnt = FnGridRows(GetGridXml).Count
    End Sub

    ''' <summary>The same table grid.js (gridRender) builds from the XML.</summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Dim id As String = ClientID
        ' Every cell value passes through HTML encoding before it enters the markup.
        Dim enc As Func(Of String, String) = Function(s) System.Web.HttpUtility.HtmlEncode(s)
        writer.Write("<div id=""" & id & """ class=""TTGrid"" data-enabled=""" & If(Enabled, "Y", "N") & """>")
        ' The base render writes the control's own markup, including its hidden inputs, inside the
        ' wrapper div, so the script finds them under the grid's ClientID.
        MyBase.Render(writer)
        Dim sb As New StringBuilder
        sb.Append("<table id=""" & id & "_Tbl"" class=""TTGridTbl"" width=""100%"" border=""1"" cellspacing=""0"" cellpadding=""2"">")
        sb.Append("<tr class=""THeading""><th>Operation</th><th>Branch</th><th>Account</th><th>Amount</th><th>Currency</th></tr>")
        Dim n As Integer = 0
        For Each row As Dictionary(Of String, String) In FnGridRows(GetGridXml)
            n += 1
            Dim cell As Func(Of String, String) = Function(k) If(row.ContainsKey(k), enc(row(k)), "")
            ' Rows are numbered from 1. The row whose number as text equals GetRecNo gets the
            ' selected class, so "" or a number past the last row selects nothing. The row id is
            ' <ClientID>_R<n>, and a click passes n to gridRowClick.
            sb.Append("<tr id=""" & id & "_R" & n & """ class=""TTGridRow" & If(CStr(n) = GetRecNo, " TTGridSel", "") & """ onclick=""gridRowClick('" & id & "'," & n & ");"">")
            ' A column missing from a row gives an empty cell. Only these five columns are shown;
            ' the others, such as XMLStr and OprtnID, stay in the XML only.
            sb.Append("<td>" & cell("OprtnName") & "</td><td>" & cell("BrID") & "</td><td>" & cell("AcctID") & "</td><td align=""right"">" & cell("Amount") & "</td><td>" & cell("Cy") & "</td></tr>")
        Next
        ' Closes the table and also the wrapper div that was opened before MyBase.Render.
        sb.Append("</table></div>")
        writer.Write(sb.ToString)
    End Sub
End Class
