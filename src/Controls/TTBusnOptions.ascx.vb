''' <summary>
''' The business-options control: the amounts of a business operation, one input per GL head of
''' the operation, kept as rows XML (CyID, Option, TxnAmount and one column per GL head). The
''' "Add" button of the page script (cashier.js, FnBOAdd) appends a row to the hidden input HdnXML
''' of the .ascx, whose posted value is loaded before the page's Load.
''' </summary>
Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' HideGrid stores these values in ViewState as integers, and PreRender compares them back as
    ''' integers.
    ''' </summary>
    Public Enum TTYesNo
        No = 0
        Yes = 1
    End Enum

    ''' <summary>
    ''' HdnXML is the only value kept in a hidden input; every other property lives in ViewState. So
    ''' the page script can change the rows but none of the other settings.
    ''' </summary>
    Protected HdnXML As HtmlInputHidden
    Protected LitBO As Literal

    ''' <summary>
    ''' Gives "" for a key never set, so the properties built on it never return Nothing.
    ''' </summary>
    Private Function VS(ByVal key As String) As String
        Return If(CStr(ViewState(key)), "")
    End Function

    Public WriteOnly Property Language() As String
        Set(ByVal value As String)
            ViewState("Language") = value
        End Set
    End Property
    ''' <summary>
    ''' Currency is written into the data-cy attribute at PreRender, and Operation chooses what
    ''' FnCreateCtrls looks up. Like the other settings here, both persist in ViewState across
    ''' postbacks.
    ''' </summary>
    Public WriteOnly Property Currency() As String
        Set(ByVal value As String)
            ViewState("Currency") = value
        End Set
    End Property
    Public WriteOnly Property Operation() As String
        Set(ByVal value As String)
            ViewState("Operation") = value
        End Set
    End Property
    Public WriteOnly Property GetAcctID() As String
        Set(ByVal value As String)
            ViewState("GetAcctID") = value
        End Set
    End Property
    Public WriteOnly Property GetPrdID() As String
        Set(ByVal value As String)
            ViewState("GetPrdID") = value
        End Set
    End Property
    Public WriteOnly Property BrID() As String
        Set(ByVal value As String)
            ViewState("BrID") = value
        End Set
    End Property
    Public WriteOnly Property GetBusnsDt() As String
        Set(ByVal value As String)
            ViewState("GetBusnsDt") = value
        End Set
    End Property
    Public WriteOnly Property GetOprBrID() As String
        Set(ByVal value As String)
            ViewState("GetOprBrID") = value
        End Set
    End Property
    Public WriteOnly Property GetMnuID() As String
        Set(ByVal value As String)
            ViewState("GetMnuID") = value
        End Set
    End Property
    Public WriteOnly Property ScreenID() As String
        Set(ByVal value As String)
            ViewState("ScreenID") = value
        End Set
    End Property

    ''' <summary>The rows: &lt;NewDataSet&gt;&lt;Table&gt;&lt;CyID/&gt;&lt;Option/&gt;&lt;TxnAmount/&gt;&lt;GLHead/&gt;…&lt;/Table&gt;…; "" = no rows.</summary>
    Public Property GetXML() As String
        Get
            ' Returns "" when the input's value is Nothing, so callers can trim or compare it
            ' directly.
            Return If(HdnXML.Value, "")
        End Get
        Set(ByVal value As String)
            HdnXML.Value = value
        End Set
    End Property
    Public Property ShowPending() As String
        Get
            Return VS("ShowPending")
        End Get
        Set(ByVal value As String)
            ViewState("ShowPending") = value
        End Set
    End Property
    Public Property GetTotalXML() As String
        Get
            Return VS("GetTotalXML")
        End Get
        Set(ByVal value As String)
            ViewState("GetTotalXML") = value
        End Set
    End Property
    Public Property GetDeletedRec() As String
        Get
            Return VS("GetDeletedRec")
        End Get
        Set(ByVal value As String)
            ViewState("GetDeletedRec") = value
        End Set
    End Property
    Public Property GetPendingApp() As String
        Get
            Return VS("GetPendingApp")
        End Get
        Set(ByVal value As String)
            ViewState("GetPendingApp") = value
        End Set
    End Property
    Public Property GetActualApp() As String
        Get
            Return VS("GetActualApp")
        End Get
        Set(ByVal value As String)
            ViewState("GetActualApp") = value
        End Set
    End Property
    Public Property BusnColumns() As String
        Get
            Return VS("BusnColumns")
        End Get
        Set(ByVal value As String)
            ViewState("BusnColumns") = value
        End Set
    End Property
    Public Property BusnHdnColumns() As String
        Get
            Return VS("BusnHdnColumns")
        End Get
        Set(ByVal value As String)
            ViewState("BusnHdnColumns") = value
        End Set
    End Property
    ''' <summary>The number of rows in GetXML; the rows decide it, so a value set is not kept.</summary>
    Public Property GetHdrCnt() As Integer
        Get
            ' Each read parses GetXML again. Assigning to this property has no effect.
            Return FnRowCount()
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property
    ''' <summary>The number of rows in GetXML, as GetHdrCnt.</summary>
    Public Property GetGridRowsCnt() As Integer
        Get
            Return FnRowCount()
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property
    ''' <summary>operation.isdenmreq of the Operation, worked out by FnCreateCtrls.</summary>
    Public ReadOnly Property IsDenomReq() As TTYesNo
        Get
            ' Only an exact "Y", as FnCreateCtrls stored it after trimming, gives Yes. "", "N", a
            ' lowercase "y" or a FnCreateCtrls that never ran all give No.
            Return If(VS("IsDenomReq") = "Y", TTYesNo.Yes, TTYesNo.No)
        End Get
    End Property
    Public WriteOnly Property HideGrid() As TTYesNo
        Set(ByVal value As TTYesNo)
            ' Stored as Integer so PreRender can read it back with CInt; an unset value counts as
            ' No there.
            ViewState("HideGrid") = CInt(value)
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            ' Defaults to True until set. False disables every amount input and the Add button,
            ' and also sets data-edit to N.
            Return CBool(If(ViewState("Enabled"), True))
        End Get
        Set(ByVal value As Boolean)
            ViewState("Enabled") = value
        End Set
    End Property
    Public WriteOnly Property EnableGrid() As Boolean
        Set(ByVal value As Boolean)
            ViewState("EnableGrid") = value
        End Set
    End Property

    ''' <summary>
    ''' Empties the rows, total XML and deleted records. The GL heads, option and denomination flag
    ''' looked up by FnCreateCtrls are left as they were.
    ''' </summary>
    Public Sub Clear()
        GetXML = ""
        GetTotalXML = ""
        GetDeletedRec = ""
    End Sub

    ''' <summary>
    ''' Looks up the GL heads of the Operation (one amount input each), its txnoption (the rows'
    ''' Option) and its isdenmreq (IsDenomReq).
    ''' </summary>
    Public Sub FnCreateCtrls()
        Dim StrHeads As String = ""
        ' The GLHeadName of each row of the first table is joined with commas; for example, heads
        ' CASH and FEE give "CASH,FEE". With no table or no rows the list is "", and PreRender
        ' then hides the inputs table.
        Dim DsHeads As DataSet = New clsTTBusnsOptions().Fn_SAM_sSelOprsOptions("", VS("Operation"))
        If DsHeads.Tables.Count > 0 Then
            For Each DrHead As DataRow In DsHeads.Tables(0).Rows
                StrHeads = StrHeads & If(StrHeads = "", "", ",") & CStr(DrHead("GLHeadName"))
            Next
        End If
        ViewState("GLHeads") = StrHeads
        ' Both values are reset before the lookup, so a missing operation row or a null column
        ' leaves "" rather than the previous operation's value.
        ViewState("TxnOption") = ""
        ViewState("IsDenomReq") = ""
        ' The operation id is sent as parameter @p0, and only the first matching row is read.
        Dim DsOpr As DataSet = DAL_WELNONO.clsWELNONO.FnGetDataSet("select txnoption, isdenmreq from operation where oprid = @p0", VS("Operation"))
        If DsOpr.Tables.Count > 0 AndAlso DsOpr.Tables(0).Rows.Count > 0 Then
            With DsOpr.Tables(0).Rows(0)
                If Not IsDBNull(.Item("txnoption")) Then ViewState("TxnOption") = CStr(.Item("txnoption"))
                ' Trimmed so that a value with trailing spaces, such as "Y ", still equals "Y" in
                ' IsDenomReq.
                If Not IsDBNull(.Item("isdenmreq")) Then ViewState("IsDenomReq") = CStr(.Item("isdenmreq")).Trim
            End With
        End If
    End Sub

    ''' <summary>The rows table is drawn by the page script from GetXML; nothing to prepare here.</summary>
    Public Sub FnBuildGrdProp()
    End Sub

    Private Function FnRowCount() As Integer
        ' Blank XML counts as 0 rows. Otherwise each element child of the root is one row; for
        ' example, two <Table> elements give 2.
        If GetXML.Trim = "" Then Return 0
        Dim XDoc As New System.Xml.XmlDocument
        XDoc.LoadXml(GetXML)
        Return XDoc.DocumentElement.SelectNodes("*").Count
    End Function

    ''' <summary>
    ''' Writes the amount inputs (ids &lt;control&gt;_TXT&lt;GLHead&gt;), the Add button and the
    ''' place of the rows table; the data-* attributes tell the script the row's CyID and Option.
    ''' </summary>
    Private Sub TTBusnOptions_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' ClientID is attribute-encoded once and reused in every id and script argument. This lets
        ' the script find each input as <ClientID>_TXT<head>.
        Dim Id As String = HttpUtility.HtmlAttributeEncode(ClientID)
        Dim StrDis As String = If(Enabled, "", " disabled='disabled'")
        ' The rows grid is editable only when the control is enabled and EnableGrid was not set to
        ' False; an unset EnableGrid counts as True.
        Dim BlnGrid As Boolean = Enabled AndAlso CBool(If(ViewState("EnableGrid"), True))
        Dim sb As New StringBuilder
        sb.Append("<div id='").Append(Id).Append("' class='ttbo' data-cy='").Append(HttpUtility.HtmlAttributeEncode(VS("Currency")))
        sb.Append("' data-option='").Append(HttpUtility.HtmlAttributeEncode(VS("TxnOption")))
        sb.Append("' data-heads='").Append(HttpUtility.HtmlAttributeEncode(VS("GLHeads")))
        sb.Append("' data-denreq='").Append(If(IsDenomReq = TTYesNo.Yes, "Y", "N"))
        sb.Append("' data-edit='").Append(If(BlnGrid, "Y", "N")).Append("'>")
        ' With no GL heads the inputs table is still written, but hidden.
        sb.Append("<table id='").Append(Id).Append("_CtrlTable' class='THeading'").Append(If(VS("GLHeads") = "", " style='display:none'", "")).Append(">")
        Dim IntRow As Integer = 0
        ' The heads come back out of the comma list. Empty entries are skipped, so a blank list
        ' writes no rows. IntRow counts only the heads written, so the _TR ids run 0, 1, 2 and so
        ' on without gaps.
        For Each StrHead As String In VS("GLHeads").Split(","c)
            If StrHead = "" Then Continue For
            Dim H As String = HttpUtility.HtmlAttributeEncode(StrHead)
            ' The label shows the head with underscores as spaces (CASH_IN shows as "CASH IN"),
            ' while the ids keep the encoded raw name.
            sb.Append("<tr id='").Append(Id).Append("_TR").Append(IntRow).Append("'><td class='TDNameAdd'><span id='").Append(Id).Append("_LBL").Append(H).Append("' class='mandatorylabel'>").Append(HttpUtility.HtmlEncode(StrHead.Replace("_", " "))).Append("</span></td>")
            sb.Append("<td class='TDValueAdd'><input type='text' maxlength='15' id='").Append(Id).Append("_TXT").Append(H).Append("' data-head='").Append(H).Append("' class='textfocusout'")
            ' Each head input calls FnBOCalcRow with the control's id on every input, so the
            ' read-only Amount box below is filled in the browser, not by the server.
            sb.Append(" onfocus='fnOnFocusTTBsn(this,event);' onblur=""fnOnLostFocus(this,'F',event);"" onkeypress=""fnNumkeypress(this,2,1,1000000000000,'Y',event);"" oninput=""fnNumonly(this,'N',event);FnBOCalcRow('").Append(Id).Append("');""").Append(StrDis).Append(" /></td></tr>")
            IntRow += 1
        Next
        ' Read-only and out of the tab order, so the user cannot type the amount. It is disabled
        ' along with the rest when the control is not enabled.
        sb.Append("<tr><td class='TDNameAdd'>Amount</td><td class='TDValueAdd'><input type='text' id='").Append(Id).Append("_TXTTxnAmount' class='textfocusout' readonly='readonly' tabindex='-1'").Append(StrDis).Append(" />")
        sb.Append(" <input type='button' id='").Append(Id).Append("_BtnAdd' value='Add' class='bobtn' onclick=""FnBOAdd('").Append(Id).Append("');""").Append(StrDis).Append(" /> <span id='").Append(Id).Append("_Msg' class='bomsg'></span></td></tr>")
        sb.Append("</table>")
        ' The rows table is hidden only when HideGrid was set to Yes. It is written empty here and
        ' left for the page script to fill from GetXML.
        sb.Append("<table id='").Append(Id).Append("_GrdTrans' class='bogrid'").Append(If(CInt(If(ViewState("HideGrid"), TTYesNo.No)) = TTYesNo.Yes, " style='display:none'", "")).Append("></table>")
        ' The total is written as 0 at every render; any other figure comes from the script.
        sb.Append("<div class='bototal'>Total: <span id='").Append(Id).Append("_Total'>0</span></div>")
        sb.Append("</div>")
        ' The markup is built at PreRender, after the page's events, so settings changed in those
        ' events appear. The heads, option and flag come from ViewState, so FnCreateCtrls must
        ' have run on this request or an earlier one.
        LitBO.Text = sb.ToString
    End Sub
End Class
