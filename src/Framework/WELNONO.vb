Imports System.Configuration
Imports Npgsql

' The WELNONO framework's own data access, security, menu and general classes.

Namespace DAL_WELNONO

    ''' <summary>Database access for the framework and the business layer (PostgreSQL through Npgsql).</summary>
    Public Class clsWELNONO

        ''' <summary>
        ''' The connection is opened from the "WELNONO" connection string and handed back open. The
        ''' caller owns it and must dispose it, as FnGetDataSet and FnExecute do with Using.
        ''' </summary>
        Public Shared Function FnConnection() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("WELNONO").ConnectionString)
            con.Open()
            Return con
        End Function

        ''' <summary>Runs a query whose values are passed as @p0, @p1, …</summary>
        Public Shared Function FnGetDataSet(ByVal StrSql As String, ByVal ParamArray Values() As Object) As DataSet
            Dim ds As New DataSet
            ' The connection and the command are both disposed when the block ends, even if the
            ' fill throws.
            Using con As NpgsqlConnection = FnConnection(), cmd As NpgsqlCommand = FnCommand(con, StrSql, Values)
                Using da As New NpgsqlDataAdapter(cmd)
                    ' Fill adds a table for each result set, so a single select still gives
                    ' Tables(0) even when it returns no rows.
                    da.Fill(ds)
                End Using
            End Using
            Return ds
        End Function

        Public Shared Function FnExecute(ByVal StrSql As String, ByVal ParamArray Values() As Object) As Object
            Using con As NpgsqlConnection = FnConnection(), cmd As NpgsqlCommand = FnCommand(con, StrSql, Values)
                ' Returns the first column of the first row, or Nothing when the statement returns
                ' no rows.
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Shared Function FnCommand(ByVal con As NpgsqlConnection, ByVal StrSql As String, ByVal Values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(StrSql, con)
            ' Parameters are named by position: the first value becomes p0 for @p0, the second p1,
            ' and so on. A Nothing value is sent as SQL NULL through DBNull.
            For i As Integer = 0 To Values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(Values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' Finds the screen of a GetIt acronym the user's job role may open. Fills ColGetItVals with the
        ''' screen's ScreenId, ScrAcronym, ScrType, Mode and KeyFields and returns the screen's
        ''' address; an unknown acronym leaves ColGetItVals Nothing and returns "".
        ''' </summary>
        Public Function FnGetItCommonForAJAX(ByVal StrCode As String, ByVal ScreenID As String, ByVal UsrId As String, ByVal JobRole As String, ByRef ColGetItVals As Collection, ByVal StrSeparator As String) As String
            Dim col As Collection = (New Global.WELNONO.clsUIFunctions).FnGetItScreen(StrCode, JobRole, StrSeparator)
            If col Is Nothing Then
                ColGetItVals = Nothing
                Return ""
            End If
            ColGetItVals = col
            ' The link is the menu's address with the ACR, MID, SCR and MPT query values appended
            ' by FnGetItScreen.
            Return CStr(col("Link"))
        End Function
    End Class

End Namespace

Namespace SAM

    Public Class ClsSecurity
        ''' <summary>(0) "-1" when the job role has a right to the menu; else (0) "1" and (1) the ERRMSG to show.</summary>
        Public Function FuncisMnuValid(ByVal UNQID As String, ByVal UsrId As String, ByVal MnuId As String, ByVal StrDateTime As String, ByVal BrId As String, ByVal JobRole As String, ByVal StrErrMsg As String) As String()
            ' A row comes back only when the user's job role equals JobRole and that role has a
            ' menurights row for MnuId.
            Dim ds As DataSet = DAL_WELNONO.clsWELNONO.FnGetDataSet("select 1 from menurights r join users u on u.jobrole = r.jobrole where r.jobrole = @p0 and r.mnuid = @p1 and u.usrid = @p2", JobRole, MnuId, UsrId)
            ' On success the caller's StrErrMsg is returned unchanged as element (1).
            If ds.Tables(0).Rows.Count > 0 Then Return New String() {"-1", StrErrMsg}
            Return New String() {"1", "<ERRMSG><Validations>You have no right to open this menu (" & MnuId & ")</Validations></ERRMSG>"}
        End Function
    End Class

End Namespace

Namespace WELNONOGEN

    Public Class clsWELNONOGEN
        Public Function FnRtnEntColValue(ByVal ColnEntVar() As Collection, ByVal StrName As String) As String
            For Each col As Collection In ColnEntVar
                ' Entries that are Nothing are skipped. The first collection whose NAME equals
                ' StrName gives its INNERTEXT, and no match gives "".
                If col IsNot Nothing AndAlso CStr(col("NAME")) = StrName Then Return CStr(col("INNERTEXT"))
            Next
            Return ""
        End Function

        Public Sub ProcInsertAudit(ByVal StrTag As String, ByVal MnuId As String, ByVal UNQID As String, ByVal UsrId As String, ByVal StrSendToAudit As String)
            ' The event time is the server's local clock in the sortable "s" format,
            ' yyyy-MM-ddTHH:mm:ss.
            DAL_WELNONO.clsWELNONO.FnExecute("insert into audittrail (unqid, kind, usrid, mnuid, evdatetime, action, details) values (@p0, 'Service', @p1, @p2, @p3, @p4, @p5)", UNQID, UsrId, MnuId, Now.ToString("s"), StrTag, StrSendToAudit)
        End Sub
    End Class

End Namespace

''' <summary>Helpers the pages share: the GetIt delimiter and screen lookup.</summary>
Public Class clsUIFunctions

    Public Function FnGetDelimiter(ByVal StrPurpose As String) As String
        Return ","
    End Function

    ''' <summary>
    ''' Typed GetIt text is "ACRONYM" or "ACRONYM,key,key…". Nothing when no screen of the job
    ''' role has that acronym.
    ''' </summary>
    Public Function FnGetItScreen(ByVal StrText As String, ByVal JobRole As String, ByVal StrSeparator As String) As Collection
        ' For example, "ABC,12,7" with separator "," splits into ABC, 12 and 7. Only the trimmed
        ' first part is matched, without regard to case, against the menu acronyms.
        Dim parts() As String = Split(StrText, StrSeparator)
        Dim ds As DataSet = DAL_WELNONO.clsWELNONO.FnGetDataSet("select m.mnuid, m.scrid, m.menupath, m.link, m.scrtype, m.getitmode, m.acronym, r.accessrights from menu m join menurights r on r.mnuid = m.mnuid where upper(m.acronym) = upper(@p0) and r.jobrole = @p1", Trim(parts(0)), JobRole)
        ' When several menus match, only the first row is used.
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Dim dr As DataRow = ds.Tables(0).Rows(0)
        Dim col As New Collection
        Dim link As String = dr("link") & "?ACR=" & dr("accessrights") & "&MID=" & dr("mnuid") & "&SCR=" & dr("scrid") & "&MPT=" & dr("menupath")
        col.Add(-1, "HasValues")
        col.Add(CStr(dr("mnuid")), "MnuId")
        col.Add(CStr(dr("scrid")), "ScreenId")
        col.Add(CStr(dr("menupath")), "MenuPath")
        col.Add(CStr(dr("accessrights")), "AccessRights")
        col.Add(CStr(dr("acronym")), "ScrAcronym")
        col.Add(CStr(dr("scrtype")), "ScrType")
        col.Add(CStr(dr("getitmode")), "Mode")
        ' KeyFields rejoins everything after the acronym, "12,7" in the example above. Text with
        ' no separator gives "" here and a SplitLength of 1.
        col.Add(String.Join(StrSeparator, parts, 1, parts.Length - 1), "KeyFields")
        col.Add(parts.Length, "SplitLength")
        col.Add(link, "Link")
        Return col
    End Function

    Public Function FnGetItCommon(ByVal StrText As String, ByVal ScrId As String, ByVal UsrId As String, ByVal JobRole As String) As Collection
        Dim col As Collection = FnGetItScreen(StrText, JobRole, FnGetDelimiter("GetIt"))
        If col Is Nothing Then Return Nothing
        Dim ScrType As String = UCase(CStr(col("ScrType")))
        ' Screens of type EV or N that were typed with keys get a script opening the link in a new
        ' window as PageType. Every other case gets the bare link. Or evaluates both sides.
        If (ScrType = "EV" Or ScrType = "N") And col("SplitLength") > 1 Then
            col.Add("<script language='javascript'>window.open('" & col("Link") & "');</script>", "PageType")
        Else
            col.Add(col("Link"), "PageType")
        End If
        Return col
    End Function

    ''' <summary>The record ids of the screen waiting for authorisation.</summary>
    Public Function FnGetUnAuthorizedId(ByVal UNQID As String, ByVal ScrId As String, ByVal KeyFields As String) As String()
        ' Only headers with recstatus 'U' on menus of ScrId are returned, ordered by insgrpid. The
        ' array is empty when none wait.
        Dim ds As DataSet = DAL_WELNONO.clsWELNONO.FnGetDataSet("select h.insgrpid from csh_tinstldgrhdr h join menu m on m.mnuid = h.mnuid where m.scrid = @p0 and h.recstatus = 'U' order by 1", ScrId)
        Return (From dr As DataRow In ds.Tables(0).Rows Select CStr(dr(0))).ToArray
    End Function
End Class

''' <summary>The menus above a screen: its parent (Up) and the top menu (Close).</summary>
Public Class OM_MainPage

    Public Function FnGetUpMenuDetl(ByVal StrKey As String, ByVal MnuId As String, ByVal UsrId As String, ByVal JobRole As String) As DataSet
        ' A menu without a parent resolves to the menu with id HM0. FnMenuRow then adds the job
        ' role's access rights.
        Return FnMenuRow("select p.* from menu c join menu p on p.mnuid = coalesce(c.parentmnuid, 'HM0') where c.mnuid = @p0", MnuId, JobRole)
    End Function

    Public Function FnGetTopMenuDetl(ByVal StrKey As String, ByVal MnuId As String, ByVal UsrId As String, ByVal JobRole As String) As DataSet
        ' Every menu with no parent comes back, one row each.
        Return FnMenuRow("select p.* from menu p where p.parentmnuid is null", MnuId, JobRole)
    End Function

    Private Function FnMenuRow(ByVal StrMenuSql As String, ByVal MnuId As String, ByVal JobRole As String) As DataSet
        ' The menu query is wrapped as a subquery, so inside it @p0 is MnuId and @p1 is JobRole.
        ' The left join keeps menus the role has no rights to, with AccessRights "".
        Dim ds As DataSet = DAL_WELNONO.clsWELNONO.FnGetDataSet("select m.mnuid as ""MId"", m.scrid as ""ScrId"", m.menupath as ""MenuPath"", coalesce(r.accessrights, '') as ""AccessRights"", m.link as ""link"", m.mnutype as ""MnuType"" from (" & StrMenuSql & ") m left join menurights r on r.mnuid = m.mnuid and r.jobrole = @p1", MnuId, JobRole)
        ' Names the dataset MENU, which becomes the root element when the dataset is written as
        ' XML.
        ds.DataSetName = "MENU"
        Return ds
    End Function
End Class
