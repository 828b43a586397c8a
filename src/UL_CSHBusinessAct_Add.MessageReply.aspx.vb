' Handles the postback of a hidden button that carries the user's answer to a client-side message
' box in HdnErrMsgvalue. A "Y" answer sets blnAllowOverride and reruns the pending toolbar action.
' Any other answer either ends a postback-started flow through ProcBtnUp, or reloads the data and
' returns the toolbar to the action stored in ViewState "PreTBAction". Errors are published,
' stored in Session and redirected to the error page.
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI.HtmlControls

Imports TTText
Imports WELNONOFRW.FRW
Imports OM_CASHIERS.UL
Imports OM_CASHIERS


Partial Public Class UL_CSHBusinessAct_Add
    Inherits Page

#Region "Global Area"

#End Region

#Region " Controls "

    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        'This event changes the Value of the Message Box from the Client Side
        Try
            Dim strYesNo As String = HdnErrMsgvalue.Value
            ' Only the exact value "Y" counts as yes; an empty or any other value takes the
            ' decline path.
            If strYesNo = "Y" Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", ViewState.Item("PreTBAction"), False)
                FnToolbarActions(ToolTxt.Value.Trim, True)
                ' Clearing the answer keeps a later postback from repeating the override.
                HdnErrMsgvalue.Value = ""
            Else
                If ViewState.Item("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    If IsChildPage = True Then
                        Session("BtnTriggered") = "BtnUp"
                    End If
                    ' Resetting the flag and exiting skips the restore steps below.
                    ViewState.Item("IsFromPostBack") = "False"
                    Exit Sub
                End If
                If IsNothing(ViewState.Item("IsFromEvent")) = False Then
                    Dim strSplitInputs() As String
                    ' The value may hold "flag#controlId". For example, "True#txtAmt" keeps "True"
                    ' and moves focus to txtAmt. Three or more parts leave the value unchanged.
                    strSplitInputs = ViewState.Item("IsFromEvent").Split("#")
                    Select Case strSplitInputs.Length
                        Case 0
                            ViewState.Item("IsFromEvent") = "False"
                        Case 1
                            ViewState.Item("IsFromEvent") = strSplitInputs(0)
                        Case 2
                            ViewState.Item("IsFromEvent") = strSplitInputs(0)
                            SetFocus(strSplitInputs(1))
                    End Select
                End If
                If ViewState.Item("IsFromEvent") <> "True" Then
                    If ToolTxt.Value = "C" Then
                        ' In "C" mode, when the returned messages include a "Process" type and a
                        ' child page exists, the operation tag is saved and the previous action
                        ' becomes "M" before the restore.
                        If FnIsMsgTypeExist(ViewState.Item("StrRtnErrMsg"), "Process") Then
                            If blnHasChildPage = True Then
                                ViewState.Item("OprtnTagTemp") = FnRtnColValue("evOprtnTag")
                                ViewState.Item("PreTBAction") = "M"
                            End If
                        End If
                    End If
                    FnRetriveFromDs()
                    FnChangeColValues("evOprtnTag", ViewState.Item("PreTBAction"), False)
                    ToolTxt.Value = ViewState.Item("PreTBAction")
                    FnRecModifyStatus(True)
                    FnChangeToPreTBAction()
                Else
                    ' An event-originated answer only clears the flag and leaves the form as it
                    ' is.
                    ViewState.Item("IsFromEvent") = "False"
                End If
            End If

        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

End Class
