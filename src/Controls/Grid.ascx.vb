''' <summary>The operations grid: rows of GetGridXml, the selected row and the deleted rows.</summary>
Public Class Grid
    Inherits System.Web.UI.UserControl

    Private Function VS(ByVal key As String) As String
        Return If(CStr(ViewState(key)), "")
    End Function

    Public Property GetGridXml() As String
        Get
            Return VS("GetGridXml")
        End Get
        Set(ByVal value As String)
            ViewState("GetGridXml") = value
        End Set
    End Property
    Public Property GetTotXml() As String
        Get
            Return VS("GetTotXml")
        End Get
        Set(ByVal value As String)
            ViewState("GetTotXml") = value
        End Set
    End Property
    Public Property GetDelRows() As String
        Get
            Return VS("GetDelRows")
        End Get
        Set(ByVal value As String)
            ViewState("GetDelRows") = value
        End Set
    End Property
    Public Property GetRecNo() As String
        Get
            Return VS("GetRecNo")
        End Get
        Set(ByVal value As String)
            ViewState("GetRecNo") = value
        End Set
    End Property
    Public Property GetRecCnt() As Integer
        Get
            Return CInt(If(ViewState("GetRecCnt"), 0))
        End Get
        Set(ByVal value As Integer)
            ViewState("GetRecCnt") = value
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

    Public Sub ClearGrid()
        GetGridXml = ""
        GetTotXml = ""
        GetDelRows = ""
        GetRecNo = ""
        GetRecCnt = 0
    End Sub
End Class
