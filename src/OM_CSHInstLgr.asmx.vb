Imports WELNONO.CASHIERS.OM
Imports WELNONO.DAL_WELNONO
Imports System.Web.Services
Imports System.Web

''' <summary>
''' Browser-facing web service for the cashier ledger screens. Each web method parses the posted XML
''' into ColnEntVar and dsFlds. It then picks a business-action object by menu id and forwards the
''' re-serialized XML to ObjOM. The reply is parsed back and the result is returned as XML followed
''' by an ErrStatus element. Methods marked EnableSession share state between calls through Session
''' keys built from the screen id.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/WELNONO/OM_CSHInstLdgr_can")> _
Public Class OM_CSHInstLdgr_can
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Array of entity-variable collections filled by FuncGetXMLString. FnChangeColValues reads
    ''' each element's "NAME" item and replaces its "INNERTEXT" item. Each web method reloads it
    ''' from the request or from Session before use.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim ObjOM As New WELNONO.CASHIERS.OM.OM_CSHInstLdgr_can
    Dim objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Screen field dataset. The code reads row 0 of tables such as CSH_tInstLdgrHdr and
    ''' TBLCONTROL, so a parsed request without those tables or rows makes these methods fail into
    ''' their Catch blocks.
    ''' </summary>
    Dim dsFlds As New DataSet
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Passed to every parse and serialize call alongside ColnEntVar and dsFlds. It has no declared
    ''' type, so it is an Object initialised to the empty ERRMSG element.
    ''' </summary>
    Dim strerrmsg = "<ERRMSG></ERRMSG>"

    ''' <summary>
    ''' Reply array from the ObjOM calls. Index 0 is the status code echoed in ErrStatus, where "-1"
    ''' selects the completion branches below. Index 1 is XML that is parsed back into ColnEntVar
    ''' and dsFlds.
    ''' </summary>
    Dim strXmlmsg As String()
    ''' <summary>
    ''' Schema text from the chosen business-action object's FnInitDataset. It is handed to ObjOM
    ''' and passed again when the reply XML is parsed, so dsFlds gets the screen's table layout.
    ''' </summary>
    Dim StrDetXmlSchema As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Releases the designer components container only on an explicit dispose, then lets the base
    ''' web service class clean up.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Looks up screen data through FnGetItCommonForAJAX with a comma separator and returns its
    ''' string unchanged. As a side effect, it records the called screen's settings in Session under
    ''' "&lt;ScreenId&gt;CALLED". For example, ScreenId "S1", ScrAcronym "AB", ScrType "T", Mode "A"
    ''' and KeyFields "K1" give Session("S1CALLED") = "AB,T,A,K1".
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)> _
    Public Function FnGetItForAJAX(ByVal strGetItVal As String, ByVal ScreenID As String, ByVal evUsrId As String, ByVal evJobRole As String) As String
        Try
            Dim objAJAX As New WELNONO.DAL_WELNONO.clsWELNONO
            Dim strReturnVal As String
            Dim colGetItVals As New Collection
            Dim SBranch As String
            Dim strSeperator As String
            strSeperator = ","
            strReturnVal = objAJAX.FnGetItCommonForAJAX(strGetItVal, ScreenID, evUsrId, evJobRole, colGetItVals, strSeperator)
            ' The collection is filled by the lookup call. If it lacks any of the five keys, Item
            ' throws and the caller receives a CatchMsg instead of the lookup result.
            If Not IsNothing(colGetItVals) Then
                ' The plain assignment replaces any earlier value for this screen; the following
                ' lines append to it, so the order of the four parts is fixed.
                Session.Item(colGetItVals.Item("ScreenId") & "CALLED") = colGetItVals.Item("ScrAcronym") + strSeperator
                Session.Item(colGetItVals.Item("ScreenId") & "CALLED") += colGetItVals.Item("ScrType") + strSeperator
                Session.Item(colGetItVals.Item("ScreenId") & "CALLED") += colGetItVals.Item("Mode") + strSeperator
                Session.Item(colGetItVals.Item("ScreenId") & "CALLED") += colGetItVals.Item("KeyFields")
            End If
            Return strReturnVal
        Catch objExp As Exception
            ' Errors are published and reported to the browser as a CatchMsg element holding the
            ' message, rather than as a service fault. Every web method here follows the same
            ' pattern.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objExp)
            Return "<CatchMsg>" + objExp.Message + "</CatchMsg>"
        End Try
    End Function

    ''' <summary>
    ''' Fetches top-menu details and returns them as dataset XML. The first argument joins screen
    ''' id, user id and the current time of day, so repeated calls get different keys.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)> _
Public Function FnBtnCloseForAJAX(ByVal evScrId As String, ByVal StrMnuId As String, ByVal evUsrId As String, ByVal evJobRole As String) As Object
        Try
            Dim DsTopDet As DataSet
            Dim objTopDet As New OM_MainPage
            DsTopDet = objTopDet.FnGetTopMenuDetl(evScrId + evUsrId + Now.TimeOfDay.ToString, StrMnuId, evUsrId, evJobRole)
            Return DsTopDet.GetXml
        Catch objExp As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objExp)
            Return "<CatchMsg>" + objExp.Message + "</CatchMsg>"
        End Try
    End Function

    ''' <summary>
    ''' Handles a control event from the screen. It parses the request and resolves the real menu
    ''' and screen, then runs the event through ObjOM. Afterwards it updates TBLCONTROL for the
    ''' control that fired. When the status is "-1", it also builds the business-options grid and
    ''' saves state in Session.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)> _
    Public Function FnCallFrmUIEvent(ByVal XMLString As String, ByVal ctrlname As String, ByVal eventname As String, ByVal AllowOverride As Boolean) As String
        Try
            Dim objBusnsOpts As New clsTTBusnsOptions
            Dim dsXMLStr As New DataSet
            Dim dsGetXML As DataSet
            Dim dsSelGridXML As DataSet
            Dim dsGetGridXMl As New DataSet
            Dim strBOGrdCols As String
            Dim strBOGrdXML As String
            Dim strActionValueDet As String
            Dim strDynCtrlXML As String = ""
            Dim strevScrId As String
            Dim BusiColStr As String
            Dim BusiColTxtStr As String
            Dim strFetchFlds As String
            Dim StrColstr As String

            ' Must run first: every later read of ColnEntVar and dsFlds depends on this parse of
            ' the posted XML.
            objXMLMsg.FuncGetXMLString(XMLString, ColnEntVar, dsFlds, strerrmsg)
            Dim strevMnuId As String = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strevScrId = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            Dim ArrMnuVal() As String
            ' For menu "HM4" the header's CVType column may carry a "menu,screen" pair. For
            ' example, "HM5,SCR2" switches strevMnuId to "HM5" and strevScrId to "SCR2", and
            ' writes both into the entity collection so ObjOM sees them. A value without a comma
            ' splits into one element and leaves both ids unchanged.
            If strevMnuId = "HM4" Then
                ArrMnuVal = dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)("CVType").Split(",")
                If ArrMnuVal.Length > 1 Then
                    strevMnuId = ArrMnuVal(0)
                    strevScrId = ArrMnuVal(1)
                    FnChangeColValues("evMnuId", strevMnuId)
                    FnChangeColValues("evScrId", strevScrId)
                End If
            End If

            ' Declared as Object, so its calls are late-bound and resolved at run time.
            Dim ObjDen As Object = New CyDenom_can

            Dim ObjBusnsAct As Object
            Dim strBOGrdTbl As String
            Dim strDENGrdTbl As String
            ' Selects the business-action class and grid table prefix by the possibly rewritten
            ' menu id. "HM4" uses the _can action class, "HM6" and "HM7" use the opening and
            ' closure classes and table prefixes, and all five share the same denomination table.
            If strevMnuId = "HM4" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add_can
                strBOGrdTbl = "TTBCSHBusnsAct"
                strDENGrdTbl = "DENCSHDenmDetl"

            ElseIf strevMnuId = "HM4_ABB" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add
                strBOGrdTbl = "TTBCSHBusnsAct"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf strevMnuId = "HM5" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add
                strBOGrdTbl = "TTBCSHBusnsAct"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf strevMnuId = "HM6" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CashOpening_Add
                strBOGrdTbl = "TTBCSHOpening"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf strevMnuId = "HM7" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CashClosure_Add
                strBOGrdTbl = "TTBCSHClosure"
                strDENGrdTbl = "DENCSHDenmDetl"
            End If

            ' The schema and caption must be set on ObjOM before its event call, which is why the
            ' action object is created before the round trip.
            StrDetXmlSchema = ObjBusnsAct.FnInitDataset()
            ObjOM.ScrXmlSchema = StrDetXmlSchema
            ObjOM.ScrXmlCaption = ObjBusnsAct.FnXMLforCaption()

            Dim strevOprtnTag As String
            strevOprtnTag = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            ' Stamps evDateTime as the date in Global_asax.DateFormat, two spaces, then the
            ' time-of-day string.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            FnChangeColValues("evOprtnTag", strevOprtnTag)

            ' Serializes the updated entity values and fields, then runs the event in ObjOM with
            ' the control and event names from the browser.
            strXmlmsg = ObjOM.FnCallFrmUIEvent(objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg), ctrlname, eventname)

            ' Replaces ColnEntVar and dsFlds with ObjOM's reply, shaped by the schema, so
            ' everything below works on the returned state.
            objXMLMsg.FuncGetXMLString(strXmlmsg(1), ColnEntVar, dsFlds, strerrmsg, StrDetXmlSchema)
            Dim strCtrlXML As String
            ' Joins concatenated datasets in BOXML into one document. For example,
            ' "<NewDataSet><a/></NewDataSet>|<NewDataSet><b/></NewDataSet>" becomes
            ' "<NewDataSet><a/><b/></NewDataSet>".
            dsFlds.Tables("TBLCONTROL").Rows(0)("BOXML") = Replace(dsFlds.Tables("TBLCONTROL").Rows(0)("BOXML"), "</NewDataSet>|<NewDataSet>", "")
            ' Add-to-grid button: merges BOXML into the operation grid XML through the action
            ' object. The first row of the result supplies the new denomination detail and grid
            ' XML, and the denomination control is rebuilt from that new detail. An empty result
            ' leaves TBLCONTROL untouched.
            If ctrlname = "btnAddToGRDOprtnDet" Then

                '' ''Add Control Method Starts Here

                Dim StrResult As String
                StrResult = ObjBusnsAct.FnAddtoGridAJAX(dsFlds.Tables("TBLCONTROL").Rows(0)("BOXML"), dsFlds.Tables("TBLCONTROL").Rows(0)("OprtnDet_GrdXml"))
                dsGetXML = objTdll.FnXMLToDS(StrResult)
                If Not dsGetXML.Tables.Count = 0 Then
                    If dsGetXML.Tables(0).Rows.Count > 0 Then
                        dsFlds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet") = dsGetXML.Tables(0).Rows(0)("CSHDenmDetl_DenomDet")
                        dsFlds.Tables("TBLCONTROL").Rows(0)("OprtnDet_GrdXml") = dsGetXML.Tables(0).Rows(0)("OprtnDet_GrdXml")
                        dsFlds.Tables("TBLCONTROL").Rows(0)("DENCtrl") = ObjDen.FnLaodCyCtrlAJAX(dsGetXML.Tables(0).Rows(0)("CSHDenmDetl_DenomDet"), "INR", strDENGrdTbl)
                    End If
                End If

            ElseIf ctrlname = "BTNBOFill" Then
                Dim strSelectValue As String
                strSelectValue = ObjBusnsAct.FnSelectGridAJAX(dsFlds.Tables("TBLCONTROL").Rows(0)("OprtnDet_GrdXml"), dsFlds.Tables("TBLCONTROL").Rows(0)("OprtnDet_GetRecNo"), dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID"), dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID"))
                dsSelGridXML = objTdll.FnXMLToDS(strSelectValue)
                If dsSelGridXML.Tables.Count > 0 Then
                    If dsSelGridXML.Tables(0).Rows.Count > 0 Then
                        dsFlds.Tables("TBLCONTROL").Rows(0)("BOXML") = dsSelGridXML.Tables(0).Rows(0)("BusnsXML")
                        dsFlds.Tables("TBLCONTROL").Rows(0)("HdrCnt") = dsSelGridXML.Tables(0).Rows(0)("HdrCnt")
                        dsFlds.Tables("TBLCONTROL").Rows(0)("DENCtrl") = ObjDen.FnLaodCyCtrlAJAX(dsFlds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet"), "INR", strDENGrdTbl)
                    End If
                End If

            Else
                ' For any other control, only the denomination control markup is regenerated from
                ' the current denomination detail.
                dsFlds.Tables("TBLCONTROL").Rows(0)("DENCtrl") = ObjDen.FnLaodCyCtrlAJAX(dsFlds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet"), "INR", strDENGrdTbl)
            End If

            ' ''Event Call Method Start Here
            If strXmlmsg(0) = "-1" Then
                Dim strevOprId As String = dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID")
                ' Re-reads the menu id from the reply's entity values, which may differ from the
                ' one used to choose the action object.
                strevMnuId = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' Business-options data is keyed by "BOPT_" plus the ASP.NET session id and the
                ' header's OprID.
                dsGetGridXMl = objBusnsOpts.Fn_SAM_sGetGridXML("BOPT_" + Session.SessionID, strevOprId, strevMnuId)
                If Not dsGetGridXMl.Tables.Count = 0 Then
                    If Not dsGetGridXMl.Tables(0).Rows.Count = 0 Then
                        ' Wraps the three stored XML fragments, separated by two spaces, in a
                        ' single NewDataSet root.
                        strBOGrdXML = "<NewDataSet>" & dsGetGridXMl.Tables(0).Rows(0)("XMLDet1") & "  " & dsGetGridXMl.Tables(0).Rows(0)("XMLDet2") & "  " & dsGetGridXMl.Tables(0).Rows(0)("XMLDet3") & "</NewDataSet>"
                        dsXMLStr = objBusnsOpts.Fn_SAM_sSelOprsOptions("BOPT_" + Session.SessionID, strevOprId)
                        ' Builds the grid's control reference. For example, XMLID 7 with prefix
                        ' TTBCSHBusnsAct gives "#TTBCSHBusnsAct_7".
                        strCtrlXML = "#" + strBOGrdTbl + "_" & dsGetGridXMl.Tables(0).Rows(0)("XMLID")
                        Dim BusnStr As String
                        Dim BusCapVal As String
                        Dim BusCapStr As String
                        Dim strTab As String
                        ' Emits one table row per option. Each row has a label and a numeric text
                        ' box whose id is the table prefix plus "_TXT" and the GL head name;
                        ' underscores become spaces only in the visible caption. For example,
                        ' "Cash_In" gives caption "Cash In", input id "TTBCSHBusnsAct_TXTCash_In",
                        ' and column entry "Cash In:200px:Right:Cash_In,".
                        For Ctr As Integer = 0 To dsXMLStr.Tables(0).Rows.Count - 1
                            BusnStr = dsXMLStr.Tables(0).Rows(Ctr)("GLHeadName")
                            BusCapVal = BusnStr.Replace("_", " ")
                            strDynCtrlXML += "<tr id='" + strBOGrdTbl + "_TR" & Ctr & "'>" + vbCrLf
                            strDynCtrlXML += "<td class = 'TDNameAdd' width='20%' ><span id='" + strBOGrdTbl + "_LBL" + BusnStr + "' class='mandatorylabel'>" + BusCapVal + "</span></td>" + vbCrLf
                            strDynCtrlXML += "<td  class = 'TDValueAdd' width='80%'><input name='" + strBOGrdTbl + ":TXT" + BusnStr + "' type='text' maxlength='15' id='" + strBOGrdTbl + "_TXT" + BusnStr + "' class='textfocusout' onfocus='fnOnFocusTTBsn(this,event);' onblur=""fnOnLostFocus(this,'F',event);"" onkeypress=""fnNumkeypress(this,2,1,1000000000000,'Y',event);"" onpropertychange=""fnNumonly(this,'N',event);"" /></td>" + vbCrLf
                            strDynCtrlXML += "</tr>" + vbCrLf
                            BusiColStr += BusCapVal + ":200px:Right:" + BusnStr + ","
                            BusiColTxtStr += strBOGrdTbl + "_TXT" + BusnStr + ","
                            ' strFetchFlds starts as Nothing, which VB compares equal to "". The
                            ' first option therefore also adds the TxnAmount mapping, giving
                            ' "TTBCSHBusnsAct_TXTTxnAmount.TxnAmount:TTBCSHBusnsAct_TXTCash_In.Cash_In:";
                            ' later options append only their own "id.field:" pair.
                            If strFetchFlds = "" Then
                                strFetchFlds = strBOGrdTbl + "_TXTTxnAmount.TxnAmount:" + strBOGrdTbl + "_TXT" + BusnStr + "." + BusnStr + ":"
                            Else
                                strFetchFlds += strBOGrdTbl + "_TXT" + BusnStr + "." + BusnStr + ":"
                            End If
                        Next
                        ' Drops the trailing comma from the text-box id list. BusiColStr keeps its
                        ' trailing comma because more columns are appended after it. With no
                        ' option rows, BusiColTxtStr stays Nothing and the check skips it.
                        If BusiColTxtStr <> "" Then BusiColTxtStr = BusiColTxtStr.Remove(BusiColTxtStr.Length - 1, 1)
                        ' The wrapping table always gets the TTBCSHBusnsAct id, whatever table
                        ' prefix was chosen for the rows.
                        strDynCtrlXML = "<table id='TTBCSHBusnsAct_CtrlTable' class='THeading' width='100%' border='0'>" + vbCrLf + strDynCtrlXML + vbCrLf + "</table>"

                        StrColstr = objBusnsOpts.Fn_BuildClmStr(dsFlds.Tables("TBLCONTROL").Rows(0)("BusnColumns")) + BusiColStr
                        ' Column spec entries take the form caption:width:align:field. The option
                        ' column comes first, then the BusnColumns-derived and per-option columns,
                        ' then TxnAmount last.
                        StrColstr = "Option:100px:Left:HeadName," + StrColstr + "TxnAmount:200px:Right:TxnAmount"
                        strBOGrdCols = objBusnsOpts.Fn_BOCtrlXML("TTBCSHBusnsAct_GrdTrans", StrColstr, strCtrlXML)

                        ' These TBLCONTROL columns carry the generated grid data, column
                        ' definition, total-field ids, input markup and fetch mapping back to the
                        ' browser in the serialized reply.
                        dsFlds.Tables("TBLCONTROL").Rows(0)("BOGrdXML") = strBOGrdXML
                        dsFlds.Tables("TBLCONTROL").Rows(0)("BOTotXML") = BusiColTxtStr
                        dsFlds.Tables("TBLCONTROL").Rows(0)("BOGrdCols") = strBOGrdCols
                        dsFlds.Tables("TBLCONTROL").Rows(0)("BODynCtrlXML") = strDynCtrlXML
                        dsFlds.Tables("TBLCONTROL").Rows(0)("BODynXML") = strFetchFlds
                    End If
                End If
                ' Stores the returned entity collection and fields under screen-keyed Session
                ' entries. FnSetToDB later restores the entity collection from here. Add is used
                ' only when the key is absent; otherwise the value is replaced.
                If Session(strevScrId & "EntColl") Is Nothing Then
                    Session.Add(strevScrId & "EntColl", ColnEntVar)
                Else
                    Session(strevScrId & "EntColl") = ColnEntVar
                End If

                If Session(strevScrId & "Dsflds") Is Nothing Then
                    Session.Add(strevScrId & "Dsflds", dsFlds)
                Else
                    Session(strevScrId & "Dsflds") = dsFlds
                End If
            End If


            ' ''Event Call Method End Here
            Return objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg) & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"
        Catch objExp As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objExp)
            Return "<CatchMsg>" & objExp.Message & "</CatchMsg>"
        End Try
    End Function

    ''' <summary>
    ''' Saves the screen record through ObjOM and writes an audit entry first. On status "-1", it
    ''' resets record-tracking values, sets the operation tag to "Z", and keeps a Session copy of
    ''' the fields with the account ids blanked.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)> _
    Public Function FnSetToDB(ByVal XMLString As String, ByVal AllowOverride As Boolean, ByVal StrSendToAudit As String) As String
        Try
            objXMLMsg.FuncGetXMLString(XMLString, ColnEntVar, dsFlds, strerrmsg)
            ' Screen id, tag and menu id come from the request's entity values. These are read
            ' before ColnEntVar may be replaced from Session below.
            Dim strevScrId As String = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            Dim strevOprtnTag As String = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            Dim strevMnuId As String = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            Dim ObjDen As Object = New CyDenom_can

            Dim ObjBusnsAct As Object
            If strevMnuId = "HM4" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add_can
            ElseIf strevMnuId = "HM4_ABB" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add
            ElseIf strevMnuId = "HM5" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add
            ElseIf strevMnuId = "HM6" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CashOpening_Add
            ElseIf strevMnuId = "HM7" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CashClosure_Add
            End If

            StrDetXmlSchema = ObjBusnsAct.FnInitDataset()
            ObjOM.ScrXmlSchema = StrDetXmlSchema
            ObjOM.ScrXmlCaption = ObjBusnsAct.FnXMLforCaption()
            ' Prefers the entity collection saved in Session by the event or fetch calls over the
            ' one just parsed. When none is saved, it calls the action object's procInitEntVar.
            If Not (Session(strevScrId & "EntColl") Is Nothing) Then
                ColnEntVar = Session(strevScrId & "EntColl")
            Else
                ObjBusnsAct.procInitEntVar()
            End If

            ' The audit reads tag, menu and user from whichever collection is now active, so it
            ' reflects the Session copy when one exists.
            objBnkSysGen.ProcInsertAudit(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag"), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId"), Session("UNQID"), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evUsrId"), StrSendToAudit)
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)

            ' Tags "A" and "R" are written as-is. Any other tag goes through the append path,
            ' which keeps the stored value's first character and appends the request's tag. For
            ' example, stored "M" with request tag "M" becomes "MM".
            If strevOprtnTag = "A" Or strevOprtnTag = "R" Then
                FnChangeColValues("evOprtnTag", strevOprtnTag)
            Else
                FnChangeColValues("evOprtnTag", strevOprtnTag, True)
            End If

            strXmlmsg = ObjOM.FnSetToDB(objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg), AllowOverride)
            objXMLMsg.FuncGetXMLString(strXmlmsg(1), ColnEntVar, dsFlds, strerrmsg, StrDetXmlSchema)

            ' Any status other than "-1" returns the reply state as-is and leaves Session
            ' untouched.
            If Not strXmlmsg(0) = "-1" Then
                Return objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg) & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"
            Else
                ' Clears record status and modification details and sets the tag to "Z" before
                ' serializing, so the reply tells the screen to start afresh.
                FnChangeColValues("evRecStatus", "")
                FnChangeColValues("evRecModifiedStatus", "")
                FnChangeColValues("evModifiedBy", "")
                FnChangeColValues("evModifiedDate", "")
                FnChangeColValues("evTaskName", "")
                FnChangeColValues("evOprtnTag", "Z")
                Dim StrXMLString As String
                StrXMLString = objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg)
                ' The reply was serialized before the account ids are blanked, so the browser
                ' still receives AcctID and DAcctID while the Session copy holds empty values.
                ' After Remove, the key is absent, so the Add branch below runs.
                Session.Remove(strevScrId & "Dsflds")
                With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
                    .Item("DAcctID") = ""
                    .Item("AcctID") = ""
                End With
                If Session(strevScrId & "Dsflds") Is Nothing Then
                    Session.Add(strevScrId & "Dsflds", dsFlds)
                Else
                    Session(strevScrId & "Dsflds") = dsFlds
                End If
                Return StrXMLString & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"
            End If

        Catch objExp As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objExp)
            Return "<CatchMsg>" & objExp.Message & "</CatchMsg>"
        End Try
    End Function


    ''' <summary>
    ''' Loads a record through ObjOM after writing an audit entry. For status "-1", it rebuilds the
    ''' business-options grid as FnCallFrmUIEvent does and saves entity values and fields in Session
    ''' for later save or delete calls.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)> _
    Public Function FnFetchFrmDB(ByVal XMLString As String, ByVal AllowOverride As Boolean, ByVal StrSendToAudit As String) As String
        Dim objBusnsOpts As New clsTTBusnsOptions
        Dim dsGetXML As New DataSet

        Dim dsGetGridXMl As New DataSet
        Try
            Dim ObjDen As Object = New CyDenom_can
            objXMLMsg.FuncGetXMLString(XMLString, ColnEntVar, dsFlds, strerrmsg)
            ' Read before the fetch only to satisfy the early part; it is read again after ObjOM's
            ' reply replaces dsFlds.
            Dim strevOprID As String = dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID")
            Dim EvMnuId As String = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            Dim strevScrId As String = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            Dim ObjBusnsAct As Object
            Dim strBOGrdTbl As String
            Dim strDENGrdTbl As String

            If EvMnuId = "HM4" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add_can
                strBOGrdTbl = "TTBCSHBusnsAct"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf EvMnuId = "HM4_ABB" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add
                strBOGrdTbl = "TTBCSHBusnsAct"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf EvMnuId = "HM5" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add
                strBOGrdTbl = "TTBCSHBusnsAct"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf EvMnuId = "HM6" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CashOpening_Add
                strBOGrdTbl = "TTBCSHOpening"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf EvMnuId = "HM7" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CashClosure_Add
                strBOGrdTbl = "TTBCSHClosure"
                strDENGrdTbl = "DENCSHDenmDetl"
            End If

            StrDetXmlSchema = ObjBusnsAct.FnInitDataset()
            ObjOM.ScrXmlSchema = StrDetXmlSchema
            ObjOM.ScrXmlCaption = ObjBusnsAct.FnXMLforCaption()

            Dim strevOprtnTag As String
            strevOprtnTag = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            ' The audit uses the request's own entity values, because this method does not restore
            ' the collection from Session before auditing.
            objBnkSysGen.ProcInsertAudit(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag"), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId"), Session("UNQID"), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evUsrId"), StrSendToAudit)
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            FnChangeColValues("evOprtnTag", strevOprtnTag)

            strXmlmsg = ObjOM.FnFetchFrmDB(objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg), AllowOverride)
            objXMLMsg.FuncGetXMLString(strXmlmsg(1), ColnEntVar, dsFlds, strerrmsg, StrDetXmlSchema)

            ' For tags "U", "M", "N" and "V", the denomination control is rebuilt from the fetched
            ' detail. This runs before the status check, so replies with other statuses also carry
            ' it.
            If strevOprtnTag = "U" Or strevOprtnTag = "M" Or strevOprtnTag = "N" Or strevOprtnTag = "V" Then
                dsFlds.Tables("TBLCONTROL").Rows(0)("DENCtrl") = ObjDen.FnLaodCyCtrlAJAX(dsFlds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet"), "INR", strDENGrdTbl)
            End If

            ' Any status other than "-1" returns here, skipping the options grid and the Session
            ' save.
            If Not strXmlmsg(0) = "-1" Then
                Return objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg) & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"
            End If
            Dim strCtrlXML As String
            Dim strBOGrdCols As String
            Dim strBOGrdXML As String
            Dim strActionValueDet As String
            Dim strDynCtrlXML As String = ""
            Dim BusiColStr As String
            Dim BusiColTxtStr As String
            Dim strFetchFlds As String
            Dim StrColstr As String
            strevOprID = dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID")
            EvMnuId = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' From here the options grid is built exactly as in FnCallFrmUIEvent. Changes to the
            ' markup or column spec need to be made in both places to keep the screens consistent.
            dsGetGridXMl = objBusnsOpts.Fn_SAM_sGetGridXML("BOPT_" + Session.SessionID, strevOprID, EvMnuId)
            If Not dsGetGridXMl.Tables.Count = 0 Then
                If Not dsGetGridXMl.Tables(0).Rows.Count = 0 Then
                    strBOGrdXML = "<NewDataSet>" & dsGetGridXMl.Tables(0).Rows(0)("XMLDet1") & "  " & dsGetGridXMl.Tables(0).Rows(0)("XMLDet2") & "  " & dsGetGridXMl.Tables(0).Rows(0)("XMLDet3") & "</NewDataSet>"
                    dsGetXML = objBusnsOpts.Fn_SAM_sSelOprsOptions("BOPT_" + Session.SessionID, strevOprID)
                    strCtrlXML = "#" + strBOGrdTbl + "_" & dsGetGridXMl.Tables(0).Rows(0)("XMLID")
                    Dim BusnStr As String
                    Dim BusCapVal As String
                    Dim BusCapStr As String
                    Dim strTab As String
                    For Ctr As Integer = 0 To dsGetXML.Tables(0).Rows.Count - 1
                        BusnStr = dsGetXML.Tables(0).Rows(Ctr)("GLHeadName")
                        BusCapVal = BusnStr.Replace("_", " ")
                        strDynCtrlXML += "<tr id='" + strBOGrdTbl + "_TR" & Ctr & "'>" + vbCrLf
                        strDynCtrlXML += "<td class = 'TDNameAdd' width='20%' ><span id='" + strBOGrdTbl + "_LBL" + BusnStr + "' class='mandatorylabel'>" + BusCapVal + "</span></td>" + vbCrLf
                        strDynCtrlXML += "<td  class = 'TDValueAdd' width='80%'><input name='" + strBOGrdTbl + ":TXT" + BusnStr + "' type='text' maxlength='15' id='" + strBOGrdTbl + "_TXT" + BusnStr + "' class='textfocusout' onfocus='fnOnFocusTTBsn(this,event);' onblur=""fnOnLostFocus(this,'F',event);"" onkeypress=""fnNumkeypress(this,2,1,1000000000000,'Y',event);"" onpropertychange=""fnNumonly(this,'N',event);"" /></td>" + vbCrLf
                        strDynCtrlXML += "</tr>" + vbCrLf
                        BusiColStr += BusCapVal + ":200px:Right:" + BusnStr + ","
                        BusiColTxtStr += strBOGrdTbl + "_TXT" + BusnStr + ","
                        If strFetchFlds = "" Then
                            strFetchFlds = strBOGrdTbl + "_TXTTxnAmount.TxnAmount:" + strBOGrdTbl + "_TXT" + BusnStr + "." + BusnStr + ":"
                        Else
                            strFetchFlds += strBOGrdTbl + "_TXT" + BusnStr + "." + BusnStr + ":"
                        End If
                    Next
                    If BusiColTxtStr <> "" Then BusiColTxtStr = BusiColTxtStr.Remove(BusiColTxtStr.Length - 1, 1)
                    strDynCtrlXML = "<table id='TTBCSHBusnsAct_CtrlTable' class='THeading' width='100%' border='0'>" + vbCrLf + strDynCtrlXML + vbCrLf + "</table>"

                    StrColstr = objBusnsOpts.Fn_BuildClmStr(dsFlds.Tables("TBLCONTROL").Rows(0)("BusnColumns")) + BusiColStr
                    StrColstr = "Option:100px:Left:HeadName," + StrColstr + "TxnAmount:200px:Right:TxnAmount"
                    strBOGrdCols = objBusnsOpts.Fn_BOCtrlXML("TTBCSHBusnsAct_GrdTrans", StrColstr, strCtrlXML)

                    dsFlds.Tables("TBLCONTROL").Rows(0)("BOGrdXML") = strBOGrdXML
                    dsFlds.Tables("TBLCONTROL").Rows(0)("BOTotXML") = BusiColTxtStr
                    dsFlds.Tables("TBLCONTROL").Rows(0)("BOGrdCols") = strBOGrdCols
                    dsFlds.Tables("TBLCONTROL").Rows(0)("BODynCtrlXML") = strDynCtrlXML
                    dsFlds.Tables("TBLCONTROL").Rows(0)("BODynXML") = strFetchFlds
                End If
            End If

            ' Saves the fetched state so that FnSetToDB and later calls for the same screen id can
            ' pick it up.
            If Session(strevScrId & "EntColl") Is Nothing Then
                Session.Add(strevScrId & "EntColl", ColnEntVar)
            Else
                Session(strevScrId & "EntColl") = ColnEntVar
            End If


            If Session(strevScrId & "Dsflds") Is Nothing Then
                Session.Add(strevScrId & "Dsflds", dsFlds)
            Else
                Session(strevScrId & "Dsflds") = dsFlds
            End If

            ' Both keys were just assigned, so these reads return the same ColnEntVar and dsFlds
            ' objects unless ColnEntVar itself is Nothing.
            If Not Session(strevScrId & "EntColl") Is Nothing Then
                ColnEntVar = Session(strevScrId & "EntColl")
            Else
                ObjBusnsAct.procInitEntVar()
            End If

            If Not Session(strevScrId & "Dsflds") Is Nothing Then
                dsFlds = Session(strevScrId & "Dsflds")
            End If

            Return objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg) & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"
        Catch objExp As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objExp)
            Return "<CatchMsg>" & objExp.Message & "</CatchMsg>"
        End Try
    End Function

    ''' <summary>
    ''' Deletes the record through ObjOM after an audit entry. On status "-1", it resets the entity
    ''' values and Session fields the same way FnSetToDB does. Unlike FnSetToDB, it keeps the entity
    ''' collection parsed from the request and writes the tag without appending.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)> _
    Public Function FnDeleteFrmDB(ByVal XMLString As String, ByVal AllowOverride As Boolean, ByVal StrSendToAudit As String) As String
        Dim objBusnsOpts As New clsTTBusnsOptions
        Dim dsGetXML As New DataSet

        Dim dsGetGridXMl As New DataSet
        Try
            Dim ObjDen As Object = New CyDenom_can
            objXMLMsg.FuncGetXMLString(XMLString, ColnEntVar, dsFlds, strerrmsg)
            Dim strevOprID As String = dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID")
            Dim EvMnuId As String = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            Dim strevScrId As String = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            Dim ObjBusnsAct As Object
            Dim strBOGrdTbl As String
            Dim strDENGrdTbl As String

            If EvMnuId = "HM4" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add_can
                strBOGrdTbl = "TTBCSHBusnsAct"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf EvMnuId = "HM4_ABB" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add
                strBOGrdTbl = "TTBCSHBusnsAct"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf EvMnuId = "HM5" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CSHBusinessAct_Add
                strBOGrdTbl = "TTBCSHBusnsAct"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf EvMnuId = "HM6" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CashOpening_Add
                strBOGrdTbl = "TTBCSHOpening"
                strDENGrdTbl = "DENCSHDenmDetl"
            ElseIf EvMnuId = "HM7" Then
                ObjBusnsAct = New CASHIERS.OM.UL_CashClosure_Add
                strBOGrdTbl = "TTBCSHClosure"
                strDENGrdTbl = "DENCSHDenmDetl"
            End If

            StrDetXmlSchema = ObjBusnsAct.FnInitDataset()
            ObjOM.ScrXmlSchema = StrDetXmlSchema
            ObjOM.ScrXmlCaption = ObjBusnsAct.FnXMLforCaption()

            Dim strevOprtnTag As String
            strevOprtnTag = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            objBnkSysGen.ProcInsertAudit(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag"), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId"), Session("UNQID"), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evUsrId"), StrSendToAudit)
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            FnChangeColValues("evOprtnTag", strevOprtnTag)

            ' This ObjOM call receives only the serialized XML; the AllowOverride flag is not
            ' forwarded.
            strXmlmsg = ObjOM.FnDeleteFrmDB(objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg))
            objXMLMsg.FuncGetXMLString(strXmlmsg(1), ColnEntVar, dsFlds, strerrmsg, StrDetXmlSchema)

            If Not strXmlmsg(0) = "-1" Then
                Return objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg) & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"
            Else
                FnChangeColValues("evRecStatus", "")
                FnChangeColValues("evRecModifiedStatus", "")
                FnChangeColValues("evModifiedBy", "")
                FnChangeColValues("evModifiedDate", "")
                FnChangeColValues("evTaskName", "")
                FnChangeColValues("evOprtnTag", "Z")

                Dim strXMLString As String
                strXMLString = objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg)
                ' As in FnSetToDB, the reply is built before AcctID and DAcctID are blanked. The
                ' blanked dataset then replaces the Session entry for this screen.
                Session.Remove(strevScrId & "Dsflds")
                With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
                    .Item("DAcctID") = ""
                    .Item("AcctID") = ""
                End With

                If Session(strevScrId & "Dsflds") Is Nothing Then
                    Session.Add(strevScrId & "Dsflds", dsFlds)
                Else
                    Session(strevScrId & "Dsflds") = dsFlds
                End If
                Return strXMLString & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"
            End If
        Catch objExp As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objExp)
            Return "<CatchMsg>" & objExp.Message & "</CatchMsg>"
        End Try

    End Function


    ''' <summary>
    ''' Scans every element of ColnEntVar and rewrites INNERTEXT wherever NAME equals ItemName;
    ''' duplicates are all changed, and no match changes nothing. With Append, only the first
    ''' character of the old value is kept before ItemValue: "UX" plus "M" gives "UM", "U" plus "M"
    ''' gives "UM", and an empty old value gives "M". Returns Nothing on success and a CatchMsg
    ''' string on error; the callers here ignore the return value.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim itms, i As Integer
            ' UBound throws if ColnEntVar is Nothing; the exception is caught below and the method
            ' returns a CatchMsg without changing anything.
            itms = UBound(ColnEntVar)
            For i = 0 To itms
                If ColnEntVar(i)("NAME") = ItemName Then
                    Dim OldVal
                    OldVal = ColnEntVar(i)("INNERTEXT")
                    ' A VB Collection item cannot be reassigned by key, and adding an existing key
                    ' throws. The old INNERTEXT is therefore saved, removed, and re-added under
                    ' the same key.
                    ColnEntVar(i).Remove("INNERTEXT")
                    If Append = True Then
                        ' Len of Nothing is 0, so a missing or empty old value takes the else
                        ' branch and becomes just ItemValue.
                        If Len(OldVal) > 1 Then
                            ColnEntVar(i).Add(Left(OldVal, 1) + ItemValue, "INNERTEXT")
                        Else
                            ColnEntVar(i).Add(OldVal + ItemValue, "INNERTEXT")
                        End If
                    Else
                        ColnEntVar(i).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch objExp As Exception
            ' An element without a "NAME" or "INNERTEXT" item throws here. The scan stops at that
            ' point, leaving earlier matches already changed.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objExp)
            Return "<CatchMsg>" + objExp.Message + "</CatchMsg>"
        End Try
    End Function
End Class
