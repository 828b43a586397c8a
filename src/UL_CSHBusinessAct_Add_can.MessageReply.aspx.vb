Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW

Partial Public Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page
#Region "Scope-Level Constants and Variables"
    'declare constants for the form
    'declare public variables that holds the values of the event parameters

    'Declare variables used to facilitate the comunication between transaction forms and the viewer
    'Variable used to pass the error message to be displayed in case of a javascript error
    'Variable used to store a value indicating whether the current page is a child page
    'Variable used to store a value indicating whether the current page has a child pages


#End Region

    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnHdnErrMsg.ServerClick
        'Event inputs: none
        'Both this event and the Javascript function "fnChildAddOk_Click" are used to set the values of all the variables ,
        'in order to mark the fact that the record is for add or update.
        'This event is called by the function "fnChildAddOk_Click" if the user OKs the message
        'that warns him/her about the option they have selected to add or update a record
        Try
            Dim strMyValue As String
            Dim FocusArr() As String
            strMyValue = HdnErrMsgvalue.Value

            ' Only "Y" counts as the user confirming; an empty or any other value takes the
            ' decline path and restores the earlier state.
            If strMyValue = "Y" Then
                blnAllowOverride = True
                ' Puts the operation tag back to the toolbar action saved before the warning, then
                ' replays the pending action with the override flag set.
                FnChangeColValues("evOprtnTag", ViewState.Item("PreTBAction"), False)
                Dim strToolAction As String = ToolTxt.Value.Trim
                FnToolbarActions(strToolAction, True)
                ' Clears the answer so a later postback does not reuse this confirmation.
                HdnErrMsgvalue.Value = ""


            Else
                ' For a warning raised during a postback, a decline runs ProcBtnUp and leaves
                ' early, so the restore steps below are skipped.
                If Me.ViewState.Item("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    If IsChildPage Then
                        Session("BtnTriggered") = "BtnUp"
                    End If

                    Me.ViewState.Item("IsFromPostBack") = "False"
                    Exit Sub
                End If
                If Not IsNothing(Me.ViewState.Item("IsFromEvent")) Then
                    ' The value may be "flag#controlId". For example, "True#txtAmt" keeps "True"
                    ' and moves focus to txtAmt. A value with more than one "#" is left as is.
                    FocusArr = Me.ViewState.Item("IsFromEvent").Split("#")
                    Select Case FocusArr.Length
                        Case 0
                            Me.ViewState.Item("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState.Item("IsFromEvent") = FocusArr(0)
                        Case 2
                            Me.ViewState.Item("IsFromEvent") = FocusArr(0)
                            SetFocus(FocusArr(1))
                    End Select

                End If
                If Me.ViewState.Item("IsFromEvent") <> "True" Then
                    'If the process action returned a message that is the applicable in process state and the return value "blnHasChildPage" is true
                    'then do the actions needed to open the addional tabs.
                    If ToolTxt.Value = "C" Then
                        If FnIsMsgTypeExist(Me.ViewState.Item("StrRtnErrMsg"), "Process") Then
                            If blnHasChildPage Then
                                ' Keeps the current operation tag and forces PreTBAction to "M",
                                ' so the restore below puts the record in modify mode and the
                                ' extra tabs can open.
                                Me.ViewState.Item("OprtnTagTemp") = FnRtnColValue("evOprtnTag")
                                Me.ViewState.Item("PreTBAction") = "M"
                            End If
                        End If
                    End If
                    'Retrieve records, enter it into the variables and display it.
                    FnRetriveFromDs()
                    ' Runs after the reload so the restored tag and toolbar action apply to the
                    ' reloaded record.
                    FnChangeColValues("evOprtnTag", ViewState.Item("PreTBAction"), False)
                    ToolTxt.Value = ViewState.Item("PreTBAction")
                    FnRecModifyStatus(True)
                    FnChangeToPreTBAction()
                Else
                    Me.ViewState.Item("IsFromEvent") = "False"
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try


    End Sub
End Class
