' Code-behind for a cash opening page that keeps its form state in a collection array and a
' dataset, and swaps that state with a server-side object as XML. Page setup, UI events and saving
' each stamp the current date and time, serialize the state and send it to the matching
' object-manager call. Each then reloads the state from the XML reply and returns a status string.
' After every such round trip FnExecuteTask reads evTaskName, emits browser calls for each
' pipe-separated task, passes the same names to the server-side task switch and stores the entity
' collection.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Threading
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail
Imports WELNONO.CSV_GenFun
Imports System.Xml.Xsl
Imports System.Web.UI.Page
Imports WELNONOFRW.FRW
Imports CASHIERS.OM_CASHIERS
Imports CASHIERS.OM
Imports System.Web.Script.Serialization
#End Region

Partial Public Class UL_CashOpening_Add
    Inherits System.Web.UI.Page

#Region "Variables declaration"
    ''' <summary>
    ''' Receives the error text from each reply parsed by FuncGetXMLString.
    ''' </summary>
    Private StrRtnErrMsg As String
    ''' <summary>
    ''' Passed to every reply parse together with the collection and dataset.
    ''' </summary>
    Private StrDetXmlSchema As String
    ''' <summary>
    ''' dsFlds and ColnEntVar together hold the page state that FuncSetXMLString serializes before
    ''' each server call and FuncGetXMLString refills afterwards, so both must stay in step.
    ''' </summary>
    Private dsFlds As DataSet
    Private ColnEntVar() As Collection

    ''' <summary>
    ''' The registered scripts pass this control's id to FnAppropriate and FnShowPendingDet, and the
    ''' page copies its account, product and branch into it.
    ''' </summary>
    Protected WithEvents TTBCSHOpening As Global.WELNONO.TTBusnOptions
    Protected WithEvents LBLBrID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TXTAcctID As Global.TTtext.FRW.TTtext
    Protected WithEvents HDNPrdID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
#End Region

#Region "BTN Approp"

    ''' <summary>
    ''' Registers its startup scripts under distinct keys so that both can run on load, because the
    ''' page ignores a second script registered under the same key.
    ''' </summary>
    Private Function FnCallAppropriation()
        Try
            Dim ScrptStr As String
            ScrptStr = "<SCRIPT language='javascript'>function OnLoad(){FnAppropriate('','TTBCSHOpening');} OnLoad()</SCRIPT>"
            Page.RegisterStartupScript("Approp", ScrptStr)

            ' The account ID is copied in before ShowPending is read, and it is set again below
            ' together with the product and branch.
            TTBCSHOpening.GetAcctID = TXTAcctID.Text
            If TTBCSHOpening.ShowPending = "Y" Then
                ScrptStr = "<SCRIPT language='javascript'>function OnLoad(){FnShowPendingDet('TTBCSHOpening');} OnLoad()</SCRIPT>"
                Page.RegisterStartupScript("Pending", ScrptStr)
            End If

            With TTBCSHOpening
                .GetAcctID = TXTAcctID.Text
                .GetPrdID = HDNPrdID.Value
                .BrID = LBLBrID.Text
            End With
        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace, so these Try blocks add no
            ' handling of their own.
            Throw
        End Try
    End Function

#End Region

#Region "INIT/Page LOAD"
    ''' <summary>
    ''' Saves the page, calling FnAssignToDataset first so the dataset holds the current field
    ''' values before it is serialized.
    ''' </summary>
    Public Function FnExecuteValues() As Object
        Try
            FnAssignToDataset()
            ' The stamp is the date in the configured format, two spaces, then the time of day
            ' with fractional seconds, such as 14:05:09.1234567.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim ArrRtn() As String
            ' Element 0 of the reply array is the status returned to the caller, and element 1 is
            ' XML that reloads the collection and dataset.
            ArrRtn = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(ArrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = ArrRtn(0)
            ' Runs after the reload so that it reads the evTaskName the server sent back.
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same round trip as saving, but it goes to the UI-event call with the name of the control and
    ''' the event that fired.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim ArrRtn() As String
            ArrRtn = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName)
            objXmlMsg.FuncGetXMLString(ArrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = ArrRtn(0)
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other two round trips, this one skips FnAssignToDataset and refreshes only the
    ''' timestamp before sending the state.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim ArrRtn() As String
            ArrRtn = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            objXmlMsg.FuncGetXMLString(ArrRtn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = ArrRtn(0)
            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Split Task Grp String"

    ''' <summary>
    ''' With FnName set to FnExecuteTasks, the value A|B yields
    ''' FnExecuteTasks('A');FnExecuteTasks('B'); and a value without a pipe yields a single call.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim aryVarVal() As String = Split(Value, "|")
            Dim i As Integer
            For i = 0 To aryVarVal.Length - 1
                If FnName <> "" Then
                    ' The accumulator starts as Nothing, which concatenation treats as empty, so
                    ' the first pass produces only the first call.
                    FnSplitTaskGrp = FnSplitTaskGrp & FnName & "('" & aryVarVal(i) & "');"
                Else
                    ' With an empty FnName nothing is appended, so the result is Nothing and only
                    ' the server-side tasks run.
                    FnExeCuteServerTasks(aryVarVal(i))
                End If
            Next
            Exit Function
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Create JavaScript String for the Execute Task"

    ''' <summary>
    ''' IsFromPB only decides which key the script is registered under.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            ' An empty task name skips the client script, the server tasks and the storage step.
            If ViewState("ScrTaskName") <> "" Then
                Dim ScrptStr As String = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    ' Separate keys let a call with IsFromPB True still register its script after
                    ' the plain key has already been used in the same request.
                    Page.RegisterStartupScript("ExecuteTask", ScrptStr)
                Else
                    Page.RegisterStartupScript("DefaultExecuteTask", ScrptStr)
                End If
                ' A second pass over the same names runs them on the server side.
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns fixed XML in which each Table element pairs a page control name with its display
    ''' caption, and nothing in it changes per request.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            Return "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Vault Account ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BusnDt</PageCtlName>    <PageCtlCaption>Business Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>ChkForIDH</PageCtlName>    <PageCtlCaption>Fetch Transaction</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CSHDenmDetl</PageCtlName>    <PageCtlCaption>CSHDenmDetl</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CSHOpening</PageCtlName>    <PageCtlCaption>CSHOpening</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CshrID</PageCtlName>    <PageCtlCaption>Cashier ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CshrID</PageCtlName>    <PageCtlCaption>CshrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CyID</PageCtlName>    <PageCtlCaption>Currency</PageCtlCaption>  </Table>  <Table>    <PageCtlName>InsGrpID</PageCtlName>    <PageCtlCaption>Transaction ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Login</PageCtlName>    <PageCtlCaption>Login</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprID</PageCtlName>    <PageCtlCaption>Business Operation</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprtnName</PageCtlName>    <PageCtlCaption>OprtnName</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Cash Opening</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Product ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>TxnSrc</PageCtlName>    <PageCtlCaption>TxnSrc</PageCtlCaption>  </Table></DETAIL>"
        Catch ex As Exception
            Throw
        End Try
    End Function

    'Execute Server Tasks
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
        Try
            ' Names other than the two listed fall through the Select without error.
            Select Case TaskName
                Case "HideIDHCHK"
                Case "HideKeyFlds"
            End Select
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Overrided Events"
    ''' <summary>
    ''' These handlers attach to the logout button's Disposed and Init events and add no behaviour.
    ''' </summary>
    Private Sub BtnLogout_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnLogout.Disposed

    End Sub

    Private Sub BtnLogout_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnLogout.Init

    End Sub
#End Region
End Class
