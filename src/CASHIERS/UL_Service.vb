Namespace CASHIERS.OM

    ''' <summary>The business-activity screen as the web service drives it.</summary>
    Public Class UL_CSHBusinessAct_Add
        Inherits Global.WELNONO.UL_CSHBusinessAct_Add

        ''' <summary>The service already holds the entity variables it was posted.</summary>
        Public Sub procInitEntVar()
        End Sub
    End Class

    ''' <summary>The cash-opening screen as the web service drives it.</summary>
    Public Class UL_CashOpening_Add
        Public Function FnInitDataset() As String
            Throw New NotImplementedException
        End Function
        Public Function FnXMLforCaption() As String
            Throw New NotImplementedException
        End Function
        Public Sub procInitEntVar()
        End Sub
    End Class

    ''' <summary>The cash-closure screen as the web service drives it.</summary>
    Public Class UL_CashClosure_Add
        Public Function FnInitDataset() As String
            Throw New NotImplementedException
        End Function
        Public Function FnXMLforCaption() As String
            Throw New NotImplementedException
        End Function
        Public Sub procInitEntVar()
        End Sub
    End Class

End Namespace
