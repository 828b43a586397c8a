' Runs a cash closure screen by sending the page's entity collection and field dataset to a server
' object manager as XML and loading the XML it returns back into the same fields. Each server
' round trip stamps evDateTime, serializes ColnEntVar and dsFlds, calls objOMan, reads the reply
' into those same fields, then runs FnExecuteTask. FnExecuteTask reads evTaskName from the
' refreshed data, turns its pipe-separated task names into client script calls, and dispatches the
' same names server-side. Save and UI-event calls first copy control values into the dataset; page
' initialization sends the fields as they stand.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports TTtext.FRW
Imports TTdbcombo.FRW
Imports TTHistory.FRW
Imports System.Data
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Xml
Imports WELNONOFRW
Imports THEMELIB
Imports WELNONO.CASHIERS.OM
Imports System.Web.HttpContext
Imports System.Math

Partial Class UL_CashClosure_Add
    Inherits System.Web.UI.Page

    Private Function FnCallAppropriation()

        Try

            ' The first argument to FnAppropriate is an empty quoted string and the second names
            ' the closure control; the "Approp" key means a second registration in the same
            ' request is ignored.
            Dim ScriptText As String = "<SCRIPT language='javascript'>" & "function OnLoad(){FnAppropriate(" & "'" & "" & "'" & ",'TTBCSHClosure'" & ");} OnLoad()" & "</SCRIPT>"
            RegisterStartupScript("Approp", ScriptText)

            TTBCSHClosure.GetAcctID = TXTAcctID.Text

            ' The pending-details pop-up is registered only when the control reports exactly "Y";
            ' any other value, empty included, skips it.
            If TTBCSHClosure.ShowPending = "Y" Then       'Pops up to Pending details
                Dim scripttect As String = "<SCRIPT language='javascript'>" & "function OnLoad(){FnShowPendingDet(" & "'TTBCSHClosure'" & ");} OnLoad()" & "</SCRIPT>"
                RegisterStartupScript("Pending", scripttect)
            End If

            With TTBCSHClosure
                .GetAcctID = TXTAcctID.Text
                .GetPrdID = HDNPrdID.Value
                .BrID = LBLBrID.Text
            End With

        Catch
            ' A bare Throw rethrows the caught exception with its original stack trace, so callers
            ' see the real failure point.
            Throw
        End Try
    End Function

    Public Function FnExecuteValues()

        Try

            ' Control values must reach the dataset before serialization, or the object manager
            ' would receive stale field values.
            FnAssignToDataset()
            Dim StrRtnVal() As String
            ' The timestamp joins the formatted date, two spaces and the time of day, for example
            ' "<date>  14:05:09.1234567", since TimeSpan.ToString adds seven fractional digits
            ' when they are not zero.
            Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            ' Element 0 of the reply is this function's result; element 1 is XML that overwrites
            ' ColnEntVar and dsFlds on the next line.
            StrRtnVal = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = StrRtnVal(0)
            ' Runs after the reload so evTaskName comes from the object manager's reply, not from
            ' what was sent.
            FnExecuteTask(False)

        Catch
            Throw
        End Try
    End Function

    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String

        Try

            FnAssignToDataset()
            Dim StrRtnVal() As String
            Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            ' Same round trip as saving, but the control and event names tell the object manager
            ' which UI event fired.
            StrRtnVal = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName)
            objXmlMsg.FuncGetXMLString(StrRtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = StrRtnVal(0)
            FnExecuteTask(False)

        Catch
            Throw
        End Try
    End Function

    Public Function FnPageInitFuncs() As String

        Try

            Dim StrRtnVal() As String
            Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            ' No FnAssignToDataset here, so initialization sends the collections exactly as they
            ' stand.
            StrRtnVal = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            objXmlMsg.FuncGetXMLString(StrRtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = StrRtnVal(0)
            FnExecuteTask(False)

        Catch
            Throw
        End Try
    End Function

#Region "UserDefined Functions for the Component "

    ''' <summary>
    ''' With FnName set, "A|B" becomes "FnExecuteTasks('A');FnExecuteTasks('B');"; with FnName
    ''' empty, each name is run server-side and the function returns Nothing.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String

        Try

            Dim StrTaskGrp() As String = Split(Value, "|")
            Dim intCount As Integer
            For intCount = 0 To StrTaskGrp.Length - 1
                If FnName <> "" Then
                    FnSplitTaskGrp &= FnName & "('" & StrTaskGrp(intCount) & "');"
                Else
                    FnExeCuteServerTasks(StrTaskGrp(intCount))
                End If
            Next

        Catch
            Throw
        End Try
    End Function

    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String

        Try

            ' Keeping the task name in ViewState makes it persist across postbacks of this page.
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            Dim strTaskScript As String
            If ViewState("ScrTaskName") <> "" Then
                ' Separate startup keys let a postback-driven run and a normal run both register
                ' script in the same request.
                strTaskScript = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    RegisterStartupScript("ExecuteTask", strTaskScript)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strTaskScript)
                End If
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                ' Runs only after the server-side tasks, so the stored entity collection reflects
                ' their effects.
                AsgnEntColintoStorage()
            End If

        Catch
            Throw
        End Try
    End Function

    Public Function FnXMLforCaption() As String

        Try
            ' Fixed mapping of page control names to display captions; CshrID is listed twice,
            ' with two different captions.
            Return "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Vault Acct. ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BusnDt</PageCtlName>    <PageCtlCaption>Business Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>ChkForIDH</PageCtlName>    <PageCtlCaption>Fetch Transaction</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CSHClosure</PageCtlName>    <PageCtlCaption>CSHClosure</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CSHDenmDetl</PageCtlName>    <PageCtlCaption>CSHDenmDetl</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CshrID</PageCtlName>    <PageCtlCaption>Cashier</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CshrID</PageCtlName>    <PageCtlCaption>CshrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>CyID</PageCtlName>    <PageCtlCaption>Currency</PageCtlCaption>  </Table>  <Table>    <PageCtlName>InsGrpID</PageCtlName>    <PageCtlCaption>Transaction ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Login</PageCtlName>    <PageCtlCaption>Login</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprID</PageCtlName>    <PageCtlCaption>Operation</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprtnName</PageCtlName>    <PageCtlCaption>OprtnName</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Cash Closure</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Product ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>TxnSrc</PageCtlName>    <PageCtlCaption>TxnSrc</PageCtlCaption>  </Table></DETAIL>"
        Catch
            Throw
        End Try
    End Function

    'Function to execute Server Actions for ScreenLoad Event(Defined as .VB extensions in the XML. Those functions which are defined in VBand called through XML should be processed here
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)

        Try

            ' Names arrive one at a time from FnSplitTaskGrp; a name matching no case passes
            ' through without any action.
            Select Case TaskName
                Case "HideIDHCHK"

                Case "HideKeyFlds"

            End Select

        Catch
            Throw
        End Try
    End Function

#End Region
End Class
