Imports System.Globalization
Imports System.Xml
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO

Namespace CASHIERS.OM

    ''' <summary>
    ''' The cashier business layer of cash opening (HM6), cash closure (HM7) and the cash business
    ''' activity (HM4, HM4_ABB, HM5). Every call gets a message (entity variables, the screen's
    ''' dataset, ERRMSG) and answers {status, message}; status "-1" is success. The object keeps
    ''' nothing between calls.
    ''' </summary>
    Public Class OM_CSHInstLdgr
        ''' <summary>
        ''' Holds the caption XML that FnCaption parses on every lookup, matching DETAIL/Table rows
        ''' by PageCtlName. When it is empty or has no match, messages show the raw field name
        ''' instead.
        ''' </summary>
        Public Property ScrXmlCaption As String
        ''' <summary>
        ''' Passed to FuncGetXMLString in FnRead along with the incoming message.
        ''' </summary>
        Public Property ScrXmlSchema As String

        ''' <summary>
        ''' Parses each incoming message in FnRead and builds the reply in FnReply.
        ''' </summary>
        Private objXmlMsg As New clsXMLMessage
        ''' <summary>
        ''' The entity variables of the current call. Each is a Collection keyed "NAME" and
        ''' "INNERTEXT", as FnSetEnt reads them. FnRead resets it, so nothing carries over between
        ''' calls.
        ''' </summary>
        Private ColnEntVar() As Collection
        ''' <summary>
        ''' The screen's dataset. For every table, row 0 holds the field values. FnFld and FnSet
        ''' read and write it, and FnReply sends it back.
        ''' </summary>
        Private dsFlds As DataSet
        Private StrErrMsg As String
        ''' <summary>
        ''' Messages gathered during one call. FnReply writes each one as an element named by
        ''' MessageType.
        ''' </summary>
        Private Messages As New List(Of String)
        ''' <summary>
        ''' The reply element name. "Validations" makes a reply with messages return status "1".
        ''' FnSuccess switches it to "Process", which makes the status "-1".
        ''' </summary>
        Private MessageType As String = "Validations"

