Imports System.IO
Imports System.Xml

' The WELNONO framework the pages and services call: the message format between a page and
' its business layer, string and XML helpers, the audit trail and the error handling.

Namespace Global.WELNONOFRW.FRW.TTXMLMessage

    ''' <summary>
    ''' One message carries the entity variables, the screen's dataset and the ERRMSG element:
    ''' &lt;TTMSG&gt;&lt;ENTVAR NAME="evUsrId"&gt;value&lt;/ENTVAR&gt;…&lt;DETAIL&gt;…&lt;/DETAIL&gt;&lt;ERRMSG&gt;…&lt;/ERRMSG&gt;&lt;/TTMSG&gt;
    ''' </summary>
    Public Class clsXMLMessage

        ''' <summary>
        ''' Builds the message in a fixed order: one ENTVAR per non-null collection, then the
        ''' dataset inside DSFLDS, then the error element. Names and values are escaped, so NAME
        ''' "evUsrId" with INNERTEXT "a&lt;b" gives &lt;ENTVAR
        ''' NAME="evUsrId"&gt;a&amp;lt;b&lt;/ENTVAR&gt;. StrErrMsg is appended unescaped, so it must
        ''' already be a whole ERRMSG element for FuncGetXMLString to find it.
        ''' </summary>
        Public Function FuncSetXMLString(ByVal ColnEntVar() As Collection, ByVal dsFlds As DataSet, ByVal StrErrMsg As String) As String
            Dim sb As New StringBuilder("<TTMSG>")
            If ColnEntVar IsNot Nothing Then
                For Each col As Collection In ColnEntVar
                    If col Is Nothing Then Continue For
                    ' The Collection indexer throws when a collection lacks the "NAME" or
                    ' "INNERTEXT" key, so every entry must carry both.
                    sb.Append("<ENTVAR NAME=""").Append(Esc(CStr(col("NAME")))).Append(""">")
                    sb.Append(Esc(If(col("INNERTEXT") Is Nothing, "", col("INNERTEXT").ToString))).Append("</ENTVAR>")
                Next
            End If
            If dsFlds IsNot Nothing Then
                Using sw As New StringWriter
                    ' IgnoreSchema drops column types, so the reader gets them back only through
                    ' its StrSchema argument.
                    dsFlds.WriteXml(sw, XmlWriteMode.IgnoreSchema)
                    sb.Append("<DSFLDS>").Append(sw.ToString).Append("</DSFLDS>")
                End Using
            End If
            If String.IsNullOrEmpty(StrErrMsg) Then StrErrMsg = "<ERRMSG></ERRMSG>"
            sb.Append(StrErrMsg).Append("</TTMSG>")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Reads a message back. Existing entity collections and an existing dataset are refilled
        ''' in place, as the pages keep references to them in Session.
        ''' </summary>
        Public Sub FuncGetXMLString(ByVal StrXML As String, ByRef ColnEntVar() As Collection, ByRef dsFlds As DataSet, ByRef StrRtnErrMsg As String, Optional ByVal StrSchema As String = "")
            Dim doc As New XmlDocument
            doc.LoadXml(StrXML)
            Dim ents As XmlNodeList = doc.DocumentElement.SelectNodes("ENTVAR")
            ' With no collections passed in, the array gets one slot per ENTVAR element, and zero
            ' elements give an empty array.
            If ColnEntVar Is Nothing Then ReDim ColnEntVar(ents.Count - 1)
            Dim extra As New List(Of Collection)
            For Each ent As XmlElement In ents
                Dim name As String = ent.GetAttribute("NAME")
                Dim target As Collection = Nothing
                ' The first name that reaches a Nothing slot claims it, so a fresh array fills in
                ' message order. A repeated ENTVAR name finds its earlier slot and overwrites its
                ' value, which leaves a trailing slot as Nothing.
                For i As Integer = 0 To UBound(ColnEntVar)
                    If ColnEntVar(i) Is Nothing Then
                        ColnEntVar(i) = New Collection
                        ColnEntVar(i).Add(name, "NAME")
                        ColnEntVar(i).Add("", "INNERTEXT")
                    End If
                    If CStr(ColnEntVar(i)("NAME")) = name Then target = ColnEntVar(i) : Exit For
                Next
                ' Names that find no slot are appended after the loop, so the caller's existing
                ' Collection objects are kept and only the array grows.
                If target Is Nothing Then
                    target = New Collection
                    target.Add(name, "NAME")
                    target.Add("", "INNERTEXT")
                    extra.Add(target)
                End If
                ' A Collection value cannot be replaced by key, so it is removed and added again.
                target.Remove("INNERTEXT")
                target.Add(ent.InnerText, "INNERTEXT")
            Next
            If extra.Count > 0 Then
                Dim n As Integer = ColnEntVar.Length
                ReDim Preserve ColnEntVar(n + extra.Count - 1)
                extra.CopyTo(ColnEntVar, n)
            End If

            Dim dsNode As XmlNode = doc.DocumentElement.SelectSingleNode("DSFLDS")
            If dsFlds Is Nothing Then dsFlds = New DataSet
            ' Clear drops the rows but keeps the tables and columns, so the layout built by
            ' earlier calls survives.
            dsFlds.Clear()
            If Not String.IsNullOrEmpty(StrSchema) Then
                ' The schema's tables and columns, with its types, are added to what the dataset has.
                Dim dsSchema As New DataSet
                dsSchema.ReadXmlSchema(New StringReader(StrSchema))
                If dsFlds.Tables.Count = 0 Then dsFlds.DataSetName = dsSchema.DataSetName
                For Each dtSchema As DataTable In dsSchema.Tables
                    If Not dsFlds.Tables.Contains(dtSchema.TableName) Then dsFlds.Tables.Add(dtSchema.TableName)
                    Dim dt As DataTable = dsFlds.Tables(dtSchema.TableName)
                    For Each dc As DataColumn In dtSchema.Columns
                        If Not dt.Columns.Contains(dc.ColumnName) Then
                            dt.Columns.Add(dc.ColumnName, dc.DataType)
                        ElseIf dt.Columns(dc.ColumnName).DataType IsNot dc.DataType Then
                            Dim Ordinal As Integer = dt.Columns(dc.ColumnName).Ordinal
                            dt.Columns.Remove(dc.ColumnName)
                            dt.Columns.Add(dc.ColumnName, dc.DataType).SetOrdinal(Ordinal)
                        End If
                    Next
                Next
            End If
            ' The first child of DSFLDS is the root element that WriteXml produced, and each of
            ' its element children is one row named by its table. Missing tables and columns are
            ' added because ReadXml with IgnoreSchema skips data that has no matching column.
            If dsNode IsNot Nothing AndAlso dsNode.FirstChild IsNot Nothing Then
                ' Tables and columns the message holds and the dataset lacks are added as text.
                If dsFlds.Tables.Count = 0 Then dsFlds.DataSetName = dsNode.FirstChild.Name
                For Each tbl As XmlNode In dsNode.FirstChild.ChildNodes
                    If tbl.NodeType <> XmlNodeType.Element Then Continue For
                    If Not dsFlds.Tables.Contains(tbl.Name) Then dsFlds.Tables.Add(tbl.Name)
                    For Each col As XmlNode In tbl.ChildNodes
                        If col.NodeType = XmlNodeType.Element AndAlso Not dsFlds.Tables(tbl.Name).Columns.Contains(col.Name) Then
                            dsFlds.Tables(tbl.Name).Columns.Add(col.Name, GetType(String))
                        End If
                    Next
                Next
                dsFlds.ReadXml(New StringReader(dsNode.InnerXml), XmlReadMode.IgnoreSchema)
            End If

            Dim errNode As XmlNode = doc.DocumentElement.SelectSingleNode("ERRMSG")
            ' A missing ERRMSG yields the same empty element that FuncSetXMLString writes, so the
            ' result can be passed back unchanged.
            StrRtnErrMsg = If(errNode Is Nothing, "<ERRMSG></ERRMSG>", errNode.OuterXml)
        End Sub

        ''' <summary>
        ''' Replaces &lt;, &gt;, &amp;, " and ' with entities, so the result fits both attribute
        ''' values and element text.
        ''' </summary>
        Private Shared Function Esc(ByVal s As String) As String
            Return System.Security.SecurityElement.Escape(s)
        End Function
    End Class

End Namespace

Namespace Global.WELNONOFRW.FRW.TTDeveloper

    Public Class StrManip

        ''' <summary>Captions come from the pages' caption XML; no resource file overrides them.</summary>
        Public Function FNReadResource(ByVal StrKey As String, ByVal StrLang As String, ByVal StrKind As String) As String
            Return ""
        End Function

        Public Function FnXMLToDS(ByVal StrXML As String, Optional ByVal StrSchema As String = "") As DataSet
            Dim ds As New DataSet
            ' When the schema supplies tables, the data is read with IgnoreSchema and fills only
            ' those tables and columns. Otherwise the layout is inferred from the XML. An empty
            ' StrXML returns the dataset as the schema left it, which has no tables if there is no
            ' schema.
            If Not String.IsNullOrEmpty(StrSchema) Then ds.ReadXmlSchema(New StringReader(StrSchema))
            If Not String.IsNullOrEmpty(StrXML) Then
                ds.ReadXml(New StringReader(StrXML), If(ds.Tables.Count = 0, XmlReadMode.InferSchema, XmlReadMode.IgnoreSchema))
            End If
            Return ds
        End Function

        Public Function FnDSToXML(ByVal ds As DataSet) As String
            Using sw As New StringWriter
                ds.WriteXml(sw, XmlWriteMode.IgnoreSchema)
                Return sw.ToString
            End Using
        End Function

        ''' <summary>Each row an element named by its table, each non-null column an attribute.</summary>
        Public Function FnXMLInAttrFrmt(ByVal ds As DataSet) As String
            ' Dataset, table and column names are written as they stand, while values are escaped
            ' and formatted in the invariant culture. A row of table ITEM with A = 1.5 and B null
            ' gives <ITEM A="1.5" />. A dataset without rows gives only its opening and closing
            ' tags.
            Dim sb As New StringBuilder("<" & ds.DataSetName & ">")
            For Each dt As DataTable In ds.Tables
                For Each dr As DataRow In dt.Rows
                    ' Reading a column of a deleted row throws, so such rows are skipped.
                    If dr.RowState = DataRowState.Deleted Then Continue For
                    sb.Append("<").Append(dt.TableName)
                    For Each dc As DataColumn In dt.Columns
                        ' Null columns are omitted, so a missing attribute means null, while an
                        ' empty string still produces an attribute.
                        If Not IsDBNull(dr(dc)) Then
                            sb.Append(" ").Append(dc.ColumnName).Append("=""").Append(System.Security.SecurityElement.Escape(Convert.ToString(dr(dc), Globalization.CultureInfo.InvariantCulture))).Append("""")
                        End If
                    Next
                    sb.Append(" />")
                Next
            Next
            Return sb.Append("</").Append(ds.DataSetName).Append(">").ToString
        End Function
    End Class

End Namespace

Namespace Global.WELNONOFRW.FRW.TTAuditTrail

    Public Class DAL_AuditTrial
        Public Function FnCallFrmUIInsertAudit(ByVal UNQID As String, ByVal StrKind As String, ByVal UsrId As String, ByVal MnuId As String, ByVal StrDate As String, ByVal StrAction As String) As Boolean
            ' The six values are passed in the order of @p0 to @p5. The function returns True
            ' whenever this call returns, and any exception from the call reaches the caller.
            Global.WELNONO.DAL_WELNONO.clsWELNONO.FnExecute("insert into audittrail (unqid, kind, usrid, mnuid, evdatetime, action) values (@p0, @p1, @p2, @p3, @p4, @p5)", UNQID, StrKind, UsrId, MnuId, StrDate, StrAction)
            Return True
        End Function
    End Class

End Namespace

Namespace Global.WELNONOFRW.FRW.TTErrorHandler

    ''' <summary>Created by the pages; all its work is done by ExceptionManager and TTException.</summary>
    Public Class ErrorHandler
    End Class

    Public Class ExceptionManager
        Public Shared Sub Publish(ByVal ex As Exception)
            ' Format "s" puts the local time as yyyy-MM-ddTHH:mm:ss in front of the full exception
            ' text.
            Console.Error.WriteLine(Now.ToString("s") & " " & ex.ToString)
        End Sub
    End Class

    Public Class TTException
        Public Shared Function GetErrMsg(ByVal ErrNo As Integer, ByVal ErrDesc As String, ByVal StrLang As String, ByVal ex As Exception) As String
            ' ErrDesc takes precedence over the exception. For example, ErrNo 5 with an empty
            ' ErrDesc and the exception message "Timeout" gives "Error 5: Timeout".
            If ex IsNot Nothing AndAlso String.IsNullOrEmpty(ErrDesc) Then ErrDesc = ex.Message
            Return "Error " & ErrNo & ": " & ErrDesc
        End Function
    End Class

End Namespace
