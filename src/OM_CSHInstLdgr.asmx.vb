Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web
Imports System.Web.Services
Imports WELNONOFRW.FRW
Imports WELNONO.CASHIERS.OM
Imports WELNONO.WELNONOGEN
Imports WELNONO.OM_MainPage
Imports WELNONO.OM_BsnsOption
Imports Microsoft.VisualBasic
''' <summary>
''' Web service behind the cash ledger screens. Every method that takes XMLString first parses it
''' into the shared ColnEntVar and dsFlds fields, then works on row 0 of the CSH_tInstLdgrHdr and
''' TBLCONTROL tables, and finally serializes both back with an appended ErrStatus tag. State
''' carried between calls lives in Session under keys built from the screen id.
''' </summary>
<WebService(Namespace:="http://tempuri.org/WELNONO/OM_CSHInstLdgr")> _
Public Class OM_CSHInstLdgr
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    ''' <summary>
    ''' The designer-generated constructor only sets up the components container; all working
    ''' objects are created by the field initializers below.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Disposes the designer container when disposing is True, then always hands off to the base
    ''' WebService.Dispose.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Web Service Declarations "
    ''' <summary>
    ''' Entity variables for the current request. Each Collection holds one variable under the keys
    ''' "NAME" and "INNERTEXT". FuncGetXMLString fills the array, FnRtnEntColValue reads from it,
    ''' and FnChangeColValues edits it in place.
    ''' </summary>
    Private ColnEntVar() As Collection
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim ObjOM As New CASHIERS.OM.OM_CSHInstLdgr
    Dim objBnkSysGen As New WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Screen data parsed from the request. The methods index row 0 of CSH_tInstLdgrHdr and
    ''' TBLCONTROL directly, so a request without those tables or rows throws and ends up in the
    ''' Catch block.
    ''' </summary>
    Dim dsFlds As New DataSet
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Declared without As, so it is an Object. It starts as an empty ERRMSG element and is passed
    ''' to every parse and serialize call as the error-message buffer.
    ''' </summary>
    Dim strerrmsg = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Holds the result array returned by the ObjOM calls. Element 0 is the status, and "-1" is the
    ''' only value on which the methods carry on past the early return. Element 1 is the XML that is
    ''' parsed back into ColnEntVar and dsFlds.
    ''' </summary>
    Dim strXmlmsg() As String
    ''' <summary>
    ''' Schema returned by the menu's ObjClass.FnInitDataset. It is given to ObjOM and reused when
    ''' the ObjOM response is parsed, so it must be set before either happens.
    ''' </summary>
    Private StrDetXmlSchema As String

#End Region
    ''' <summary>
    ''' WebMethod(True) turns on session state, which this method needs to write the CALLED entry.
    ''' </summary>
    <WebMethod(True)> _
    Public Function FnGetItForAJAX(ByVal strGetItVal As String, ByVal ScreenID As String, ByVal evUsrId As String, ByVal evJobRole As String) As String

        ' Returns the lookup result from FnGetItCommonForAJAX unchanged and records the screen's
        ' call details in Session as a side effect.
        Try
            Dim ObjSqlConnection As New DAL_WELNONO.clsWELNONO
            Dim colGetItVals As New Collection
            Dim StrURL As String
            Dim strResult, strDelimiter As String


            ' The same delimiter is passed to the data layer and used to join the session value.
            strDelimiter = ","

            ' colGetItVals is passed in empty and is expected to come back holding the ScreenId,
            ' ScrAcronym, ScrType, Mode and KeyFields entries read below.
            strResult = ObjSqlConnection.FnGetItCommonForAJAX(strGetItVal, ScreenID, evUsrId, evJobRole, colGetItVals, strDelimiter)

            If Not IsNothing(colGetItVals) Then

                ' Builds a single comma-joined value under ScreenId & "CALLED". For example,
                ' ScrAcronym "S", ScrType "T", Mode "M" and KeyFields "K" give "S,T,M,K", with no
                ' delimiter after the last field.
                Session.Item(colGetItVals("ScreenId") & "CALLED") = colGetItVals("ScrAcronym") + strDelimiter
                Session.Item(colGetItVals("ScreenId") & "CALLED") += colGetItVals("ScrType") + strDelimiter

                Session.Item(colGetItVals("ScreenId") & "CALLED") += colGetItVals("Mode") + strDelimiter
                Session.Item(colGetItVals("ScreenId") & "CALLED") += colGetItVals("KeyFields")

            End If

            Return strResult
        Catch Ex As Exception
            ' Any failure is published and returned to the page as a CatchMsg element, not thrown
            ' to the caller.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(Ex)
            Return "<CatchMsg>" & Ex.Message & "</CatchMsg>"
        End Try
    End Function
    <WebMethod(True)> _
    Public Function FnBtnCloseForAJAX(ByVal evScrId As String, ByVal StrMnuId As String, ByVal evUsrId As String, ByVal evJobRole As String)
        Try
            Dim dsMenu As DataSet
            Dim objmnu As New OM_MainPage
            ' The first argument joins screen id, user id and the current time of day, so the key
            ' differs on every call. The menu dataset comes back as its XML text.
            dsMenu = objmnu.FnGetTopMenuDetl(evScrId & evUsrId & (Now.TimeOfDay.ToString), StrMnuId, evUsrId, evJobRole)
            Return dsMenu.GetXml
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Return "<CatchMsg>" & ex.Message & "</CatchMsg>"
        End Try

    End Function
    ''' <summary>
    ''' Handles a UI event raised on the client. It forwards the screen state to
    ''' ObjOM.FnCallFrmUIEvent, applies control-specific follow-up for the grid buttons and rebuilds
    ''' the denomination control. On status "-1" it also builds the business-option grid and dynamic
    ''' input rows, then saves the state in Session. AllowOverride is not used in this body.
    ''' </summary>
    <WebMethod(True)> _
    Public Function FnCallFrmUIEvent(ByVal XMLString As String, ByVal ctrlname As String, ByVal eventname As String, _
                             ByVal AllowOverride As Boolean) As String


        Try
            Dim objBusnsOptions As New clsTTBusnsOptions
            Dim ds As New DataSet
            Dim dsGrid As New DataSet
            Dim evScrID As String
            Dim evMnuID As String
            Dim evOprID As String
            Dim evOprtnTag As String


            Dim HdrColumns As String
            Dim BusnColumns As String
            Dim TotColumns As String
            Dim RecCount As Integer
            Dim CtrlXML As String
            Dim ActionName As String
            Dim GrdActionName As String
            Dim OprtnTxnID As String
            Dim OprtnColumns As String
            Dim BusnsOprs As DataSet
            Dim BusnsOprsLbl As String
            Dim BOCtrlLst As String
            Dim BusnsOprsLblLst As String
            Dim GrdHeadFields As String
            Dim GrdBOCols As String
            Dim GrdColumns As String
            Dim arr() As String = New String(1) {}
            Dim StrType As String
            Dim ScrTypeCtrl As String
            Dim DynXML As String = ""
            Dim FetchFlds As String = ""

            Dim strScrId As String
            Dim strOprtnId As String
            Dim strReturnXml As String
            Dim StrFinalXML As String
            Dim StrXMLDiscCharges As String

            Dim objdsFldsDenomDET As DataSet
            Dim obj_DM_CYDenom As Object
            Dim StrDenomCtrlActionName As String

            Dim ObjClass As Object
            Dim StrMNuID As String
            Dim StrGrdXML As String

            Dim ObjDNew As DataRow


            ' Parses the request XML into the shared fields. The last argument is empty here,
            ' while the reparse of the ObjOM response further down passes the menu schema.
            objXMLMsg.FuncGetXMLString(XMLString, ColnEntVar, dsFlds, strerrmsg, "")
            StrMNuID = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strScrId = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evScrId")


            ' For this menu id the header's CVType can redirect the request. A value such as "A,B"
            ' makes "A" the menu id and "B" the screen id, and both are written back into the
            ' entity variables. A value without a comma leaves the request unchanged.
            If StrMNuID = "HM4" Then

                arr = dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CVType").Split(",")
                If arr.Length > 1 Then
                    StrMNuID = arr(0)
                    strScrId = arr(1)
                    FnChangeColValues("evMnuId", StrMNuID, False)
                    FnChangeColValues("evScrId", strScrId, False)
                End If

            End If

            ' The denomination helper is late-bound through Object, so its method names are
            ' resolved at run time.
            obj_DM_CYDenom = New WELNONOGEN.CyDenom
            ' Chooses the screen class, the control-id prefix (ActionName) and the denomination
            ' control name from the menu id. For any other menu id ObjClass stays Nothing, and the
            ' FnInitDataset call below throws into the Catch block.
            If StrMNuID = "HM4" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add
                ActionName = ("TTBCSHBusnsAct")
                StrDenomCtrlActionName = "DENCSHDenmDetl"

            ElseIf StrMNuID = "HM4_ABB" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add
                ActionName = ("TTBCSHBusnsAct")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM5" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add
                ActionName = ("TTBCSHBusnsAct")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM6" Then
                ObjClass = New CASHIERS.OM.UL_CashOpening_Add
                ActionName = ("TTBCSHOpening")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM7" Then
                ObjClass = New CASHIERS.OM.UL_CashClosure_Add
                ActionName = ("TTBCSHClosure")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            End If




            ' ObjOM must get the schema and caption XML before FnCallFrmUIEvent is called, since
            ' it receives only the serialized screen state.
            StrDetXmlSchema = ObjClass.FnInitDataset()
            ObjOM.ScrXmlSchema = StrDetXmlSchema
            ObjOM.ScrXmlCaption = ObjClass.FnXMLforCaption()

            ' The operation tag is read and then written back unchanged, with Append False, so the
            ' entry is replaced with the same value.
            evOprtnTag = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            ' Stamps evDateTime with today's date in the application date format, followed by two
            ' spaces and the current time of day.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            FnChangeColValues("evOprtnTag", evOprtnTag, False)


            ' The screen state is reserialized after the edits above, so ObjOM sees the redirected
            ' ids and the new timestamp.
            strXmlmsg = ObjOM.FnCallFrmUIEvent(objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg), ctrlname, eventname)

            objXMLMsg.FuncGetXMLString(strXmlmsg(1), ColnEntVar, dsFlds, strerrmsg, StrDetXmlSchema)

            ' Merges result sets that came back joined by a pipe. For example,
            ' "<NewDataSet>a</NewDataSet>|<NewDataSet>b</NewDataSet>" becomes
            ' "<NewDataSet>ab</NewDataSet>".
            dsFlds.Tables("TBLCONTROL").Rows(0).Item("BOXML") = Replace(dsFlds.Tables("TBLCONTROL").Rows(0).Item("BOXML"), "</NewDataSet>|<NewDataSet>", "") 'Bug:7433 (net time out issue) 



            ' Add-to-grid button: the screen class merges BOXML into the operation grid XML and
            ' returns one row carrying the new grid XML and denomination details.
            If ctrlname = "btnAddToGRDOprtnDet" Then

                Dim ObjDSTemp As DataSet
                Dim StrTempRes As String


                StrTempRes = ObjClass.FnAddtoGridAJAX(dsFlds.Tables("TBLCONTROL").Rows(0).Item("BOXML"), dsFlds.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml"))


                ObjDSTemp = objTdll.FnXMLToDS(StrTempRes, "")

                ' If the returned XML has no table or no row, TBLCONTROL is left as ObjOM returned
                ' it and DENCtrl is not rebuilt on this path.
                If ObjDSTemp.Tables.Count <> 0 Then
                    If ObjDSTemp.Tables(0).Rows.Count > 0 Then

                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet") = ObjDSTemp.Tables(0).Rows(0).Item("CSHDenmDetl_DenomDet")
                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = ObjDSTemp.Tables(0).Rows(0).Item("OprtnDet_GrdXml")
                        ' The denomination control markup is regenerated from the new denomination
                        ' details, with the fixed "INR" argument and the menu's control name.
                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("DENCtrl") = obj_DM_CYDenom.FnLaodCyCtrlAJAX(ObjDSTemp.Tables(0).Rows(0).Item("CSHDenmDetl_DenomDet"), "INR", StrDenomCtrlActionName)

                    End If
                End If

            ElseIf ctrlname = "BTNBOFill" Then

                ' Grid-selection button: the selected record number, with the header's OprID and
                ' AcctID, is turned into BusnsXML and HdrCnt for the screen.
                Dim ObjDSTempGrdSelect As DataSet
                Dim StrTempRes As String
                Dim StrTemp As String

                StrTempRes = ObjClass.FnSelectGridAJAX(dsFlds.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml"), dsFlds.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GetRecNo"), dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"), dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID"))



                ObjDSTempGrdSelect = objTdll.FnXMLToDS(StrTempRes, "")
                If ObjDSTempGrdSelect.Tables.Count > 0 Then
                    If ObjDSTempGrdSelect.Tables(0).Rows.Count > 0 Then

                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("BOXML") = ObjDSTempGrdSelect.Tables(0).Rows(0).Item("BusnsXML")
                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("HdrCnt") = ObjDSTempGrdSelect.Tables(0).Rows(0).Item("HdrCnt")

                        ' Unlike the add path, this rebuilds the denomination control from the
                        ' denomination details already present in TBLCONTROL.
                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("DENCtrl") = obj_DM_CYDenom.FnLaodCyCtrlAJAX(dsFlds.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet"), "INR", StrDenomCtrlActionName)

                    End If
                End If

            Else
                ' For every other control, only the denomination control markup is refreshed.
                dsFlds.Tables("TBLCONTROL").Rows(0).Item("DENCtrl") = obj_DM_CYDenom.FnLaodCyCtrlAJAX(dsFlds.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet"), "INR", StrDenomCtrlActionName)
            End If

            ' The grid setup and session save below run only when ObjOM reports "-1". Any other
            ' status goes straight to serialization.
            If strXmlmsg(0) = "-1" Then

                OprtnTxnID = CStr(dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"))
                evMnuID = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' Grid definitions are looked up under a key made from "BOPT_" and the session id,
                ' plus the operation id and menu id.
                dsGrid = objBusnsOptions.Fn_SAM_sGetGridXML("BOPT_" & Session.SessionID, OprtnTxnID, evMnuID)

                If dsGrid.Tables.Count <> 0 Then
                    If dsGrid.Tables(0).Rows.Count <> 0 Then

                        ' The three XML fragments are joined with two spaces and wrapped in one
                        ' NewDataSet root, so they can be read as a single document.
                        StrGrdXML = "<NewDataSet>" & dsGrid.Tables(0).Rows(0).Item("XMLDet1") & "  " & dsGrid.Tables(0).Rows(0).Item("XMLDet2") & "  " & dsGrid.Tables(0).Rows(0).Item("XMLDet3") & "</NewDataSet>"

                        'dsGrid tables 1 has records.
                        BusnsOprs = objBusnsOptions.Fn_SAM_sSelOprsOptions("BOPT_" & Session.SessionID, OprtnTxnID)
                        ' CtrlXML is a reference of the form "#", ActionName, "_", XMLID, handed
                        ' to Fn_BOCtrlXML together with the column string.
                        CtrlXML = "#" & ActionName & "_" & dsGrid.Tables(0).Rows(0).Item("XMLID")

                        ' Each business-option row adds a labelled numeric text box and a grid
                        ' column. With ActionName "TTBCSHBusnsAct" and GLHeadName "Cash_In", the
                        ' label is "Cash In", the input id is "TTBCSHBusnsAct_TXTCash_In", the
                        ' TotColumns entry is "Cash In:200px:Right:Cash_In," and the FetchFlds
                        ' entry is "TTBCSHBusnsAct_TXTCash_In.Cash_In:". With zero rows, DynXML
                        ' holds only the empty table and FetchFlds stays empty.
                        For RecCount = 0 To BusnsOprs.Tables(0).Rows.Count - 1

                            BusnsOprsLblLst = (BusnsOprs.Tables(0).Rows(RecCount).Item("GLHeadName"))
                            BusnsOprsLbl = BusnsOprsLblLst.Replace("_", " ")
                            DynXML = DynXML & "<tr id='" & ActionName & "_TR" & CStr(RecCount) & "'>" & vbCrLf _
                                           & "<td class = 'TDNameAdd' width='20%' ><span id='" & ActionName & "_LBL" & BusnsOprsLblLst & "' class='mandatorylabel'>" & BusnsOprsLbl & "</span></td>" & vbCrLf _
                                           & "<td  class = 'TDValueAdd' width='80%'><input name='" & ActionName & ":TXT" & BusnsOprsLblLst & "' type='text' maxlength='15' id='" & ActionName & "_TXT" & BusnsOprsLblLst & "' class='textfocusout' onfocus='fnOnFocusTTBsn(this,event);' onblur=""fnOnLostFocus(this,'F',event);"" onkeypress=""fnNumkeypress(this,2,1,1000000000000,'Y',event);"" onpropertychange=""fnNumonly(this,'N',event);"" /></td>" & vbCrLf _
                                           & "</tr>" & vbCrLf

                            TotColumns = TotColumns & BusnsOprsLbl & ":200px:Right:" & BusnsOprsLblLst & ","
                            BOCtrlLst = BOCtrlLst & ActionName & "_TXT" & BusnsOprsLblLst & ","

                            ' The first entry also puts the TxnAmount field at the front of the
                            ' list. Every FetchFlds entry is a control id and a field name joined
                            ' by a dot and ended by a colon.
                            If FetchFlds = "" Then

                                FetchFlds = ActionName & "_TXTTxnAmount.TxnAmount:" & ActionName & "_TXT" & BusnsOprsLblLst & "." & BusnsOprsLblLst & ":"

                            Else

                                FetchFlds = FetchFlds & ActionName & "_TXT" & BusnsOprsLblLst & "." & BusnsOprsLblLst & ":"

                            End If

                        Next
                        ' Drops the trailing comma from the control-id list. When no rows were
                        ' added the list is empty and is left as it is.
                        If BOCtrlLst <> "" Then BOCtrlLst = BOCtrlLst.Remove(BOCtrlLst.Length - 1, 1)
                        ' The wrapping table id is the fixed "TTBCSHBusnsAct_CtrlTable", whatever
                        ' ActionName the menu chose.
                        DynXML = "<table " & "id='TTBCSHBusnsAct_CtrlTable' class='THeading' width='100%' border='0'>" & vbCrLf _
                                      & DynXML & vbCrLf _
                                      & "</table>"

                        '...>>>>Start Save07Jan09
                        BusnColumns = objBusnsOptions.Fn_BuildClmStr(dsFlds.Tables("TBLCONTROL").Rows(0).Item("BusnColumns")) & TotColumns
                        ' Each column spec is "caption:width:alignment:field". An Option column is
                        ' put first and the TxnAmount column last. The trailing comma left on
                        ' TotColumns separates the last option column from TxnAmount.
                        BusnColumns = "Option:100px:Left:HeadName," & BusnColumns & "TxnAmount:200px:Right:TxnAmount"

                        '...<<<End Save07Jan09
                        GrdBOCols = objBusnsOptions.Fn_BOCtrlXML("TTBCSHBusnsAct_GrdTrans", BusnColumns, CtrlXML, Nothing, Nothing, Nothing)

                        ' The generated grid XML, control list, grid columns, input-row markup and
                        ' fetch-field map are stored in TBLCONTROL, so they go back to the page in
                        ' the serialized response.
                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("BOGrdXML") = StrGrdXML
                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("BOTotXML") = BOCtrlLst
                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("BOGrdCols") = GrdBOCols
                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("BODynCtrlXML") = DynXML
                        dsFlds.Tables("TBLCONTROL").Rows(0).Item("BODynXML") = FetchFlds

                    End If

                End If
                ' Saves the entity variables and dataset under the screen id. FnSetToDB,
                ' FnFetchFrmDB and FnDeleteFrmDB read these keys later, and FnSetToDB prefers the
                ' stored entity variables over the ones in its request.
                If Session.Item(strScrId & "EntColl") Is Nothing Then
                    Session.Add(strScrId & "EntColl", ColnEntVar)
                Else
                    Session.Item(strScrId & "EntColl") = ColnEntVar
                End If

                If Session.Item(strScrId & "Dsflds") Is Nothing Then
                    Session.Add(strScrId & "Dsflds", dsFlds)
                Else
                    Session.Item(strScrId & "Dsflds") = dsFlds

                End If

            End If
            ' The response is the serialized state followed by an ErrStatus element holding the
            ' ObjOM status, so the page can tell success ("-1") from other outcomes.
            StrFinalXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg)


            Return StrFinalXML & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Return "<CatchMsg>" & ex.Message & "</CatchMsg>"
        End Try
    End Function
    ''' <summary>
    ''' Saves the screen through ObjOM.FnSetToDB. Before that it writes an audit entry and adjusts
    ''' the operation tag. On success it clears the record-status variables, sets the tag to "Z" and
    ''' keeps a copy with blank account ids in Session.
    ''' </summary>
    <WebMethod(True)> _
    Public Function FnSetToDB(ByVal XMLString As String, ByVal AllowOverride As Boolean, ByVal StrSendToAudit As String) As String
        Try

            Dim StrFinalXML As String
            Dim evScrID As String
            Dim obj_DM_CYDenom As Object
            Dim evOprtnTag As String
            Dim ObjClass As Object
            Dim StrMNuID As String

            ' Parses the request. evOprtnTag is taken from the request XML here, before ColnEntVar
            ' may be replaced by the session copy below.
            objXMLMsg.FuncGetXMLString(XMLString, ColnEntVar, dsFlds, strerrmsg, "")

            evScrID = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            evOprtnTag = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            StrMNuID = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            obj_DM_CYDenom = New WELNONOGEN.CyDenom

            ' Only the screen class is chosen here; no control prefix is needed because this
            ' method builds no controls.
            If StrMNuID = "HM4" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add

            ElseIf StrMNuID = "HM4_ABB" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add

            ElseIf StrMNuID = "HM5" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add

            ElseIf StrMNuID = "HM6" Then
                ObjClass = New CASHIERS.OM.UL_CashOpening_Add

            ElseIf StrMNuID = "HM7" Then
                ObjClass = New CASHIERS.OM.UL_CashClosure_Add
            End If


            StrDetXmlSchema = ObjClass.FnInitDataset()
            ObjOM.ScrXmlSchema = StrDetXmlSchema
            ObjOM.ScrXmlCaption = ObjClass.FnXMLforCaption()

            ' If the screen has stored entity variables, they replace the ones just parsed from
            ' the request. Otherwise the screen class initialises them.
            If Not Session.Item(evScrID & "EntColl") Is Nothing Then
                ColnEntVar = Session.Item(evScrID & "EntColl")
            Else
                ObjClass.procInitEntVar()
            End If

            ' The audit row takes the tag, menu id and user id from the entity variables now in
            ' use (possibly the session copy), the session's UNQID and the caller's StrSendToAudit
            ' text.
            objBnkSysGen.ProcInsertAudit(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag"), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId"), CStr(Session.Item("UNQID")), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evUsrId"), StrSendToAudit)

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            ' Tags "A" and "R" replace the stored tag outright. Any other tag goes through
            ' FnChangeColValues' append rule: a stored tag longer than one character keeps only
            ' its first character, so "MX" plus "U" gives "MU", while a one-character tag "M" plus
            ' "U" also gives "MU".
            If evOprtnTag = ("A") Or evOprtnTag = "R" Then

                FnChangeColValues("evOprtnTag", evOprtnTag, False)

            Else

                FnChangeColValues("evOprtnTag", evOprtnTag, True)

            End If

            ' This save call also passes AllowOverride, unlike the UI-event call.
            strXmlmsg = ObjOM.FnSetToDB(objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg), AllowOverride)
            objXMLMsg.FuncGetXMLString(strXmlmsg(1), ColnEntVar, dsFlds, strerrmsg, StrDetXmlSchema)

            ' The denomination control is rebuilt from an empty detail string with the fixed
            ' control name, whatever the menu.
            dsFlds.Tables("TBLCONTROL").Rows(0).Item("DENCtrl") = obj_DM_CYDenom.FnLaodCyCtrlAJAX("", "INR", "DENCSHDenmDetl")

            ' A status other than "-1" returns the state straight away, without resetting the
            ' entity variables or touching Session.
            If strXmlmsg(0) <> "-1" Then
                StrFinalXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg)

                Return StrFinalXML & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"
            End If

            ' After a successful save the record-status variables are blanked and the tag is set
            ' to "Z" before the response is serialized.
            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)
            FnChangeColValues("evTaskName", "", False)

            FnChangeColValues("evOprtnTag", "Z", False)
            ' The response is serialized here, before the account ids are cleared below. The page
            ' therefore still receives AcctID and DAcctID, while only the session copy has them
            ' blank.
            StrFinalXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg)

            ' Bug:6979 - Remove the session if save is sucessfull, so that old data wont be retain
            Session.Remove(evScrID & "Dsflds")
            ' Blanks both account ids in the header row before the dataset is stored again under
            ' the screen's Dsflds key.
            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
                .Item("DAcctID") = ""
                .Item("AcctID") = ""
            End With

            If Session.Item(evScrID & "Dsflds") Is Nothing Then
                Session.Add(evScrID & "Dsflds", dsFlds)
            Else
                Session.Item(evScrID & "Dsflds") = dsFlds
            End If

            Return StrFinalXML & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"


        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Return "<CatchMsg>" & ex.Message & "</CatchMsg>"
        End Try
    End Function
    ''' <summary>
    ''' Fetches a record through ObjOM.FnFetchFrmDB. On status "-1" it rebuilds the business-option
    ''' grid and dynamic input rows in the same way as FnCallFrmUIEvent, then stores the entity
    ''' variables and dataset in Session under the screen id.
    ''' </summary>
    <WebMethod(True)> _
    Public Function FnFetchFrmDB(ByVal XMLString As String, ByVal AllowOverride As Boolean, ByVal StrSendToAudit As String) As String


        Dim objBusnsOptions As New clsTTBusnsOptions
        Dim ds As New DataSet
        Dim dsGrid As New DataSet
        Dim evScrID As String
        Dim evMnuID As String
        Dim evOprID As String
        Dim evOprtnTag As String


        Dim HdrColumns As String
        Dim BusnColumns As String
        Dim TotColumns As String
        Dim RecCount As Integer
        Dim CtrlXML As String
        Dim ActionName As String
        Dim GrdActionName As String
        Dim OprtnTxnID As String
        Dim OprtnColumns As String
        Dim BusnsOprs As DataSet
        Dim BusnsOprsLbl As String
        Dim BOCtrlLst As String
        Dim BusnsOprsLblLst As String
        Dim GrdHeadFields As String
        Dim GrdBOCols As String
        Dim GrdColumns As String
        Dim arr() As String = New String(1) {}
        Dim StrType As String
        Dim ScrTypeCtrl As String
        Dim DynXML As String = ""
        Dim FetchFlds As String = ""

        Dim strScrId As String
        Dim strOprtnId As String
        Dim strReturnXml As String
        Dim StrFinalXML As String
        Dim StrXMLDiscCharges As String

        Dim objdsFldsDenomDET As DataSet
        Dim obj_DM_CYDenom As Object
        Dim StrDenomCtrlActionName As String

        Dim ObjClass As Object
        Dim StrMNuID As String

        Try
            obj_DM_CYDenom = New WELNONOGEN.CyDenom

            objXMLMsg.FuncGetXMLString(XMLString, ColnEntVar, dsFlds, strerrmsg, "")
            ' OprID is read before the fetch and again after it, because the fetch response may
            ' replace the header row.
            strOprtnId = CStr(dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"))
            StrMNuID = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")

            strScrId = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evScrId")

            If StrMNuID = "HM4" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add
                ActionName = ("TTBCSHBusnsAct")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM4_ABB" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add
                ActionName = ("TTBCSHBusnsAct")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM5" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add
                ActionName = ("TTBCSHBusnsAct")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM6" Then
                ObjClass = New CASHIERS.OM.UL_CashOpening_Add
                ActionName = ("TTBCSHOpening")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM7" Then
                ObjClass = New CASHIERS.OM.UL_CashClosure_Add
                ActionName = ("TTBCSHClosure")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            End If


            StrDetXmlSchema = ObjClass.FnInitDataset()
            ObjOM.ScrXmlSchema = StrDetXmlSchema
            ObjOM.ScrXmlCaption = ObjClass.FnXMLforCaption()

            evOprtnTag = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            ' Writes the audit entry before the fetch, using the request's tag, menu id and user
            ' id, the session's UNQID and StrSendToAudit.
            objBnkSysGen.ProcInsertAudit(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag"), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId"), CStr(Session.Item("UNQID")), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evUsrId"), StrSendToAudit)

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            FnChangeColValues("evOprtnTag", evOprtnTag, False)


            strXmlmsg = ObjOM.FnFetchFrmDB(objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg), AllowOverride)
            objXMLMsg.FuncGetXMLString(strXmlmsg(1), ColnEntVar, dsFlds, strerrmsg, StrDetXmlSchema)


            ' The denomination control is rebuilt from the fetched details only for tags "U", "M",
            ' "N" and "V". For other tags DENCtrl is left as ObjOM returned it.
            If evOprtnTag = "U" Or evOprtnTag = "M" Or evOprtnTag = "N" Or evOprtnTag = "V" Then
                dsFlds.Tables("TBLCONTROL").Rows(0).Item("DENCtrl") = obj_DM_CYDenom.FnLaodCyCtrlAJAX(dsFlds.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet"), "INR", StrDenomCtrlActionName)
            End If

            ' Any status other than "-1" returns the fetched state without building the grid or
            ' saving to Session.
            If strXmlmsg(0) <> "-1" Then
                StrFinalXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg)

                Return StrFinalXML & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"
            End If



            strOprtnId = dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID")
            evMnuID = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The grid and option lookups use the same "BOPT_"-plus-session-id key as
            ' FnCallFrmUIEvent, with the OprID returned by the fetch.
            dsGrid = objBusnsOptions.Fn_SAM_sGetGridXML("BOPT_" & Session.SessionID, strOprtnId, evMnuID)

            If dsGrid.Tables.Count <> 0 Then
                If dsGrid.Tables(0).Rows.Count <> 0 Then

                    Dim StrGrdXML As String
                    StrGrdXML = "<NewDataSet>" & dsGrid.Tables(0).Rows(0).Item("XMLDet1") & "  " & dsGrid.Tables(0).Rows(0).Item("XMLDet2") & "  " & dsGrid.Tables(0).Rows(0).Item("XMLDet3") & "</NewDataSet>"
                    'dsGrid tables 1 has records.
                    BusnsOprs = objBusnsOptions.Fn_SAM_sSelOprsOptions("BOPT_" & Session.SessionID, strOprtnId)
                    CtrlXML = "#" & ActionName & "_" & dsGrid.Tables(0).Rows(0).Item("XMLID")

                    ' Builds the same rows, column specs, control list and fetch-field map as in
                    ' FnCallFrmUIEvent. The control ids depend on the menu's ActionName.
                    For RecCount = 0 To BusnsOprs.Tables(0).Rows.Count - 1

                        BusnsOprsLblLst = (BusnsOprs.Tables(0).Rows(RecCount).Item("GLHeadName"))

                        BusnsOprsLbl = BusnsOprsLblLst.Replace("_", " ")
                        DynXML = DynXML & "<tr id='" & ActionName & "_TR" & CStr(RecCount) & "'>" & vbCrLf _
                                       & "<td class = 'TDNameAdd' width='20%' ><span id='" & ActionName & "_LBL" & BusnsOprsLblLst & "' class='mandatorylabel'>" & BusnsOprsLbl & "</span></td>" & vbCrLf _
                                       & "<td  class = 'TDValueAdd' width='80%'><input name='" & ActionName & ":TXT" & BusnsOprsLblLst & "' type='text' maxlength='15' id='" & ActionName & "_TXT" & BusnsOprsLblLst & "' class='textfocusout' onfocus='fnOnFocusTTBsn(this,event);' onblur=""fnOnLostFocus(this,'F',event);"" onkeypress=""fnNumkeypress(this,2,1,1000000000000,'Y',event);"" onpropertychange=""fnNumonly(this,'N',event);"" /></td>" & vbCrLf _
                                       & "</tr>" & vbCrLf

                        TotColumns = TotColumns & BusnsOprsLbl & ":200px:Right:" & _
                                     BusnsOprsLblLst & ","
                        BOCtrlLst = BOCtrlLst & ActionName & "_TXT" & BusnsOprsLblLst & ","

                        If FetchFlds = "" Then

                            FetchFlds = ActionName & "_TXTTxnAmount.TxnAmount:" & ActionName & "_TXT" & _
                                             BusnsOprsLblLst & "." & BusnsOprsLblLst & ":"

                        Else

                            FetchFlds = FetchFlds & ActionName & "_TXT" & _
                                               BusnsOprsLblLst & "." & BusnsOprsLblLst & ":"

                        End If

                    Next
                    If BOCtrlLst <> "" Then BOCtrlLst = BOCtrlLst.Remove(BOCtrlLst.Length - 1, 1)
                    DynXML = "<table " & "id='TTBCSHBusnsAct_CtrlTable' class='THeading' width='100%' border='0'>" & vbCrLf _
                                  & DynXML & vbCrLf _
                                  & "</table>"

                    '...>>>>Start Save07Jan09 
                    BusnColumns = objBusnsOptions.Fn_BuildClmStr(dsFlds.Tables("TBLCONTROL").Rows(0).Item("BusnColumns")) & TotColumns
                    ' The column order is Option first, then the built columns and option columns,
                    ' then TxnAmount last.
                    BusnColumns = "Option:100px:Left:HeadName," & BusnColumns & "TxnAmount:200px:Right:TxnAmount"
                    '...<<<End Save07Jan09

                    GrdBOCols = objBusnsOptions.Fn_BOCtrlXML("TTBCSHBusnsAct_GrdTrans", BusnColumns, CtrlXML, Nothing, Nothing, Nothing)
                    dsFlds.Tables("TBLCONTROL").Rows(0).Item("BOGrdXML") = StrGrdXML
                    dsFlds.Tables("TBLCONTROL").Rows(0).Item("BOTotXML") = BOCtrlLst
                    dsFlds.Tables("TBLCONTROL").Rows(0).Item("BOGrdCols") = GrdBOCols
                    dsFlds.Tables("TBLCONTROL").Rows(0).Item("BODynCtrlXML") = DynXML
                    dsFlds.Tables("TBLCONTROL").Rows(0).Item("BODynXML") = FetchFlds

                End If
            End If

            ' Stores the fetched state under the screen id so that a later FnSetToDB or
            ' FnDeleteFrmDB uses these entity variables.
            If Session.Item(strScrId & "EntColl") Is Nothing Then
                Session.Add(strScrId & "EntColl", ColnEntVar)
            Else
                Session.Item(strScrId & "EntColl") = ColnEntVar
            End If

            If Session.Item(strScrId & "Dsflds") Is Nothing Then
                Session.Add(strScrId & "Dsflds", dsFlds)
            Else
                Session.Item(strScrId & "Dsflds") = dsFlds

            End If
            If Not Session.Item(strScrId & "EntColl") Is Nothing Then
                ColnEntVar = Session.Item(strScrId & "EntColl")
            Else
                ObjClass.procInitEntVar()
            End If

            If Not Session.Item(strScrId & "Dsflds") Is Nothing Then
                dsFlds = Session.Item(strScrId & "Dsflds")
            End If
            ' The response is serialized from the fields as they stand after the session entries
            ' have been read back.
            StrFinalXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg)

            Return StrFinalXML & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Return "<CatchMsg>" & ex.Message & "</CatchMsg>"
        End Try

    End Function
    ''' <summary>
    ''' Deletes a record through ObjOM.FnDeleteFrmDB. The audit entry, the status check and the
    ''' post-success reset follow the same steps as FnSetToDB, but the parsed entity variables are
    ''' used as they are, without the session copy.
    ''' </summary>
    <WebMethod(True)> _
    Public Function FnDeleteFrmDB(ByVal XMLString As String, ByVal AllowOverride As Boolean, ByVal StrSendToAudit As String) As String

        Dim objBusnsOptions As New clsTTBusnsOptions
        Dim ds As New DataSet
        Dim dsGrid As New DataSet
        Dim evScrID As String
        Dim evMnuID As String
        Dim evOprID As String
        Dim evOprtnTag As String


        Dim HdrColumns As String
        Dim BusnColumns As String
        Dim TotColumns As String
        Dim RecCount As Integer
        Dim CtrlXML As String
        Dim ActionName As String
        Dim GrdActionName As String
        Dim OprtnTxnID As String
        Dim OprtnColumns As String
        Dim BusnsOprs As String
        Dim BusnsOprsLbl As String
        Dim BOCtrlLst As String
        Dim BusnsOprsLblLst As String
        Dim GrdHeadFields As String
        Dim GrdBOCols As String
        Dim GrdColumns As String
        Dim arr() As String = New String(1) {}
        Dim StrType As String
        Dim ScrTypeCtrl As String
        Dim DynXML As String = ""
        Dim FetchFlds As String = ""

        Dim strScrId As String
        Dim strOprtnId As String
        Dim strReturnXml As String
        Dim StrFinalXML As String
        Dim StrXMLDiscCharges As String

        Dim objdsFldsDenomDET As DataSet
        Dim obj_DM_CYDenom As Object
        Dim StrDenomCtrlActionName As String

        Dim ObjClass As Object
        Dim StrMNuID As String

        Try

            obj_DM_CYDenom = New WELNONOGEN.CyDenom

            objXMLMsg.FuncGetXMLString(XMLString, ColnEntVar, dsFlds, strerrmsg, "")
            strOprtnId = CStr(dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"))
            StrMNuID = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId")

            strScrId = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            If StrMNuID = "HM4" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add
                ActionName = ("TTBCSHBusnsAct")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM4_ABB" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add
                ActionName = ("TTBCSHBusnsAct")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM5" Then
                ObjClass = New CASHIERS.OM.UL_CSHBusinessAct_Add
                ActionName = ("TTBCSHBusnsAct")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM6" Then
                ObjClass = New CASHIERS.OM.UL_CashOpening_Add
                ActionName = ("TTBCSHOpening")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            ElseIf StrMNuID = "HM7" Then
                ObjClass = New CASHIERS.OM.UL_CashClosure_Add
                ActionName = ("TTBCSHClosure")
                StrDenomCtrlActionName = "DENCSHDenmDetl"
            End If


            StrDetXmlSchema = ObjClass.FnInitDataset()
            ObjOM.ScrXmlSchema = StrDetXmlSchema
            ObjOM.ScrXmlCaption = ObjClass.FnXMLforCaption()

            evOprtnTag = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            objBnkSysGen.ProcInsertAudit(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag"), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evMnuId"), CStr(Session.Item("UNQID")), objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evUsrId"), StrSendToAudit)

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            FnChangeColValues("evOprtnTag", evOprtnTag, False)


            ' The delete call receives only the serialized state; AllowOverride is not passed on.
            strXmlmsg = ObjOM.FnDeleteFrmDB(objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg))
            objXMLMsg.FuncGetXMLString(strXmlmsg(1), ColnEntVar, dsFlds, strerrmsg, StrDetXmlSchema)

            ' A status other than "-1" returns without blanking the record-status variables or
            ' changing Session.
            If strXmlmsg(0) <> "-1" Then
                StrFinalXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg)

                Return StrFinalXML & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"
            End If

            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)
            FnChangeColValues("evTaskName", "", False)

            FnChangeColValues("evOprtnTag", "Z", False)
            ' As in FnSetToDB, the response keeps the account ids. Only the dataset stored in
            ' Session afterwards has DAcctID and AcctID blank.
            StrFinalXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsFlds, strerrmsg)

            ' Bug:6979 - Remove the session if save is sucessfull, so that old data wont be retain
            Session.Remove(strScrId & "Dsflds")
            With dsFlds.Tables("CSH_tInstLdgrHdr").Rows(0)
                .Item("DAcctID") = ""
                .Item("AcctID") = ""
            End With

            If Session.Item(strScrId & "Dsflds") Is Nothing Then
                Session.Add(strScrId & "Dsflds", dsFlds)
            Else
                Session.Item(strScrId & "Dsflds") = dsFlds
            End If

            Return StrFinalXML & "<ErrStatus>" & strXmlmsg(0) & "</ErrStatus>"

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Return "<CatchMsg>" & ex.Message & "</CatchMsg>"
        End Try

    End Function

    ''' <summary>
    ''' Sets the INNERTEXT of every entity variable whose NAME equals ItemName; names that match
    ''' nothing leave the array unchanged. With Append, a stored value longer than one character
    ''' keeps only its first character before ItemValue is added, and a shorter value gets ItemValue
    ''' appended. On success it returns Nothing; if ColnEntVar is Nothing or an entry lacks a key,
    ''' the error is published and a CatchMsg string is returned, which the callers here do not
    ''' check.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, ByVal Append As Boolean)

        Dim i As Integer
        Dim UbColl As Integer
        Dim OldVal As Object

        Try

            ' UBound throws if ColnEntVar has not been filled yet, so a parse must come before any
            ' call.
            UbColl = UBound(ColnEntVar)

            For i = 0 To UbColl
                If ColnEntVar(i).Item("NAME") = ItemName Then
                    OldVal = ColnEntVar(i).Item("INNERTEXT")

                    ' The old value must be removed first, because adding a second item under the
                    ' "INNERTEXT" key of a Collection throws.
                    ColnEntVar(i).Remove("INNERTEXT")
                    If Append Then

                        If Len(OldVal) > 1 Then
                            ' For example, an old value "MX" with ItemValue "U" becomes "MU".
                            ColnEntVar(i).Add(Left(OldVal, 1) + ItemValue, "INNERTEXT", Nothing, Nothing)
                        Else
                            ColnEntVar(i).Add(OldVal + ItemValue, "INNERTEXT", Nothing, Nothing)
                        End If

                    Else
                        ColnEntVar(i).Add(ItemValue, "INNERTEXT", Nothing, Nothing)
                    End If
                End If
            Next
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Return "<CatchMsg>" & ex.Message & "</CatchMsg>"
        End Try

    End Function
End Class
