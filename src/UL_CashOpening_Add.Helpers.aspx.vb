Imports System.Data.SqlClient
Imports ZENLATO.Common.Classes

Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath


Imports System.Web.UI

Partial Public Class UL_CashOpening_Add
    Inherits System.Web.UI.Page

#Region "   Page Specific Variables "

#Region " Search Help Specific Declarations "
#End Region

#End Region

#Region " Web Controls "

#End Region

#Region "       GetIt Functionalities   "
    ''' <summary>
    ''' Looks up the screen named in the GetIt text box and sends the user there. The text is
    ''' uppercased and passed to objUIFunctions.FnGetItCommon along with the current screen id,
    ''' which is the second field of HdnPageQryStrVal, and the user's id and job role from the
    ''' session. When no screen details come back, focus returns to the box and nothing else
    ''' happens.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim StrSrchVal As String
            Dim CollScrDtl As Collection

            StrSrchVal = Request.Form("txtGetIt").ToUpper
            CollScrDtl = objUIFunctions.FnGetItCommon(StrSrchVal, FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole")) 'This Function Fetch The Values Of Screens With One Only (Mnu_Id,ScreenId, ScrType, KeyFields, Path, AccessRights)
            If IsNothing(CollScrDtl) Then
                Me.SetFocus("txtGetIt")
                Exit Function
            End If
            ' This is set before the HasValues test, so the GetIt button is recorded as the
            ' trigger even when no navigation follows.
            Session("BtnTriggered") = "btnGetIt"
            ' Navigation happens only when HasValues is -1. Any other value leaves the page as it
            ' is.
            If CollScrDtl("HasValues") = -1 Then 'Very Important & Special Case (USED For Fetching The Screen Id And Script Type AND Others If The Screen Name Is Obscure)
                Dim StrTempPageQryStrVal As String
                ' The current hidden value is kept because the next lines overwrite it with the
                ' target screen's MnuId|ScreenId|MenuPath|AccessRights. That is the same
                ' four-field layout that FnRetPageHdnVal reads. The value is restored after the
                ' redirect or script is issued.
                StrTempPageQryStrVal = Me.HdnPageQryStrVal.Value
                Me.HdnPageQryStrVal.Value = CollScrDtl("MnuId") + "|"
                Me.HdnPageQryStrVal.Value += CollScrDtl("ScreenId") + "|"
                Me.HdnPageQryStrVal.Value += CollScrDtl("MenuPath") + "|"
                Me.HdnPageQryStrVal.Value += CollScrDtl("AccessRights")

                ' The "<ScreenId>CALLED" session entry holds ScrAcronym, ScrType, Mode and
                ' KeyFields, joined by StrSeperator. FnGetItAction on the target screen reads it
                ' back under that screen's id.
                Session.Item(CollScrDtl("ScreenId") & "CALLED") = CollScrDtl("ScrAcronym") + StrSeperator
                Session.Item(CollScrDtl("ScreenId") & "CALLED") += CollScrDtl("ScrType") + StrSeperator
                Session.Item(CollScrDtl("ScreenId") & "CALLED") += CollScrDtl("Mode") + StrSeperator
                Session.Item(CollScrDtl("ScreenId") & "CALLED") += CollScrDtl("KeyFields")

                ' The mode is also stored on its own. FnGetItAction writes it into evOprtnTag, and
                ' it requires this entry and the CALLED entry to both be present.
                Session.Item(CollScrDtl("ScreenId") & "PrntTlBarAXN") = CollScrDtl("Mode")
                ' When SplitLength is above 1, screen types EV and N (in any case, through UCase)
                ' open in a new window by startup script, and only EV also sets evScrType. Every
                ' other type, and any SplitLength of 1 or less, redirects in the same window.
                If CollScrDtl("SplitLength") > 1 Then
                    Select Case UCase(CollScrDtl("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", CollScrDtl("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", CollScrDtl("PageType"))
                        Case Else
                            ' Redirect with False does not end the response, so execution
                            ' continues and the hidden value is still restored below.
                            Response.Redirect(CollScrDtl("PageType"), False)
                    End Select
                Else
                    Response.Redirect(CollScrDtl("PageType"), False)
                End If

                Me.HdnPageQryStrVal.Value = StrTempPageQryStrVal
            End If
        Catch Ex As Exception
            ' The bare Throw rethrows with the original stack trace. Every method here uses this
            ' same pattern, so errors reach the caller unchanged.
            Throw
        End Try
    End Function
#End Region

#Region "   Functions for Get,Set Column Values And Return Column Values"
    ''' <summary>
    ''' ColnEntVar is an array of Collections, each keyed "NAME" and "INNERTEXT". A Collection item
    ''' cannot be replaced in place, so INNERTEXT is removed and then re-added. Every entry whose
    ''' NAME matches is changed, not just the first. With Append, "AB" followed by "C" becomes
    ''' "ABC". This method has no Nothing check on ColnEntVar, so UBound needs the array to exist.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False) 'Replace the Value in EntityCollection Or Append the Value in EntityCollection
        Try
            Dim Cntr, BkpCntr As Integer
            BkpCntr = UBound(ColnEntVar)
            For Cntr = 0 To BkpCntr
                If ColnEntVar(Cntr)("NAME") = ItemName Then
                    Dim OldVal
                    OldVal = ColnEntVar(Cntr)("INNERTEXT")
                    ColnEntVar(Cntr).Remove("INNERTEXT")
                    If Append = True Then
                        ColnEntVar(Cntr).Add(OldVal + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(Cntr).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' This returns the INNERTEXT of the first entry whose NAME matches. It returns "" when nothing
    ''' matches or when ColnEntVar is Nothing.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim Cntr, BkpCntr As Integer
            FnRtnColValue = ""
            If Not ColnEntVar Is Nothing Then
                BkpCntr = UBound(ColnEntVar)
                For Cntr = 0 To BkpCntr
                    If ColnEntVar(Cntr)("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(Cntr)("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region " Process Error Messages "
    ''' <summary>
    ''' This parses the message XML and reports whether the ERRMSG root element has at least one
    ''' child element named MsgType. When there is none, the function falls through and returns the
    ''' Boolean default, False.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim objXmlDocument As New XmlDocument
            Dim objFieldsElement As XmlNode
            objXmlDocument.LoadXml(StrXML)
            objFieldsElement = objXmlDocument.SelectSingleNode("ERRMSG")
            If objFieldsElement.SelectNodes(MsgType).Count > 0 Then Return True
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The message XML can carry its own dialog settings. BTNTYPE, DEFFOCUS and DEFEVENT under
    ''' ERRMSG/MSGBOXSET are copied into the three ByRef arguments, so all three child elements must
    ''' exist.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim XEle As XmlElement
            XEle = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = XEle.Item("BTNTYPE").InnerText
            StrDefFocus = XEle.Item("DEFFOCUS").InnerText
            StrDefEvent = XEle.Item("DEFEVENT").InnerText
            XEle = Nothing
        Catch Ex As Exception
            Throw
        End Try
    End Function

    '///----Calling this function before Query The Database--\\\
    'Here AfterTbAction true = Action Will Be After  TbAction
    '                  false = Action Will Be Before TbAction
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        ' This turns StrRtnErrMsg (XML rooted at ERRMSG) into a client-side FnDispMsg call. A
        ' MSGBOXSET node in the message takes priority for the button type, focus and default
        ' event. Without one, the Action code decides them. For F, V and D no case assigns them,
        ' so they stay unset.
        Try
            Dim XRoot As XmlNode
            Dim StrJvScript As String
            Dim StrDefEvent As String  'Can Be Yes Or No
            Dim StrBtnType As String '-- Can be YesNo, YesNoCancel, and Ok.
            Dim StrDefFocus As String '-- Can Be Yes,No,Ok
            Dim StrScrType As String
            Dim blnIsBankExTypeExist As Boolean
            Dim objXmlDocument As New XmlDocument
            objXmlDocument.LoadXml(StrRtnErrMsg)
            XRoot = objXmlDocument.SelectSingleNode("ERRMSG")


            If XRoot.SelectNodes("MSGBOXSET").Count > 0 Then 'We Use This Generally From UL Screen Validations If We Need To Bypass '' We Will Set (@MSGBOX|OK|Yes|Yes@)
                Call FnMsgBoxSettings(objXmlDocument, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "F", "V", "D"
                    Case "M", "R", "H", "G", "U", "E", "PB", "Z" : StrBtnType = "ok" : StrDefFocus = "ok" : StrDefEvent = "ok"
                        '-- "M" Message
                        '-- "R" Rejected Record Message
                        '-- "H" Halt TB Operation
                        '-- "G" Return Value Of SP's Except 0 And 1 Goes Here
                        '-- "E" DB Error Message To Application
                        '-- "PB" Procedural Blocked Exception Msgs goes here
                        '-- "Z" Transaction Blocked Exception Msgs Goes Here
                        '-- "U" Unauthorize Checker Messages Go Here  
                    Case "C", "N", "A" 'Fill Those Type Of Messages Which Falls As Confirm
                        ' For confirm-type actions, a BRExceptions node turns the message into a
                        ' question. " Do You Want to Continue? " is appended to MSGVALUE, and a
                        ' yes/no box is shown with focus on yes and no as the default event.
                        ' Without that node, a plain ok box is used.
                        blnIsBankExTypeExist = FnIsMsgTypeExist(StrRtnErrMsg, "BRExceptions") '--> Here the Catching the Msgbox settings for Bank Exception --
                        If blnIsBankExTypeExist Then
                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", " Do You Want to Continue? ")
                            StrBtnType = "yesno" : StrDefFocus = "yes" : StrDefEvent = "no"
                        Else
                            StrBtnType = "ok" : StrDefFocus = "ok" : StrDefEvent = "ok"
                        End If
                End Select
            End If

            'Here StrRtnErrMsg is the Variable
            If (Action = "E") And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                ' For action E with an empty MSGVALUE, no dialog is built. FnRetriveFromDs runs
                ' instead, and neither the startup script nor the ViewState copy is written.
                Call FnRetriveFromDs()
            Else
                'Here is the javascript,Passing the Array Of Values.
                StrJvScript = "<SCRIPT language='javascript'>FnDispMsg('" & System.Web.HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & System.Web.HttpUtility.JavaScriptStringEncode(StrBtnType) & "', 'Alert',true,'" & System.Web.HttpUtility.JavaScriptStringEncode(StrDefFocus) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(StrDefEvent) & "');"

                ' After a toolbar action, a Process node causes FnAfterTBaction to run with the
                ' screen type. That type is ViewState ScrType if set, otherwise "Y" when
                ' blnHasChildPage is true, otherwise "N". VB compares Nothing as an empty string,
                ' so a ScrType of "" also counts as unset.
                If AfterTbAction = True And FnIsMsgTypeExist(StrRtnErrMsg, "Process") Then
                    If Me.ViewState("ScrType") <> Nothing Then StrScrType = Me.ViewState("ScrType") Else If blnHasChildPage Then StrScrType = "Y" Else StrScrType = "N"
                    Me.HdnScrType.Value = Trim(StrScrType)
                    StrJvScript = StrJvScript + "FnAfterTBaction('" & Trim(StrScrType) & "');"
                Else
                    ' This branch is also reached when AfterTbAction is true but there is no
                    ' Process node. On validation messages, the toolbar text is put back from
                    ' PreTBAction and the toolbar is rebuilt for the chosen screen type.
                    If FnIsMsgTypeExist(StrRtnErrMsg, "Validations") Then
                        Me.ToolTxt.Value = CType(Me.ViewState("PreTBAction"), String)
                        If Me.ViewState("ScrType") <> Nothing Then StrScrType = Me.ViewState("ScrType") Else If blnHasChildPage Then StrScrType = "Y" Else StrScrType = "N"
                        Me.HdnScrType.Value = Trim(StrScrType)
                        StrJvScript = StrJvScript + "objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');"
                    End If

                End If
                StrJvScript = StrJvScript + "</SCRIPT>"

                ' RegisterStartupScript ignores a second registration with the same key, so only
                ' the first "ErrorMsg" script of a request is emitted.
                RegisterStartupScript("ErrorMsg", StrJvScript)
                ' The final message is kept across the postback, including any confirmation text
                ' appended above.
                Me.ViewState("StrRtnErrMsg") = StrRtnErrMsg
            End If

        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Whatever TagName is, the new content is the current MSGVALUE text with value appended. It is
    ''' written into the first element named TagName, and the whole document is returned. For
    ''' example, "Limit exceeded." becomes "Limit exceeded. Do You Want to Continue? ". InnerXml
    ''' parses the result as markup, so it must be well-formed XML, and TagName must occur in
    ''' XMLStr.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.LoadXml(XMLStr)
            Dim xmlElmBuffer As XmlElement
            xmlElmBuffer = xmlDoc.GetElementsByTagName(TagName).Item(0)
            xmlElmBuffer.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") + value
            FnSetTagValue = xmlDoc.InnerXml
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' This returns the InnerXml of the first element with this name anywhere in the document, or
    ''' "" when there is none. Entities stay escaped and child markup is kept.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.LoadXml(Str)
            Dim xnlTableNodes As XmlNodeList
            xnlTableNodes = xmlDoc.GetElementsByTagName(TagName)
            If xnlTableNodes.Count > 0 Then Return xnlTableNodes(0).InnerXml Else Return ""
        Catch Ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "   Common Functions    "
    ''' <summary>
    ''' This is a 1-based field picker over the pipe-separated page value: 1 is the menu id, 2 the
    ''' screen id, 3 the menu path and 4 the access rights. For "M01|S22|Home|RW", index 2 gives
    ''' "S22" and index 5 gives "".
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrVals() As String
            StrVals = Split(Value, "|")
            If StrVals.Length >= ForMenuOrScreenOrPathOrRights Then FnRetPageHdnVal = StrVals(ForMenuOrScreenOrPathOrRights - 1) Else FnRetPageHdnVal = ""
        Catch Ex As Exception
            Throw
        End Try
    End Function
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Try
            Dim StrUnqId As String
            StrUnqId = Session("UNQID")
            ' The session's UNQID, together with the screen id and key fields, is passed straight
            ' to objUIFunctions, and its result is returned unchanged.
            Return objUIFunctions.FnGetUnAuthorizedId(StrUnqId, ScrId, KeyFields)
        Catch Ex As Exception
            Throw
        End Try
    End Function
    Private Function FnInitScrSessions()
        Try
            Dim StrPageQryStr As String
            ' The old value is read before the field is overwritten, because each empty part of
            ' the query string falls back to the matching field of this copy.
            StrPageQryStr = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                ' Each of MID, SCR, MPT and ACR replaces its field only when present and
                ' non-empty, so values survive postbacks that lack the query string. For example,
                ' the old value "M1|S1|P|RW" with SCR=S9 becomes "M1|S9|P|RW".
                HdnPageQryStrVal.Value = Request.QueryString("MID") + "|" 'Menu Id
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrPageQryStr, 1) + "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") + "|" 'Screen Id
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrPageQryStr, 2) + "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") + "|" 'Menu Path
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrPageQryStr, 3) + "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR") 'Access Rights
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrPageQryStr, 4)
            End If
            ' HdnStrTag takes the access rights only when they are non-empty. Otherwise it keeps
            ' its previous value.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            ' Checked is accessed late-bound, so any control with a Checked property works here.
            ' The result is stored as "Y" or "N".
            If Ctrl.Checked = True Then Return "Y" Else Return "N"
        Catch Ex As Exception
            Throw
        End Try
    End Function
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try

            ' Only an exact "Y" checks the control. "y", "" and every other value uncheck it.
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function
Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
    Try
        ' The type name is trimmed and compared case-insensitively. DBNull becomes "" for String
        ' and 0 for the four numeric names. The value then loses its line breaks and is trimmed,
        ' so the function returns a string: 0 comes back as "0", and "AB" followed by vbCrLf and a
        ' space comes back as "AB".
        Select Case UCase(Trim(StrType))
            Case UCase("String")
                If IsDBNull(strValue) Then strValue = ""
            Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                If IsDBNull(strValue) Then strValue = 0
        End Select
        'This Lines are Very Important to Remove T.B=[13][10] in Data
        strValue = Replace(strValue, vbCrLf, "")
        ' CR-LF pairs are removed first, and then any lone CR or LF, so no line break of either
        ' kind is left.
        strValue = Replace(strValue, vbCr, "")
        strValue = Replace(strValue, vbLf, "")
        Return Trim(strValue)
    Catch Ex As Exception
        Throw
    End Try
End Function
#End Region

#Region " Verify the Page is called as Child Page"
    Private Function FnVerifyChildPage()
        Try
            'Determines whether the page is child page with the Querystring "CHILD"
            If Request.QueryString("CHILD") Is Nothing Then 'Called as Parent Page
                ' A missing CHILD parameter or "NO" gives False, and "YES" gives True. Any other
                ' value leaves IsChildPage as it was, and that earlier value is what goes into
                ' ViewState.
                IsChildPage = False
            ElseIf Request.QueryString("CHILD") = "YES" Then 'Called as Child Page
                IsChildPage = True
            ElseIf Request.QueryString("CHILD") = "NO" Then
                IsChildPage = False
            End If
            Me.ViewState("IsChildPage") = IsChildPage
        Catch Ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "GetItCommon"
    Private Function FnGetItAction()
        Try
            Dim StrTempScrid As String
            ' The screen id must already be the second field of HdnPageQryStrVal, which
            ' FnInitScrSessions sets. The session entries read here are the ones FnGetIt wrote on
            ' the calling page under this screen's id.
            StrTempScrid = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrTempScrid + "PrntTlBarAXN") IsNot Nothing Then
                If Session(StrTempScrid + "CALLED") IsNot Nothing Then
                    ' The mode saved by the calling page becomes evOprtnTag before the key field
                    ' values are restored from the CALLED entry.
                    Call FnChangeColValues("evOprtnTag", Session(StrTempScrid + "PrntTlBarAXN"))
                    Call ProcRetKeyFldValFrmSes(Session(StrTempScrid + "CALLED"))
                End If
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function
#End Region


End Class
