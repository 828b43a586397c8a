Imports System.Xml
Imports WELNONOFRW.FRW

Partial Public Class UL_CSHBusinessAct_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' This function handles the Toolbar actions Get Draft, History and Get Unauthorised
    ''' </summary>
    ''' <param name="Action">Action handled</param>
    ''' <param name="blnFrmShowMsg">Called From Show Msg</param>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            Dim ScrId As String
            Dim MnuId As String
            Dim acrcode As String
            Dim MenPathEncr As String
            ' The four parts are read in the order FnInitScrSessions writes them: menu id, screen
            ' id, menu path and access rights. A missing part comes back as "".
            MnuId = FnRetPageHdnVal((HdnPageQryStrVal.Value), 1)
            ScrId = FnRetPageHdnVal((HdnPageQryStrVal.Value), 2)
            MenPathEncr = FnRetPageHdnVal((HdnPageQryStrVal.Value), 3)
            acrcode = FnRetPageHdnVal((HdnPageQryStrVal.Value), 4)
            ' G, H and U follow the same steps. Each logs an audit row unless the call came from
            ' the message page, then checks evOprtnTag. "V" means the mode is stored in session
            ' under the screen id plus "CALLED" (for example "S2CALLED" = "G"), the tag is changed
            ' and saved, and the page redirects to itself with the same four parts.
            If ToolTxt.Value.Trim = "G" Then
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal((HdnPageQryStrVal.Value), 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                End If
                ' The tag is changed and stored before the redirect is issued. Passing False to
                ' Redirect avoids the ThreadAbortException that ending the response would raise
                ' inside this Try.
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(ScrId & "CALLED", "G")
                    FnChangeColValues("evOprtnTag", "G")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage Then ' Added this if on 03.12.2008
                        ' A child page adds CHILD=YES so the reloaded page keeps its child status.
                        Response.Redirect((StrAddPageName & "?ACR=" & acrcode & "&MID=" & MnuId & "&SCR=" & ScrId & "&MPT=" & MenPathEncr & "&CHILD=YES"), False)
                    Else
                        Response.Redirect((StrAddPageName & "?ACR=" & acrcode & "&MID=" & MnuId & "&SCR=" & ScrId & "&MPT=" & MenPathEncr), False)
                    End If 'Adding End --- Added on 03.12.2008

                Else
                    ' Outside view mode the tag is changed before the action procedure runs.
                    ' Storage and session are refreshed afterwards, so they capture the state the
                    ' procedure left.
                    FnChangeColValues("evOprtnTag", "G")
                    ProcGetDraftAction()


                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                End If
            ElseIf ToolTxt.Value.Trim = "H" Then
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal((HdnPageQryStrVal.Value), 1), Format(Now.Date, Global_asax.DateFormat), "History")
                End If
                ' Same view-mode handling as Get Draft, with "H" as the stored mode.
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(ScrId & "CALLED", "H")
                    FnChangeColValues("evOprtnTag", "H")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage Then 'Added this if on 03.12.2008
                        Response.Redirect((StrAddPageName & "?ACR=" & acrcode & "&MID=" & MnuId & "&SCR=" & ScrId & "&MPT=" & MenPathEncr & "&CHILD=YES"), False)
                    Else
                        Response.Redirect((StrAddPageName & "?ACR=" & acrcode & "&MID=" & MnuId & "&SCR=" & ScrId & "&MPT=" & MenPathEncr), False)
                    End If 'Adding End --- Added on 03.12.2008
                Else
                    FnChangeColValues("evOprtnTag", "H")
                    ProcGetHistoryAction()

                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf ToolTxt.Value.Trim = "U" Then
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal((HdnPageQryStrVal.Value), 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                End If
                ' Same view-mode handling as Get Draft, with "U" as the stored mode.
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(ScrId & "CALLED", "U")
                    FnChangeColValues("evOprtnTag", "U")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage Then 'Added this if on 03.12.2008
                        Response.Redirect((StrAddPageName & "?ACR=" & acrcode & "&MID=" & MnuId & "&SCR=" & ScrId & "&MPT=" & MenPathEncr & "&CHILD=YES"), False)
                    Else
                        Response.Redirect((StrAddPageName & "?ACR=" & acrcode & "&MID=" & MnuId & "&SCR=" & ScrId & "&MPT=" & MenPathEncr), False)
                    End If 'Adding End --- Added on 03.12.2008
                Else
                    FnChangeColValues("evOprtnTag", "U")
                    ProcGetUnauthorised()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            End If
        Catch
            Throw

        End Try
    End Function
    ''' <summary>
    ''' This function assigns the values in  the text box to the session variables.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim StrInput As String
            Dim ClsArrGetIt As Collection
            ' Uppercases whatever was posted in txtGetIt; if the form has no such field,
            ' Request.Form returns Nothing and ToUpper throws, which the Catch rethrows. The text
            ' goes to FnGetItCommon together with the current screen id (hidden part 2), the
            ' session user id and the job role. A result of Nothing only puts focus back on the
            ' text box.
            StrInput = Request.Form("txtGetIt").ToUpper
            ClsArrGetIt = objUIFunctions.FnGetItCommon(StrInput, FnRetPageHdnVal((HdnPageQryStrVal.Value), 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(ClsArrGetIt) Then
                SetFocus("txtGetIt")
            Else
                Session("BtnTriggered") = "btnGetIt"
                ' -1 is the numeric value of True in Visual Basic, so this branch runs only when
                ' FnGetItCommon reports that it found a target screen.
                If ClsArrGetIt("HasValues") = -1 Then
                    Dim StrTempTag As String
                    ' The hidden value is rebuilt for the target screen in the same
                    ' menu|screen|path|rights order that FnRetPageHdnVal reads. The original is
                    ' saved first and restored after the open or redirect, so this page keeps its
                    ' own four parts.
                    StrTempTag = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = ClsArrGetIt("MnuId") + "|"
                    HdnPageQryStrVal.Value += ClsArrGetIt("ScreenId") + "|"
                    HdnPageQryStrVal.Value += ClsArrGetIt("MenuPath") + "|"
                    HdnPageQryStrVal.Value += ClsArrGetIt("AccessRights")

                    ' The session key is the target screen id plus "CALLED". It holds acronym,
                    ' screen type, mode and key fields joined by StrSeperator, so parts "A", "EV",
                    ' "V" and "K1" give A, EV, V and K1 with the separator between each.
                    ' PrntTlBarAXN holds the mode alone.
                    Session.Item(ClsArrGetIt("ScreenId") & "CALLED") = ClsArrGetIt("ScrAcronym") + StrSeperator
                    Session.Item(ClsArrGetIt("ScreenId") & "CALLED") += ClsArrGetIt("ScrType") + StrSeperator
                    Session.Item(ClsArrGetIt("ScreenId") & "CALLED") += ClsArrGetIt("Mode") + StrSeperator
                    Session.Item(ClsArrGetIt("ScreenId") & "CALLED") += ClsArrGetIt("KeyFields")
                    Session.Item(ClsArrGetIt("ScreenId") & "PrntTlBarAXN") = ClsArrGetIt("Mode")
                    ' When SplitLength is above 1, screen types EV and N register PageType as a
                    ' startup script named OpenNewWindow, and EV also sets evScrType in session.
                    ' Every other case treats PageType as a URL and redirects without ending the
                    ' request.
                    If ClsArrGetIt("SplitLength") > 1 Then
                        'Storing the Screen type as a string variable and then opening the page in new window.
                        If UCase(ClsArrGetIt("ScrType")) = "EV" Then
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", ClsArrGetIt("PageType"))
                        ElseIf UCase(ClsArrGetIt("ScrType")) = "N" Then
                            RegisterStartupScript("OpenNewWindow", ClsArrGetIt("PageType"))
                        Else
                            Response.Redirect(CStr(ClsArrGetIt("PageType")), False)
                        End If
                    Else
                        Response.Redirect(CStr(ClsArrGetIt("PageType")), False)
                    End If
                    HdnPageQryStrVal.Value = StrTempTag
                End If

            End If
        Catch

            Throw
        End Try

    End Function

    ''' <summary>
    ''' Function to Change column values
    ''' </summary>
    Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        ' ColnEntVar is an array of Collections, each keyed by "NAME" and "INNERTEXT". Every entry
        ' whose NAME matches is updated, not only the first. There is no Nothing check here,
        ' unlike FnRtnColValue, so the array must already be set. With Append, an old value "AB"
        ' and ItemValue "C" give "ABC".
        Try
            Dim X As Integer
            Dim Y As Integer
            Dim OldVal As Object
            Y = UBound(ColnEntVar)
            For X = 0 To Y
                If ColnEntVar(X)("NAME") = ItemName Then
                    OldVal = ColnEntVar(X)("INNERTEXT")
                    ' A VB Collection cannot overwrite an item by key, and Add with an existing
                    ' key throws. The old INNERTEXT is therefore removed first and then added back
                    ' under the same key.
                    ColnEntVar(X).Remove(("INNERTEXT"))
                    If Append Then
                        ColnEntVar(X).Add((OldVal + ItemValue), ("INNERTEXT"))
                    Else
                        ColnEntVar(X).Add(ItemValue, ("INNERTEXT"))
                    End If
                End If
            Next
        Catch
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Function to return column value
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        ' Returns the INNERTEXT of the first entry whose NAME matches, converted to String. It
        ' returns "" when ColnEntVar is Nothing or no name matches, which lets FnGHUToolBarAction
        ' compare evOprtnTag with "V" before any tag exists.
        Try
            Dim X As Integer
            Dim Y As Integer
            FnRtnColValue = ""
            If Not (ColnEntVar Is Nothing) Then
                Y = UBound(ColnEntVar)
                For X = 0 To Y
                    If ColnEntVar(X)("NAME") = ItemName Then
                        Return CType(ColnEntVar(X)("INNERTEXT"), String)
                    End If
                Next
            End If
        Catch
            Throw

        End Try
    End Function

    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            'Purpose:to check the existence of msgs of given Type(Message Type)

            Dim XDoc As System.Xml.XmlDocument
            Dim ParentNode As System.Xml.XmlNode
            Dim NodeCount As Integer

            ' StrXML must parse and have ERRMSG as its root, because a missing root leaves
            ' ParentNode Nothing and the count throws. MsgType is used as an XPath over the root's
            ' direct children, so "<ERRMSG><Process/></ERRMSG>" with "Process" gives True. When no
            ' child matches, the function falls through and returns the default False.
            XDoc = New System.Xml.XmlDocument
            XDoc.LoadXml(StrXML)
            ParentNode = XDoc.SelectSingleNode("ERRMSG")
            NodeCount = ParentNode.SelectNodes(MsgType).Count
            If NodeCount > 0 Then
                Return True
            End If

        Catch
            Throw
        End Try
    End Function
    Private Function FnMsgBoxSettings(ByVal XDoc As System.Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            'Purpose: to retrive the msgBox properties

            Dim ChildNode As System.Xml.XmlElement
            ' The element indexer returns the first child element with that name. If MSGBOXSET,
            ' BTNTYPE, DEFFOCUS or DEFEVENT is missing, the result is Nothing and the next access
            ' throws. The three values are returned through the ByRef arguments.
            ChildNode = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = ChildNode("BTNTYPE").InnerText
            StrDefFocus = ChildNode("DEFFOCUS").InnerText
            StrDefEvent = ChildNode("DEFEVENT").InnerText
            ChildNode = Nothing
        Catch
            Throw
        End Try
    End Function
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim StrOutput As String
            Dim XDoc As System.Xml.XmlDocument
            Dim ParentNode As System.Xml.XmlNode
            Dim StrDefFocus As String
            Dim StrDefEvent As String
            Dim StrBtnType As String
            Dim blnIsBRException As Boolean

            ' Parses the page field StrRtnErrMsg. Settings from an explicit MSGBOXSET element take
            ' priority over the defaults chosen by Action.
            XDoc = New System.Xml.XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            ParentNode = XDoc.SelectSingleNode("ERRMSG")
            If ParentNode.SelectNodes("MSGBOXSET").Count > 0 Then
                'For getting the msgbox settings
                FnMsgBoxSettings(XDoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                'For setting the msgbox properties
                Select Case Action
                    Case "F", "V", "D", "N", "M", "R", "H", "G", "U", "E", "PB", "Z" 'Error, Full Msg display, View ,Get,History,GetDraft,Getunauthorised
                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                    ' For C and A, a BRExceptions child switches to a yes/no box. Its MSGVALUE
                    ' gets the question appended, so "Limit exceeded." becomes "Limit exceeded. Do
                    ' You Want to Continue? ", with focus on yes and no as the default event. An
                    ' Action outside both lists leaves the three strings Nothing, and they
                    ' concatenate as empty text below.
                    Case "C", "A"
                        'Exceptions-- this code will be useful from next CR, as of now assumes only errors
                        blnIsBRException = FnIsMsgTypeExist(StrRtnErrMsg, "BRExceptions")
                        If blnIsBRException Then
                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", " Do You Want to Continue? ")
                            StrBtnType = "yesno"
                            StrDefFocus = "yes"
                            StrDefEvent = "no"
                        Else
                            StrBtnType = "ok"
                            StrDefFocus = "ok"
                            StrDefEvent = "ok"
                        End If

                End Select
            End If

            ' For action E with an empty MSGVALUE, FnRetriveFromDs runs instead. No script is
            ' registered and ViewState is not updated on this path.
            If Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                FnRetriveFromDs()
                Exit Function 'Exit function after retrieval if msg comes from db
            End If
            'Frames a string to show in msg page
            StrOutput = "<SCRIPT language='javascript'>FnDispMsg('" & HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" + StrBtnType + "', 'Alert',true,'" + StrDefFocus + "','" + StrDefEvent + "');"
            ' The Process check only happens when AfterTbAction is set; otherwise, or when no
            ' Process message exists, Validations is checked. Screen type comes from ViewState
            ' ScrType, else "Y" when blnHasChildPage and "N" otherwise. The "<> Nothing" test on
            ' the ViewState object also treats an empty string as missing.
            If AfterTbAction And FnIsMsgTypeExist(StrRtnErrMsg, "Process") Then
                Dim SCRTYPE As String
                If Me.ViewState("ScrType") <> Nothing Then
                    SCRTYPE = CStr(Me.ViewState("ScrType"))
                Else
                    If blnHasChildPage Then
                        SCRTYPE = "Y"
                    Else
                        SCRTYPE = "N"
                    End If
                End If
                HdnScrType.Value = Trim(SCRTYPE) 'Updates Screentype value in toolbar 
                StrOutput = StrOutput + "FnAfterTBaction('" & Trim(SCRTYPE) & "');"
            ElseIf FnIsMsgTypeExist(StrRtnErrMsg, "Validations") Then
                Dim scrtype As String
                ' On validation messages the toolbar action is restored from ViewState
                ' PreTBAction, and script is added to rebuild the toolbar for the chosen screen
                ' type.
                ToolTxt.Value = CStr(Me.ViewState("PreTBAction"))
                If Me.ViewState("ScrType") <> Nothing Then
                    scrtype = CStr(Me.ViewState("ScrType"))
                Else
                    If blnHasChildPage Then
                        scrtype = "Y"
                    Else
                        scrtype = "N"
                    End If
                End If
                HdnScrType.Value = Trim(scrtype) 'Updates Screentype value in toolbar 
                StrOutput = StrOutput + "objTB.Build('" & Trim(scrtype) & "');objTB.fnChangeTBBtn('" & Trim(scrtype) & "');"
            End If
            StrOutput = StrOutput & "</SCRIPT>"
            ' Startup scripts are registered once per key, so a second "ErrorMsg" registration in
            ' the same request is ignored. The message is kept in ViewState for the next postback.
            RegisterStartupScript("ErrorMsg", StrOutput)
            Me.ViewState("StrRtnErrMsg") = StrRtnErrMsg
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces the XML node text
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Try
            Dim XDoc As System.Xml.XmlDocument
            Dim ElmtToUpdate As System.Xml.XmlElement
            ' The new content is always the first MSGVALUE element's content plus value, whatever
            ' TagName is. That text is written into the first element named TagName, and the whole
            ' document's InnerXml is returned. Because InnerXml is assigned, the result must be
            ' well-formed markup, and a missing TagName element throws.
            XDoc = New System.Xml.XmlDocument
            XDoc.LoadXml(XMLStr)
            ElmtToUpdate = CType(XDoc.GetElementsByTagName(TagName).Item(0), System.Xml.XmlElement)
            ElmtToUpdate.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") + value
            FnSetTagValue = XDoc.InnerXml

        Catch
            Throw
        End Try
    End Function
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Try
            ' Searches the whole document, not just the root's children, and returns the first
            ' match's InnerXml. Markup and entities stay as written, so "Bad &amp; late" comes
            ' back unchanged. No match gives "".
            Dim objXdoc As New System.Xml.XmlDocument
            Dim objXNodeList As System.Xml.XmlNodeList
            objXdoc.LoadXml(Str)
            objXNodeList = objXdoc.GetElementsByTagName(TagName)
            If objXNodeList.Count > 0 Then
                FnGetTagValue = objXNodeList.Item(0).InnerXml
                Exit Function
            End If
            FnGetTagValue = ""
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Gets the value at a particular position from the hidden value. 
    ''' </summary>
    ''' <param name="Value">Value from which specific part to be retrieved.</param>
    ''' <param name="ForMenuOrScreenOrPathOrRights">1: for Menuid 2: for screenId 3: for Menupath 4: for Accessrights</param>
    ''' <returns>String: value retrieved from the hidden value</returns>
    ''' <remarks>To get the value for a screen variable that is maintained in the hidden pagequerystring value</remarks>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        ' Positions are 1-based over "|"-separated parts: "M1|S2|P3|R4" with 2 gives "S2", and
        ' with 5 gives "". An empty value yields "" at every positive position. A position of 0 or
        ' less passes the length check and then throws on the array index.
        Try
            Dim TmpStrArry() As String
            TmpStrArry = Split(Value, "|")
            If TmpStrArry.Length >= ForMenuOrScreenOrPathOrRights Then
                Return TmpStrArry(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Gets the record of the UnAuthorised Record
    ''' </summary>
    ''' <returns>Returns the record Id of UnAuthorised Record to fetch </returns>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        ' Combines the session UNQID with the screen id and key fields and returns whatever
        ' objUIFunctions.FnGetUnAuthorizedId gives back, untyped.
        Try
            Dim StrUNQID As String
            StrUNQID = CStr(Session("UNQID"))
            Return objUIFunctions.FnGetUnAuthorizedId(StrUNQID, ScrId, KeyFields)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Assigns the values to the text boxes from the Query String to page hidden field
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim StrPageQryStr As String
            ' Each of the four parts comes from its query string key (MID, SCR, MPT, ACR) when
            ' that key is non-empty. Otherwise the same position of the previous hidden value is
            ' kept, which preserves the parts across postbacks. A missing key returns Nothing,
            ' which equals "" in Visual Basic. With a previous value "M1|S2|P3|R4" and only SCR=S9
            ' in the query, the result is "M1|S9|P3|R4".
            StrPageQryStr = HdnPageQryStrVal.Value
            If Not Request.QueryString("MID") = "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") + "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrPageQryStr, 1) + "|"
            End If
            If Not Request.QueryString("SCR") = "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("SCR") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(StrPageQryStr, 2) + "|"
            End If
            If Not Request.QueryString("MPT") = "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("MPT") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(StrPageQryStr, 3) + "|"
            End If
            If Not Request.QueryString("ACR") = "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(StrPageQryStr, 4)
            End If

            ' HdnStrTag is overwritten only when access rights are present; otherwise its earlier
            ' value stays.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
        Catch
            Throw
        End Try
    End Function
End Class
