''' <summary>
''' The denomination control: for each currency of DenomDet the notes and coins counted, their
''' total and whether it matches the amount to count. The values the page reads and writes live in
''' hidden inputs of the .ascx (posted values are loaded before the page's Load); the page script
''' (cashier.js, FnDenomCalc) fills SetDenomXml, SetDenomTot and GetResult as the user counts.
''' </summary>
Public Class CyDenom
    Inherits System.Web.UI.UserControl

    Protected HdnDenomXml As HtmlInputHidden
    Protected HdnDenomTot As HtmlInputHidden
    Protected HdnResult As HtmlInputHidden
    Protected HdnDenomDet As HtmlInputHidden
    Protected HdnDenMode As HtmlInputHidden
    Protected HdnCshXchg As HtmlInputHidden
    Protected LitDenom As Literal

    Public Property CyID() As String
        Get
            Return If(CStr(ViewState("CyID")), "")
        End Get
        Set(ByVal value As String)
            ViewState("CyID") = value
        End Set
    End Property
    ''' <summary>The counts entered: &lt;NewDataSet&gt;&lt;Table&gt;&lt;CyID/&gt;&lt;Denom/&gt;&lt;Cnt/&gt;&lt;/Table&gt;…</summary>
    Public Property SetDenomXml() As String
        Get
            Return If(HdnDenomXml.Value, "")
        End Get
        Set(ByVal value As String)
            HdnDenomXml.Value = value
        End Set
    End Property
    Public Property SetDenomTot() As String
        Get
            Return If(HdnDenomTot.Value, "")
        End Get
        Set(ByVal value As String)
            HdnDenomTot.Value = value
        End Set
    End Property
    Public Property GetResult() As String
        Get
            Return If(HdnResult.Value, "")
        End Get
        Set(ByVal value As String)
            HdnResult.Value = value
        End Set
    End Property
    ''' <summary>The amounts to count: &lt;DenomDet&gt;&lt;ITEMDET CyID Amount DenAmt TxnType/&gt;…</summary>
    Public Property DenomDet() As String
        Get
            Return If(HdnDenomDet.Value, "")
        End Get
        Set(ByVal value As String)
            HdnDenomDet.Value = value
        End Set
    End Property
    Public Property GetDenMode() As String
        Get
            Return If(HdnDenMode.Value, "")
        End Get
        Set(ByVal value As String)
            HdnDenMode.Value = value
        End Set
    End Property
    Public Property CshXchg() As String
        Get
            Return If(HdnCshXchg.Value, "")
        End Get
        Set(ByVal value As String)
            HdnCshXchg.Value = value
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

    Public Sub Clear()
        SetDenomXml = ""
        SetDenomTot = ""
        GetResult = ""
        DenomDet = ""
        GetDenMode = ""
        CshXchg = ""
    End Sub

    ''' <summary>The sections are laid out from DenomDet as it stands after the page's events.</summary>
    Private Sub CyDenom_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        LitDenom.Text = New WELNONOGEN.CyDenom().FnLaodCyCtrlAJAX(DenomDet, CyID, ClientID, Enabled)
    End Sub
End Class
