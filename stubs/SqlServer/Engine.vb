' Stands in for Microsoft SQL Server, for the tests and the example: runs each T-SQL batch that the
' TDS side receives on a SQLite database (Mono.Data.Sqlite over libsqlite3), statement by statement,
' and hands back SQL Server-shaped results.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class StatementResult
    Public IsQuery As Boolean                 ' True: has a result set (Columns/Rows), even with 0 rows
    Public Columns As New List(Of String)
    Public Rows As New List(Of Object())      ' values: DBNull, Long, Double, Decimal, String, Date, Byte()
    Public RowCount As Integer                ' rows affected (or rows returned for a query)
    Public Command As String = "OTHER"        ' SELECT, INSERT, UPDATE, DELETE or OTHER
End Class

Public Class EngineException
    Inherits Exception
    Public Results As List(Of StatementResult)
    Public Sub New(ByVal message As String, ByVal results As List(Of StatementResult))
        MyBase.New(message)
        Me.Results = results
    End Sub
End Class

Public Class Engine
    Private conn As SqliteConnection
    Private ReadOnly gate As New Object   ' one batch at a time, whichever connection sends it
    Private tr As TSql
    Private results As List(Of StatementResult)

    ' sysobjects / syscolumns over SQLite's own catalogue (ids are sqlite_master rowids), with the columns the library reads.
    Private Const SysViews As String =
        "CREATE TEMP VIEW sysobjects AS SELECT m.rowid AS id, m.name COLLATE TSQLCI AS name, " &
        "CASE m.type WHEN 'table' THEN 'U' ELSE 'V' END COLLATE TSQLCI AS type FROM main.sqlite_master m " &
        "WHERE m.type IN ('table','view') AND m.name NOT LIKE 'sqlite!_%' ESCAPE '!';" &
        "CREATE TEMP VIEW syscolumns AS SELECT m.rowid AS id, p.name COLLATE TSQLCI AS name, p.cid + 1 AS colorder " &
        "FROM main.sqlite_master m JOIN pragma_table_info(m.name, 'main') p " &
        "WHERE m.type IN ('table','view') AND m.name NOT LIKE 'sqlite!_%' ESCAPE '!'"

    ' One Engine a process: the program makes it once.
    Public Sub New(ByVal dbFile As String, ByVal schemaFile As String)
        For Each ty As Type In {GetType(TsqlFunction), GetType(CollCi), GetType(CollDt)}
            SqliteFunction.RegisterFunction(ty)
        Next
        Dim isNew As Boolean = Not File.Exists(dbFile)
        conn = New SqliteConnection("Data Source=" & dbFile & ";Version=3")
        conn.Open()
        Raw("PRAGMA synchronous=OFF")
        For Each v As String In SysViews.Split(";"c)
            Raw(v)
        Next
        If isNew AndAlso Not String.IsNullOrEmpty(schemaFile) AndAlso File.Exists(schemaFile) Then
            Try
                Run(File.ReadAllText(schemaFile), Nothing)
            Catch ex As Exception
                conn.Close()
                Try
                    File.Delete(dbFile)
                Catch
                End Try
                Throw New Exception("The schema script " & schemaFile & " failed: " & ex.Message, ex)
            End Try
        End If
    End Sub

    ' Runs one T-SQL batch; parameters: name with '@' -> value. One StatementResult per statement run.
    Public Function Run(ByVal batch As String, ByVal parameters As IDictionary(Of String, Object)) As List(Of StatementResult)
        ' Batches from every client connection run one after another on this single SQLite
        ' connection, so there are no concurrent sessions and no state kept per connection, unlike
        ' SQL Server.
        SyncLock gate
            results = New List(Of StatementResult)
            tr = New TSql
            If parameters IsNot Nothing Then
                For Each kv As KeyValuePair(Of String, Object) In parameters
                    tr.Vars(If(kv.Key.StartsWith("@"), kv.Key, "@" & kv.Key)) = kv.Value
                Next
            End If
            Try
                Raw("BEGIN")
            Catch
            End Try
            Try
                RunBatch(batch)
            Catch ex As Exception
                Commit()
                Throw New EngineException(ErrText(ex), results)
            End Try
            Commit()
            Return results
        End SyncLock
    End Function

    ' Parses and runs one batch; CREATE VIEW and ALTER VIEW must be the whole of theirs, as SQL Server compiles them.
    Private Sub RunBatch(ByVal batch As String)
        Dim stmts As List(Of Stmt) = TSql.ParseBatch(TSql.Nest(TSql.Lex(If(batch, ""))))
        Dim view As String = Nothing
        For Each s As Stmt In stmts
            view = If(view, ViewIn(s))
        Next
        If view IsNot Nothing AndAlso (stmts.Count > 1 OrElse stmts(0).Kind <> "SQL") Then Throw New Exception("'" & view & "' must be the first statement in a query batch.")
        For Each s As Stmt In stmts
            Exec(s)
        Next
    End Sub

    Private Shared Function ViewIn(ByVal s As Stmt) As String
        If s Is Nothing Then Return Nothing
        If s.Kind = "SQL" AndAlso s.Toks.Count > 1 AndAlso s.Toks(1).Isw("VIEW") AndAlso (s.Toks(0).Isw("CREATE") OrElse s.Toks(0).Isw("ALTER")) Then Return s.Toks(0).Text.ToUpperInvariant() & " VIEW"
        Dim r As String = If(ViewIn(s.Body), ViewIn(s.ElseBody))
        For Each c As Stmt In s.Children
            r = If(r, ViewIn(c))
        Next
        Return r
    End Function

    Private Sub Commit()
        Try
            Raw("COMMIT")
        Catch
        End Try
    End Sub

    ' SQLite's error text in SQL Server's words, where the library or a reader would notice.
    Private Shared Function ErrText(ByVal ex As Exception) As String
        Dim m As String = ex.Message
        If TypeOf ex Is SqliteException Then
            Dim nl As Integer = m.IndexOf(ChrW(10))
            If nl >= 0 Then m = m.Substring(nl + 1).Trim()
        End If
        Dim r As Match
        r = Regex.Match(m, "^no such table: (?:\w+\.)?(.+)$")
        If r.Success Then Return "Invalid object name '" & r.Groups(1).Value & "'."
        r = Regex.Match(m, "^no such column: (.+)$")
        If r.Success Then Return "Invalid column name '" & Regex.Replace(r.Groups(1).Value, "^.*\.", "") & "'."
        r = Regex.Match(m, "^(?:table|view|index) `?(.+?)`? already exists$")
        If r.Success Then Return "There is already an object named '" & r.Groups(1).Value & "' in the database."
        r = Regex.Match(m, "^(?:UNIQUE|PRIMARY KEY) constraint failed: (\w+)\.")
        ' UNIQUE failures are also reported as PRIMARY KEY violations, and the message names
        ' neither the constraint nor the duplicate value, unlike SQL Server's message, which gives
        ' both and says UNIQUE KEY for unique constraints.
        If r.Success Then Return "Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object 'dbo." & r.Groups(1).Value & "'."
        r = Regex.Match(m, "^NOT NULL constraint failed: (\w+)\.(.+)$")
        ' The database and schema names in this message are fixed, whatever file the engine was
        ' opened on, whereas SQL Server names the actual database and schema.
        If r.Success Then Return "Cannot insert the value NULL into column '" & r.Groups(2).Value & "', table 'HZstore.dbo." & r.Groups(1).Value & "'; column does not allow nulls. INSERT fails."
        If m.StartsWith("CHECK constraint failed") Then Return "The statement conflicted with the CHECK constraint (" & m.Substring(23).Trim(":"c, " "c) & ")."
        r = Regex.Match(m, "^near ""(.*)"": syntax error$")
        If r.Success Then Return "Incorrect syntax near '" & r.Groups(1).Value & "'."
        r = Regex.Match(m, "^ambiguous column name: (.+)$")
        If r.Success Then Return "Ambiguous column name '" & Regex.Replace(r.Groups(1).Value, "^.*\.", "") & "'."
        r = Regex.Match(m, "^no such function: (.+)$")
        If r.Success Then Return "'" & r.Groups(1).Value & "' is not a recognized built-in function name."
        Return m
    End Function

    Private Sub Exec(ByVal s As Stmt)
        If s Is Nothing Then Return
        Select Case s.Kind
            Case "IF"
                Dim v As Object = Scalar("SELECT CASE WHEN " & tr.TExpr(s.Toks, 0, s.Toks.Count) & " THEN 1 ELSE 0 END")
                Exec(If(CLng(v) = 1, s.Body, s.ElseBody))
            Case "BLOCK"
                For Each c As Stmt In s.Children
                    Exec(c)
                Next
            Case "SQL"
                ExecSql(s.Toks)
        End Select
    End Sub

    Private Sub ExecSql(ByVal t As List(Of Tok))
        Dim target As String = Nothing
        Select Case If(t(0).Kind = Tok.WORD, t(0).Text.ToUpperInvariant(), "")
            Case "SELECT"
                ExecSelect(t)
            Case "INSERT"
                ExecDml(tr.TInsert(t, target), "INSERT")
            Case "UPDATE"
                ExecDml(tr.TUpdate(t, target), "UPDATE")
            Case "DELETE"
                ExecDml(tr.TDelete(t, target), "DELETE")
            Case "CREATE"
                ExecCreate(t)
            Case "ALTER"
                If Not (t.Count > 1 AndAlso t(1).Isw("VIEW")) Then Throw New Exception("ALTER " & If(t.Count > 1, t(1).Text.ToUpperInvariant(), "") & " is not supported by the SQL Server stand-in (ALTER VIEW is).")
                ExecView(t, 2, True)
                results.Add(New StatementResult)
            Case "DROP"
                ExecDrop(t)
            Case "EXEC", "EXECUTE"
                ' Only the exec('...') form runs here; EXEC of a stored procedure always fails
                ' with this message, even where SQL Server would find and run the procedure.
                If t.Count <> 2 OrElse t(1).Kind <> Tok.PAREN Then Throw New Exception("Could not find stored procedure '" & If(t.Count > 1, t(1).Text, "") & "'.")
                ' exec('...'): the string runs as a batch of its own, with variables of its own
                Dim outer As TSql = tr
                Dim text As Object = Scalar("SELECT " & tr.TExpr(t(1).Items, 0, t(1).Items.Count))
                tr = New TSql
                Try
                    RunBatch(TVal.ToStr(text))
                Finally
                    tr = outer
                End Try
            Case Else
                ' A statement that starts with any word other than the ones handled above fails
                ' with this syntax error, even where SQL Server would accept it.
                Throw New Exception("Incorrect syntax near '" & t(0).Text & "'.")
        End Select
    End Sub

    Private Sub ExecDml(ByVal sql As String, ByVal cmd As String)
        TVal.RowCounter = 0
        Dim n As Integer = Raw(sql)
        If TVal.RowCounter > 0 Then n = TVal.RowCounter   ' rows that went through a partitioned view's triggers
        results.Add(New StatementResult With {.Command = cmd, .RowCount = n})
    End Sub

    Private Sub ExecSelect(ByVal t As List(Of Tok))
        Dim sel As SelInfo = tr.TSelect(t, True)
        If sel.Into IsNot Nothing Then
            sel = tr.TSelect(t, False)
            Dim nm As String = sel.Into
            If ObjectExists(nm) Then Throw New Exception("There is already an object named '" & nm & "' in the database.")
            ' the new table keeps the declared types of the selected columns, as SELECT INTO does
            Dim defs As New List(Of String)
            Using cmd As New SqliteCommand(sel.Sql, conn)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    For c As Integer = 0 To r.FieldCount - 1
                        Dim decl As String = ""
                        Try
                            decl = r.GetDataTypeName(c)
                        Catch
                        End Try
                        If Not decl.StartsWith("TSQL_") AndAlso decl <> "INTEGER" Then decl = ""
                        If decl = "INTEGER" Then decl = "TSQL_INT"
                        Dim coll As String = If(decl.StartsWith("TSQL_VARCHAR") OrElse decl.StartsWith("TSQL_GUID"), " COLLATE TSQLCI", If(decl.StartsWith("TSQL_DATETIME"), " COLLATE TSQLDT", ""))
                        defs.Add(TSql.QI(Regex.Replace(r.GetName(c), ":\d+$", "")) & " " & decl & coll)
                    Next
                End Using
            End Using
            ' A #name table is made in the SQLite temp schema of the one shared connection, so
            ' every client sees it and it lasts until it is dropped or the engine closes; SQL
            ' Server keeps a # table private to the session that made it.
            Raw("CREATE " & If(nm.StartsWith("#"), "TEMP ", "") & "TABLE " & TSql.QI(nm) & " (" & String.Join(", ", defs) & ")")
            Raw("INSERT INTO " & TSql.QI(nm) & " " & sel.Sql)
            Dim n As Integer = CInt(Scalar("SELECT count(*) FROM " & TSql.QI(nm)))
            results.Add(New StatementResult With {.Command = "INSERT", .RowCount = n})
            Return
        End If
        Dim res As StatementResult = RunQuery(sel.Sql, sel)
        results.Add(res)
        If sel.ComputeSql IsNot Nothing Then results.Add(RunQuery(sel.ComputeSql, Nothing, sel.ComputeNames))
    End Sub

    Private Function RunQuery(ByVal sql As String, ByVal sel As SelInfo, Optional ByVal names As List(Of String) = Nothing) As StatementResult
        Dim res As New StatementResult With {.IsQuery = True, .Command = "SELECT"}
        Dim n As Integer
        Using cmd As New SqliteCommand(sql, conn)
            Using r As SqliteDataReader = cmd.ExecuteReader()
                n = r.FieldCount
                Dim hints(n - 1) As String, decls(n - 1) As String
                For c As Integer = 0 To n - 1
                    Dim nm As String = r.GetName(c)
                    Dim k As Integer
                    hints(c) = ""
                    If sel IsNot Nothing AndAlso nm.StartsWith("__c") AndAlso Integer.TryParse(nm.Substring(3), k) AndAlso k < sel.Names.Count Then
                        nm = sel.Names(k)
                        hints(c) = sel.Hints(k)
                    Else
                        nm = Regex.Replace(nm, ":\d+$", "")
                    End If
                    If names IsNot Nothing AndAlso c < names.Count Then nm = names(c)
                    res.Columns.Add(nm)
                Next
                Dim first As Boolean = True
                While r.Read()
                    If first Then
                        For c As Integer = 0 To n - 1
                            Try
                                decls(c) = r.GetDataTypeName(c)
                            Catch
                                decls(c) = ""
                            End Try
                        Next
                        first = False
                    End If
                    Dim row(n - 1) As Object
                    For c As Integer = 0 To n - 1
                        Dim v As Object = DBNull.Value
                        Try
                            v = r.GetValue(c)
                        Catch   ' Mono.Data.Sqlite could not convert the value: take its text
                            If Not r.IsDBNull(c) Then v = r.GetString(c)
                        End Try
                        row(c) = TVal.OutValue(v, decls(c), hints(c))
                    Next
                    res.Rows.Add(row)
                End While
            End Using
        End Using
        TVal.Homogenize(res.Rows, n)
        res.RowCount = res.Rows.Count
        Return res
    End Function

    Private Sub ExecCreate(ByVal t As List(Of Tok))
        If t.Count < 3 Then Throw New Exception("Incorrect syntax near 'CREATE'.")
        If t(1).Isw("TABLE") Then
            Dim o As TableOut = tr.TCreateTable(t, 2)
            If Not o.Temp AndAlso ObjectExists(o.Name) Then Throw New Exception("There is already an object named '" & o.Name & "' in the database.")
            Raw(o.Sql)
            AddNormTriggers(o)
            If o.Seed <> 1 Then Raw("INSERT INTO " & If(o.Temp, "temp", "main") & ".sqlite_sequence(name, seq) VALUES(" & TSql.Q(o.Name) & ", " & (o.Seed - 1) & ")")
        ElseIf t(1).Isw("VIEW") Then
            ExecView(t, 2, False)
        Else
            ' CREATE of any object other than a table or a view, such as an index or a procedure,
            ' fails here with a syntax error, unlike SQL Server.
            Throw New Exception("Incorrect syntax near '" & t(1).Text & "'.")
        End If
        results.Add(New StatementResult)
    End Sub

    Private Function ObjectExists(ByVal name As String) As Boolean
        Return CLng(Scalar("SELECT count(*) FROM main.sqlite_master WHERE type IN ('table','view') AND name = " & TSql.Q(name) & " COLLATE NOCASE")) > 0
    End Function

    ' datetime columns keep 'yyyy-MM-dd HH:mm:ss' text whatever form the value came in; bit columns keep 0/1 ('True' -> 1);
    ' '' in an int, float or money column is 0, in a decimal or numeric column an error; text longer than its column, an error.
    Private Sub AddNormTriggers(ByVal o As TableOut)
        Dim cond As New List(Of String), sets As New List(Of String), cols As New List(Of String), empty As New List(Of String), tooLong As New List(Of String)
        For Each c As String In o.DateCols
            Dim q As String = TSql.QI(c)
            cond.Add("NEW." & q & " COLLATE BINARY IS NOT tsql('dt', NEW." & q & ")")
            sets.Add(q & " = tsql('dt', " & q & ")")
            cols.Add(q)
        Next
        For Each c As String In o.BitCols
            Dim q As String = TSql.QI(c)
            cond.Add("NEW." & q & " IS NOT " & BitExpr("NEW." & q))
            sets.Add(q & " = " & BitExpr(q))
            cols.Add(q)
        Next
        For Each c As String In o.NumCols.Concat(o.DecCols)
            Dim q As String = TSql.QI(c)
            Dim isEmpty As String = "(typeof(NEW." & q & ") = 'text' AND trim(NEW." & q & ") = '')"
            cond.Add(isEmpty)
            If o.DecCols.Contains(c) Then
                empty.Add(isEmpty)
            Else
                sets.Add(q & " = (CASE WHEN typeof(" & q & ") = 'text' AND trim(" & q & ") = '' THEN 0 ELSE " & q & " END)")
            End If
            cols.Add(q)
        Next
        For Each kv As KeyValuePair(Of String, TypeSp) In o.LenCols
            Dim q As String = TSql.QI(kv.Key)
            tooLong.Add(LenExpr("NEW." & q, kv.Value.Name) & " > " & kv.Value.P)
            cols.Add(q)
        Next
        cond.AddRange(tooLong)
        If cols.Count = 0 Then Return
        Dim body As String = " WHEN " & String.Join(" OR ", cond) & " BEGIN "
        If empty.Count > 0 Then body &= "SELECT RAISE(ABORT, 'Error converting data type varchar to numeric.') WHERE " & String.Join(" OR ", empty) & "; "
        If tooLong.Count > 0 Then body &= "SELECT RAISE(ABORT, 'String or binary data would be truncated.') WHERE " & String.Join(" OR ", tooLong) & "; "
        If sets.Count > 0 Then body &= "UPDATE " & TSql.QI(o.Name) & " SET " & String.Join(", ", sets) & " WHERE rowid = NEW.rowid; "
        body &= "END"
        Dim tmp As String = If(o.Temp, "TEMP ", "")
        Raw("CREATE " & tmp & "TRIGGER " & TSql.QI("tsqlnorm_i_" & o.Name) & " AFTER INSERT ON " & TSql.QI(o.Name) & body)
        Raw("CREATE " & tmp & "TRIGGER " & TSql.QI("tsqlnorm_u_" & o.Name) & " AFTER UPDATE OF " & String.Join(", ", cols) & " ON " & TSql.QI(o.Name) & body)
    End Sub

    Private Shared Function BitExpr(ByVal q As String) As String
        Return "(CASE WHEN " & q & " IS NULL THEN NULL WHEN lower(" & q & ") IN ('true','false') THEN (lower(" & q & ") = 'true') WHEN CAST(" & q & " AS REAL) <> 0 THEN 1 ELSE 0 END)"
    End Function

    ' Text length in SQLite's own functions, so that other SQLite clients can still write the file: characters for n-types,
    ' else bytes in the Chinese code page (two a character past ASCII): UTF-8 bytes less each three-byte character's lead byte.
    Private Shared Function LenExpr(ByVal q As String, ByVal typeName As String) As String
        Dim s As String = "rtrim(" & q & ", ' ')"
        If typeName.StartsWith("n") Then Return "length(" & s & ")"
        s = "CAST(" & s & " AS BLOB)"
        For b As Integer = &HE0 To &HEF
            s = "replace(" & s & ", X'" & b.ToString("X2") & "', '')"
        Next
        Return "length(CAST(" & s & " AS BLOB))"
    End Function

    ' DROP TABLE, of a table the batch made (SELECT ... INTO #t).
    Private Sub ExecDrop(ByVal t As List(Of Tok))
        ' Only DROP TABLE is taken; DROP VIEW and other DROP statements that SQL Server runs fail
        ' here with a syntax error.
        If t.Count < 3 OrElse Not t(1).Isw("TABLE") Then Throw New Exception("Incorrect syntax near 'DROP'.")
        Dim i As Integer = 2
        Dim name As String = TSql.StripName(TSql.ReadChain(t, i, t.Count))
        Dim exists As Boolean = CLng(Scalar("SELECT count(*) FROM " & If(name.StartsWith("#"), "temp.sqlite_temp_master", "main.sqlite_master") &
            " WHERE type = 'table' AND name = " & TSql.Q(name) & " COLLATE NOCASE")) > 0
        If Not exists Then Throw New Exception("Cannot drop the table '" & name & "', because it does not exist or you do not have permission.")
        Raw("DROP TABLE " & TSql.QI(name))
        results.Add(New StatementResult)
    End Sub

    ' CREATE VIEW / ALTER VIEW (drop and create); a union of yearly tables gets partitioned-view triggers.
    Private Sub ExecView(ByVal t As List(Of Tok), ByVal i As Integer, ByVal alter As Boolean)
        Dim name As String = TSql.StripName(TSql.ReadChain(t, i, t.Count))
        While i < t.Count AndAlso Not t(i).Isw("AS")
            i += 1
        End While
        If i >= t.Count Then Throw New Exception("Incorrect syntax near '" & name & "'.")
        Dim body As List(Of Tok) = t.GetRange(i + 1, t.Count - i - 1)
        Dim sql As String = tr.TSelect(body, False).Sql
        Dim isView As Boolean = CLng(Scalar("SELECT count(*) FROM main.sqlite_master WHERE type = 'view' AND name = " & TSql.Q(name) & " COLLATE NOCASE")) > 0
        If alter AndAlso Not isView Then Throw New Exception("Invalid object name '" & name & "'.")
        If Not alter AndAlso ObjectExists(name) Then Throw New Exception("There is already an object named '" & name & "' in the database.")
        Raw("SAVEPOINT tsqlview")   ' a view that does not compile leaves the old one in place
        Try
            If alter Then Raw("DROP VIEW " & TSql.QI(name))
            Raw("CREATE VIEW " & TSql.QI(name) & " AS " & sql)
            QueryRaw("SELECT * FROM " & TSql.QI(name) & " LIMIT 0")
            MakePartitioned(name, body)
            Raw("RELEASE tsqlview")
        Catch
            Raw("ROLLBACK TO tsqlview")
            Raw("RELEASE tsqlview")
            Throw
        End Try
    End Sub

    Private Sub MakePartitioned(ByVal view As String, ByVal body As List(Of Tok))
        Dim members As New List(Of String)
        Dim i As Integer = 0
        While i < body.Count
            If i + 3 >= body.Count OrElse Not (body(i).Isw("SELECT") AndAlso body(i + 1).IsOp("*") AndAlso body(i + 2).Isw("FROM")) Then Return
            Dim j As Integer = i + 3
            members.Add(TSql.StripName(TSql.ReadChain(body, j, body.Count)))
            If j < body.Count AndAlso body(j).Isw("AS") Then j += 1
            If j < body.Count AndAlso body(j).IsName Then j += 1   ' a member's alias ("from T u", as a cut " union all " leaves)
            If j >= body.Count Then Exit While
            If j + 2 < body.Count AndAlso body(j).Isw("UNION") AndAlso body(j + 1).Isw("ALL") Then i = j + 2 Else Return
        End While
        Dim vcols As List(Of Object()) = QueryRaw("PRAGMA table_info(" & TSql.QI(view) & ")")
        Dim mcols As New List(Of List(Of Object())), checks As New List(Of String())
        Dim pidx As Integer = -1
        For Each m As String In members
            Dim cols As List(Of Object()) = QueryRaw("PRAGMA table_info(" & TSql.QI(m) & ")")
            If cols.Count <> vcols.Count Then Return
            mcols.Add(cols)
            Dim sql As Object = Scalar("SELECT sql FROM main.sqlite_master WHERE type = 'table' AND name = " & TSql.Q(m) & " COLLATE NOCASE")
            Dim mt As Match = Regex.Match(If(TypeOf sql Is String, CStr(sql), ""), "CHECK \(+\s*`((?:[^`]|``)+)`\s*=\s*'((?:[^']|'')*)'\s*\)")
            If mt.Success Then
                Dim cn As String = mt.Groups(1).Value.Replace("``", "`")
                Dim k As Integer = cols.FindIndex(Function(c) String.Equals(CStr(c(1)), cn, StringComparison.OrdinalIgnoreCase))
                If k < 0 OrElse (pidx >= 0 AndAlso k <> pidx) Then Return
                pidx = k
                checks.Add(New String() {cn, mt.Groups(2).Value.Replace("''", "'")})
            Else
                If members.Count > 1 Then Return
                checks.Add(Nothing)
            End If
        Next
        Dim vq As New List(Of String)
        For Each c As Object() In vcols
            vq.Add(TSql.QI(CStr(c(1))))
        Next
        Dim ins As New StringBuilder("SELECT tsql('rowcount'); ")
        Dim upd As New StringBuilder("SELECT tsql('rowcount'); ")
        Dim del As New StringBuilder("SELECT tsql('rowcount'); ")
        Dim anyOf As New List(Of String)
        For m As Integer = 0 To members.Count - 1
            Dim mq As New List(Of String), newv As New List(Of String), sets As New List(Of String), keys As New List(Of String), allk As New List(Of String)
            For k As Integer = 0 To vcols.Count - 1
                Dim c As String = TSql.QI(CStr(mcols(m)(k)(1)))
                mq.Add(c)
                newv.Add("NEW." & vq(k))
                sets.Add(c & " = NEW." & vq(k))
                allk.Add(c & " IS OLD." & vq(k))
                If CLng(mcols(m)(k)(5)) > 0 Then keys.Add(c & " IS OLD." & vq(k))
            Next
            If keys.Count = 0 Then keys = allk
            Dim newCond As String = "", oldCond As String = ""
            If checks(m) IsNot Nothing Then
                newCond = " WHERE NEW." & vq(pidx) & " = " & TSql.Q(checks(m)(1))
                oldCond = "OLD." & vq(pidx) & " = " & TSql.Q(checks(m)(1)) & " AND "
                anyOf.Add("NEW." & vq(pidx) & " = " & TSql.Q(checks(m)(1)))
            End If
            Dim mn As String = TSql.QI(members(m))
            ins.Append("INSERT INTO " & mn & " (" & String.Join(", ", mq) & ") SELECT " & String.Join(", ", newv) & newCond & "; ")
            upd.Append("UPDATE " & mn & " SET " & String.Join(", ", sets) & " WHERE " & oldCond & String.Join(" AND ", keys) & "; ")
            del.Append("DELETE FROM " & mn & " WHERE " & oldCond & String.Join(" AND ", keys) & "; ")
        Next
        If anyOf.Count > 0 Then
            Dim raise As String = "SELECT RAISE(ABORT, 'The attempted insert or update of the partitioned view failed because the value of the partitioning column does not belong to any of the partitions.') WHERE NOT coalesce(" & String.Join(" OR ", anyOf) & ", 0); "
            ins.Insert(0, raise)
        End If
        Dim vn As String = TSql.QI(view)
        Raw("CREATE TRIGGER " & TSql.QI("tsqlpv_i_" & view) & " INSTEAD OF INSERT ON " & vn & " BEGIN " & ins.ToString() & "END")
        Raw("CREATE TRIGGER " & TSql.QI("tsqlpv_u_" & view) & " INSTEAD OF UPDATE ON " & vn & " BEGIN " & upd.ToString() & "END")
        Raw("CREATE TRIGGER " & TSql.QI("tsqlpv_d_" & view) & " INSTEAD OF DELETE ON " & vn & " BEGIN " & del.ToString() & "END")
    End Sub

    Private Function Raw(ByVal sql As String) As Integer
        Using cmd As New SqliteCommand(sql, conn)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Private Function Scalar(ByVal sql As String) As Object
        Using cmd As New SqliteCommand(sql, conn)
            Dim v As Object = cmd.ExecuteScalar()
            Return If(v Is Nothing, DBNull.Value, v)
        End Using
    End Function

    Private Function QueryRaw(ByVal sql As String) As List(Of Object())
        Dim l As New List(Of Object())
        Using cmd As New SqliteCommand(sql, conn)
            Using r As SqliteDataReader = cmd.ExecuteReader()
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    r.GetValues(row)
                    l.Add(row)
                End While
            End Using
        End Using
        Return l
    End Function
End Class
