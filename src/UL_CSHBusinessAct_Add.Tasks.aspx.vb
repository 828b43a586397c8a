' Drives the page's round trips to the object manager behind objOMan. Each entry point stamps the
' current date and time into the evDateTime field and serializes the page fields to XML through
' objXmlMsg. It sends that XML to objOMan and reads back a two-part reply: the first part is
' returned to the caller, and the second part is XML that is loaded back into the same field
' collections. Afterwards FnExecuteTask reads the evTaskName value and turns it into client
' startup script and server task dispatch.
Imports TCLNSERVICE = WELNONO.CASHIERS.OM
Imports OMLIB = WELNONO.CASHIERS.OM

Imports System.web

Partial Class UL_CSHBusinessAct_Add
    Inherits System.Web.UI.Page

    Function FnExecuteValues() As Object
        Try
            Dim ArrSplitstr() As String
            FnAssignToDataset()
            ' The stamp is the formatted date, two spaces, then the time of day, so it is written
            ' before serialization and travels with the request.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString, False)
            ' FnSetToDB returns a string array; index 0 is the caller's result and index 1 is the
            ' reply XML, so both indexes must exist or the next lines fail.
            ArrSplitstr = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            ' Writes the reply back into ColnEntVar and dsFlds, so FnExecuteTask below sees the
            ' evTaskName value set by this call.
            objXmlMsg.FuncGetXMLString(ArrSplitstr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = ArrSplitstr(0)
            ' Runs only after the reply is loaded, so any task named in the reply is scheduled on
            ' this same request.
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function

    Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            Dim ArrSplitstr() As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString, False)
            ' Same two-part reply as the save path, but the control and event names tell objOMan
            ' which UI event fired.
            ArrSplitstr = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName)
            objXmlMsg.FuncGetXMLString(ArrSplitstr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = ArrSplitstr(0)
            FnExecuteTask()
            ' The business options and the denomination XML are rebuilt only on the UI event path,
            ' after the reply fields are in place.
            FnLoadBsnsOptns()
            FnFormDenomXML(TTBCSHBusnsAct, DENCSHDenmDetl)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Function FnPageInitFuncs() As String
        Try
            Dim ArrSplitstr() As String
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString, False)
            ' Unlike the other entry points, this one does not call FnAssignToDataset first, so it
            ' sends whatever field values are already held.
            ArrSplitstr = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            objXmlMsg.FuncGetXMLString(ArrSplitstr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = ArrSplitstr(0)
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' When FnName is given, builds a script string with one call per task. For example, Value
    ''' "A|B" with "FnExecuteTasks" gives "FnExecuteTasks('A');FnExecuteTasks('B');". When FnName is
    ''' empty, it runs each part on the server and returns Nothing.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim SplitStr() As String
            Dim LoopCNt As Integer
            SplitStr = Split(Value, "|")
            ' An empty Value still yields one empty part, so one call with an empty argument is
            ' produced.
            For LoopCNt = 0 To SplitStr.Length - 1
                If FnName <> "" Then
                    FnSplitTaskGrp = FnSplitTaskGrp & FnName & "('" & SplitStr(LoopCNt) & "');"
                Else
                    FnExeCuteServerTasks(SplitStr(LoopCNt))
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            ' The task list is kept in ViewState so that it survives until the postback.
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If ViewState("ScrTaskName") <> "" Then
                Dim StrScrpt As String
                StrScrpt = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    ' The two keys are separate, so a default task script and a normal task script
                    ' can both be registered in one request, while a repeat registration under the
                    ' same key is ignored.
                    RegisterStartupScript("ExecuteTask", StrScrpt)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrScrpt)
                End If
                ' Server-side handlers run after the client script is registered, for the same
                ' task list.
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Function FnXMLforCaption() As String
        Try
            ' A fixed XML table that pairs each page control name with its display caption, one
            ' Table element per control.
            FnXMLforCaption = "<DETAIL> <Table>    <PageCtlName>TxnAmount</PageCtlName>    <PageCtlCaption>Transaction Amount</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Acct. ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AddOprtnDet</PageCtlName>    <PageCtlCaption>AddOprtnDet</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BOFill</PageCtlName>    <PageCtlCaption>BOFill</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BOXML</PageCtlName>    <PageCtlCaption>BOXML</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BusnDt</PageCtlName>    <PageCtlCaption>Business Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>ChkForIDH</PageCtlName>    <PageCtlCaption>Fetch Transaction</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CSHBusnsAct</PageCtlName>    <PageCtlCaption>CSHBusnsAct</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CSHDenmDetl</PageCtlName>    <PageCtlCaption>CSHDenmDetl</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CshrID</PageCtlName>    <PageCtlCaption>Cashier ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CVType</PageCtlName>    <PageCtlCaption>Operation Type</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CyID</PageCtlName>    <PageCtlCaption>Currency</PageCtlCaption>  </Table>  <Table>    <PageCtlName>InsGrpID</PageCtlName>    <PageCtlCaption>Transaction ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>JVNo</PageCtlName>    <PageCtlCaption>JV Number</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprID</PageCtlName>    <PageCtlCaption>Business Operation</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprTag</PageCtlName>    <PageCtlCaption>OprTag</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprtnDet</PageCtlName>    <PageCtlCaption>OprtnDet</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprtnDetl</PageCtlName>    <PageCtlCaption>OprtnDetl</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprtnName</PageCtlName>    <PageCtlCaption>OprtnName</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Cash Receipt</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>PrdID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>TxnSrc</PageCtlName>    <PageCtlCaption>TxnSrc</PageCtlCaption>  </Table>  <Table>    <PageCtlName>UpdFlag</PageCtlName>    <PageCtlCaption>UpdFlag</PageCtlCaption>  </Table>  <Table>    <PageCtlName>ViewAll</PageCtlName>    <PageCtlCaption>ViewAll</PageCtlCaption>  </Table></DETAIL>"
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
        Try
            ' Dispatches on the exact, case-sensitive task name.
            Select Case TaskName
                Case "HideKeyFlds"
            End Select
        Catch
            ' A bare Throw rethrows the exception with its original stack trace intact.
            Throw
        End Try
    End Function

End Class
