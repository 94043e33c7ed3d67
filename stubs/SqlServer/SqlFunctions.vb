' Stands in for Microsoft SQL Server, for the tests and the example: the T-SQL functions,
' conversions and collations that the SQLite-backed engine registers, so that translated statements
' keep SQL Server's meaning (+ on strings and numbers, CAST rounding, CONVERT styles, case-insensitive
' text, datetime text compared as dates).
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Module TVal
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public RowCounter As Integer
    Private ReadOnly Formats As String() = {"yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss.ff", "yyyy-MM-dd HH:mm:ss.f",
        "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-M-d H:m:s", "yyyy-M-d H:m", "yyyy-M-d",
        "yyyy/M/d H:m:s", "yyyy/M/d H:m", "yyyy/M/d", "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss",
        "yyyy-MM-ddTHH:mm:ss.fff", "yyyy-MM-ddTHH:mm:ss.fffffff", "yyyy-MM-dd HH:mm:ss.fffffff", "yyyy.M.d",
        "M/d/yyyy", "M/d/yyyy H:mm:ss", "M/d/yyyy h:mm:ss tt", "M/d/yyyy h:mm tt", "yyyy年M月d日"}
    Private ReadOnly Cache As New Dictionary(Of String, Object)
    Private ReadOnly Base1900 As New Date(1900, 1, 1)
    Private ReadOnly DateText As New Regex("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d(\.\d{1,3})?$")

    Public Function IsNul(ByVal v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    ' Parses the date texts SQL Server accepts ('' is 1900-01-01, as in SQL Server).
    Public Function TryDate(ByVal s As String, ByRef d As Date) As Boolean
        If s Is Nothing Then Return False
        Dim o As Object = Nothing
        SyncLock Cache
            If Cache.TryGetValue(s, o) Then
                If o Is Nothing Then Return False
                d = CDate(o)
                Return True
            End If
        End SyncLock
        Dim t As String = s.Trim()
        Dim ok As Boolean
        If t = "" Then
            d = Base1900
            ok = True
        Else
            ok = Date.TryParseExact(t, Formats, Inv, DateTimeStyles.AllowWhiteSpaces, d)
            If Not ok AndAlso Regex.IsMatch(t, "[-/:年]") Then ok = Date.TryParse(t, Inv, DateTimeStyles.AllowWhiteSpaces, d)
        End If
        SyncLock Cache
            If Cache.Count > 20000 Then Cache.Clear()
            If ok Then Cache(s) = d Else Cache(s) = Nothing
        End SyncLock
        Return ok
    End Function

    Public Function FmtDate(ByVal d As Date) As String
        ' Milliseconds are written exactly as stored. SQL Server's datetime keeps them only in
        ' steps of .000, .003 and .007 seconds, so it would round them to one of those steps.
        If d.Millisecond <> 0 Then Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
        Return d.ToString("yyyy-MM-dd HH:mm:ss", Inv)
    End Function

    Public Function AsDate(ByVal v As Object, ByRef d As Date) As Boolean
        If TypeOf v Is Date Then
            d = v
            Return True
        End If
        If TypeOf v Is String Then Return TryDate(v, d)
        If TypeOf v Is Long OrElse TypeOf v Is Double Then
            d = Base1900.AddDays(CDbl(v))
            Return True
        End If
        Return False
    End Function

    ' float to varchar the way SQL Server does it (at most 6 significant digits).
    Public Function FloatStr(ByVal d As Double) As String
        If d <> 0 AndAlso (Math.Abs(d) >= 1000000.0 OrElse Math.Abs(d) < 0.0001) Then
            Return d.ToString("0.#####e+000", Inv)
        End If
        Return Double.Parse(d.ToString("G6", Inv), Inv).ToString("0.##########", Inv)
    End Function

    Public Function ToStr(ByVal v As Object) As String
        If IsNul(v) Then Return Nothing
        If TypeOf v Is String Then Return v
        If TypeOf v Is Double Then Return FloatStr(v)
        If TypeOf v Is Date Then Return FmtDate(v)
        If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(v)
        Return Convert.ToString(v, Inv)
    End Function

    ' Number from a value: Long or Double; False when the text is not a number.
    Public Function TryNum(ByVal v As Object, ByRef r As Object) As Boolean
        If TypeOf v Is Long OrElse TypeOf v Is Double Then
            r = v
            Return True
        End If
        If TypeOf v Is Decimal Then
            r = CDbl(v)
            Return True
        End If
        If TypeOf v Is String Then
            Dim s As String = CStr(v).Trim()
            Dim l As Long, d As Double
            If s = "" Then
                r = 0L
                Return True
            End If
            If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then
                r = l
                Return True
            End If
            If Double.TryParse(s, NumberStyles.Float, Inv, d) Then
                r = d
                Return True
            End If
        End If
        Return False
    End Function

    Public Function ToDecimal(ByVal v As Object) As Decimal
        If TypeOf v Is Long Then Return CDec(v)
        If TypeOf v Is Decimal Then Return v
        If TypeOf v Is Double Then
            Dim d As Double = v
            ' The overflow limit here is the .NET Decimal range of about 7.9e28, well below the
            ' 10^38 - 1 that SQL Server's numeric(38) can hold.
            If Math.Abs(d) > 7.9E+28 Then Throw New Exception("Arithmetic overflow error converting float to data type numeric.")
            Return Decimal.Parse(d.ToString("R", Inv), NumberStyles.Float, Inv)
        End If
        Dim s As String = ToStr(v).Trim()
        If s = "" Then Return 0D
        Dim r As Decimal
        If Decimal.TryParse(s, NumberStyles.Float, Inv, r) Then Return r
        Throw New Exception("Error converting data type varchar to numeric.")
    End Function

    ' T-SQL +: two strings concatenate, otherwise the operands are added as numbers.
    Public Function Add(ByVal a As Object, ByVal b As Object) As Object
        If IsNul(a) OrElse IsNul(b) Then Return DBNull.Value
        If TypeOf a Is String AndAlso TypeOf b Is String Then Return CStr(a) & CStr(b)
        If TypeOf a Is Byte() OrElse TypeOf b Is Byte() Then Return ToStr(a) & ToStr(b)
        Dim x As Object = Nothing, y As Object = Nothing
        Dim xa As Boolean = TryNum(a, x), yb As Boolean = TryNum(b, y)
        Dim d As Date
        ' Any text that parses as a date is shifted by the number as days, and the result is text.
        ' In SQL Server a varchar operand such as '2026-01-05' + 1 is converted to int instead,
        ' and that conversion fails.
        If Not xa AndAlso yb AndAlso AsDate(a, d) Then Return FmtDate(d.AddDays(CDbl(y)))
        If xa AndAlso Not yb AndAlso AsDate(b, d) Then Return FmtDate(d.AddDays(CDbl(x)))
        If Not xa Then Throw New Exception("Conversion failed when converting the varchar value '" & ToStr(a) & "' to data type int.")
        If Not yb Then Throw New Exception("Conversion failed when converting the varchar value '" & ToStr(b) & "' to data type int.")
        ' Integers add as 64-bit values, and a 64-bit overflow falls back to Double. SQL Server
        ' raises an arithmetic overflow error once an int sum leaves the 32-bit range.
        If TypeOf x Is Long AndAlso TypeOf y Is Long Then
            Try
                Return CLng(x) + CLng(y)
            Catch ex As OverflowException
            End Try
        End If
        Return CDbl(x) + CDbl(y)
    End Function

    ' CAST/CONVERT to decimal(p,s), numeric or money: rounded half away from zero to the scale;
    ' '' is 0 only for money.
    Public Function DecCast(ByVal v As Object, ByVal scale As Integer, ByVal money As Boolean) As Object
        If IsNul(v) Then Return DBNull.Value
        If Not money AndAlso TypeOf v Is String AndAlso CStr(v).Trim() = "" Then Throw New Exception("Error converting data type varchar to numeric.")
        ' Only the scale is applied; the precision of decimal(p,s) is never checked. SQL Server
        ' raises an arithmetic overflow error for a value too large for p.
        Dim r As Decimal = Math.Round(ToDecimal(v), scale, MidpointRounding.AwayFromZero)
        If scale = 0 AndAlso Math.Abs(r) < 9.0E+18 Then Return CLng(r)
        ' The result comes back as a Long or a Double, not an exact decimal as in SQL Server, so
        ' digits beyond double precision can be lost.
        Return CDbl(r)
    End Function

    ' CAST/CONVERT to varchar(n); scale >= 0 formats a decimal with that many places; style is the CONVERT style.
    Public Function StrCast(ByVal v As Object, ByVal n As Integer, ByVal scale As Integer, ByVal style As Integer) As Object
        If IsNul(v) Then Return DBNull.Value
        Dim s As String
        Dim d As Date
        If style >= 0 AndAlso Not (TypeOf v Is Long OrElse TypeOf v Is Double) AndAlso AsDate(v, d) Then
            s = DateStyle(d, style)
        ElseIf scale >= 0 AndAlso (TypeOf v Is Long OrElse TypeOf v Is Double) Then
            s = Math.Round(ToDecimal(v), scale, MidpointRounding.AwayFromZero).ToString("F" & scale, Inv)
        Else
            s = ToStr(v)
        End If
        ' Every source type is cut to n characters. SQL Server cuts only strings this way: an int
        ' too long for the varchar gives '*', and a decimal raises an overflow error.
        If n > 0 AndAlso s.Length > n Then s = s.Substring(0, n)
        Return s
    End Function

    Private ReadOnly Styles As New Dictionary(Of Integer, String) From {{1, "MM/dd/yy"}, {101, "MM/dd/yyyy"}, {2, "yy.MM.dd"},
        {102, "yyyy.MM.dd"}, {3, "dd/MM/yy"}, {103, "dd/MM/yyyy"}, {104, "dd.MM.yyyy"}, {105, "dd-MM-yyyy"}, {8, "HH:mm:ss"},
        {108, "HH:mm:ss"}, {10, "MM-dd-yy"}, {110, "MM-dd-yyyy"}, {11, "yy/MM/dd"}, {111, "yyyy/MM/dd"}, {12, "yyMMdd"},
        {112, "yyyyMMdd"}, {20, "yyyy-MM-dd HH:mm:ss"}, {120, "yyyy-MM-dd HH:mm:ss"}, {21, "yyyy-MM-dd HH:mm:ss.fff"},
        {25, "yyyy-MM-dd HH:mm:ss.fff"}, {121, "yyyy-MM-dd HH:mm:ss.fff"}, {23, "yyyy-MM-dd"}, {126, "yyyy-MM-ddTHH:mm:ss.fff"}}

    ' CONVERT(varchar, date, style); other styles give SQL Server's default 'Mon d yyyy h:mmAM'.
    Public Function DateStyle(ByVal d As Date, ByVal style As Integer) As String
        If Styles.ContainsKey(style) Then Return d.ToString(Styles(style), Inv)
        ' Every style missing from the table gets this default. SQL Server has its own formats for
        ' valid styles such as 109 or 113 and rejects numbers that are no style. It also pads the
        ' day and hour to two places with a space, which this format does not.
        Return d.ToString("MMM d yyyy h:mmtt", Inv).Replace(" 0", "  ")
    End Function

    Public Function DtCast(ByVal v As Object, ByVal dateOnly As Boolean) As Object
        If IsNul(v) Then Return DBNull.Value
        Dim d As Date
        If Not AsDate(v, d) Then Throw New Exception("Conversion failed when converting date and/or time from character string.")
        If dateOnly Then d = d.Date
        Return FmtDate(d)
    End Function

    ' Value read from SQLite to the value the client gets: decl is the column's declared type,
    ' hint the type a top-level CAST/CONVERT (or the like) gave the select item.
    Public Function OutValue(ByVal v As Object, ByVal decl As String, ByVal hint As String) As Object
        If IsNul(v) Then Return DBNull.Value
        Dim d As String = If(decl, "").ToUpperInvariant()
        Dim kind As String = If(hint, "")
        If kind = "" Then
            If d.StartsWith("TSQL_DATETIME") Then
                kind = "dt"
            ElseIf d.StartsWith("TSQL_DECIMAL") OrElse d.StartsWith("TSQL_NUMERIC") Then
                Dim m As Match = Regex.Match(d, ",\s*(\d+)\s*\)")
                kind = "dec:" & If(m.Success, m.Groups(1).Value, "0")
            ElseIf d.StartsWith("TSQL_MONEY") Then
                kind = "dec:4"
            ElseIf d.StartsWith("TSQL_FLOAT") Then
                kind = "float"
            ElseIf d.StartsWith("TSQL_INT") OrElse d.StartsWith("TSQL_BIT") OrElse d = "INTEGER" Then
                kind = "int"
            ElseIf d.StartsWith("TSQL_VARCHAR") OrElse d.StartsWith("TSQL_GUID") Then
                kind = "str"
            ElseIf d = "" AndAlso TypeOf v Is String AndAlso DateText.IsMatch(CStr(v)) Then
                kind = "dt"   ' a datetime column's text that came through an aggregate or a derived table
            End If
        End If
        Dim x As Object = Nothing
        If kind = "dt" Then
            Dim dt As Date
            If AsDate(v, dt) Then Return dt
        ElseIf kind.StartsWith("dec:") Then
            Dim sc As Integer = CInt(kind.Substring(4))
            If TryNum(v, x) Then Return Decimal.Parse(Math.Round(ToDecimal(x), sc, MidpointRounding.AwayFromZero).ToString("F" & sc, Inv), Inv)
        ElseIf kind = "float" Then
            If TryNum(v, x) Then Return CDbl(x)
        ElseIf kind = "int" Then
            If TryNum(v, x) Then Return If(TypeOf x Is Long, x, CObj(CLng(Math.Truncate(CDbl(x)))))
        ElseIf kind = "str" Then
            If Not TypeOf v Is String AndAlso Not TypeOf v Is Byte() Then Return ToStr(v)
        End If
        Return v
    End Function

    ' Makes every column hold one type, as a SQL Server result column does (numbers win over
    ' numeric text, else everything becomes text).
    Public Sub Homogenize(ByVal rows As List(Of Object()), ByVal n As Integer)
        For c As Integer = 0 To n - 1
            Dim kinds As New HashSet(Of Type)
            Dim strs As New List(Of Object)
            For Each r As Object() In rows
                If Not IsNul(r(c)) Then kinds.Add(r(c).GetType())
                If TypeOf r(c) Is String Then strs.Add(r(c))
            Next
            If kinds.Count <= 1 Then Continue For
            Dim x As Object = Nothing, dt As Date
            Dim target As Type = GetType(String)
            Dim nums As Boolean = kinds.Contains(GetType(Long)) OrElse kinds.Contains(GetType(Double)) OrElse kinds.Contains(GetType(Decimal))
            If nums AndAlso Not kinds.Contains(GetType(Date)) AndAlso Not kinds.Contains(GetType(Byte())) AndAlso strs.TrueForAll(Function(s) TryNum(s, x)) Then
                If kinds.Contains(GetType(Double)) OrElse strs.Exists(Function(s) TryNum(s, x) AndAlso TypeOf x Is Double) Then
                    target = GetType(Double)
                Else
                    target = If(kinds.Contains(GetType(Decimal)), GetType(Decimal), GetType(Long))
                End If
            ElseIf kinds.SetEquals({GetType(Date), GetType(String)}) AndAlso strs.TrueForAll(Function(s) TryDate(CStr(s), dt)) Then
                target = GetType(Date)
            End If
            For Each r As Object() In rows
                If IsNul(r(c)) Then Continue For
                If target Is GetType(String) Then
                    r(c) = ToStr(r(c))
                ElseIf target Is GetType(Date) Then
                    If AsDate(r(c), dt) Then r(c) = dt
                ElseIf TryNum(r(c), x) Then
                    If target Is GetType(Double) Then
                        r(c) = CDbl(x)
                    ElseIf target Is GetType(Long) Then
                        r(c) = CLng(x)
                    ElseIf Not TypeOf r(c) Is Decimal Then
                        r(c) = ToDecimal(x)
                    End If
                End If
            Next
        Next
    End Sub
End Module

' tsql('name', args...): the T-SQL functions the translator calls. An error is returned as an
' Exception object, which Mono.Data.Sqlite reports as the statement's SQLite error.
<SqliteFunction(Name:="tsql", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Public Class TsqlFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal a As Object()) As Object
        Try
            Dim x As Object = Nothing
            Select Case CStr(a(0))
                Case "add"
                    Return TVal.Add(a(1), a(2))
                Case "dec"
                    Return TVal.DecCast(a(1), CInt(a(2)), a.Length > 3)
                Case "nz"   ' a divisor: SQL Server stops at zero, where SQLite gives NULL
                    If TVal.TryNum(a(1), x) AndAlso CDbl(x) = 0 Then Throw New Exception("Divide by zero error encountered.")
                    Return a(1)
                Case "str"
                    Return TVal.StrCast(a(1), CInt(a(2)), CInt(a(3)), CInt(a(4)))
                Case "dt"
                    Return TVal.DtCast(a(1), a.Length > 2 AndAlso CInt(a(2)) = 1)
                Case "newid"
                    Return Guid.NewGuid().ToString().ToUpperInvariant()
                Case "numeq"   ' a number and a text that reads as the same number
                    Dim y As Object = Nothing
                    If (TypeOf a(1) Is String) = (TypeOf a(2) Is String) OrElse Not TVal.TryNum(a(1), x) OrElse Not TVal.TryNum(a(2), y) Then Return 0L
                    Return If(CDbl(x) = CDbl(y), 1L, 0L)
                Case "rowcount"   ' once per row, from the INSTEAD OF triggers of partitioned views
                    TVal.RowCounter += 1
                    Return 0L
                Case Else   ' right
                    If TVal.IsNul(a(1)) OrElse TVal.IsNul(a(2)) Then Return DBNull.Value
                    Dim s As String = TVal.ToStr(a(1))
                    ' A negative length gives an empty string here, while SQL Server's RIGHT
                    ' raises an invalid length error.
                    Dim n As Integer = Math.Max(CInt(a(2)), 0)
                    Return If(n >= s.Length, s, s.Substring(s.Length - n))
            End Select
        Catch ex As Exception
            Return ex
        End Try
    End Function
End Class

' Text columns: case-insensitive and blind to trailing spaces, like Chinese_PRC_CI_AS.
<SqliteFunction(Name:="TSQLCI", FuncType:=FunctionType.Collation)>
Public Class CollCi
    Inherits SqliteFunction
    Public Overrides Function Compare(ByVal a As String, ByVal b As String) As Integer
        ' Order follows upper-cased code points. Chinese characters and other non-ASCII text
        ' therefore sort by code point rather than in the collation's culture order, though
        ' equality still ignores case and trailing spaces.
        Return String.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), StringComparison.OrdinalIgnoreCase)
    End Function
End Class

' datetime columns: texts compare as the dates they name ('2026-01-05' = '2026-01-05 00:00:00').
<SqliteFunction(Name:="TSQLDT", FuncType:=FunctionType.Collation)>
Public Class CollDt
    Inherits SqliteFunction
    Public Overrides Function Compare(ByVal a As String, ByVal b As String) As Integer
        Dim x, y As Date
        If TVal.TryDate(a, x) AndAlso TVal.TryDate(b, y) Then Return Date.Compare(x, y)
        Return String.CompareOrdinal(a, b)
    End Function
End Class
