Namespace CASHIERS.OM

    ''' <summary>
    ''' The cashier business layer: every page and service call sends a message (entity
    ''' variables, the screen's dataset, ERRMSG) and gets back {status, message}; status "-1" is
    ''' success.
    ''' </summary>
    Public Class OM_CSHInstLdgr
        Public Property ScrXmlCaption As String
        Public Property ScrXmlSchema As String

        Public Function FnInitPage(ByVal StrXML As String) As String()
            Throw New NotImplementedException
        End Function
        Public Function FnSetToDB(ByVal StrXML As String, ByVal AllowOverride As Boolean) As String()
            Throw New NotImplementedException
        End Function
        Public Function FnFetchFrmDB(ByVal StrXML As String, ByVal AllowOverride As Boolean) As String()
            Throw New NotImplementedException
        End Function
        Public Function FnDeleteFrmDB(ByVal StrXML As String) As String()
            Throw New NotImplementedException
        End Function
        Public Function FnCallFrmUIEvent(ByVal StrXML As String, ByVal CtlName As String, ByVal EventName As String) As String()
            Throw New NotImplementedException
        End Function
        Public Function FnRtnListItem(ByVal StrPurpose As String, ByVal StrXML As String) As String
            Throw New NotImplementedException
        End Function
        Public Function Fn_CSH_sCSelCSHRID(ByVal BusnDt As String, ByVal InsGrpID As String, ByVal OprBrID As String, ByVal OprID As String) As String()
            Throw New NotImplementedException
        End Function
    End Class

    ''' <summary>The business layer as the second business-activity screen names it.</summary>
    Public Class OM_CSHInstLdgr_can
        Inherits OM_CSHInstLdgr
    End Class

End Namespace
