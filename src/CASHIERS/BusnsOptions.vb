Namespace WELNONOGEN

    ''' <summary>Builds the denomination control's markup for the amounts to count.</summary>
    Public Class CyDenom
        Public Function FnLaodCyCtrlAJAX(ByVal DenomDet As Object, ByVal CyID As String, ByVal CtrlID As String) As String
            Throw New NotImplementedException
        End Function
    End Class

End Namespace

''' <summary>The business options of an operation: its GL heads and grid layout.</summary>
Public Class clsTTBusnsOptions
    Public Function Fn_SAM_sGetGridXML(ByVal StrKey As String, ByVal OprID As String, ByVal MnuId As String) As DataSet
        Throw New NotImplementedException
    End Function
    ''' <summary>The GL heads of the operation, in order: column GLHeadName.</summary>
    Public Function Fn_SAM_sSelOprsOptions(ByVal StrKey As String, ByVal OprID As String) As DataSet
        Return DAL_WELNONO.clsWELNONO.FnGetDataSet("select glheadname as ""GLHeadName"" from glhead where oprid = @p0 order by slno", OprID)
    End Function
    Public Function Fn_BuildClmStr(ByVal BusnColumns As Object) As String
        Throw New NotImplementedException
    End Function
    Public Function Fn_BOCtrlXML(ByVal GridID As String, ByVal Columns As String, ByVal CtrlXML As String, Optional ByVal X As String = "", Optional ByVal Y As String = "", Optional ByVal Z As String = "") As String
        Throw New NotImplementedException
    End Function
End Class