#Region "Calls"
        ''' <summary>The defaults of a new screen: branch, business date, operation, vault account.</summary>
        Public Function FnInitPage(ByVal StrXML As String) As String()
            ' FnRead must run first. Every later helper reads the dsFlds and ColnEntVar that it
            ' fills.
            FnRead(StrXML)
            FnDefaults()
            Return FnReply()
        End Function

        ''' <summary>N, M and V by the screen's keys; G, H and U by TBLCONTROLDEF.HDU_PK_ID.</summary>
        Public Function FnFetchFrmDB(ByVal StrXML As String, ByVal AllowOverride As Boolean) As String()
            FnRead(StrXML)
            ' Only the last character of evOprtnTag chooses the path. For example, a tag ending in
            ' "M" goes to the modify case.
            Dim Tag As String = Right(FnEnt("evOprtnTag"), 1)
            Select Case Tag
                Case "N"
                    ' Clearing the key to DBNull makes FnFld return "", so a later FnSave inserts
                    ' a new record instead of updating one.
                    FnSet("CSH_tInstLdgrHdr", "InsGrpID", DBNull.Value)
                    ' The chosen-record key is cleared too. Otherwise FnAuthorise would fall back
                    ' to the previous record.
                    FnSet("TBLCONTROLDEF", "HDU_PK_ID", "")
                    ' A new record has no amount rows, counted notes or grid rows.
                    For Each Col As String In New String() {"BOXML", "HdrCnt", "TotalXML", "CSHDenmDetl_DenomXml", "CSHDenmDetl_DenomTot", "CSHDenmDetl_DenomResult",
                                                            "CSHDenmDetl_DenomDet", "OprtnDet_GrdXml", "OprtnDet_TotXml", "OprtnDet_GridRecCnt", "OprtnDetl"}
                        ' FnSet skips any column the TBLCONTROL table lacks. Names the screen does
                        ' not have are therefore ignored without error.
                        FnSet("TBLCONTROL", Col, DBNull.Value)
                    Next
                    ' Blanks the status, modified-by and modified-date entity variables, because a
                    ' new record has none of them.
                    FnRecordStatus(Nothing)
                    FnDefaults()
                Case "M", "V"
                    ' Modify and view need the transaction id. Without it, a "... is mandatory"
                    ' message is added and nothing is loaded.
                    If FnMandatory("CSH_tInstLdgrHdr", "InsGrpID") Then
                        ' Statuses "" lets FnLoad accept any status. The record is loaded even for
                        ' a modify request that the next check refuses; the message there only
                        ' turns the reply status into "1".
                        Dim dr As DataRow = FnLoad(FnFld("CSH_tInstLdgrHdr", "InsGrpID"), "")
                        ' Only draft (D) or unauthorised (U) records may be modified. View (V)
                        ' accepts every status.
                        If dr IsNot Nothing AndAlso Tag = "M" AndAlso dr("recstatus") <> "D" AndAlso dr("recstatus") <> "U" Then
                            Messages.Add("Record " & dr("insgrpid") & " is " & FnStatusName(dr("recstatus")) & " and cannot be modified")
                        End If
                    End If
                ' These tags load the record picked in a list by HDU_PK_ID. G accepts only drafts,
                ' U only unauthorised records, and H authorised or rejected ones.
                Case "G", "H", "U"
                    Dim Id As String = FnFld("TBLCONTROLDEF", "HDU_PK_ID")
                    If Id = "" Then
                        Messages.Add("Choose a record")
                    Else
                        ' FnLoad tests each status with InStr against this string. With "AR", a
                        ' recstatus of "A" or "R" passes and "D" does not.
                        FnLoad(Id, If(Tag = "G", "D", If(Tag = "U", "U", "AR")))
                    End If
            End Select
            Return FnReply()
        End Function

        ''' <summary>F draft, C confirm (tag = mode + action), A approve, R reject.</summary>
        Public Function FnSetToDB(ByVal StrXML As String, ByVal AllowOverride As Boolean) As String()
            FnRead(StrXML)
            ' Any final character other than F, C, A or R does nothing. The reply then has no
            ' messages and status "-1".
            Select Case Right(FnEnt("evOprtnTag"), 1)
                Case "F"
                    ' Saves as draft. Drawer rules are checked, but the amount rules are not.
                    FnSave("D")
                Case "C"
                    ' Confirming stores recstatus "U" and also applies FnAmountRules, so every
                    ' amount and denomination check must pass.
                    FnSave("U")
                Case "A"
                    ' Approving or rejecting goes through the maker-checker checks in FnAuthorise.
                    FnAuthorise("A")
                Case "R"
                    FnAuthorise("R")
            End Select
            Return FnReply()
        End Function

        ''' <summary>Deletes the record of the screen's keys; an authorised record stays.</summary>
        Public Function FnDeleteFrmDB(ByVal StrXML As String) As String()
            FnRead(StrXML)
            ' The transaction id is required; without it only the mandatory message is returned.
            If FnMandatory("CSH_tInstLdgrHdr", "InsGrpID") Then
                ' FnRecord only finds records that belong to this screen's kind. An id from
                ' another screen therefore reports "does not exist".
                Dim dr As DataRow = FnRecord(FnFld("CSH_tInstLdgrHdr", "InsGrpID"))
                If dr Is Nothing Then
                    Messages.Add("Record " & FnFld("CSH_tInstLdgrHdr", "InsGrpID") & " does not exist")
                ElseIf dr("recstatus") = "A" Then
                    Messages.Add("Record " & dr("insgrpid") & " is authorised and cannot be deleted")
                Else
                    clsWELNONO.FnExecute("delete from csh_tinstldgrhdr where insgrpid = @p0", dr("insgrpid"))
                    ' Clearing the key and the status variables leaves the screen showing no
                    ' record.
                    FnSet("CSH_tInstLdgrHdr", "InsGrpID", DBNull.Value)
                    FnRecordStatus(Nothing)
                    ' FnSuccess makes the reply a Process message with status "-1".
                    FnSuccess("Record " & dr("insgrpid") & " deleted")
                End If
            End If
            Return FnReply()
        End Function

        ''' <summary>
        ''' Field events (currency, account, operation, the generic btnHidden): fills what follows
        ''' from the fields — vault account, account, operation and branch names — and checks the
        ''' account.
        ''' </summary>
        Public Function FnCallFrmUIEvent(ByVal StrXML As String, ByVal CtlName As String, ByVal EventName As String) As String()
            FnRead(StrXML)
            ' When the event comes from the account box, the vault-account default is skipped so
            ' the typed account survives. Other events, such as a currency change, refill the
            ' vault account on an opening or closure.
            FnDefaults(CtlName <> "TXTAcctID")
            Dim AcctID As String = FnFld("CSH_tInstLdgrHdr", "AcctID")
            ' The account is checked only when one is entered. FnAccount also fills in the account
            ' name, product and customer.
            If AcctID <> "" AndAlso Not FnAccount() Then
                Messages.Add(FnCaption("AcctID") & " " & AcctID & " does not exist")
            End If
            Return FnReply()
        End Function

        ''' <summary>Lists as DataSet XML, text then value: CSHID cashiers, CY currencies, CVT operation types.</summary>
        Public Function FnRtnListItem(ByVal StrPurpose As String, ByVal StrXML As String) As String
            ' Every query aliases its columns as quoted "Text" and "Value". PostgreSQL keeps the
            ' case of quoted identifiers, so the dataset XML uses exactly these names.
            Dim StrSql As String
            Select Case StrPurpose
                Case "CSHID"
                    StrSql = "select cshrid || ' - ' || cshrname as ""Text"", cshrid as ""Value"" from cashier order by cshrid"
                Case "CY"
                    StrSql = "select cyid || ' - ' || cyname as ""Text"", cyid as ""Value"" from currency order by cyid"
                Case "CVT"
                    StrSql = "select cvname as ""Text"", cvtype as ""Value"" from opertype order by cvname"
                Case Else
                    ' An unknown purpose returns "" rather than dataset XML.
                    Return ""
            End Select
            Return clsWELNONO.FnGetDataSet(StrSql).GetXml
        End Function

        ''' <summary>The cashier (CshrID) and operation type (OprType) of a record; "" when there is none.</summary>
        Public Function Fn_CSH_sCSelCSHRID(ByVal BusnDt As String, ByVal InsGrpID As String, ByVal OprBrID As String, ByVal OprID As String) As String()
            Dim Id As Integer
            ' A non-numeric id leaves Id at 0, which matches no record.
            Integer.TryParse(InsGrpID, Id)
            ' Aggregating with max always yields one row. With no matching record, max gives NULL
            ' and coalesce turns it into '', so both columns come back as "".
            Dim ds As DataSet = clsWELNONO.FnGetDataSet("select coalesce(max(cshrid), '') as ""CshrID"", coalesce(max(cvtype), '') as ""OprType"" from csh_tinstldgrhdr where insgrpid = @p0", Id)
            ' The status is always "-1", even when no record matched.
            Return New String() {"-1", ds.GetXml}
        End Function
#End Region

#Region "Rules"
        ''' <summary>Menu HM6 opening, HM7 closure, anything else the business activity.</summary>
        Private ReadOnly Property ScreenKind() As String
            Get
                ' Worked out again on every access from evMnuId. FnDefaults also uses "OPN" and
                ' "CLS" as the operation id, and FnRecord matches records on them.
                Select Case FnEnt("evMnuId")
                    Case "HM6" : Return "OPN"
                    Case "HM7" : Return "CLS"
                    Case Else : Return "BA"
                End Select
            End Get
        End Property

        ''' <summary>Branch, business date, operation and its name; on an opening or closure also the vault account of the currency, unless the user typed an account.</summary>
        Private Sub FnDefaults(Optional ByVal VaultAcct As Boolean = True)
            ' The branch of evBrId must exist, because Rows(0) of an empty result throws.
            Dim br As DataRow = clsWELNONO.FnGetDataSet("select brid, brname, busnsdt from branch where brid = @p0", FnEnt("evBrId")).Tables(0).Rows(0)
            FnSet("CSH_tInstLdgrHdr", "BrID", br("brid"))
            FnSet("CSH_tInstLdgrHdr", "DBrID", br("brname"))
            ' The business date always comes from the branch. It is formatted with
            ' Global_asax.DateFormat, the same format FnDate parses first.
            FnSet("CSH_tInstLdgrHdr", "BusnDt", Format(br("busnsdt"), Global_asax.DateFormat))
            FnSet("TBLCONTROL", "OprBrID", br("brid"))
            ' A business activity takes its operation from the screen. An opening or closure uses
            ' ScreenKind itself, "OPN" or "CLS".
            Dim OprID As String = If(ScreenKind = "BA", FnFld("CSH_tInstLdgrHdr", "OprID"), ScreenKind)
            ' On a business activity with no cashier entered, the cashier linked to the logged-in
            ' user is filled in, if there is one.
            If ScreenKind = "BA" And FnFld("CSH_tInstLdgrHdr", "CshrID") = "" Then
                Dim cs As DataTable = clsWELNONO.FnGetDataSet("select cshrid from cashier where usrid = @p0", FnEnt("evUsrId")).Tables(0)
                If cs.Rows.Count > 0 Then FnSet("CSH_tInstLdgrHdr", "CshrID", cs.Rows(0)(0))
            End If
            ' The cvtype column is coalesced to '' so the comparison below never meets DBNull. An
            ' operation without a cvtype then leaves the screen's CVType unchanged.
            Dim op As DataTable = clsWELNONO.FnGetDataSet("select oprid, oprname, isdenmreq, coalesce(cvtype, '') from operation where oprid = @p0", OprID).Tables(0)
            If op.Rows.Count > 0 Then
                FnSet("CSH_tInstLdgrHdr", "OprID", op.Rows(0)(0))
                FnSet("CSH_tInstLdgrHdr", "DOprID", op.Rows(0)(1))
                FnSet("TBLCONTROL", "OprtnName", op.Rows(0)(1))
                FnSet("TBLCONTROL", "IsDenmReq", op.Rows(0)(2))
                If op.Rows(0)(3) <> "" Then FnSet("CSH_tInstLdgrHdr", "CVType", op.Rows(0)(3))
            ElseIf OprID <> "" Then
                Messages.Add(FnCaption("OprID") & " " & OprID & " does not exist")
            End If
            ' Only openings and closures get the branch's vault account (accttype 'V') for the
            ' screen's currency. When there is none, AcctID and PrdID are set to "".
            If ScreenKind <> "BA" And VaultAcct Then
                Dim CyID As String = FnFld("CSH_tInstLdgrHdr", "CyID")
                Dim vt As DataTable = clsWELNONO.FnGetDataSet("select acctid, prdid from account where accttype = 'V' and brid = @p0 and cyid = @p1", br("brid"), CyID).Tables(0)
                FnSet("CSH_tInstLdgrHdr", "AcctID", If(vt.Rows.Count > 0, vt.Rows(0)(0), ""))
                FnSet("CSH_tInstLdgrHdr", "PrdID", If(vt.Rows.Count > 0, vt.Rows(0)(1), ""))
            End If
        End Sub

        ''' <summary>Draft (D) or confirm (U): the record is inserted, or updated while it is a draft or unauthorised.</summary>
        Private Sub FnSave(ByVal Status As String)
            ' Refreshes branch, business date and operation without touching the account. A saved
            ' record therefore always carries the branch's current business date, not the one on
            ' the screen.
            FnDefaults(False)
            ' Every key is checked before the exit, so all missing fields are reported in a single
            ' reply.
            Dim Keys() As String = If(ScreenKind = "BA", New String() {"CVType", "OprID", "CshrID"}, New String() {"CshrID", "CyID"})
            For Each Key As String In Keys
                FnMandatory("CSH_tInstLdgrHdr", Key)
            Next
            If Messages.Count > 0 Then Exit Sub
            Dim Id As String = FnFld("CSH_tInstLdgrHdr", "InsGrpID")
            ' An existing id must belong to this screen's kind and still be a draft or
            ' unauthorised. Authorised and rejected records are never overwritten.
            If Id <> "" Then
                Dim dr As DataRow = FnRecord(Id)
                If dr Is Nothing Then
                    Messages.Add("Record " & Id & " does not exist")
                ElseIf dr("recstatus") <> "D" And dr("recstatus") <> "U" Then
                    Messages.Add("Record " & Id & " is " & FnStatusName(dr("recstatus")) & " and cannot be changed")
                End If
                If Messages.Count > 0 Then Exit Sub
            End If

            Dim Rows As DataTable = FnAmountRows()
            ' Drawer rules apply to both draft and confirm. The record's own id is passed so that
            ' its stored row does not count against itself.
            FnDrawerRules(Id, Rows)
            If Status = "U" Then FnAmountRules(Rows)
            If Messages.Count > 0 Then Exit Sub

            ' The array order matches @p0 to @p17. @p17, the id, is used only by the update, so a
            ' new record passes 0 there.
            Dim Values() As Object = {FnEnt("evMnuId"), FnFld("CSH_tInstLdgrHdr", "OprID"), FnFld("CSH_tInstLdgrHdr", "BrID"),
                FnDate(FnFld("CSH_tInstLdgrHdr", "BusnDt")), FnFld("CSH_tInstLdgrHdr", "CshrID"), FnFld("CSH_tInstLdgrHdr", "CyID"),
                FnFld("CSH_tInstLdgrHdr", "AcctID"), FnFld("CSH_tInstLdgrHdr", "PrdID"), FnFld("CSH_tInstLdgrHdr", "CVType"),
                FnFld("CSH_tInstLdgrHdr", "TokenNo"), FnFld("TBLCONTROL", "ChkForIDH"), Status, FnEnt("evUsrId"),
                FnFld("TBLCONTROL", "BOXML"), FnFld("TBLCONTROL", "CSHDenmDetl_DenomXml"), FnFld("TBLCONTROL", "CSHDenmDetl_DenomDet"),
                FnFld("TBLCONTROL", "OprtnDet_GrdXml"), If(Id = "", 0, CInt(Val(Id)))}
            ' The header, detail and denomination writes share one connection and transaction.
            ' Commit is reached only after every statement has run.
            Using con As Npgsql.NpgsqlConnection = clsWELNONO.FnConnection(), tx As Npgsql.NpgsqlTransaction = con.BeginTransaction()
                Dim StrSql As String
                If Id = "" Then
                    StrSql = "insert into csh_tinstldgrhdr (mnuid, oprid, brid, busndt, cshrid, cyid, acctid, prdid, cvtype, tokenno, chkforidh, recstatus, makerid, makerdt, boxml, denomxml, denomdet, oprtndet) " &
                        "values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, now(), @p13, @p14, @p15, @p16) returning insgrpid"
                Else
                    StrSql = "update csh_tinstldgrhdr set mnuid = @p0, oprid = @p1, brid = @p2, busndt = @p3, cshrid = @p4, cyid = @p5, acctid = @p6, prdid = @p7, cvtype = @p8, tokenno = @p9, chkforidh = @p10, recstatus = @p11, " &
                        "modifiedby = @p12, modifieddt = now(), boxml = @p13, denomxml = @p14, denomdet = @p15, oprtndet = @p16 where insgrpid = @p17 returning insgrpid"
                End If
                ' "returning insgrpid" gives the new id on insert and the same id on update. From
                ' here on, Id always holds the stored key.
                Id = CStr(clsWELNONO.FnCommand(con, StrSql, Values).ExecuteScalar())
                ' The detail and denomination rows are replaced wholesale, deleted and then
                ' rewritten. Saving a record again never duplicates them.
                clsWELNONO.FnCommand(con, "delete from csh_tinstldgrdet where insgrpid = @p0", New Object() {CInt(Id)}).ExecuteNonQuery()
                clsWELNONO.FnCommand(con, "delete from csh_tinstldgrdenom where insgrpid = @p0", New Object() {CInt(Id)}).ExecuteNonQuery()
                For i As Integer = 0 To Rows.Rows.Count - 1
                    Dim r As DataRow = Rows.Rows(i)
                    ' slno numbers the rows from 1 in grid order. GLHead is always DBNull, because
                    ' FnAmountRows fills it that way.
                    clsWELNONO.FnCommand(con, "insert into csh_tinstldgrdet (insgrpid, slno, cyid, txnoption, acctid, glheadname, amount) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                        New Object() {CInt(Id), i + 1, r("CyID"), r("Option"), r("AcctID"), r("GLHead"), r("Amount")}).ExecuteNonQuery()
                Next
                For Each r As DataRow In FnCounts().Rows
                    ' Rows with the same currency and denomination merge and their counts add up.
                    ' For example, 5 and then 3 notes of 100 are stored as one row with cnt 8.
                    clsWELNONO.FnCommand(con, "insert into csh_tinstldgrdenom (insgrpid, cyid, denom, cnt) values (@p0, @p1, @p2, @p3) on conflict (insgrpid, cyid, denom) do update set cnt = csh_tinstldgrdenom.cnt + excluded.cnt",
                        New Object() {CInt(Id), r("CyID"), r("Denom"), r("Cnt")}).ExecuteNonQuery()
                Next
                tx.Commit()
            End Using
            ' The key is written back as a number for the id box and as text in HDU_PK_ID. A
            ' following approve or reject can then find the record through either one.
            FnSet("CSH_tInstLdgrHdr", "InsGrpID", CDbl(Id))
            FnSet("TBLCONTROLDEF", "HDU_PK_ID", Id)
            ' Re-reading the record fills the status, modified-by and modified-date variables from
            ' what was actually stored.
            FnRecordStatus(FnRecord(Id))
            FnSuccess(If(Status = "D", "Record " & Id & " saved as draft", "Record " & Id & " confirmed and waits for authorisation"))
        End Sub

        ''' <summary>Approve (A) or reject (R) an unauthorised record, by a user other than its maker.</summary>
        Private Sub FnAuthorise(ByVal Status As String)
            Dim Id As String = FnFld("CSH_tInstLdgrHdr", "InsGrpID")
            ' The id typed on the screen comes first; if it is empty, the record picked in the
            ' list is used.
            If Id = "" Then Id = FnFld("TBLCONTROLDEF", "HDU_PK_ID")
            Dim dr As DataRow = If(Id = "", Nothing, FnRecord(Id))
            If dr Is Nothing Then
                Messages.Add("Get the unauthorised record first")
            ElseIf dr("recstatus") <> "U" Then
                Messages.Add("Record " & Id & " is " & FnStatusName(dr("recstatus")) & "; only an unauthorised record can be approved or rejected")
            ElseIf dr("makerid") = FnEnt("evUsrId") Then
                Messages.Add("Record " & Id & " was entered by you; another user must authorise it")
            Else
                ' The checker id and time are stored, so FnRecordStatus will then show the checker
                ' as the last user.
                clsWELNONO.FnExecute("update csh_tinstldgrhdr set recstatus = @p0, checkerid = @p1, checkerdt = now() where insgrpid = @p2", Status, FnEnt("evUsrId"), dr("insgrpid"))
                FnRecordStatus(FnRecord(Id))
                FnSuccess("Record " & Id & If(Status = "A", " authorised", " rejected"))
            End If
        End Sub

        ''' <summary>
        ''' One opening per cashier, currency and business date; a closure needs the authorised
        ''' opening and is made once; a business activity needs an open drawer (authorised
        ''' opening, no closure) for each of its currencies. Rejected records do not count.
        ''' </summary>
        Private Sub FnDrawerRules(ByVal Id As String, ByVal Rows As DataTable)
            Dim CshrID As String = FnFld("CSH_tInstLdgrHdr", "CshrID")
            Dim BusnDt As Date = FnDate(FnFld("CSH_tInstLdgrHdr", "BusnDt"))
            ' Val("") is 0, so a new record passes 0 and no stored row is excluded from the
            ' counts.
            Dim Own As Integer = CInt(Val(Id))
            Dim Currencies As New List(Of String)
            ' A business activity checks each distinct currency of its amount rows. With no rows,
            ' no drawer check runs at all.
            If ScreenKind = "BA" Then
                For Each r As DataRow In Rows.Rows
                    If Not Currencies.Contains(r("CyID")) Then Currencies.Add(r("CyID"))
                Next
            Else
                Currencies.Add(FnFld("CSH_tInstLdgrHdr", "CyID"))
            End If
            For Each CyID As String In Currencies
                ' Opened counts only authorised openings. Closed counts draft, unauthorised and
                ' authorised closures, since rejected ones never count.
                Dim Opened As Boolean = FnCount("OPN", "A", CshrID, CyID, BusnDt, Own) > 0
                Dim Closed As Boolean = FnCount("CLS", "DUA", CshrID, CyID, BusnDt, Own) > 0
                Select Case ScreenKind
                    Case "OPN"
                        ' Any opening that is not rejected blocks a second one, even a draft.
                        If FnCount("OPN", "DUA", CshrID, CyID, BusnDt, Own) > 0 Then Messages.Add("Cashier " & CshrID & " already has an opening of " & CyID & " for this business date")
                    Case "CLS"
                        If Not Opened Then Messages.Add("Cashier " & CshrID & " has no authorised opening of " & CyID & " for this business date")
                        If Closed Then Messages.Add("Cashier " & CshrID & " already has a closure of " & CyID & " for this business date")
                    Case Else
                        ' For example, an authorised opening plus a draft closure makes Closed
                        ' true, so the activity is refused.
                        If Not Opened Or Closed Then Messages.Add("The drawer of cashier " & CshrID & " is not open for " & CyID & " (no authorised opening, or already closed)")
                End Select
            Next
        End Sub

        ''' <summary>The account's name, product and customer; False, with no name, when the account does not exist.</summary>
        Private Function FnAccount() As Boolean
            ' The customer is coalesced to '' so that an account without a customer sets CusID to
            ' "".
            Dim ds As DataSet = clsWELNONO.FnGetDataSet("select acctname, prdid, coalesce(cusid, '') from account where acctid = @p0", FnFld("CSH_tInstLdgrHdr", "AcctID"))
            If ds.Tables(0).Rows.Count = 0 Then
                FnSet("CSH_tInstLdgrHdr", "DAcctID", "")
                Return False
            End If
            FnSet("CSH_tInstLdgrHdr", "DAcctID", ds.Tables(0).Rows(0)(0))
            FnSet("CSH_tInstLdgrHdr", "PrdID", ds.Tables(0).Rows(0)(1))
            FnSet("TBLCONTROL", "CusID", ds.Tables(0).Rows(0)(2))
            Return True
        End Function

        ''' <summary>
        ''' The statuses are passed as one string such as "DUA", and strpos picks any recstatus that
        ''' appears in it. The record given by Own is left out of the count.
        ''' </summary>
        Private Function FnCount(ByVal OprID As String, ByVal Statuses As String, ByVal CshrID As String, ByVal CyID As String, ByVal BusnDt As Date, ByVal Own As Integer) As Long
            Return CLng(clsWELNONO.FnExecute("select count(*) from csh_tinstldgrhdr where oprid = @p0 and strpos(@p1, recstatus) > 0 and cshrid = @p2 and cyid = @p3 and busndt = @p4 and insgrpid <> @p5",
                OprID, Statuses, CshrID, CyID, BusnDt, Own))
        End Function

        ''' <summary>Confirm needs amounts, an account for each and, where the operation asks for them, counted denominations equal to each currency's amount.</summary>
        Private Sub FnAmountRules(ByVal Rows As DataTable)
            ' With no rows, only this message is added, and the loop below does nothing.
            If Rows.Rows.Count = 0 Then Messages.Add("Enter the amounts")
            For Each r As DataRow In Rows.Rows
                ' Each non-positive row adds the same message, so the reply can repeat it.
                If r("Amount") <= 0 Then Messages.Add("Every amount must be more than zero")
                ' Only a business activity checks each row's account. Opening and closure rows all
                ' carry the header account.
                If ScreenKind = "BA" AndAlso CLng(clsWELNONO.FnExecute("select count(*) from account where acctid = @p0", r("AcctID"))) = 0 Then
                    Messages.Add(FnCaption("AcctID") & " " & r("AcctID") & " does not exist")
                End If
            Next
            ' The denomination check is skipped only when IsDenmReq is "N". Any other value,
            ' including "", requires it, but only once every earlier check has passed.
            If FnFld("TBLCONTROL", "IsDenmReq") = "N" Or Messages.Count > 0 Then Exit Sub
            Dim Counts As DataTable = FnCounts()
            Dim Totals As New Dictionary(Of String, Decimal)
            For Each r As DataRow In Rows.Rows
                ' Sums the amounts per currency. For example, USD rows of 100 and 50.50 give a USD
                ' total of 150.50.
                Totals(r("CyID")) = If(Totals.ContainsKey(r("CyID")), Totals(r("CyID")), 0D) + CDec(r("Amount"))
            Next
            For Each CyID As String In Totals.Keys
                Dim Counted As Decimal = 0
                ' Single quotes in the currency are doubled so the DataTable.Select filter stays
                ' valid.
                For Each c As DataRow In Counts.Select("CyID = '" & CyID.Replace("'", "''") & "'")
                    ' Counted is each denomination times its count. For example, 3 × 50 plus 1 ×
                    ' 0.50 gives 150.50, which matches the total above.
                    Counted += CDec(c("Denom")) * CInt(c("Cnt"))
                Next
                ' The comparison is exact decimal equality. Currencies that were counted but have
                ' no amount rows are never compared.
                If Counted <> Totals(CyID) Then
                    Messages.Add("The counted notes and coins of " & CyID & " (" & Counted.ToString(CultureInfo.InvariantCulture) & ") do not total its amount (" & Totals(CyID).ToString(CultureInfo.InvariantCulture) & ")")
                End If
            Next
        End Sub

        ''' <summary>
        ''' The amount rows: the business-options rows of an opening or closure, the operations
        ''' grid of a business activity. Columns CyID, Option, AcctID, GLHead, Amount.
        ''' </summary>
        Private Function FnAmountRows() As DataTable
            Dim dt As New DataTable
            dt.Columns.Add("CyID") : dt.Columns.Add("Option") : dt.Columns.Add("AcctID") : dt.Columns.Add("GLHead")
            ' Only Amount is typed as Decimal, so FnAmountRules can compare and sum it without
            ' converting.
            dt.Columns.Add("Amount", GetType(Decimal))
            Dim ds As DataSet
            If ScreenKind = "BA" Then
                ds = FnXMLToDS(FnFld("TBLCONTROL", "OprtnDet_GrdXml"))
                If ds.Tables.Count = 0 Then Return dt
                For Each r As DataRow In ds.Tables(0).Rows
                    ' Grid rows marked "D" in GrdRecStatus are skipped, so they are neither
                    ' checked nor saved.
                    If FnCell(r, "GrdRecStatus") = "D" Then Continue For
                    ' An amount that does not parse becomes 0 through FnAmount. It is then refused
                    ' by the more-than-zero rule on confirm.
                    dt.Rows.Add(FnCell(r, "Cy"), FnCell(r, "OprtnID"), FnCell(r, "AcctID"), DBNull.Value, FnAmount(FnCell(r, "Amount")))
                Next
            Else
                ds = FnXMLToDS(FnFld("TBLCONTROL", "BOXML"))
                If ds.Tables.Count = 0 Then Return dt
                For Each r As DataRow In ds.Tables(0).Rows
                    ' Every business-options row takes the header's account.
                    dt.Rows.Add(FnCell(r, "CyID"), FnCell(r, "Option"), FnFld("CSH_tInstLdgrHdr", "AcctID"), DBNull.Value, FnAmount(FnCell(r, "TxnAmount")))
                Next
            End If
            Return dt
        End Function

        ''' <summary>The counted denominations: CyID, Denom, Cnt.</summary>
        Private Function FnCounts() As DataTable
            Dim dt As New DataTable
            dt.Columns.Add("CyID") : dt.Columns.Add("Denom", GetType(Decimal)) : dt.Columns.Add("Cnt", GetType(Integer))
            Dim ds As DataSet = FnXMLToDS(FnFld("TBLCONTROL", "CSHDenmDetl_DenomXml"))
            If ds.Tables.Count = 0 Then Return dt
            For Each r As DataRow In ds.Tables(0).Rows
                ' Val reads a leading number, so "12abc" gives 12 and text with no digits gives 0.
                Dim Cnt As Integer = CInt(Val(FnCell(r, "Cnt")))
                ' Rows with a count of zero are dropped, so blank count boxes neither fail the
                ' total check nor get stored.
                If Cnt <> 0 Then dt.Rows.Add(FnCell(r, "CyID"), FnAmount(FnCell(r, "Denom")), Cnt)
            Next
            Return dt
        End Function
#End Region

#Region "Records"
        Private Function FnRecord(ByVal Id As String) As DataRow
            ' The record must belong to this screen's kind. A business activity accepts operations
            ' whose menu is neither HM6 nor HM7, while an opening or closure accepts only
            ' operation OPN or CLS. A non-numeric id becomes 0.
            Dim dt As DataTable = clsWELNONO.FnGetDataSet("select h.* from csh_tinstldgrhdr h where h.insgrpid = @p0 and h.oprid in (select oprid from operation where (@p1 = 'BA' and mnuid not in ('HM6', 'HM7')) or oprid = @p1)", CInt(Val(Id)), ScreenKind).Tables(0)
            Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0))
        End Function

        ''' <summary>Loads a record of this screen into the dataset when its status is one of Statuses ("" any).</summary>
        Private Function FnLoad(ByVal Id As String, ByVal Statuses As String) As DataRow
            Dim dr As DataRow = FnRecord(Id)
            ' The status test uses InStr against Statuses. A missing record or the wrong status
            ' gives one message, worded by the requested statuses.
            If dr Is Nothing OrElse (Statuses <> "" AndAlso InStr(Statuses, dr("recstatus")) = 0) Then
                Messages.Add("No " & If(Statuses = "D", "draft ", If(Statuses = "U", "unauthorised ", If(Statuses = "AR", "authorised or rejected ", ""))) & "record " & Id)
                Return Nothing
            End If
            FnSet("CSH_tInstLdgrHdr", "InsGrpID", CDbl(dr("insgrpid")))
            For Each Col As String In New String() {"CshrID", "CyID", "AcctID", "OprID", "PrdID", "BrID", "CVType", "TokenNo"}
                ' Result columns are lower-case, hence Col.ToLower. DBNull values become "".
                FnSet("CSH_tInstLdgrHdr", Col, If(IsDBNull(dr(Col.ToLower)), "", dr(Col.ToLower)))
            Next
            ' Refreshes the account name and customer. It also overwrites PrdID with the account's
            ' own product.
            FnAccount()
            FnSet("CSH_tInstLdgrHdr", "BusnDt", Format(dr("busndt"), Global_asax.DateFormat))
            FnSet("TBLCONTROL", "ChkForIDH", If(IsDBNull(dr("chkforidh")), "", dr("chkforidh")))
            FnSet("TBLCONTROL", "BOXML", If(IsDBNull(dr("boxml")), "", dr("boxml")))
            FnSet("TBLCONTROL", "CSHDenmDetl_DenomXml", If(IsDBNull(dr("denomxml")), "", dr("denomxml")))
            FnSet("TBLCONTROL", "CSHDenmDetl_DenomDet", If(IsDBNull(dr("denomdet")), "", dr("denomdet")))
            FnSet("TBLCONTROL", "OprtnDet_GrdXml", If(IsDBNull(dr("oprtndet")), "", dr("oprtndet")))
            ' OprtnDetl and OprtnDet_GrdXml are both filled from the same oprtndet column.
            FnSet("TBLCONTROL", "OprtnDetl", If(IsDBNull(dr("oprtndet")), "", dr("oprtndet")))
            ' HdrCnt is the number of rows across all tables of the business-options XML.
            FnSet("TBLCONTROL", "HdrCnt", FnXMLToDS(FnFld("TBLCONTROL", "BOXML")).Tables.Cast(Of DataTable).Sum(Function(t) t.Rows.Count))
            FnSet("TBLCONTROLDEF", "HDU_PK_ID", CStr(dr("insgrpid")))
            ' This refreshes the branch and operation names but also overwrites BusnDt with the
            ' branch date. The next line must restore the record's own date afterwards.
            FnDefaults(False)
            FnSet("CSH_tInstLdgrHdr", "BusnDt", Format(dr("busndt"), Global_asax.DateFormat))
            ' This is the last step, so the status variables describe the loaded record.
            FnRecordStatus(dr)
            Return dr
        End Function

        Private Sub FnRecordStatus(ByVal dr As DataRow)
            If dr Is Nothing Then
                For Each Name As String In New String() {"evRecStatus", "evRecModifiedStatus", "evModifiedBy", "evModifiedDate"}
                    FnSetEnt(Name, "")
                Next
                Exit Sub
            End If
            FnSetEnt("evRecStatus", FnStatusName(dr("recstatus")))
            ' "Y" once the record has a modifier recorded, "N" while only its maker is recorded.
            FnSetEnt("evRecModifiedStatus", If(IsDBNull(dr("modifiedby")), "N", "Y"))
            ' The last actor is the checker if there is one, otherwise the modifier, otherwise the
            ' maker. The time on the next line follows the same order.
            Dim By As Object = If(Not IsDBNull(dr("checkerid")), dr("checkerid"), If(Not IsDBNull(dr("modifiedby")), dr("modifiedby"), dr("makerid")))
            Dim At As Object = If(Not IsDBNull(dr("checkerdt")), dr("checkerdt"), If(Not IsDBNull(dr("modifieddt")), dr("modifieddt"), dr("makerdt")))
            FnSetEnt("evModifiedBy", CStr(By))
            FnSetEnt("evModifiedDate", Format(At, Global_asax.DateFormat & " HH:mm"))
        End Sub

        Private Function FnStatusName(ByVal Status As String) As String
            Select Case Status
                Case "D" : Return "Draft"
                Case "U" : Return "Unauthorised"
                Case "A" : Return "Authorised"
                ' Every status other than D, U and A, including "R", is shown as Rejected.
                Case Else : Return "Rejected"
            End Select
        End Function
#End Region

#Region "Message"
        Private Sub FnRead(ByVal StrXML As String)
            ' All state from any previous call on this object is cleared before the new message is
            ' parsed.
            Messages.Clear()
            MessageType = "Validations"
            ColnEntVar = Nothing
            dsFlds = Nothing
            objXmlMsg.FuncGetXMLString(StrXML, ColnEntVar, dsFlds, StrErrMsg, ScrXmlSchema)
            ' A blank transaction id comes as 0 from the numeric text box.
            If Val(FnFld("CSH_tInstLdgrHdr", "InsGrpID")) = 0 Then FnSet("CSH_tInstLdgrHdr", "InsGrpID", DBNull.Value)
        End Sub

        Private Function FnReply() As String()
            Dim Body As New StringBuilder
            For Each m As String In Messages
                ' Each message is XML-escaped so its text cannot break the ERRMSG markup.
                Body.Append("<").Append(MessageType).Append(">").Append(System.Security.SecurityElement.Escape(m)).Append("</").Append(MessageType).Append(">")
            Next
            ' A reply with messages still returns "-1" when MessageType is "Process". FnSuccess is
            ' reached only after every validation has passed.
            Dim Status As String = If(MessageType = "Process" Or Messages.Count = 0, "-1", "1")
            Return New String() {Status, objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, "<ERRMSG>" & Body.ToString & "</ERRMSG>")}
        End Function

        Private Sub FnSuccess(ByVal Msg As String)
            ' Once set, every message of this reply is written as a Process element.
            MessageType = "Process"
            Messages.Add(Msg)
        End Sub

        Private Function FnEnt(ByVal Name As String) As String
            ' A new clsWELNONOGEN is created for every lookup, and it reads from the current
            ' ColnEntVar.
            Return (New WELNONOGEN.clsWELNONOGEN).FnRtnEntColValue(ColnEntVar, Name)
        End Function

        Private Sub FnSetEnt(ByVal Name As String, ByVal Value As String)
            For Each col As Collection In ColnEntVar
                ' Only variables that already exist are changed; an unknown name sets nothing.
                If col IsNot Nothing AndAlso CStr(col("NAME")) = Name Then
                    ' A Collection cannot overwrite an item in place, so INNERTEXT is removed and
                    ' then added again.
                    col.Remove("INNERTEXT")
                    col.Add(Value, "INNERTEXT")
                End If
            Next
        End Sub

        ''' <summary>A cell of row 0 as text; "" for DBNull or a column the screen does not have.</summary>
        Private Function FnFld(ByVal Table As String, ByVal Col As String) As String
            ' A table the screen lacks, or one with no row, reads as "".
            If Not dsFlds.Tables.Contains(Table) OrElse dsFlds.Tables(Table).Rows.Count = 0 Then Return ""
            Return FnCell(dsFlds.Tables(Table).Rows(0), Col)
        End Function

        Private Function FnCell(ByVal dr As DataRow, ByVal Col As String) As String
            If Not dr.Table.Columns.Contains(Col) OrElse IsDBNull(dr(Col)) Then Return ""
            ' Values are converted with the invariant culture and trimmed. A decimal 1.5 becomes
            ' "1.5", never "1,5".
            Return Trim(Convert.ToString(dr(Col), CultureInfo.InvariantCulture))
        End Function

        ''' <summary>Sets a cell of row 0 where the screen's dataset has that column.</summary>
        Private Sub FnSet(ByVal Table As String, ByVal Col As String, ByVal Value As Object)
            ' Writing to a column the screen does not have is ignored without error.
            If Not dsFlds.Tables.Contains(Table) OrElse Not dsFlds.Tables(Table).Columns.Contains(Col) Then Exit Sub
            ' Row 0 is created on demand, so the first write to an empty table succeeds.
            If dsFlds.Tables(Table).Rows.Count = 0 Then dsFlds.Tables(Table).Rows.Add(dsFlds.Tables(Table).NewRow)
            dsFlds.Tables(Table).Rows(0)(Col) = Value
        End Sub

        ''' <summary>False, with a Validations message naming the field by its caption, when the field is empty.</summary>
        Private Function FnMandatory(ByVal Table As String, ByVal Col As String) As Boolean
            If FnFld(Table, Col) <> "" Then Return True
            Messages.Add(FnCaption(Col) & " is mandatory")
            Return False
        End Function

        Private Function FnCaption(ByVal Name As String) As String
            If Not String.IsNullOrEmpty(ScrXmlCaption) Then
                Dim doc As New XmlDocument
                doc.LoadXml(ScrXmlCaption)
                ' The field name is placed inside quotes in the XPath, so the lookup matches
                ' PageCtlName exactly.
                Dim node As XmlNode = doc.SelectSingleNode("DETAIL/Table[PageCtlName='" & Name & "']/PageCtlCaption")
                If node IsNot Nothing Then Return node.InnerText
            End If
            Return Name
        End Function

        Private Function FnXMLToDS(ByVal StrXML As String) As DataSet
            ' Removes every exact "</NewDataSet>|<NewDataSet>" before conversion. For example,
            ' "<NewDataSet>A</NewDataSet>|<NewDataSet>B</NewDataSet>" becomes
            ' "<NewDataSet>AB</NewDataSet>".
            Return (New WELNONOFRW.FRW.TTDeveloper.StrManip).FnXMLToDS(Replace(StrXML, "</NewDataSet>|<NewDataSet>", ""))
        End Function

        Private Function FnAmount(ByVal Text As String) As Decimal
            Dim d As Decimal
            ' NumberStyles.Number accepts thousands separators, so "1,250.75" gives 1250.75. Text
            ' that fails to parse leaves d at 0.
            Decimal.TryParse(Text, NumberStyles.Number, CultureInfo.InvariantCulture, d)
            Return d
        End Function

        Private Function FnDate(ByVal Text As String) As Date
            Dim d As Date
            ' The screen's date format is tried first. Only when it fails does the invariant parse
            ' run, and that parse throws on empty or unreadable text.
            If Date.TryParseExact(Text, Global_asax.DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return Date.Parse(Text, CultureInfo.InvariantCulture)
        End Function
#End Region
    End Class

    ''' <summary>The business layer as the second business-activity screen names it.</summary>
    Public Class OM_CSHInstLdgr_can
        Inherits OM_CSHInstLdgr
    End Class

End Namespace
