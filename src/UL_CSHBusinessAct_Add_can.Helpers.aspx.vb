' Helper routines for a web form page: they run toolbar actions (get draft, history,
' unauthorised), jump to another screen from a typed code, read and edit an array of name/value
' entries, and build client-side message-box script from an XML error string. Most of them share
' the hidden field HdnPageQryStrVal, a pipe-delimited menu id, screen id, menu path and access
' rights. FnInitScrSessions fills that field, and the toolbar and jump routines read its parts
' through FnRetPageHdnVal. The operation tag evOprtnTag, held in the entry array, decides whether
' a toolbar action runs in place or redirects to the add page. Messages start in StrRtnErrMsg, XML
' rooted at ERRMSG, and FnShowMsgPage turns them into one startup script.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports System.Web.Security
Imports System.Xml
Imports WELNONOFRW

Partial Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

#Region " ---------- Declarations ------------"
#End Region
#Region "Basic Toolbar functions"

    ''' <summary>
    ''' Dispatches on the toolbar text value, not on the Action argument. G, H and U each follow the
    ''' same pattern: an optional audit entry, then either a redirect or an in-place action. Any
    ''' other toolbar value does nothing.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            Dim StrMenuId As String, StrScrId As String, StrScrAcrc As String, StrMenuPath As String
            ' Parts are 1-based: 1 is the menu id, 2 the screen id, 3 the menu path and 4 the
            ' access rights. A missing part comes back as an empty string.
            StrMenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            StrScrAcrc = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            StrMenuPath = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)

            Select Case ToolTxt.Value.Trim
                Case "G"
                    ' A call with blnFrmShowMsg set writes no audit entry.
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If
                    ' When the current tag is V, nothing is fetched in place. The requested action
                    ' is stored in session under the screen id plus CALLED, the tag is changed,
                    ' and entries and dataset fields are stored. The page then redirects to the
                    ' add page with the four hidden-field parts as query parameters.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrScrId & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", "G")
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            ' Redirect with False does not stop execution, so the Exit Function
                            ' below is what skips the in-place path. CHILD=YES carries child-page
                            ' mode into the target.
                            Response.Redirect(StrAddPageName & "?ACR=" & StrScrAcrc & "&MID=" & StrMenuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrScrAcrc & "&MID=" & StrMenuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath, False)
                        End If
                        Exit Function
                    End If
                    ' In any mode other than V, the tag is set before ProcGetDraftAction runs, and
                    ' storage is refreshed afterwards.
                    FnChangeColValues("evOprtnTag", "G")
                    ProcGetDraftAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                Case "H"
                    ' Same flow as G, with the audit name History and ProcGetHistoryAction for the
                    ' in-place path.
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrScrId & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", "H")
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrScrAcrc & "&MID=" & StrMenuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrScrAcrc & "&MID=" & StrMenuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath, False)
                        End If
                        Exit Function
                    End If
                    FnChangeColValues("evOprtnTag", "H")
                    ProcGetHistoryAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                Case "U"
                    ' Same flow as G, with the audit name GetUnauthorised and ProcGetUnauthorised
                    ' for the in-place path.
                    If blnFrmShowMsg = False Then objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrScrId & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", "U")
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrScrAcrc & "&MID=" & StrMenuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrScrAcrc & "&MID=" & StrMenuId & "&SCR=" & StrScrId & "&MPT=" & StrMenuPath, False)
                        End If
                        Exit Function
                    End If
                    FnChangeColValues("evOprtnTag", "U")
                    ProcGetUnauthorised()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
            End Select
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "GetIt Code"
    ''' <summary>
    ''' Handles the jump box. The typed text is upper-cased and passed to FnGetItCommon with the
    ''' current screen id, user and job role. A Nothing result returns focus to the box and opens
    ''' nothing.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim strGetVal As String = Request.Form("txtGetIt").ToUpper
            Dim arrValues As Collection
            arrValues = objUIFunctions.FnGetItCommon(strGetVal, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), CStr(Session("evUsrId")), CStr(Session("evJobRole")))
            Dim StrOldMnuScr As String
            If IsNothing(arrValues) = True Then
                SetFocus("txtGetIt")
                Exit Function
            End If
            Session("BtnTriggered") = "btnGetIt"
            'Validate Values
            If arrValues("HasValues") = -1 Then
                ' The hidden field is switched to the target screen's four parts only while the
                ' target is opened. It is restored at the end, so this page keeps its own context.
                StrOldMnuScr = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = arrValues("MnuId") + "|"
                HdnPageQryStrVal.Value += arrValues("ScreenId") + "|"
                HdnPageQryStrVal.Value += arrValues("MenuPath") + "|"
                HdnPageQryStrVal.Value += arrValues("AccessRights")
                ' The target screen's session entry joins acronym, screen type, mode and key
                ' fields with StrSeperator. The mode is also stored separately under PrntTlBarAXN.
                Session.Item(arrValues("ScreenId") & "CALLED") = arrValues("ScrAcronym") + StrSeperator
                Session.Item(arrValues("ScreenId") & "CALLED") += arrValues("ScrType") + StrSeperator
                Session.Item(arrValues("ScreenId") & "CALLED") += arrValues("Mode") + StrSeperator
                Session.Item(arrValues("ScreenId") & "CALLED") += arrValues("KeyFields")
                Session.Item(arrValues("ScreenId") & "PrntTlBarAXN") = arrValues("Mode")
                ' When SplitLength is above 1, screen types EV and N pass PageType to a startup
                ' script registered as OpenNewWindow, and EV also sets evScrType. Other types, and
                ' single-part results, redirect this window to PageType.
                If arrValues("SplitLength") > 1 Then
                    Select Case UCase(arrValues("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", arrValues("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", arrValues("PageType"))
                        Case Else
                            Response.Redirect(arrValues("PageType"), False)
                    End Select
                Else
                    Response.Redirect(arrValues("PageType"), False)
                End If
                HdnPageQryStrVal.Value = StrOldMnuScr
            End If
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "Collection Entries storage Func"
    ''' <summary>
    ''' Updates INNERTEXT for every entry whose NAME matches. A Collection item cannot be
    ''' reassigned, so the key is removed and added again. With Append the new text follows the old,
    ''' e.g. old "AB" plus "C" gives "ABC". A name with no match changes nothing.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Dim loopvar As Integer, EndVar As Integer, OldVal
        Try
            EndVar = UBound(ColnEntVar)
            For loopvar = 0 To EndVar
                If ColnEntVar(loopvar)("NAME") = ItemName Then
                    OldVal = ColnEntVar(loopvar)("INNERTEXT")
                    ColnEntVar(loopvar).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(loopvar).Add(OldVal + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(loopvar).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns INNERTEXT of the first entry whose NAME matches. It returns an empty string when the
    ''' array is Nothing or nothing matches. The toolbar routine uses it to read evOprtnTag.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Dim loopvar As Integer, EndVar As Integer
        FnRtnColValue = ""
        Try
            If Not ColnEntVar Is Nothing Then
                EndVar = UBound(ColnEntVar)
                For loopvar = 0 To EndVar
                    If ColnEntVar(loopvar)("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(loopvar)("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Message Box Code"
    ''' <summary>
    ''' Counts children of the root ERRMSG that are named MsgType. With any match it returns True;
    ''' otherwise it returns the Boolean default, False. LoadXml throws on malformed XML.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Dim retNodeCnt As Integer
        Try
            Dim xmlDoc As New XmlDocument
            Dim xmlElmnt As XmlNode
            ' With no resolver, external entities and DTDs referenced by the string are not
            ' fetched during loading.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(StrXML)
            xmlElmnt = xmlDoc.SelectSingleNode("ERRMSG")
            retNodeCnt = xmlElmnt.SelectNodes(MsgType).Count
            If retNodeCnt > 0 Then Return True
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies ERRMSG/MSGBOXSET values into the three ByRef arguments. Each child lookup is by
    ''' element name, so BTNTYPE, DEFFOCUS and DEFEVENT must all be present, or InnerText is read
    ''' from Nothing.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim xmlElmntMsgBoxSet As XmlElement
            xmlElmntMsgBoxSet = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = xmlElmntMsgBoxSet("BTNTYPE").InnerText
            StrDefFocus = xmlElmntMsgBoxSet("DEFFOCUS").InnerText
            StrDefEvent = xmlElmntMsgBoxSet("DEFEVENT").InnerText
            xmlElmntMsgBoxSet = Nothing
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds one startup script that shows StrRtnErrMsg through FnDispMsg. Button settings come
    ''' from MSGBOXSET when it exists, and from Action otherwise. Action E with an empty MSGVALUE
    ''' shows no box and calls FnRetriveFromDs instead.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim strMsgScript As String, ScrType As String, XDoc As XmlDocument, xmlErrMsg As XmlNode
            Dim btnType As String, defFocus As String, defEvent As String

            XDoc = New XmlDocument
            XDoc.XmlResolver = Nothing
            XDoc.LoadXml(StrRtnErrMsg)
            xmlErrMsg = XDoc.SelectSingleNode("ERRMSG")
            'Check If MSGBOXSET node exists. If Exists then Dont check for Action Tag. Get the values from this node itself.
            If xmlErrMsg.SelectNodes("MSGBOXSET").Count > 0 Then
                Call FnMsgBoxSettings(XDoc, btnType, defFocus, defEvent)
            Else
                Select Case Action
                    ' An action in neither list leaves the three settings unset.
                    ' JavaScriptStringEncode turns Nothing into an empty string, so they reach the
                    ' script as empty strings.
                    Case "F", "V", "D", "N", "M", "R", "H", "G", "U", "E", "PB", "Z"
                        btnType = "ok"
                        defEvent = "ok"
                        defFocus = "ok"
                    Case "C", "A"
                        ' A business-rule exception on "C" or "A" turns the box into a yes/no
                        ' prompt with a continue question appended.
                        If FnIsMsgTypeExist(StrRtnErrMsg, "BRExceptions") Then
                            ' MSGVALUE becomes its old text followed by the question. Focus starts
                            ' on yes, but the default event is no.
                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", " Do You Want to Continue? ")
                            btnType = "yesno"
                            defFocus = "yes"
                            defEvent = "no"
                        Else
                            btnType = "ok"
                            defEvent = "ok"
                            defFocus = "ok"
                        End If
                End Select
            End If
            If Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                FnRetriveFromDs()
                Exit Function
            End If

            ' Every value is JavaScript-string-encoded so that quotes in the message cannot end
            ' the literal. The script tag stays open until the follow-up calls below are appended.
            strMsgScript = "<SCRIPT language='javascript'>FnDispMsg('" + HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) + "','','','" + HttpUtility.JavaScriptStringEncode(btnType) + "', 'Alert',true,'" + HttpUtility.JavaScriptStringEncode(defFocus) + "','" + HttpUtility.JavaScriptStringEncode(defEvent) + "');"
            'Clear All Screen Data When 
            If AfterTbAction And FnIsMsgTypeExist(StrRtnErrMsg, "Process") Then
                ' Screen type is the ViewState value if set, otherwise Y when the page has a child
                ' page, otherwise N. The trimmed result is also written to HdnScrType for the
                ' client.
                If Not Me.ViewState("ScrType") = Nothing Then
                    ScrType = Me.ViewState("ScrType")
                ElseIf blnHasChildPage Then
                    ScrType = "Y"
                Else
                    ScrType = "N"
                End If
                HdnScrType.Value = Trim(ScrType)
                strMsgScript += "FnAfterTBaction('" + Trim(ScrType) + "');"
            ElseIf FnIsMsgTypeExist(StrRtnErrMsg, "Validations") Then
                ' A Validations message puts the toolbar back to the action saved in PreTBAction.
                ' The client then rebuilds the toolbar buttons for the screen type.
                ToolTxt.Value = Me.ViewState("PreTBAction")
                If Not Me.ViewState("ScrType") = Nothing Then
                    ScrType = Me.ViewState("ScrType")
                ElseIf blnHasChildPage Then
                    ScrType = "Y"
                Else
                    ScrType = "N"
                End If
                HdnScrType.Value = Trim(ScrType)
                strMsgScript += "objTB.Build('" + Trim(ScrType) + "');objTB.fnChangeTBBtn('" + Trim(ScrType) + "');"
            End If
            strMsgScript += "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", strMsgScript)
            ' The final message is kept in ViewState, so the next postback can read it.
            Me.ViewState("StrRtnErrMsg") = StrRtnErrMsg
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Sets the inner XML of the first element named TagName to the current MSGVALUE text plus
    ''' value, then returns the whole document as a string. For example, "Limit exceeded." becomes
    ''' "Limit exceeded. Do You Want to Continue? ". Because the text is assigned as inner XML,
    ''' markup in it is parsed.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, _
                                       ByVal value As String) As String
        Try
            Dim xmlDoc As New XmlDocument
            Dim xmlElmnt As XmlElement
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(XMLStr)
            xmlElmnt = CType(xmlDoc.GetElementsByTagName(TagName).Item(0), XmlElement)
            xmlElmnt.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") + value
            Return xmlDoc.InnerXml
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the inner XML of the first element named TagName at any depth, or an empty string
    ''' when there is none.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim xmlDoc As XmlDocument
        Dim xmllist As XmlNodeList
        Try
            xmlDoc = New XmlDocument
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(Str)
            xmllist = xmlDoc.GetElementsByTagName(TagName)
            If xmllist.Count > 0 Then
                Return xmllist.Item(0).InnerXml
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Splits on | and returns the 1-based part, or an empty string when the value has fewer parts.
    ''' Example: "M1|S2|P|RW" with 2 gives "S2". With 5, the length 4 is less than 5, so the result
    ''' is empty.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Int32) As String
        Try
            Dim ArrValues() As String
            ArrValues = Split(Value, "|")
            If Not ArrValues.Length < ForMenuOrScreenOrPathOrRights Then
                FnRetPageHdnVal = ArrValues(ForMenuOrScreenOrPathOrRights - 1)
            Else
                FnRetPageHdnVal = ""
            End If
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "Transaction Tool Bar functions"

    ''' <summary>
    ''' Passes the session's UNQID, the screen id and the key fields to the shared UI helper, and
    ''' returns its result unchanged.
    ''' </summary>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Dim StrUnqId As String
        Try
            StrUnqId = CStr(Session("UNQID"))
            Return objUIFunctions.FnGetUnAuthorizedId(StrUnqId, ScrId, KeyFields)
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "Screen Init Code"
    ''' <summary>
    ''' Rebuilds the four-part hidden field. Each part comes from its query key (MID, SCR, MPT, ACR)
    ''' when non-empty, otherwise from the same position of the previous value. A postback without
    ''' query parameters therefore keeps the old context. Example: old "M1|S1|P1|R1" with only
    ''' SCR=S9 gives "M1|S9|P1|R1".
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim StrOldMnuScr As String = HdnPageQryStrVal.Value
            If Not Request.QueryString("MID") = "" Then HdnPageQryStrVal.Value = Request.QueryString("MID") + "|" Else HdnPageQryStrVal.Value = FnRetPageHdnVal(StrOldMnuScr, 1) + "|"
            If Not Request.QueryString("SCR") = "" Then HdnPageQryStrVal.Value += Request.QueryString("SCR") + "|" Else HdnPageQryStrVal.Value += FnRetPageHdnVal(StrOldMnuScr, 2) + "|"
            If Not Request.QueryString("MPT") = "" Then HdnPageQryStrVal.Value += Request.QueryString("MPT") + "|" Else HdnPageQryStrVal.Value += FnRetPageHdnVal(StrOldMnuScr, 3) + "|"
            If Not Request.QueryString("ACR") = "" Then HdnPageQryStrVal.Value += Request.QueryString("ACR") Else HdnPageQryStrVal.Value += FnRetPageHdnVal(StrOldMnuScr, 4)
            ' HdnStrTag is overwritten only when the access-rights part is non-empty, so an empty
            ' part leaves its earlier value in place.
            If Not FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) = "" Then HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
        Catch
            Throw
        End Try
    End Function
#End Region

End Class
