' Code-behind for a cash business-operation page that sends its form fields to a server-side
' manager and loads the reply back into the same fields. Each of the three entry points follows
' the same steps. It stamps evDateTime, serializes ColnEntVar and dsFlds to XML through objXmlMsg,
' and calls objOMan. It then parses element 1 of the reply back into the fields, returns element
' 0, and runs the task list. The task list is the pipe-separated evTaskName value. Each name
' becomes a client-side FnExecuteTasks call registered as startup script, and is also passed to
' the server-side task dispatcher.
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.Page
Imports WELNONOFRW.FRW
Imports WELNONO.CASHIERS.OM
Partial Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Copies the form's values into the dataset first, so the XML sent to FnSetToDB holds what the
    ''' user entered. Element 1 of the reply is parsed back into dsFlds before FnExecuteTask runs,
    ''' so the task list read there is the one the server returned.
    ''' </summary>
    Public Function FnExecuteValues() As Object
        Dim arrStrMsgData(), StrConfirmMsg As String
        Try
            FnAssignToDataset()
            ' The stamp is the date in Global_asax.DateFormat, two spaces, then the time-of-day
            ' string, for example "<date>  14:05:09.1234567".
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            arrStrMsgData = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrStrMsgData(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = arrStrMsgData(0)
            FnExecuteTask()

        Catch ex As Exception
            ' A bare Throw rethrows and keeps the original stack trace.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Handles a control event in the same way as a save. After the task list runs, it also reloads
    ''' the business options and rebuilds the denomination XML from the business-activity and
    ''' denomination controls.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Dim arrStrMsgData() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            arrStrMsgData = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName)
            objXmlMsg.FuncGetXMLString(arrStrMsgData(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = arrStrMsgData(0)
            FnExecuteTask()
            FnLoadBsnsOptns()
            FnFormDenomXML(TTBCSHBusnsAct, DENCSHDenmDetl)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other entry points, this does not call FnAssignToDataset. The fields are sent as
    ''' they stand when the page first loads.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Dim arrStrMsgData() As String
        Try

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            arrStrMsgData = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            ' The reply must be parsed before FnExecuteTask, because evTaskName comes from the
            ' returned fields.
            objXmlMsg.FuncGetXMLString(arrStrMsgData(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = arrStrMsgData(0)
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Works in two modes. With a function name, it returns one script call per task. For example,
    ''' "A|B" with "FnExecuteTasks" gives "FnExecuteTasks('A');FnExecuteTasks('B');". With an empty
    ''' name, it runs each task on the server and returns Nothing.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Dim IntLoopCount, intLastIdx As Int32
        Dim StrTaskNameArr() As String
        Try
            StrTaskNameArr = Split(Value, "|")
            intLastIdx = StrTaskNameArr.Length - 1
            For IntLoopCount = 0 To intLastIdx
                If FnName <> "" Then
                    ' The return variable starts as Nothing, and VB string concatenation treats
                    ' that as an empty string. So the first pass starts the script cleanly.
                    FnSplitTaskGrp = FnSplitTaskGrp & FnName & "('" & StrTaskNameArr(IntLoopCount) & "');"
                Else
                    FnExeCuteServerTasks(StrTaskNameArr(IntLoopCount))
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function
    ' Function to generate the client script for the task list
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Dim StrTaskScript As String
        Try
            ' Keeps the task list in ViewState, so it is still available on later postbacks of the
            ' page.
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            ' An empty task list registers no script and runs no server tasks.
            If ViewState("ScrTaskName") <> "" Then
                StrTaskScript = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                ' Different keys let a call with IsFromPB True and one without it register
                ' separate scripts in one request. A second registration under an existing key is
                ' ignored.
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", StrTaskScript)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrTaskScript)
                End If
                ' After the client script is queued, the same names are dispatched on the server
                ' one at a time.
                Call FnSplitTaskGrp(ViewState("ScrTaskName"), "")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns fixed XML that maps each page control name to its display caption, with one Table
    ''' element per control.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            Return "<DETAIL> <Table>    <PageCtlName>TxnAmount</PageCtlName>    <PageCtlCaption>Transaction Amount</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Acct. ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AddOprtnDet</PageCtlName>    <PageCtlCaption>AddOprtnDet</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BOFill</PageCtlName>    <PageCtlCaption>BOFill</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BOXML</PageCtlName>    <PageCtlCaption>BOXML</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BusnDt</PageCtlName>    <PageCtlCaption>Business Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>ChkForIDH</PageCtlName>    <PageCtlCaption>Fetch Transaction</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CSHBusnsAct</PageCtlName>    <PageCtlCaption>CSHBusnsAct</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CSHDenmDetl</PageCtlName>    <PageCtlCaption>CSHDenmDetl</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CshrID</PageCtlName>    <PageCtlCaption>Cashier ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CVType</PageCtlName>    <PageCtlCaption>Operation Type</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CyID</PageCtlName>    <PageCtlCaption>Currency</PageCtlCaption>  </Table>  <Table>    <PageCtlName>InsGrpID</PageCtlName>    <PageCtlCaption>Transaction ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>JVNo</PageCtlName>    <PageCtlCaption>JV Number</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprID</PageCtlName>    <PageCtlCaption>Business Operation</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprTag</PageCtlName>    <PageCtlCaption>OprTag</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprtnDet</PageCtlName>    <PageCtlCaption>OprtnDet</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprtnDetl</PageCtlName>    <PageCtlCaption>OprtnDetl</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprtnName</PageCtlName>    <PageCtlCaption>OprtnName</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Cash Receipt</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>PrdID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>TxnSrc</PageCtlName>    <PageCtlCaption>TxnSrc</PageCtlCaption>  </Table>  <Table>    <PageCtlName>UpdFlag</PageCtlName>    <PageCtlCaption>UpdFlag</PageCtlCaption>  </Table>  <Table>    <PageCtlName>ViewAll</PageCtlName>    <PageCtlCaption>ViewAll</PageCtlCaption>  </Table></DETAIL>"
        Catch ex As Exception
            Throw
        End Try
    End Function
    ' Function to execute the task commands mentioned in the task list
    Private Function FnExeCuteServerTasks(ByVal TaskName As String) As Object
        Try
            ' Receives a single task name from FnSplitTaskGrp and matches it against the Case
            ' labels.
            Select Case TaskName
                Case "HideKeyFlds"
                Case Else

            End Select
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
