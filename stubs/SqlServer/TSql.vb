' Stands in for Microsoft SQL Server, for the tests and the example: reads a T-SQL batch (tokens,
' statements, IF/BEGIN/END) and rewrites each statement into SQLite's SQL with SQL Server's meaning.
Imports System.Globalization

Public Class Tok
    Public Const WORD As Integer = 1, QID As Integer = 2, STR As Integer = 3, NUM As Integer = 4
    Public Const VAR As Integer = 5, OP As Integer = 6, PAREN As Integer = 7, CASEG As Integer = 8
    Public Kind As Integer
    Public Text As String
    Public Items As List(Of Tok)   ' PAREN: what is inside the parentheses; CASEG: what lies between CASE and END

    Public Sub New(ByVal k As Integer, ByVal t As String)
        Kind = k
        Text = t
    End Sub
    Public Function Isw(ByVal w As String) As Boolean
        Return Kind = WORD AndAlso String.Equals(Text, w, StringComparison.OrdinalIgnoreCase)
    End Function
    Public Function IsOp(ByVal o As String) As Boolean
        Return Kind = OP AndAlso Text = o
    End Function
    ' An identifier: [quoted], #temp, or a word that is not a keyword.
    Public ReadOnly Property IsName() As Boolean
        Get
            Return Kind = QID OrElse (Kind = WORD AndAlso Not TSql.Reserved.Contains(Text))
        End Get
    End Property
End Class

Public Class Stmt
    Public Kind As String          ' IF, BLOCK, SQL
    Public Toks As New List(Of Tok) ' SQL: the statement; IF: the condition
    Public Body As Stmt, ElseBody As Stmt
    Public Children As New List(Of Stmt)
End Class

Public Class SelInfo
    Public Sql As String
    Public Names As New List(Of String)     ' per select item of the outer query: the name SQL Server gives it
    Public Hints As New List(Of String)     ' per select item: dt, dec:N, float, int, str or ""
    Public IsStar As New List(Of Boolean)
    Public Into As String                   ' SELECT ... INTO target
    Public ComputeSql As String             ' COMPUTE sum(...): the query for the extra result set
    Public ComputeNames As New List(Of String)
End Class

Public Class TypeSp
    Public Name As String = ""
    Public P As Integer = -1, S As Integer = -1
End Class

Public Class TableOut
    Public Name As String, Sql As String, Temp As Boolean
    Public Seed As Long = 1
    Public DateCols As New List(Of String), BitCols As New List(Of String), NumCols As New List(Of String), DecCols As New List(Of String)
    Public LenCols As New Dictionary(Of String, TypeSp)   ' text columns of a set length
End Class

