''' <summary>
''' The business-options control: the amounts of a business operation, one input per GL head of
''' the operation, kept as rows XML (CyID, TxnAmount, Option and one column per GL head).
''' </summary>
Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl

    Public Enum TTYesNo
        No = 0
        Yes = 1
        IsYes = 1
    End Enum

    Private Function VS(ByVal key As String) As String
        Return If(CStr(ViewState(key)), "")
    End Function

    Public WriteOnly Property Language() As String
        Set(ByVal value As String)
            ViewState("Language") = value
        End Set
    End Property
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

    Public Property GetXML() As String
        Get
            Return VS("GetXML")
        End Get
        Set(ByVal value As String)
            ViewState("GetXML") = value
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
    Public Property GetHdrCnt() As Integer
        Get
            Return CInt(If(ViewState("GetHdrCnt"), 0))
        End Get
        Set(ByVal value As Integer)
            ViewState("GetHdrCnt") = value
        End Set
    End Property
    Public Property GetGridRowsCnt() As Integer
        Get
            Return CInt(If(ViewState("GetGridRowsCnt"), 0))
        End Get
        Set(ByVal value As Integer)
            ViewState("GetGridRowsCnt") = value
        End Set
    End Property
    Public ReadOnly Property IsDenomReq() As TTYesNo
        Get
            Return If(VS("IsDenomReq") = "N", TTYesNo.No, TTYesNo.Yes)
        End Get
    End Property
    Public WriteOnly Property HideGrid() As TTYesNo
        Set(ByVal value As TTYesNo)
            ViewState("HideGrid") = value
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
    Public WriteOnly Property EnableGrid() As Boolean
        Set(ByVal value As Boolean)
            ViewState("EnableGrid") = value
        End Set
    End Property

    Public Sub Clear()
        GetXML = ""
        GetTotalXML = ""
        GetDeletedRec = ""
        GetHdrCnt = 0
        GetGridRowsCnt = 0
    End Sub

    Public Sub FnCreateCtrls()
    End Sub

    Public Sub FnBuildGrdProp()
    End Sub
End Class
