''' <summary>
''' The denomination control: for each currency of DenomDet the notes and coins counted, their
''' total and whether it matches the amount to count.
''' </summary>
Public Class CyDenom
    Inherits System.Web.UI.UserControl

    Private Function VS(ByVal key As String) As String
        Return If(CStr(ViewState(key)), "")
    End Function

    Public Property CyID() As String
        Get
            Return VS("CyID")
        End Get
        Set(ByVal value As String)
            ViewState("CyID") = value
        End Set
    End Property
    Public Property SetDenomXml() As String
        Get
            Return VS("SetDenomXml")
        End Get
        Set(ByVal value As String)
            ViewState("SetDenomXml") = value
        End Set
    End Property
    Public Property SetDenomTot() As String
        Get
            Return VS("SetDenomTot")
        End Get
        Set(ByVal value As String)
            ViewState("SetDenomTot") = value
        End Set
    End Property
    Public Property GetResult() As String
        Get
            Return VS("GetResult")
        End Get
        Set(ByVal value As String)
            ViewState("GetResult") = value
        End Set
    End Property
    Public Property DenomDet() As String
        Get
            Return VS("DenomDet")
        End Get
        Set(ByVal value As String)
            ViewState("DenomDet") = value
        End Set
    End Property
    Public Property GetDenMode() As String
        Get
            Return VS("GetDenMode")
        End Get
        Set(ByVal value As String)
            ViewState("GetDenMode") = value
        End Set
    End Property
    Public Property CshXchg() As String
        Get
            Return VS("CshXchg")
        End Get
        Set(ByVal value As String)
            ViewState("CshXchg") = value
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
    End Sub
End Class