Public Class TSql
    Public Shared ReadOnly Reserved As New HashSet(Of String)(("SELECT FROM WHERE GROUP BY ORDER HAVING AND OR NOT IN IS NULL LIKE " &
        "BETWEEN AS ON JOIN INNER LEFT RIGHT OUTER FULL CROSS UNION ALL DISTINCT TOP CASE WHEN THEN ELSE END EXISTS INTO " &
        "VALUES SET INSERT UPDATE DELETE CREATE ALTER DROP TABLE VIEW IF BEGIN DESC ASC COMPUTE ESCAPE WITH DECLARE " &
        "EXCEPT INTERSECT COLLATE PERCENT OPTION FOR OVER").Split(" "c), StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly DbNames As New HashSet(Of String)({"", "dbo", "HZstore", "HZHRM", "master", "tempdb"}, StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly StmtWords As New HashSet(Of String)("END ELSE IF BEGIN EXEC EXECUTE INSERT DELETE CREATE ALTER DROP UPDATE SELECT".Split(" "c), StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly ClauseWords As New HashSet(Of String)({"INTO", "FROM", "WHERE", "GROUP", "HAVING", "ORDER", "OPTION", "COMPUTE", "FOR"}, StringComparer.OrdinalIgnoreCase)
    Public Const GetDateSql As String = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)   ' the parameters of sp_executesql

#Region "tokens and statements"
    Public Shared Function Lex(ByVal s As String) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim i As Integer = 0, n As Integer = s.Length
        While i < n
            Dim c As Char = s(i)
            Dim c2 As Char = If(i + 1 < n, s(i + 1), ChrW(0))
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso c2 = "-"c Then
                Dim j As Integer = s.IndexOf(ChrW(10), i)
                i = If(j < 0, n, j + 1)
            ElseIf c = "/"c AndAlso c2 = "*"c Then
                Dim depth As Integer = 0
                Do
                    If i >= n Then Throw New Exception("Missing end comment mark '*/'.")
                    If s(i) = "/"c AndAlso i + 1 < n AndAlso s(i + 1) = "*"c Then
                        depth += 1
                        i += 2
                    ElseIf s(i) = "*"c AndAlso i + 1 < n AndAlso s(i + 1) = "/"c Then
                        depth -= 1
                        i += 2
                        If depth = 0 Then Exit Do
                    Else
                        i += 1
                    End If
                Loop
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso c2 = "'"c) Then
                If c <> "'"c Then i += 1
                r.Add(New Tok(Tok.STR, ReadQuoted(s, i, "'"c)))
            ElseIf c = "["c Then
                r.Add(New Tok(Tok.QID, ReadQuoted(s, i, "]"c)))
            ElseIf c = """"c Then
                r.Add(New Tok(Tok.QID, ReadQuoted(s, i, """"c)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(c2)) Then
                Dim j As Integer = i
                If c = "0"c AndAlso (c2 = "x"c OrElse c2 = "X"c) Then
                    j += 2
                    While j < n AndAlso Uri.IsHexDigit(s(j))
                        j += 1
                    End While
                Else
                    While j < n AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c)
                        j += 1
                    End While
                    If j + 1 < n AndAlso (s(j) = "e"c OrElse s(j) = "E"c) AndAlso (Char.IsDigit(s(j + 1)) OrElse s(j + 1) = "-"c OrElse s(j + 1) = "+"c) Then
                        j += 2
                        While j < n AndAlso Char.IsDigit(s(j))
                            j += 1
                        End While
                    End If
                End If
                r.Add(New Tok(Tok.NUM, s.Substring(i, j - i)))
                i = j
            ElseIf c = "@"c OrElse c = "#"c OrElse Char.IsLetter(c) OrElse c = "_"c Then
                Dim j As Integer = i + 1
                While j < n AndAlso (Char.IsLetterOrDigit(s(j)) OrElse "_$#@".IndexOf(s(j)) >= 0)
                    j += 1
                End While
                Dim w As String = s.Substring(i, j - i)
                r.Add(New Tok(If(c = "@"c, Tok.VAR, If(c = "#"c, Tok.QID, Tok.WORD)), w))
                i = j
            ElseIf i + 1 < n AndAlso Array.IndexOf({"<>", "!=", ">=", "<=", "!<", "!>"}, s.Substring(i, 2)) >= 0 Then
                r.Add(New Tok(Tok.OP, s.Substring(i, 2)))
                i += 2
            ElseIf "=<>+-*/%(),.;~&|^:".IndexOf(c) >= 0 Then
                r.Add(New Tok(Tok.OP, c.ToString()))
                i += 1
            Else
                Throw New Exception("Incorrect syntax near '" & c & "'.")
            End If
        End While
        Return r
    End Function

    Private Shared Function ReadQuoted(ByVal s As String, ByRef i As Integer, ByVal close As Char) As String
        Dim sb As New StringBuilder
        i += 1
        Do
            If i >= s.Length Then Throw New Exception("Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
            If s(i) = close Then
                If i + 1 < s.Length AndAlso s(i + 1) = close Then
                    sb.Append(close)
                    i += 2
                Else
                    i += 1
                    Exit Do
                End If
            Else
                sb.Append(s(i))
                i += 1
            End If
        Loop
        Return sb.ToString()
    End Function

    ' Groups parentheses and CASE ... END into single tokens.
    Public Shared Function Nest(ByVal flat As List(Of Tok)) As List(Of Tok)
        Dim root As New List(Of Tok)
        Dim stack As New Stack(Of Tok)
        Dim cur As List(Of Tok) = root
        For Each t As Tok In flat
            If t.IsOp("(") OrElse t.Isw("CASE") Then
                Dim g As New Tok(If(t.Kind = Tok.OP, Tok.PAREN, Tok.CASEG), t.Text)
                g.Items = New List(Of Tok)
                cur.Add(g)
                stack.Push(g)
                cur = g.Items
            ElseIf t.IsOp(")") OrElse (t.Isw("END") AndAlso stack.Count > 0 AndAlso stack.Peek().Kind = Tok.CASEG) Then
                If stack.Count = 0 OrElse (t.Kind = Tok.OP AndAlso stack.Peek().Kind <> Tok.PAREN) Then Throw New Exception("Incorrect syntax near ')'.")
                stack.Pop()
                cur = If(stack.Count = 0, root, stack.Peek().Items)
            Else
                cur.Add(t)
            End If
        Next
        If stack.Count > 0 Then Throw New Exception(If(stack.Peek().Kind = Tok.PAREN, "Incorrect syntax near ')'.", "Incorrect syntax near the keyword 'CASE'."))
        Return root
    End Function

    Public Shared Function ParseBatch(ByVal t As List(Of Tok)) As List(Of Stmt)
        Dim r As New List(Of Stmt)
        Dim i As Integer = 0
        While i < t.Count
            Dim s As Stmt = ParseStmt(t, i)
            If s IsNot Nothing Then r.Add(s)
        End While
        Return r
    End Function

    Private Shared Sub SkipSemis(ByVal t As List(Of Tok), ByRef i As Integer)
        While i < t.Count AndAlso t(i).IsOp(";")
            i += 1
        End While
    End Sub

    Private Shared Function ParseStmt(ByVal t As List(Of Tok), ByRef i As Integer) As Stmt
        SkipSemis(t, i)
        If i >= t.Count Then Return Nothing
        Dim x As Tok = t(i)
        If x.Isw("IF") Then
            Dim st As New Stmt With {.Kind = "IF"}
            i += 1
            While i < t.Count AndAlso Not (t(i).Kind = Tok.WORD AndAlso StmtWords.Contains(t(i).Text))
                st.Toks.Add(t(i))
                i += 1
            End While
            If st.Toks.Count = 0 Then Throw New Exception("Incorrect syntax near the keyword 'IF'.")
            st.Body = ParseStmt(t, i)
            Dim j As Integer = i
            SkipSemis(t, j)
            If j < t.Count AndAlso t(j).Isw("ELSE") Then
                i = j + 1
                st.ElseBody = ParseStmt(t, i)
            End If
            Return st
        ElseIf x.Isw("BEGIN") Then
            Dim b As New Stmt With {.Kind = "BLOCK"}
            i += 1
            Do
                SkipSemis(t, i)
                If i >= t.Count Then Throw New Exception("Incorrect syntax near 'BEGIN': END is missing.")
                If t(i).Isw("END") Then
                    i += 1
                    Exit Do
                End If
                Dim c As Stmt = ParseStmt(t, i)
                If c IsNot Nothing Then b.Children.Add(c)
            Loop
            Return b
        ElseIf x.Isw("END") OrElse x.Isw("ELSE") Then
            Throw New Exception("Incorrect syntax near the keyword '" & x.Text.ToUpperInvariant() & "'.")
        End If
        Dim st2 As New Stmt With {.Kind = "SQL"}
        st2.Toks.Add(x)
        i += 1
        Dim k As String = x.Text.ToUpperInvariant()
        Dim seenBody As Boolean = False
        While i < t.Count
            Dim y As Tok = t(i)
            If y.IsOp(";") Then Exit While
            If y.Kind = Tok.WORD AndAlso StmtWords.Contains(y.Text) Then
                Dim prev As Tok = st2.Toks(st2.Toks.Count - 1)
                Dim w As String = y.Text.ToUpperInvariant()
                Dim cont As Boolean = False
                If w = "SELECT" Then
                    cont = prev.Isw("UNION") OrElse prev.Isw("ALL") OrElse prev.Isw("EXCEPT") OrElse prev.Isw("INTERSECT") OrElse
                        (k = "INSERT" AndAlso Not seenBody) OrElse ((k = "CREATE" OrElse k = "ALTER") AndAlso prev.Isw("AS"))
                    seenBody = seenBody OrElse k = "INSERT"
                End If
                If Not cont Then Exit While
            End If
            If y.Isw("VALUES") Then seenBody = True
            st2.Toks.Add(y)
            i += 1
        End While
        Return st2
    End Function
#End Region

#Region "helpers"
    Public Shared Function QI(ByVal name As String) As String
        Return "`" & name.Replace("`", "``") & "`"
    End Function

    Public Shared Function Q(ByVal s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Public Shared Function Lit(ByVal v As Object) As String
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return "NULL"
        If TypeOf v Is String OrElse TypeOf v Is Char Then Return Q(v.ToString())
        If TypeOf v Is Date Then Return Q(TVal.FmtDate(v))
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is Byte() Then Return "X'" & BitConverter.ToString(CType(v, Byte())).Replace("-", "") & "'"
        If TypeOf v Is Decimal Then Return Q(CDec(v).ToString(Inv))
        If TypeOf v Is Double OrElse TypeOf v Is Single Then
            Dim d As Double = CDbl(v)
            If Double.IsNaN(d) OrElse Double.IsInfinity(d) Then Return "NULL"
            Return d.ToString("R", Inv)
        End If
        If TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is SByte OrElse
            TypeOf v Is UInteger OrElse TypeOf v Is ULong OrElse TypeOf v Is UShort Then Return Convert.ToString(v, Inv)
        Return Q(Convert.ToString(v, Inv))
    End Function

    ' [start, end) ranges of t(a..b) split at top-level sep.
    Public Shared Function SplitTop(ByVal t As List(Of Tok), ByVal a As Integer, ByVal b As Integer, ByVal sep As String) As List(Of Integer())
        Dim r As New List(Of Integer())
        If b <= a Then Return r
        Dim s As Integer = a
        For i As Integer = a To b - 1
            If t(i).IsOp(sep) Then
                r.Add(New Integer() {s, i})
                s = i + 1
            End If
        Next
        r.Add(New Integer() {s, b})
        Return r
    End Function

    Public Shared Function FindTop(ByVal t As List(Of Tok), ByVal a As Integer, ByVal b As Integer, ByVal w As String) As Integer
        For i As Integer = a To b - 1
            If t(i).Isw(w) Then Return i
        Next
        Return -1
    End Function

    ' Reads a dotted name (a.b.c, a..b, a.*) at i.
    Public Shared Function ReadChain(ByVal t As List(Of Tok), ByRef i As Integer, ByVal b As Integer) As List(Of String)
        Dim p As New List(Of String)
        If i >= b OrElse Not (t(i).Kind = Tok.WORD OrElse t(i).Kind = Tok.QID) Then
            Throw New Exception("Incorrect syntax near '" & If(i < b, t(i).Text, "the end of the statement") & "'.")
        End If
        p.Add(t(i).Text)
        i += 1
        While i + 1 < b AndAlso t(i).IsOp(".")
            Dim nx As Tok = t(i + 1)
            If nx.Kind = Tok.WORD OrElse nx.Kind = Tok.QID Then
                p.Add(nx.Text)
                i += 2
            ElseIf nx.IsOp("*") Then
                p.Add("*")
                i += 2
                Exit While
            ElseIf nx.IsOp(".") Then
                p.Add("")
                i += 1
            Else
                Exit While
            End If
        End While
        Return p
    End Function

    ' [HZstore].[dbo].[X], HZHRM.dbo.X, dbo.X -> X
    Public Shared Function StripName(ByVal p As List(Of String)) As String
        ' Database and schema parts are dropped here, so dbo.X and X under any other schema name
        ' the same table, whereas SQL Server keeps tables in different schemas apart.
        Return p(p.Count - 1)
    End Function

    Private Shared Function ChainSql(ByVal p As List(Of String)) As String
        Dim l As New List(Of String)(p)
        While l.Count > 1 AndAlso DbNames.Contains(l(0))
            l.RemoveAt(0)
        End While
        Dim o As New List(Of String)
        For Each s As String In l
            o.Add(If(s = "*", "*", QI(s)))
        Next
        Return String.Join(".", o)
    End Function

    Public Shared Function TypeSpec(ByVal t As List(Of Tok), ByVal a As Integer, ByVal b As Integer) As TypeSp
        Dim ts As New TypeSp
        If a >= b Then Return ts
        ts.Name = t(a).Text.ToLowerInvariant()
        If a + 1 < b AndAlso t(a + 1).Kind = Tok.PAREN Then
            Dim g As List(Of Tok) = t(a + 1).Items
            Dim ar As List(Of Integer()) = SplitTop(g, 0, g.Count, ",")
            If ar.Count > 0 AndAlso ar(0)(1) > ar(0)(0) Then
                If g(ar(0)(0)).Isw("max") Then ts.P = 0 Else Integer.TryParse(g(ar(0)(0)).Text, ts.P)
            End If
            If ar.Count > 1 AndAlso ar(1)(1) > ar(1)(0) Then Integer.TryParse(g(ar(1)(0)).Text, ts.S)
            If ar.Count > 1 AndAlso (ts.Name = "float" OrElse ts.Name = "real") Then Throw New Exception("Incorrect syntax near ','.")
        End If
        Return ts
    End Function

    Private Shared Function SpecHint(ByVal ts As TypeSp) As String
        Select Case ts.Name
            Case "decimal", "numeric", "dec"
                Return "dec:" & Math.Max(ts.S, 0)
            Case "money", "smallmoney"
                Return "dec:4"
            Case "float", "real"
                Return "float"
            Case "int", "bigint", "smallint", "tinyint", "bit"
                Return "int"
            Case "datetime", "smalldatetime", "date", "datetime2"
                Return "dt"
            Case "varchar", "nvarchar", "char", "nchar", "text", "ntext", "sysname"
                Return "str"
        End Select
        Return ""
    End Function

    ' The SQL Server type of an expression, as far as the client's value type needs it.
    Public Function TypeHint(ByVal t As List(Of Tok), ByVal a As Integer, ByVal b As Integer) As String
        If b - a = 1 Then
            Dim x As Tok = t(a)
            If x.Kind = Tok.NUM Then
                If x.Text.IndexOfAny("eE".ToCharArray()) >= 0 AndAlso Not x.Text.StartsWith("0x") Then Return "float"
                Dim dot As Integer = x.Text.IndexOf("."c)
                Return If(dot < 0, "int", "dec:" & (x.Text.Length - dot - 1))
            End If
            If x.Kind = Tok.STR Then Return "str"
            If x.Kind = Tok.VAR AndAlso Vars.ContainsKey(x.Text) Then
                Dim v As Object = Vars(x.Text)
                If TypeOf v Is Date Then Return "dt"
                If TypeOf v Is Decimal Then Return "dec:" & ((Decimal.GetBits(CDec(v))(3) >> 16) And 255)
                If TypeOf v Is Double OrElse TypeOf v Is Single Then Return "float"
                Return ""
            End If
            If x.Kind = Tok.PAREN Then Return TypeHint(x.Items, 0, x.Items.Count)
            Return ""
        End If
        If b - a = 2 AndAlso t(a).Kind = Tok.WORD AndAlso t(a + 1).Kind = Tok.PAREN Then
            Dim g As List(Of Tok) = t(a + 1).Items
            Dim ar As List(Of Integer()) = SplitTop(g, 0, g.Count, ",")
            Select Case t(a).Text.ToLowerInvariant()
                Case "cast"
                    For k As Integer = g.Count - 1 To 0 Step -1
                        If g(k).Isw("AS") Then Return SpecHint(TypeSpec(g, k + 1, g.Count))
                    Next
                Case "convert"
                    If ar.Count > 0 Then Return SpecHint(TypeSpec(g, ar(0)(0), ar(0)(1)))
                Case "sum", "max", "isnull"
                    If ar.Count > 0 Then Return TypeHint(g, ar(0)(0), ar(0)(1))
                Case "avg"
                    If ar.Count > 0 Then
                        Dim h As String = TypeHint(g, ar(0)(0), ar(0)(1))
                        If h.StartsWith("dec:") Then Return "dec:" & Math.Max(6, CInt(h.Substring(4)))
                        Return h
                    End If
                Case "getdate"
                    Return "dt"
                Case "count"
                    Return "int"
            End Select
            Return ""
        End If
        ' arithmetic: operands joined by + - * / at the top level
        Dim res As String = Nothing, op As String = Nothing
        Dim i As Integer = a
        While i < b
            Dim s As Integer = i
            While i < b AndAlso t(i).Kind = Tok.OP AndAlso "+-".Contains(t(i).Text)
                i += 1
            End While
            If i >= b Then Return ""
            Dim e As Integer = i + 1
            If t(i).Kind = Tok.WORD OrElse t(i).Kind = Tok.QID Then
                While e + 1 < b AndAlso t(e).IsOp(".")
                    e += 2
                End While
                If t(i).Kind = Tok.WORD AndAlso e < b AndAlso t(e).Kind = Tok.PAREN Then e += 1
            End If
            If e < b AndAlso Not (t(e).Kind = Tok.OP AndAlso "+-*/".Contains(t(e).Text) AndAlso t(e).Text.Length = 1) Then Return ""
            Dim h As String
            If t(i).Kind = Tok.WORD AndAlso Not t(i).IsName AndAlso Not t(i).Isw("NULL") Then
                h = "?"
            ElseIf e - i = 1 OrElse (e - i = 2 AndAlso t(i + 1).Kind = Tok.PAREN) Then
                h = TypeHint(t, i, e)
            Else
                h = ""   ' a column: its type is only known from the table
            End If
            If h = "?" OrElse h = "str" OrElse h = "dt" Then Return ""
            If res Is Nothing Then
                res = h
            ElseIf res = "float" OrElse h = "float" Then
                res = "float"
            ElseIf res = "" OrElse h = "" Then
                res = If(res = "", h, res)
            Else
                Dim s1 As Integer = If(res.StartsWith("dec:"), CInt(res.Substring(4)), 0)
                Dim s2 As Integer = If(h.StartsWith("dec:"), CInt(h.Substring(4)), 0)
                If res = "int" AndAlso h = "int" Then
                    res = "int"
                ElseIf op = "*" Then
                    res = "dec:" & Math.Min(s1 + s2, 38)
                ElseIf op = "/" Then
                    res = "dec:" & Math.Max(6, s1)
                Else
                    res = "dec:" & Math.Max(s1, s2)
                End If
            End If
            If e >= b Then Exit While
            op = t(e).Text
            i = e + 1
        End While
        Return If(res, "")
    End Function
#End Region

#Region "expressions"
    Public Function TExpr(ByVal t As List(Of Tok), ByVal a As Integer, ByVal b As Integer) As String
        Dim o As New List(Of String)
        Dim i As Integer = a
        Dim prevOperand As Boolean = False
        While i < b
            Dim x As Tok = t(i)
            If StartsOperand(t, i, b, prevOperand) Then
                o.Add(ParseAdd(t, i, b))
                prevOperand = True
            ElseIf x.Isw("COLLATE") Then
                ' Whatever collation is named, the name token is skipped and TSQLCI is used, so a
                ' case-sensitive collation still compares as TSQLCI does here, while SQL Server
                ' uses the collation that was named.
                o.Add("COLLATE TSQLCI")
                i += 2
            ElseIf x.Isw("WITH") AndAlso i + 1 < b AndAlso t(i + 1).Kind = Tok.PAREN Then
                i += 2   ' table hints such as WITH (NOLOCK)
            Else
                o.Add(TokSql(x))
                i += 1
                prevOperand = False
            End If
        End While
        Return String.Join(" ", o)
    End Function

    Private Shared Function StartsOperand(ByVal t As List(Of Tok), ByVal i As Integer, ByVal b As Integer, ByVal prev As Boolean) As Boolean
        Dim x As Tok = t(i)
        Select Case x.Kind
            Case Tok.NUM, Tok.STR, Tok.VAR, Tok.QID, Tok.PAREN, Tok.CASEG
                Return True
            Case Tok.WORD
                If x.IsName OrElse x.Isw("NULL") Then Return True
                Return (x.Isw("LEFT") OrElse x.Isw("RIGHT")) AndAlso i + 1 < b AndAlso t(i + 1).Kind = Tok.PAREN
            Case Tok.OP
                Return (x.Text = "-" OrElse x.Text = "+" OrElse x.Text = "~") AndAlso Not prev
        End Select
        Return False
    End Function

    Private Shared Function TokSql(ByVal x As Tok) As String
        Select Case x.Kind
            Case Tok.WORD
                Return x.Text.ToUpperInvariant()
            Case Tok.STR
                Return Q(x.Text)
            Case Tok.OP
                If x.Text = "!<" Then Return ">="
                If x.Text = "!>" Then Return "<="
                Return x.Text
        End Select
        Return x.Text
    End Function

    ' + and - bind looser than * / %, tighter than comparisons; + becomes tsql('add', ...) (strings concatenate, numbers add).
    Private Function ParseAdd(ByVal t As List(Of Tok), ByRef i As Integer, ByVal b As Integer) As String
        Dim acc As String = ParseMul(t, i, b)
        While i + 1 < b AndAlso (t(i).IsOp("+") OrElse t(i).IsOp("-"))
            Dim op As String = t(i).Text
            i += 1
            Dim rhs As String = ParseMul(t, i, b)
            acc = If(op = "+", "tsql('add', " & acc & ", " & rhs & ")", "(" & acc & " - " & rhs & ")")
        End While
        Return acc
    End Function

    Private Function ParseMul(ByVal t As List(Of Tok), ByRef i As Integer, ByVal b As Integer) As String
        Dim acc As String = ParseUnary(t, i, b)
        While i + 1 < b AndAlso (t(i).IsOp("*") OrElse t(i).IsOp("/") OrElse t(i).IsOp("%"))
            Dim op As String = t(i).Text
            i += 1
            Dim rhs As String = ParseUnary(t, i, b)
            acc = acc & " " & op & " " & If(op = "*", rhs, "tsql('nz', " & rhs & ")")
        End While
        Return acc
    End Function

    Private Function ParseUnary(ByVal t As List(Of Tok), ByRef i As Integer, ByVal b As Integer) As String
        If i < b AndAlso t(i).Kind = Tok.OP AndAlso (t(i).Text = "-" OrElse t(i).Text = "+" OrElse t(i).Text = "~") Then
            Dim op As String = t(i).Text
            i += 1
            Return op & " " & ParseUnary(t, i, b)
        End If
        Return ParsePrimary(t, i, b)
    End Function

    Private Function ParsePrimary(ByVal t As List(Of Tok), ByRef i As Integer, ByVal b As Integer) As String
        If i >= b Then Throw New Exception("Incorrect syntax near the end of the expression.")
        Dim x As Tok = t(i)
        Select Case x.Kind
            Case Tok.NUM
                i += 1
                If x.Text.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                    Dim h As String = x.Text.Substring(2)
                    Return "X'" & If(h.Length Mod 2 = 1, "0", "") & h & "'"
                End If
                Return x.Text
            Case Tok.STR
                i += 1
                Return Q(x.Text)
            Case Tok.VAR
                i += 1
                Return VarSql(x.Text)
            Case Tok.PAREN
                i += 1
                Return "(" & TParen(x.Items) & ")"
            Case Tok.CASEG
                i += 1
                If x.Items.Count > 0 AndAlso Not x.Items(0).Isw("WHEN") Then Return SimpleCase(x.Items)
                Return "CASE " & TExpr(x.Items, 0, x.Items.Count) & " END"
            Case Tok.WORD, Tok.QID
                If x.Kind = Tok.WORD AndAlso i + 1 < b AndAlso t(i + 1).Kind = Tok.PAREN Then
                    i += 2
                    Return TFunc(x.Text, t(i - 1).Items)
                End If
                If x.Isw("NULL") Then
                    i += 1
                    Return "NULL"
                End If
                Return ChainSql(ReadChain(t, i, b))
        End Select
        i += 1
        Return TokSql(x)
    End Function

    ' CASE base WHEN v THEN ...: SQL Server compares a number with a text as numbers (0.0 matches '0'),
    ' so each WHEN becomes "base = v", or else equal as numbers.
    Private Function SimpleCase(ByVal items As List(Of Tok)) As String
        Dim cut As New List(Of Integer)
        For k As Integer = 0 To items.Count - 1
            If items(k).Isw("WHEN") OrElse items(k).Isw("THEN") OrElse items(k).Isw("ELSE") Then cut.Add(k)
        Next
        cut.Add(items.Count)
        Dim base As String = "(" & TExpr(items, 0, cut(0)) & ")"
        Dim o As String = "CASE"
        For k As Integer = 0 To cut.Count - 2
            Dim part As String = TExpr(items, cut(k) + 1, cut(k + 1))
            If items(cut(k)).Isw("WHEN") Then
                o &= " WHEN " & base & " = (" & part & ") OR tsql('numeq', " & base & ", " & part & ") = 1"
            Else
                o &= " " & items(cut(k)).Text.ToUpperInvariant() & " " & part
            End If
        Next
        Return o & " END"
    End Function

    Private Function TParen(ByVal items As List(Of Tok)) As String
        If items.Count > 0 AndAlso items(0).Isw("SELECT") Then Return TSelect(items, False).Sql
        Return TExpr(items, 0, items.Count)
    End Function

    Private Function VarSql(ByVal name As String) As String
        If Vars.ContainsKey(name) Then Return Lit(Vars(name))
        Throw New Exception("Must declare the scalar variable """ & name & """.")
    End Function

    Private Function TFunc(ByVal name As String, ByVal args As List(Of Tok)) As String
        Dim ln As String = name.ToLowerInvariant()
        Dim ar As List(Of Integer()) = SplitTop(args, 0, args.Count, ",")
        Dim A As Func(Of Integer, String) = Function(k As Integer) If(k < ar.Count, TExpr(args, ar(k)(0), ar(k)(1)), "NULL")
        Dim all As String = TExpr(args, 0, args.Count)
        Select Case ln
            Case "isnull"
                Return "ifnull(" & A(0) & ", " & A(1) & ")"
            Case "getdate"
                Return GetDateSql
            Case "newid"
                Return "tsql('newid')"
            Case "right"
                Return "tsql('right', " & A(0) & ", " & A(1) & ")"
            Case "cast"
                For k As Integer = args.Count - 1 To 1 Step -1
                    If args(k).Isw("AS") Then Return CastSql(TExpr(args, 0, k), TypeSpec(args, k + 1, args.Count), TypeHint(args, 0, k), -1)
                Next
                Throw New Exception("Incorrect syntax near 'cast'.")
            Case "convert"
                If ar.Count < 2 Then Throw New Exception("Incorrect syntax near 'convert'.")
                Dim style As Integer = -1
                If ar.Count > 2 Then Integer.TryParse(args(ar(2)(0)).Text, style)
                Return CastSql(A(1), TypeSpec(args, ar(0)(0), ar(0)(1)), TypeHint(args, ar(1)(0), ar(1)(1)), style)
        End Select
        Return ln & "(" & all & ")"
    End Function

    Private Function CastSql(ByVal x As String, ByVal ts As TypeSp, ByVal inner As String, ByVal style As Integer) As String
        Select Case ts.Name
            Case "float", "real", "double"
                Return "CAST(" & x & " AS REAL)"
            Case "int", "bigint", "smallint", "tinyint", "bit"
                Return "CAST(" & x & " AS INTEGER)"
            Case "decimal", "numeric", "dec"
                Return "tsql('dec', " & x & ", " & Math.Max(ts.S, 0) & ")"
            Case "money", "smallmoney"
                Return "tsql('dec', " & x & ", 4, 1)"
            Case "varchar", "nvarchar", "char", "nchar", "text", "ntext", "sysname", "xml"
                Dim sc As Integer = If(inner.StartsWith("dec:"), CInt(inner.Substring(4)), -1)
                Return "tsql('str', " & x & ", " & If(ts.P < 0, 30, ts.P) & ", " & sc & ", " & style & ")"
            Case "datetime", "smalldatetime", "datetime2", "datetimeoffset"
                Return "tsql('dt', " & x & ")"
            Case "date"
                Return "tsql('dt', " & x & ", 1)"
            Case "varbinary", "binary", "image"
                Return "CAST(" & x & " AS BLOB)"
        End Select
        Return x
    End Function
#End Region

#Region "queries"
    ' top: the outermost query of a statement, whose items get internal aliases (__cN) so that the
    ' result columns can be given SQL Server's names (even "" for an unnamed expression).
    Public Function TSelect(ByVal t As List(Of Tok), ByVal top As Boolean) As SelInfo
        Dim info As New SelInfo
        Dim branches As New List(Of List(Of Tok))
        Dim conns As New List(Of String)
        Dim cur As New List(Of Tok)
        Dim i As Integer = 0
        While i < t.Count
            Dim x As Tok = t(i)
            If x.Isw("UNION") OrElse x.Isw("EXCEPT") OrElse x.Isw("INTERSECT") Then
                Dim c As String = x.Text.ToUpperInvariant()
                If i + 1 < t.Count AndAlso t(i + 1).Isw("ALL") Then
                    c &= " ALL"
                    i += 1
                End If
                branches.Add(cur)
                conns.Add(c)
                cur = New List(Of Tok)
            Else
                cur.Add(x)
            End If
            i += 1
        End While
        branches.Add(cur)
        Dim last As List(Of Tok) = branches(branches.Count - 1)
        Dim cmp As Integer = FindTop(last, 0, last.Count, "COMPUTE")
        Dim ordEnd As Integer = If(cmp < 0, last.Count, cmp)
        Dim ord As Integer = -1
        For k As Integer = 0 To ordEnd - 2
            If last(k).Isw("ORDER") AndAlso last(k + 1).Isw("BY") Then
                ord = k
                Exit For
            End If
        Next
        Dim orderToks As List(Of Tok) = If(ord >= 0, last.GetRange(ord + 2, ordEnd - ord - 2), Nothing)
        Dim compToks As List(Of Tok) = If(cmp >= 0, last.GetRange(cmp + 1, last.Count - cmp - 1), Nothing)
        branches(branches.Count - 1) = last.GetRange(0, If(ord >= 0, ord, ordEnd))
        Dim sb As New StringBuilder
        Dim limit As String = Nothing, fromSql As String = ""
        For b As Integer = 0 To branches.Count - 1
            Dim lim As String = Nothing, fr As String = ""
            Dim s As String = TBranch(branches(b), top AndAlso b = 0, info, lim, fr)
            If branches.Count > 1 AndAlso lim IsNot Nothing Then
                s = "SELECT * FROM (" & s & " LIMIT " & lim & ")"
                lim = Nothing
            End If
            If b = 0 Then
                limit = lim
                fromSql = fr
            End If
            If b > 0 Then sb.Append(" ").Append(conns(b - 1)).Append(" ")
            sb.Append(s)
        Next
        If orderToks IsNot Nothing Then sb.Append(" ORDER BY ").Append(TOrder(orderToks, info, top))
        If limit IsNot Nothing Then sb.Append(" LIMIT ").Append(limit)
        If compToks IsNot Nothing Then
            Dim e As Integer = FindTop(compToks, 0, compToks.Count, "BY")
            If e < 0 Then e = compToks.Count
            Dim l As New List(Of String)
            For Each r As Integer() In SplitTop(compToks, 0, e, ",")
                l.Add(TExpr(compToks, r(0), r(1)))
                info.ComputeNames.Add(compToks(r(0)).Text.ToLowerInvariant())
            Next
            info.ComputeSql = "SELECT " & String.Join(", ", l) & " " & fromSql
        End If
        info.Sql = sb.ToString()
        Return info
    End Function

    Private Function TBranch(ByVal t As List(Of Tok), ByVal internal As Boolean, ByVal info As SelInfo, ByRef limit As String, ByRef fromSql As String) As String
        If t.Count = 0 Then Throw New Exception("Incorrect syntax near 'UNION'.")
        If t.Count = 1 AndAlso t(0).Kind = Tok.PAREN Then Return "SELECT * FROM (" & TParen(t(0).Items) & ")"
        If Not t(0).Isw("SELECT") Then Throw New Exception("Incorrect syntax near '" & t(0).Text & "'.")
        Dim n As Integer = t.Count, i As Integer = 1
        Dim sb As New StringBuilder("SELECT ")
        If i < n AndAlso t(i).Isw("DISTINCT") Then
            sb.Append("DISTINCT ")
            i += 1
        End If
        If i < n AndAlso t(i).Isw("ALL") Then i += 1
        If i + 1 < n AndAlso t(i).Isw("TOP") Then
            Dim lt As Tok = t(i + 1)
            limit = If(lt.Kind = Tok.PAREN, TExpr(lt.Items, 0, lt.Items.Count), TExpr(t, i + 1, i + 2))
            i += 2
            If i < n AndAlso t(i).Isw("PERCENT") Then
                ' TOP n PERCENT removes the limit, so every row comes back, while SQL Server
                ' returns only that percentage of the rows.
                limit = Nothing
                i += 1
            End If
            ' WITH TIES is skipped, so rows that tie with the last row are still cut off at the
            ' limit, while SQL Server returns them as well.
            If i + 1 < n AndAlso t(i).Isw("WITH") AndAlso t(i + 1).Isw("TIES") Then i += 2
        End If
        Dim e As Integer = i
        While e < n AndAlso Not (t(e).Kind = Tok.WORD AndAlso ClauseWords.Contains(t(e).Text))
            e += 1
        End While
        Dim outs As New List(Of String)
        Dim k As Integer = 0
        For Each r As Integer() In SplitTop(t, i, e, ",")
            Dim s As Integer = r(0), en As Integer = r(1), name As String = "", star As Boolean = False
            ParseItem(t, s, en, name, star)
            If en <= s Then Throw New Exception("Incorrect syntax near ','.")
            Dim x As String = TExpr(t, s, en)
            If star Then
                outs.Add(x)
            ElseIf internal Then
                outs.Add(x & " AS " & QI("__c" & k))
            ElseIf name <> "" Then
                outs.Add(x & " AS " & QI(name))
            Else
                outs.Add(x)
            End If
            If internal Then
                info.Names.Add(name)
                info.Hints.Add(If(star, "", TypeHint(t, s, en)))
                info.IsStar.Add(star)
            End If
            k += 1
        Next
        sb.Append(String.Join(", ", outs))
        If e < n AndAlso t(e).Isw("INTO") Then
            Dim j As Integer = e + 1
            info.Into = StripName(ReadChain(t, j, n))
            e = j
        End If
        fromSql = TExpr(t, e, n)
        If fromSql <> "" Then sb.Append(" ").Append(fromSql)
        Return sb.ToString()
    End Function

    ' A select item: alias = expr, expr [AS] alias, or a plain expression (a column keeps its name, anything else has none).
    Private Shared Sub ParseItem(ByVal t As List(Of Tok), ByRef s As Integer, ByRef e As Integer, ByRef name As String, ByRef star As Boolean)
        Dim len As Integer = e - s
        If len >= 3 AndAlso t(s + 1).IsOp("=") AndAlso (t(s).IsName OrElse t(s).Kind = Tok.STR) Then
            name = t(s).Text
            s += 2
            Return
        End If
        If len >= 3 AndAlso t(e - 2).Isw("AS") AndAlso (t(e - 1).IsName OrElse t(e - 1).Kind = Tok.STR) Then
            name = t(e - 1).Text
            e -= 2
            Return
        End If
        If len >= 2 AndAlso (t(e - 1).IsName OrElse t(e - 1).Kind = Tok.STR) AndAlso EndsOperand(t(e - 2)) Then
            name = t(e - 1).Text
            e -= 1
            Return
        End If
        If len = 1 AndAlso t(s).IsOp("*") Then
            star = True
            Return
        End If
        If len Mod 2 = 0 Then Return
        For j As Integer = s To e - 1
            If (j - s) Mod 2 = 1 Then
                If Not t(j).IsOp(".") Then Return
            ElseIf Not (t(j).IsName OrElse (j = e - 1 AndAlso j > s AndAlso t(j).IsOp("*"))) Then
                Return
            End If
        Next
        If t(e - 1).IsOp("*") Then star = True Else name = t(e - 1).Text
    End Sub

    Private Shared Function EndsOperand(ByVal x As Tok) As Boolean
        Select Case x.Kind
            Case Tok.NUM, Tok.STR, Tok.QID, Tok.VAR, Tok.PAREN, Tok.CASEG
                Return True
            Case Tok.WORD
                Return x.IsName OrElse x.Isw("NULL")
        End Select
        Return False
    End Function

    Private Function TOrder(ByVal t As List(Of Tok), ByVal info As SelInfo, ByVal top As Boolean) As String
        Dim o As New List(Of String)
        For Each r As Integer() In SplitTop(t, 0, t.Count, ",")
            Dim a As Integer = r(0), b As Integer = r(1)
            Dim dir As String = ""
            If b - a >= 2 AndAlso (t(b - 1).Isw("ASC") OrElse t(b - 1).Isw("DESC")) Then
                dir = " " & t(b - 1).Text.ToUpperInvariant()
                b -= 1
            End If
            Dim done As Boolean = False
            If top AndAlso b - a = 1 AndAlso t(a).IsName Then
                For k As Integer = 0 To info.Names.Count - 1
                    If Not info.IsStar(k) AndAlso String.Equals(info.Names(k), t(a).Text, StringComparison.OrdinalIgnoreCase) Then
                        o.Add(QI("__c" & k) & dir)
                        done = True
                        Exit For
                    End If
                Next
            End If
            If Not done Then o.Add(TExpr(t, a, b) & dir)
        Next
        Return String.Join(", ", o)
    End Function
#End Region

#Region "INSERT, UPDATE, DELETE, CREATE"
    Public Function TInsert(ByVal t As List(Of Tok), ByRef target As String) As String
        Dim i As Integer = 1, n As Integer = t.Count
        If i < n AndAlso t(i).Isw("INTO") Then i += 1
        target = StripName(ReadChain(t, i, n))
        Dim sb As New StringBuilder("INSERT INTO " & QI(target))
        If i < n AndAlso t(i).Kind = Tok.PAREN AndAlso Not (t(i).Items.Count > 0 AndAlso t(i).Items(0).Isw("SELECT")) Then
            Dim g As List(Of Tok) = t(i).Items
            Dim cols As New List(Of String)
            For Each r As Integer() In SplitTop(g, 0, g.Count, ",")
                Dim j As Integer = r(0)
                cols.Add(QI(StripName(ReadChain(g, j, r(1)))))
            Next
            sb.Append(" (" & String.Join(", ", cols) & ")")
            i += 1
        End If
        If i < n AndAlso t(i).Isw("VALUES") Then
            Dim rows As New List(Of String)
            For j As Integer = i + 1 To n - 1
                If t(j).Kind = Tok.PAREN Then
                    rows.Add("(" & TExpr(t(j).Items, 0, t(j).Items.Count) & ")")
                ElseIf Not t(j).IsOp(",") Then
                    Throw New Exception("Incorrect syntax near '" & t(j).Text & "'.")
                End If
            Next
            sb.Append(" VALUES " & String.Join(", ", rows))
        ElseIf i + 1 < n AndAlso t(i).Isw("DEFAULT") AndAlso t(i + 1).Isw("VALUES") Then
            sb.Append(" DEFAULT VALUES")
        ElseIf i < n Then
            Dim rest As List(Of Tok) = t.GetRange(i, n - i)
            If rest.Count = 1 AndAlso rest(0).Kind = Tok.PAREN Then rest = rest(0).Items
            If rest.Count = 0 OrElse Not rest(0).Isw("SELECT") Then Throw New Exception("Incorrect syntax near '" & rest(0).Text & "'.")
            sb.Append(" " & TSelect(rest, False).Sql)
        Else
            Throw New Exception("Incorrect syntax near '" & target & "'.")
        End If
        Return sb.ToString()
    End Function

    Public Function TUpdate(ByVal t As List(Of Tok), ByRef target As String) As String
        Dim i As Integer = 1, n As Integer = t.Count
        ' TOP (n) is skipped, so the UPDATE changes every matching row, while SQL Server changes
        ' at most n rows.
        If i + 1 < n AndAlso t(i).Isw("TOP") Then i += 2
        target = StripName(ReadChain(t, i, n))
        If i >= n OrElse Not t(i).Isw("SET") Then Throw New Exception("Incorrect syntax near '" & target & "'.")
        i += 1
        Dim e As Integer = i
        While e < n AndAlso Not (t(e).Isw("FROM") OrElse t(e).Isw("WHERE") OrElse t(e).Isw("OPTION"))
            e += 1
        End While
        Dim sets As New List(Of String)
        For Each r As Integer() In SplitTop(t, i, e, ",")
            Dim eq As Integer = -1
            For k As Integer = r(0) To r(1) - 1
                If t(k).IsOp("=") Then
                    eq = k
                    Exit For
                End If
            Next
            If eq < 0 OrElse t(r(0)).Kind = Tok.VAR Then Throw New Exception("Incorrect syntax near 'SET'.")
            Dim j As Integer = r(0)
            sets.Add(QI(StripName(ReadChain(t, j, eq))) & " = " & TExpr(t, eq + 1, r(1)))
        Next
        Return "UPDATE " & QI(target) & " SET " & String.Join(", ", sets) & " " & TExpr(t, e, n)
    End Function

    Public Function TDelete(ByVal t As List(Of Tok), ByRef target As String) As String
        Dim i As Integer = 1, n As Integer = t.Count
        ' TOP (n) is skipped, so the DELETE removes every matching row, while SQL Server removes
        ' at most n rows.
        If i + 1 < n AndAlso t(i).Isw("TOP") Then i += 2
        If i < n AndAlso t(i).Isw("FROM") Then i += 1
        target = StripName(ReadChain(t, i, n))
        ' SQL Server accepts a DELETE whose second FROM joins other tables to pick the rows. Here
        ' that form raises an error instead.
        If i < n AndAlso t(i).Isw("FROM") Then Throw New Exception("DELETE with a second FROM is not supported by the SQL Server stand-in.")
        Return "DELETE FROM " & QI(target) & " " & TExpr(t, i, n)
    End Function

    ' SQLite declared type (named so that Mono.Data.Sqlite returns raw values and the engine can
    ' still tell the T-SQL type) and collation for a T-SQL column type.
    Public Shared Sub MapType(ByVal ts As TypeSp, ByRef decl As String, ByRef coll As String)
        coll = ""
        Select Case If(ts Is Nothing, "", ts.Name)
            Case "int", "bigint", "smallint", "tinyint"
                decl = "TSQL_INT"
            Case "bit"
                decl = "TSQL_BIT_INT"
            Case "decimal", "numeric", "dec"
                decl = "TSQL_DECIMAL_REAL(" & If(ts.P > 0, ts.P, 18) & "," & Math.Max(ts.S, 0) & ")"
            Case "money", "smallmoney"
                decl = "TSQL_MONEY_REAL"
            Case "float", "real"
                decl = "TSQL_FLOAT"
            Case "datetime", "smalldatetime", "date", "datetime2", "datetimeoffset"
                decl = "TSQL_DATETIME_TEXT"
                coll = "TSQLDT"
            Case "image", "varbinary", "binary", "timestamp", "rowversion"
                decl = "TSQL_IMAGE_BLOB"
            Case "uniqueidentifier"
                decl = "TSQL_GUID_TEXT"
                coll = "TSQLCI"
            Case Else
                decl = "TSQL_VARCHAR" & If(ts IsNot Nothing AndAlso ts.P > 0, "(" & ts.P & ")", "")
                coll = "TSQLCI"
        End Select
    End Sub

    Private Shared Function ParenNames(ByVal g As List(Of Tok), ByVal a As Integer, ByVal b As Integer) As List(Of String)
        Dim r As New List(Of String)
        For k As Integer = a To b - 1
            If g(k).Kind = Tok.PAREN Then
                Dim p As List(Of Tok) = g(k).Items
                For Each x As Integer() In SplitTop(p, 0, p.Count, ",")
                    Dim j As Integer = x(0)
                    r.Add(StripName(ReadChain(p, j, x(1))))
                Next
                Exit For
            End If
        Next
        Return r
    End Function

    Private Shared Function JoinQ(ByVal l As List(Of String)) As String
        Dim o As New List(Of String)
        For Each s As String In l
            o.Add(QI(s))
        Next
        Return String.Join(", ", o)
    End Function

    ' CREATE TABLE as the files write it: [type](n), COLLATE, IDENTITY, DEFAULT, PRIMARY KEY CLUSTERED (...) ON [PRIMARY], CHECK (...)
    Public Function TCreateTable(ByVal t As List(Of Tok), ByVal i As Integer) As TableOut
        Dim o As New TableOut
        o.Name = StripName(ReadChain(t, i, t.Count))
        o.Temp = o.Name.StartsWith("#")
        If i >= t.Count OrElse t(i).Kind <> Tok.PAREN Then Throw New Exception("Incorrect syntax near '" & o.Name & "'.")
        Dim g As List(Of Tok) = t(i).Items
        Dim cols As New List(Of String), checks As New List(Of String), uniq As New List(Of String)
        Dim pk As List(Of String) = Nothing
        Dim identCol As String = Nothing
        For Each r As Integer() In SplitTop(g, 0, g.Count, ",")
            Dim a As Integer = r(0), b As Integer = r(1)
            If a < b AndAlso g(a).Isw("CONSTRAINT") Then a += 2
            If a >= b Then Continue For
            If g(a).Isw("PRIMARY") Then
                pk = ParenNames(g, a, b)
            ElseIf g(a).Isw("UNIQUE") Then
                uniq.Add(JoinQ(ParenNames(g, a, b)))
            ElseIf g(a).Isw("CHECK") AndAlso a + 1 < b Then
                checks.Add("CHECK (" & TExpr(g(a + 1).Items, 0, g(a + 1).Items.Count) & ")")
            ElseIf g(a).Isw("FOREIGN") OrElse g(a).Isw("INDEX") Then
                ' not kept
            Else
                Dim cn As String = g(a).Text
                Dim j As Integer = a + 1
                If j < b AndAlso g(j).Isw("AS") Then
                    cols.Add(QI(cn))
                    Continue For
                End If
                Dim ts As TypeSp = Nothing
                If j < b AndAlso (g(j).Kind = Tok.WORD OrElse g(j).Kind = Tok.QID) AndAlso Not g(j).Isw("IDENTITY") Then
                    Dim te As Integer = j + 1
                    If te < b AndAlso g(te).Kind = Tok.PAREN Then te += 1
                    ts = TypeSpec(g, j, te)
                    j = te
                End If
                Dim notNull As Boolean = False, isIdent As Boolean = False, colPk As Boolean = False, colUq As Boolean = False
                Dim def As String = Nothing
                While j < b
                    Dim x As Tok = g(j)
                    If x.Isw("IDENTITY") Then
                        isIdent = True
                        j += 1
                        If j < b AndAlso g(j).Kind = Tok.PAREN Then
                            Dim sp As List(Of Tok) = g(j).Items
                            ' Only the seed is read, and the increment in IDENTITY(seed,
                            ' increment) is ignored. SQL Server steps each new value by that
                            ' increment, but this column is declared with SQLite's AUTOINCREMENT
                            ' alone.
                            If sp.Count > 0 Then Long.TryParse(sp(0).Text, o.Seed)
                            j += 1
                        End If
                    ElseIf x.Isw("NOT") Then
                        notNull = True
                        j += 2
                    ElseIf x.Isw("DEFAULT") Then
                        Dim ds As Integer = j + 1
                        j = ds
                        If j < b AndAlso (g(j).IsOp("-") OrElse g(j).IsOp("+")) Then j += 1
                        j += 1
                        If j < b AndAlso g(j - 1).Kind = Tok.WORD AndAlso g(j).Kind = Tok.PAREN Then j += 1
                        def = "(" & TExpr(g, ds, Math.Min(j, b)) & ")"
                    ElseIf x.Isw("COLLATE") OrElse x.Isw("CONSTRAINT") Then
                        j += 2
                    ElseIf x.Isw("PRIMARY") Then
                        colPk = True
                        j += 2
                    ElseIf x.Isw("UNIQUE") Then
                        colUq = True
                        j += 1
                    ElseIf x.Isw("CHECK") AndAlso j + 1 < b Then
                        checks.Add("CHECK (" & TExpr(g(j + 1).Items, 0, g(j + 1).Items.Count) & ")")
                        j += 2
                    Else
                        j += 1
                    End If
                End While
                ' A second IDENTITY column falls through to the else branch and becomes an
                ' ordinary typed column. SQL Server rejects a table that has more than one
                ' identity column.
                If isIdent AndAlso identCol Is Nothing Then
                    identCol = cn
                    cols.Add(QI(cn) & " INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL")
                Else
                    Dim decl As String = Nothing, coll As String = Nothing
                    MapType(ts, decl, coll)
                    Dim cs As String = QI(cn) & " " & decl
                    If notNull Then cs &= " NOT NULL"
                    If def IsNot Nothing Then cs &= " DEFAULT " & def
                    If colUq Then cs &= " UNIQUE"
                    If coll <> "" Then cs &= " COLLATE " & coll
                    cols.Add(cs)
                    If coll = "TSQLDT" Then o.DateCols.Add(cn)
                    If decl = "TSQL_BIT_INT" Then o.BitCols.Add(cn)
                    If decl = "TSQL_INT" OrElse decl = "TSQL_FLOAT" OrElse decl.StartsWith("TSQL_MONEY") Then o.NumCols.Add(cn)
                    If decl.StartsWith("TSQL_DECIMAL") Then o.DecCols.Add(cn)
                    If decl.StartsWith("TSQL_VARCHAR(") Then o.LenCols(cn) = ts
                End If
                If colPk Then pk = New List(Of String)({cn})
            End If
        Next
        If identCol IsNot Nothing Then
            If pk IsNot Nothing AndAlso Not (pk.Count = 1 AndAlso pk(0).Equals(identCol, StringComparison.OrdinalIgnoreCase)) Then uniq.Add(JoinQ(pk))
            pk = Nothing
        End If
        If pk IsNot Nothing Then cols.Add("PRIMARY KEY (" & JoinQ(pk) & ")")
        For Each u As String In uniq
            cols.Add("UNIQUE (" & u & ")")
        Next
        cols.AddRange(checks)
        o.Sql = "CREATE " & If(o.Temp, "TEMP ", "") & "TABLE " & QI(o.Name) & " (" & String.Join(", ", cols) & ")"
        Return o
    End Function
#End Region
End Class
