Imports System.Xml
Imports System.Web.UI
Partial Public Class UL_CashClosure_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs the screen lookup typed into the lookup box. The text is uppercased and sent to
    ''' objUIFunctions with the current screen id (second hidden field), user id and job role. A
    ''' Nothing result only puts focus back on the box. Otherwise BtnTriggered is set so the next
    ''' first load of a page runs FnGetItAction.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim StrVal As String = Request.Form("txtGetIt").ToUpper
            Dim CollScrDtl As Collection
            CollScrDtl = objUIFunctions.FnGetItCommon(StrVal, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(CollScrDtl) Then
                SetFocus("txtGetIt")
            Else
                Session("BtnTriggered") = "btnGetIt"
                ' A HasValues of -1 means a target screen was found. The hidden value is briefly
                ' rewritten to the target's menu|screen|path|rights, and the target's mode and key
                ' fields are stored in session under its screen id.
                If CollScrDtl("HasValues") = -1 Then
                    Dim OriginalQryStr As String = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = CollScrDtl("MnuId") + "|"
                    HdnPageQryStrVal.Value += CollScrDtl("ScreenId") + "|"
                    HdnPageQryStrVal.Value += CollScrDtl("MenuPath") + "|"
                    HdnPageQryStrVal.Value += CollScrDtl("AccessRights")
                    ' The CALLED value joins acronym, screen type, mode and key fields with
                    ' StrSeperator. FnGetItAction reads it back, with PrntTlBarAXN, under the
                    ' screen id in the second hidden field.
                    Session.Item(CollScrDtl("ScreenId") & "CALLED") = CollScrDtl("ScrAcronym") + StrSeperator
                    Session.Item(CollScrDtl("ScreenId") & "CALLED") += CollScrDtl("ScrType") + StrSeperator
                    Session.Item(CollScrDtl("ScreenId") & "CALLED") += CollScrDtl("Mode") + StrSeperator
                    Session.Item(CollScrDtl("ScreenId") & "CALLED") += CollScrDtl("KeyFields")
                    Session.Item(CollScrDtl("ScreenId") & "PrntTlBarAXN") = CollScrDtl("Mode")
                    ' With more than one split part, types "EV" and "N" open through an
                    ' "OpenNewWindow" startup script and any other type redirects. "EV" also sets
                    ' evScrType, which Page_Load copies into ViewState once and then blanks.
                    If CollScrDtl("SplitLength") > 1 Then
                        Select Case UCase(CollScrDtl("ScrType"))
                            Case "EV"
                                Session("evScrType") = "EV"
                                RegisterStartupScript("OpenNewWindow", CollScrDtl("PageType"))
                            Case "N"
                                RegisterStartupScript("OpenNewWindow", CollScrDtl("PageType"))
                            Case Else
                                Response.Redirect(CollScrDtl("PageType"), False)
                        End Select
                    Else
                        Response.Redirect(CollScrDtl("PageType"), False)
                    End If
                    ' Redirect is called with False, so execution reaches here and the page's own
                    ' hidden value is put back.
                    HdnPageQryStrVal.Value = OriginalQryStr
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets INNERTEXT on every ColnEntVar entry whose NAME matches; with no match nothing changes.
    ''' The Collection item cannot be assigned in place, so it is removed and re-added under the
    ''' same key. With Append, old "A" and value "M" give "AM".
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim OldVal As Object
            Dim UB As Integer
            Dim I As Integer
            UB = UBound(ColnEntVar)
            For I = 0 To UB
                If ColnEntVar(I)("NAME") = ItemName Then
                    OldVal = ColnEntVar(I)("INNERTEXT")
                    ColnEntVar(I).Remove("INNERTEXT")
                    If Append = True Then
                        ColnEntVar(I).Add(OldVal + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(I).Add(ItemValue, "INNERTEXT")
                    End If

                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns INNERTEXT of the first entry whose NAME matches. An absent collection and a missing
    ''' name both give "", so callers cannot tell these apart from an empty value.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim Value As String
            Dim UB As Integer
            Dim I As Integer
            Value = ""
            If Not ColnEntVar Is Nothing Then
                UB = UBound(ColnEntVar)
                For I = 0 To UB
                    If ColnEntVar(I)("NAME") = ItemName Then
                        Value = ColnEntVar(I)("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
            Return Value
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Counts direct children of the ERRMSG root that have the given element name. If there are
    ''' none, the function ends without a Return and yields the Boolean default False. A document
    ''' whose root is not ERRMSG leaves XReadMsg as Nothing, and the resulting exception is
    ''' rethrown.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim XDoc As XmlDocument
            Dim XReadMsg As XmlNode
            Dim MsgTypeCount As Integer
            XDoc = New XmlDocument
            XDoc.LoadXml(StrXML)
            XReadMsg = XDoc.SelectSingleNode("ERRMSG")
            MsgTypeCount = XReadMsg.SelectNodes(MsgType).Count
            If MsgTypeCount > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies BTNTYPE, DEFFOCUS and DEFEVENT from ERRMSG/MSGBOXSET into the ByRef arguments.
    ''' FnShowMsgPage calls it only after finding MSGBOXSET. A missing child element gives Nothing,
    ''' and reading its InnerText throws.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim XReadMsgBoxSet As XmlElement
            XReadMsgBoxSet = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = XReadMsgBoxSet.Item("BTNTYPE").InnerText
            StrDefFocus = XReadMsgBoxSet.Item("DEFFOCUS").InnerText
            StrDefEvent = XReadMsgBoxSet.Item("DEFEVENT").InnerText
            XReadMsgBoxSet = Nothing
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the client message dialog from StrRtnErrMsg. Button settings come from MSGBOXSET when
    ''' present, otherwise from the action code.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim StrVal As String
            Dim XReadMsg As XmlNode
            Dim StrScrType As String
            Dim XDoc As XmlDocument
            Dim btnType, defFocus, defEvent As String
            XDoc = New XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            XReadMsg = XDoc.SelectSingleNode("ERRMSG")
            If XReadMsg.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, btnType, defFocus, defEvent)
            Else
                Select Case Action
                    ' For "F", "V" and "D" the three settings stay Nothing and are concatenated
                    ' into the script as empty strings.
                    Case "F", "V", "D"
                    Case "N", "M", "R", "H", "G", "U", "E", "PB", "Z"
                        btnType = "ok"
                        defFocus = "ok"
                        defEvent = "ok"
                    Case "C", "A"
                        ' For confirm or authorize, business-rule exceptions become a yes/no
                        ' question with "no" as the default event. The question text is appended
                        ' to MSGVALUE.
                        If FnIsMsgTypeExist(StrRtnErrMsg, "BRExceptions") Then
                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", " Do You Want to Continue? ")
                            btnType = "yesno"
                            defFocus = "yes"
                            defEvent = "no"
                        Else
                            btnType = "ok"
                            defFocus = "ok"
                            defEvent = "ok"
                        End If
                End Select
            End If
            ' An "E" action with no message text shows no dialog and only refreshes the controls.
            ' And is not short-circuiting, so MSGVALUE is parsed even when Action is not "E".
            If Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                FnRetriveFromDs()
            Else
                ' JavaScriptStringEncode escapes the XML so it fits inside the single-quoted
                ' JavaScript argument.
                StrVal = "<SCRIPT language='javascript'>FnDispMsg('" & HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & btnType & "', 'Alert',true,'" & defFocus & "','" & defEvent & "');"
                ' After a toolbar action, Process messages add a call to FnAfterTBaction.
                ' Otherwise Validations messages restore the toolbar to PreTBAction and rebuild
                ' it. In both cases the screen type is the ViewState value, else "Y" when the page
                ' has a child page, else "N".
                If AfterTbAction = True And FnIsMsgTypeExist(StrRtnErrMsg, "Process") Then
                    If ViewState("ScrType") <> Nothing Then
                        StrScrType = ViewState("ScrType")
                    Else
                        If blnHasChildPage Then
                            StrScrType = "Y"
                        Else
                            StrScrType = "N"
                        End If
                    End If
                    HdnScrType.Value = Trim(StrScrType)
                    StrVal = StrVal & "FnAfterTBaction('" & Trim(StrScrType) & "');"
                Else
                    If FnIsMsgTypeExist(StrRtnErrMsg, "Validations") Then
                        ToolTxt.Value = ViewState("PreTBAction")
                        If ViewState("ScrType") <> Nothing Then
                            StrScrType = ViewState("ScrType")
                        Else
                            If blnHasChildPage Then
                                StrScrType = "Y"
                            Else
                                StrScrType = "N"
                            End If
                        End If
                        HdnScrType.Value = Trim(StrScrType)
                        StrVal = StrVal & "objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');"
                    End If
                End If
                StrVal = StrVal & "</SCRIPT>"
                RegisterStartupScript("ErrorMsg", StrVal)
                ' Kept so btnHdnErrMsg_ServerClick can test the message for Process entries when
                ' the user answers.
                ViewState("StrRtnErrMsg") = StrRtnErrMsg
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets the first element named TagName to the current MSGVALUE content plus value, whatever
    ''' TagName is, and returns the whole document. For example, "Limit exceeded." becomes "Limit
    ''' exceeded. Do You Want to Continue? ". Because InnerXml is assigned, markup in value is
    ''' parsed as XML.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Try
            Dim XRead As XmlDocument
            XRead = New XmlDocument
            XRead.LoadXml(XMLStr)
            Dim XRNode As XmlElement
            XRNode = XRead.GetElementsByTagName(TagName).Item(0)
            XRNode.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") & value
            Return XRead.InnerXml
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the inner XML, markup included, of the first element with that name anywhere in the
    ''' document, or "" when there is none.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Try
            Dim XDoc As XmlDocument
            Dim XNodeList As XmlNodeList
            XDoc = New XmlDocument
            XDoc.LoadXml(Str)
            XNodeList = XDoc.GetElementsByTagName(TagName)
            If XNodeList.Count > 0 Then
                Return XNodeList(0).InnerXml
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Picks a 1-based field from "menu|screen|path|rights". For "M01|S22|P|AM", position 2 gives
    ''' "S22" and position 5 gives "". An empty string gives "" for any position of 1 or more.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim Vals() As String
            Vals = Split(Value, "|")
            If Vals.Length >= ForMenuOrScreenOrPathOrRights Then
                Return Vals(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uses UNQID, which Page_Load sets to the session id before any handler runs.
    ''' </summary>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Try
            Dim StrUnqId As String
            StrUnqId = Session("UNQID")
            Return objUIFunctions.FnGetUnAuthorizedId(StrUnqId, ScrId, KeyFields)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the four-field hidden value. Each query parameter (MID, SCR, MPT, ACR) that is
    ''' present replaces its field, and any missing one keeps the old field. For example, old
    ''' "M01|S22|P|R" with SCR=S30 becomes "M01|S30|P|R". The result always has three separators.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim HdnVal As String
            HdnVal = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(HdnVal, 1) & "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(HdnVal, 2) & "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(HdnVal, 3) & "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(HdnVal, 4)
            End If
            ' A non-empty rights field is also copied to HdnStrTag; an empty one leaves HdnStrTag
            ' as it was.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Ctrl is late-bound, so any object with a Checked property works. A checked control gives
    ''' "Y", anything else "N".
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only exactly "Y" checks the control; any other value, including Nothing, unchecks it.
    ''' </summary>
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The type name is trimmed and compared without case. DBNull becomes "" for String and 0 for
    ''' the numeric types. Line breaks are then removed and the result trimmed, so DBNull with
    ''' "Int32" returns "0" and " AB" &amp; vbCrLf &amp; "C " returns "ABC".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue, ByVal StrType)
        Try
            Select Case UCase(Trim(CStr(StrType)))
                Case UCase("String")
                    If IsDBNull(strValue) Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then strValue = 0
            End Select
            strValue = Replace(strValue, vbNewLine, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            Return Trim(CStr(strValue))
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' CHILD=YES gives True, and CHILD=NO or no CHILD parameter gives False. Any other value leaves
    ''' IsChildPage unchanged. The result goes to ViewState because postbacks read it back from
    ''' there.
    ''' </summary>
    Private Function FnVerifyChildPage()
        Try
            If Request.QueryString("CHILD") Is Nothing Then
                IsChildPage = False
            Else
                If Request.QueryString("CHILD") = "YES" Then
                    IsChildPage = True
                ElseIf Request.QueryString("CHILD") = "NO" Then
                    IsChildPage = False
                End If
            End If
            ViewState("IsChildPage") = IsChildPage
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs on the page reached through a lookup, and only when both session keys exist. The stored
    ''' mode becomes the operation tag and the key fields are restored from CALLED. Page_PreRender
    ''' removes both keys on first load, so this must run during Load.
    ''' </summary>
    Private Function FnGetItAction()
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(strScrId & "PrntTlBarAXN") Is Nothing Then
                If Not Session(strScrId & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(strScrId & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(strScrId & "CALLED"))
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
