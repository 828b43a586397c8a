''' <summary>The denomination control as the second business-activity screen names it.</summary>
Public Class CyDenom_can
    Inherits CyDenom

    Public Function FnLaodCyCtrlAJAX(ByVal DenomDet As Object, ByVal CyID As String, ByVal CtrlID As String) As String
        Return (New WELNONOGEN.CyDenom).FnLaodCyCtrlAJAX(DenomDet, CyID, CtrlID)
    End Function
End Class
