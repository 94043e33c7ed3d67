' Stands in for Microsoft SQL Server: the TDS side (packets, PRELOGIN, LOGIN7, SQL batches,
' sp_executesql RPCs, attention) that Mono's SqlClient speaks; the SQL itself goes to Engine.
Imports System.Globalization
Imports System.Net.Sockets

''' <summary>
''' Run reads one message at a time through ReadMessage and dispatches on its packet type. PRELOGIN
''' is answered with fixed options and LOGIN7 with fixed tokens plus the requested database. SQL
''' batches and sp_executesql RPCs are decoded into SQL text and a parameter dictionary and passed
''' to Engine.Run, and Reply encodes the results or the error. Every answer is built as a token
''' stream by TokenWriter and cut into packets by Send. Login changes packetSize only after its own
''' reply has been sent, so that reply still goes out in the old packet size.
''' </summary>
Public Class TdsConnection

    ' Collation sent at login and with every string column: SQL_Latin1_General_CP1_CI_AS (LCID 0x0409, sort id 52).
    ' Code page 1252 is in Mono's I18N.West, which Mono's corlib package always brings.
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}
    Private Const ServerName As String = "SqlServer"

    ' Column kinds of a result set.
    Private Const KString As Integer = 0, KInt As Integer = 1, KFloat As Integer = 2
    Private Const KDecimal As Integer = 3, KDate As Integer = 4, KBinary As Integer = 5

    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private ReadOnly db As Engine
    Private ReadOnly spid As Integer
    Private packetSize As Integer = 4096

    Public Sub New(ByVal client As TcpClient, ByVal db As Engine, ByVal spid As Integer)
        Me.client = client
        Me.net = client.GetStream()
        Me.db = db
        Me.spid = spid
    End Sub

    ' Serves one client connection until it closes.
    Public Sub Run()
        Try
            Dim type As Integer
            Dim payload() As Byte = Nothing
            Do While ReadMessage(type, payload)
                Select Case type
                    Case &H12
                        Prelogin()
                    Case &H10
                        Login(payload)
                    Case &H1
                        Batch(payload)
                    Case &H3
                        Rpc(payload)
                    Case &H6 ' attention: the request already ran to its end, so just acknowledge it
                        Dim w As New TokenWriter()
                        WriteDone(w, &HFD, &H20, 0, 0)
                        Send(w.ToArray())
                    Case Else
                        Reply(Nothing, "TDS request type 0x" & Hex(type) & " is not supported.", False)
                End Select
            Loop
        Catch ex As IOException
            ' the client went away
        Catch ex As Exception
            Console.Error.WriteLine("connection " & spid & ": " & ex.ToString())
        Finally
            client.Close()
        End Try
    End Sub

    ' ---------------------------------------------------------------- packets

    ' Reads one message (all its packets up to the one with the EOM bit). False when the client closed.
    ' The status bits for connection reset (0x08, 0x10) are accepted and need nothing here; a message
    ' whose last packet has the ignore bit (0x02) was abandoned by the client and is skipped.
    Private Function ReadMessage(ByRef type As Integer, ByRef payload() As Byte) As Boolean
        Dim buf As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFull(header, 8) Then Return False
            type = header(0)
            Dim length As Integer = header(2) * 256 + header(3)
            If length < 8 Then Throw New IOException("bad TDS packet length")
            Dim body(length - 9) As Byte
            If Not ReadFull(body, length - 8) Then Return False
            buf.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then
                If (header(1) And 2) = 0 Then Exit Do
                buf.SetLength(0)
            End If
        Loop
        payload = buf.ToArray()
        Return True
    End Function

    Private Function ReadFull(ByVal buf() As Byte, ByVal count As Integer) As Boolean
        Dim got As Integer = 0
        Do While got < count
            Dim n As Integer = net.Read(buf, got, count - got)
            If n <= 0 Then Return False
            got += n
        Loop
        Return True
    End Function

    ' Sends a tabular result (type 0x04), split into packets of the negotiated size.
    Private Sub Send(ByVal data() As Byte)
        Dim room As Integer = packetSize - 8
        Dim pos As Integer = 0
        Dim id As Integer = 1
        Do
            Dim n As Integer = Math.Min(room, data.Length - pos)
            Dim last As Boolean = pos + n >= data.Length
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, 1, 0)
            packet(2) = CByte((n + 8) >> 8)
            packet(3) = CByte((n + 8) And 255)
            packet(4) = CByte((spid >> 8) And 255)
            packet(5) = CByte(spid And 255)
            packet(6) = CByte(id And 255)
            Buffer.BlockCopy(data, pos, packet, 8, n)
            net.Write(packet, 0, packet.Length)
            pos += n
            id += 1
            If last Then Exit Do
        Loop
    End Sub

    ' ---------------------------------------------------------------- login

    Private Sub Prelogin()
        ' Options VERSION, ENCRYPTION (0x02: not supported, so no TLS), INSTOPT, MARS; then 0xFF.
        Dim w As New TokenWriter()
        Dim offset As Integer = 4 * 5 + 1
        Dim options()() As Byte = {New Byte() {11, 0, &HB, &HB8, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim ids() As Integer = {0, 1, 2, 4}
        For i As Integer = 0 To 3
            w.U8(ids(i))
            w.U8(offset >> 8)
            w.U8(offset)
            w.U8(options(i).Length >> 8)
            w.U8(options(i).Length)
            offset += options(i).Length
        Next
        w.U8(&HFF)
        For i As Integer = 0 To 3
            w.Bytes(options(i))
        Next
        Send(w.ToArray())
    End Sub

    ' LOGIN7: any user is accepted. Answers ENVCHANGE database, collation and packet size, LOGINACK, DONE.
    Private Sub Login(ByVal p() As Byte)
        ' SQL Server checks the user name and password and answers a failed login with an error.
        ' In this stub those LOGIN7 fields are never read, so every login succeeds.
        Dim version As UInteger = BitConverter.ToUInt32(p, 4)
        If version = 0 Then version = &H74000004UI
        Dim wanted As Integer = BitConverter.ToInt32(p, 8)
        Dim database As String = "master"
        Dim dbOffset As Integer = BitConverter.ToUInt16(p, 68)
        Dim dbLength As Integer = BitConverter.ToUInt16(p, 70)
        If dbLength > 0 AndAlso dbOffset + dbLength * 2 <= p.Length Then
            database = Encoding.Unicode.GetString(p, dbOffset, dbLength * 2)
        End If
        Dim newSize As Integer = packetSize
        If wanted >= 512 AndAlso wanted <= 32767 Then newSize = wanted

        Dim w As New TokenWriter()
        Dim b As New TokenWriter()
        b.U8(1)
        b.BVarChar(database)
        b.BVarChar("master")
        w.Token(&HE3, b)
        b = New TokenWriter()
        b.U8(7)
        b.U8(5)
        b.Bytes(Collation)
        b.U8(0)
        w.Token(&HE3, b)
        b = New TokenWriter()
        b.U8(4)
        b.BVarChar(newSize.ToString(CultureInfo.InvariantCulture))
        b.BVarChar(packetSize.ToString(CultureInfo.InvariantCulture))
        w.Token(&HE3, b)
        b = New TokenWriter()
        b.U8(1)
        b.U8(CInt(version >> 24))
        b.U8(CInt((version >> 16) And 255UI))
        b.U8(CInt((version >> 8) And 255UI))
        b.U8(CInt(version And 255UI))
        b.BVarChar("Microsoft SQL Server")
        b.U8(11)
        b.U8(0)
        b.U8(&HB)
        b.U8(&HB8)
        w.Token(&HAD, b)
        WriteDone(w, &HFD, 0, 0, 0)
        Send(w.ToArray())
        packetSize = newSize
    End Sub

    ' ---------------------------------------------------------------- requests

    ' ALL_HEADERS starts with its own total length; the text or RPC follows it.
    Private Shared Function SkipAllHeaders(ByVal p() As Byte) As Integer
        If p.Length >= 4 Then
            Dim total As Integer = BitConverter.ToInt32(p, 0)
            If total >= 4 AndAlso total <= p.Length Then Return total
        End If
        Return 0
    End Function

    Private Sub Batch(ByVal p() As Byte)
        Dim start As Integer = SkipAllHeaders(p)
        Dim sql As String = Encoding.Unicode.GetString(p, start, p.Length - start)
        Execute(sql, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), False)
    End Sub

    ' RPC: only sp_executesql (by name or ProcID 10): statement, declarations, then the named parameters.
    Private Sub Rpc(ByVal p() As Byte)
        Dim sql As String = Nothing
        Dim params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Try
            Dim r As New PayloadReader(p, SkipAllHeaders(p))
            Dim nameLength As Integer = r.U16()
            Dim name As String
            If nameLength = &HFFFF Then
                Dim procId As Integer = r.U16()
                name = If(procId = 10, "sp_executesql", "procedure id " & procId)
            Else
                name = r.Text(nameLength)
            End If
            r.U16() ' option flags
            If Not name.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Could not find stored procedure '" & name & "'.")
            End If
            Dim index As Integer = 0
            Do While Not r.AtEnd
                Dim nextByte As Integer = r.Peek()
                If nextByte = &H80 OrElse nextByte = &HFF OrElse nextByte = &HFE Then Exit Do ' a further RPC: not used
                Dim paramName As String = r.BVarChar()
                r.U8() ' status flags
                Dim value As Object = ReadValue(r)
                If index = 0 Then
                    sql = Convert.ToString(value)
                ElseIf index >= 2 Then
                    If Not paramName.StartsWith("@") Then paramName = "@" & paramName
                    params(paramName) = value
                End If
                index += 1
            Loop
            If sql Is Nothing Then Throw New ArgumentException("sp_executesql expects the parameter '@statement'.")
        Catch ex As Exception
            Reply(Nothing, ex.Message, True)
            Return
        End Try
        Execute(sql, params, True)
    End Sub

    Private Sub Execute(ByVal sql As String, ByVal params As IDictionary(Of String, Object), ByVal inProc As Boolean)
        Dim results As List(Of StatementResult) = Nothing
        Dim errorText As String = Nothing
        Try
            results = db.Run(sql, params)
        Catch ex As EngineException
            results = ex.Results
            errorText = ex.Message
        Catch ex As Exception
            errorText = ex.Message
        End Try
        Reply(results, errorText, inProc)
    End Sub

    ' The statements' results, then the error if there is one; inside an RPC DONEINPROC, RETURNSTATUS and DONEPROC.
    Private Sub Reply(ByVal results As List(Of StatementResult), ByVal errorText As String, ByVal inProc As Boolean)
        If results Is Nothing Then results = New List(Of StatementResult)()
        Dim w As New TokenWriter()
        For i As Integer = 0 To results.Count - 1
            Dim more As Boolean = inProc OrElse errorText IsNot Nothing OrElse i < results.Count - 1
            WriteResult(w, results(i), If(inProc, &HFF, &HFD), more)
        Next
        Dim status As Integer = 0
        If errorText IsNot Nothing Then
            WriteError(w, errorText)
            status = 2
        End If
        If inProc Then
            w.U8(&H79)
            w.I32(If(errorText Is Nothing, 0, 1))
            WriteDone(w, &HFE, status, 0, 0)
        ElseIf errorText IsNot Nothing OrElse results.Count = 0 Then
            WriteDone(w, &HFD, status, 0, 0)
        End If
        Send(w.ToArray())
    End Sub

    ' ---------------------------------------------------------------- parameter values

    ' Reads a parameter's TYPE_INFO and value, of the types Mono's SqlClient sends for the values the
    ' tests hand in. NULL comes back as Nothing; integers and bits as Long.
    Private Shared Function ReadValue(ByVal r As PayloadReader) As Object
        Dim type As Integer = r.U8()
        Select Case type
            Case &H26, &H68                                ' INTN, BITN
                r.U8() ' max length
                Dim n As Integer = r.U8()
                If n = 0 Then Return Nothing
                If type = &H68 Then Return If(r.U8() <> 0, 1L, 0L)
                If n = 1 Then Return CLng(r.U8())
                If n = 2 Then Return CLng(r.I16())
                If n = 4 Then Return CLng(r.I32())
                Return r.I64()
            Case &H6A, &H6C                                ' DECIMALN, NUMERICN
                r.U8() ' max length
                r.U8() ' precision
                Dim scale As Integer = r.U8()
                Dim n As Integer = r.U8()
                If n = 0 Then Return Nothing
                Dim positive As Boolean = r.U8() = 1
                Return ToDecimal(r.Bytes(n - 1), scale, positive)
            Case &HA5, &HE7                                ' BIGVARBINARY, NVARCHAR
                Dim max As Integer = r.U16()
                If type = &HE7 Then r.Bytes(5) ' collation
                Dim data() As Byte
                If max = &HFFFF Then
                    data = r.Plp()
                Else
                    Dim n As Integer = r.U16()
                    data = If(n = &HFFFF, Nothing, r.Bytes(n))
                End If
                If data Is Nothing OrElse type = &HA5 Then Return data
                Return Encoding.Unicode.GetString(data)
            ' SQL Server accepts parameters of every TDS type. This stub refuses any type not
            ' listed above, such as FLTN or DATETIME, and the refusal reaches the client as an
            ' error.
            Case Else
                Throw New NotSupportedException("Parameter type 0x" & Hex(type) & " is not supported.")
        End Select
    End Function

    ' A DECIMALN magnitude (little-endian, up to 16 bytes) with its scale.
    Private Shared Function ToDecimal(ByVal magnitude() As Byte, ByVal scale As Integer, ByVal positive As Boolean) As Object
        Dim b(15) As Byte
        Array.Copy(magnitude, b, Math.Min(16, magnitude.Length))
        If scale <= 28 AndAlso BitConverter.ToInt32(b, 12) = 0 Then
            Return New Decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), Not positive, CByte(scale))
        End If
        Dim value As Double = 0
        For i As Integer = 15 To 0 Step -1
            value = value * 256 + b(i)
        Next
        value /= Math.Pow(10, scale)
        Return If(positive, value, -value)
    End Function

    ' ---------------------------------------------------------------- results

    Private Shared Sub WriteDone(ByVal w As TokenWriter, ByVal token As Integer, ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long)
        w.U8(token)
        w.U16(status)
        w.U16(curCmd)
        w.I64(count)
    End Sub

    Private Shared Sub WriteError(ByVal w As TokenWriter, ByVal message As String)
        If message Is Nothing Then message = "Error"
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        Dim b As New TokenWriter()
        b.I32(50000)
        b.U8(1)
        b.U8(16)
        b.U16(message.Length)
        b.Bytes(Encoding.Unicode.GetBytes(message))
        b.BVarChar(ServerName)
        b.BVarChar("")
        b.I32(1)
        w.Token(&HAA, b)
    End Sub

    ' One statement: its result set (when it is a query) and its DONE / DONEINPROC with count and CurCmd.
    Private Shared Sub WriteResult(ByVal w As TokenWriter, ByVal r As StatementResult, ByVal doneToken As Integer, ByVal more As Boolean)
        Dim curCmd As Integer = 0
        Select Case If(r.Command, "").ToUpperInvariant()
            Case "SELECT"
                curCmd = &HC1
            Case "INSERT"
                curCmd = &HC3
            Case "DELETE"
                curCmd = &HC4
            Case "UPDATE"
                curCmd = &HC5
        End Select
        Dim count As Long = r.RowCount
        If r.IsQuery AndAlso r.Columns IsNot Nothing AndAlso r.Columns.Count > 0 Then
            Dim rows As List(Of Object()) = If(r.Rows, New List(Of Object())())
            WriteRows(w, r.Columns, rows)
            count = rows.Count
            If curCmd = 0 Then curCmd = &HC1
        End If
        Dim status As Integer = If(curCmd <> 0, &H10, 0) Or If(more, 1, 0)
        WriteDone(w, doneToken, status, curCmd, Math.Max(0, count))
    End Sub

    ' COLMETADATA (every column nullable, its type from the values it holds), then one ROW per row.
    Private Shared Sub WriteRows(ByVal w As TokenWriter, ByVal columns As List(Of String), ByVal rows As List(Of Object()))
        Dim n As Integer = columns.Count
        Dim kinds(n - 1) As Integer, scales(n - 1) As Integer, big(n - 1) As Boolean
        For c As Integer = 0 To n - 1
            kinds(c) = ColumnKind(rows, c, scales(c), big(c))
        Next
        w.U8(&H81)
        w.U16(n)
        For c As Integer = 0 To n - 1
            w.U32(0)     ' user type
            ' SQL Server sends each column's declared nullability and type. This stub marks every
            ' column nullable and infers the type from the values.
            w.U16(1)     ' flags: nullable
            Select Case kinds(c)
                Case KInt
                    w.U8(&H26)
                    ' Every integer column is described as an 8-byte INTN, so a reader gets Int64
                    ' even where SQL Server would describe a declared int or smallint with its own
                    ' width.
                    w.U8(8)
                Case KFloat
                    w.U8(&H6D)
                    w.U8(8)
                Case KDecimal
                    w.U8(&H6A)
                    w.U8(17)
                    ' Precision is always 38 here, while SQL Server sends the column's declared
                    ' precision. A reader that checks precision therefore sees 38 for every
                    ' decimal column.
                    w.U8(38)
                    w.U8(scales(c))
                Case KDate
                    w.U8(&H6F)
                    w.U8(8)
                Case KBinary
                    w.U8(&HA5)
                    w.U16(If(big(c), &HFFFF, 8000))
                Case Else
                    w.U8(&HE7)
                    w.U16(If(big(c), &HFFFF, 8000))
                    w.Bytes(Collation)
            End Select
            Dim name As String = If(columns(c), "")
            If name.Length > 128 Then name = name.Substring(0, 128)
            w.BVarChar(name)
        Next
        For Each row As Object() In rows
            w.U8(&HD1)
            For c As Integer = 0 To n - 1
                WriteValue(w, kinds(c), scales(c), big(c), CellOf(row, c))
            Next
        Next
    End Sub

    Private Shared Function CellOf(ByVal row() As Object, ByVal c As Integer) As Object
        If row Is Nothing OrElse c >= row.Length OrElse TypeOf row(c) Is DBNull Then Return Nothing
        Return row(c)
    End Function

    Private Shared Function KindOf(ByVal v As Object) As Integer
        If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse
           TypeOf v Is SByte OrElse TypeOf v Is UShort OrElse TypeOf v Is UInteger OrElse TypeOf v Is Boolean Then Return KInt
        If TypeOf v Is Double OrElse TypeOf v Is Single Then Return KFloat
        If TypeOf v Is Decimal Then Return KDecimal
        If TypeOf v Is Date Then Return KDate
        If TypeOf v Is Byte() Then Return KBinary
        Return KString
    End Function

    ' Integers: INTN; with doubles: FLTN; with decimals only: DECIMALN; anything else mixed or all null: NVARCHAR.
    Private Shared Function ColumnKind(ByVal rows As List(Of Object()), ByVal c As Integer, ByRef scale As Integer, ByRef big As Boolean) As Integer
        Dim kind As Integer = -1
        For Each row As Object() In rows
            Dim v As Object = CellOf(row, c)
            If v Is Nothing Then Continue For
            Dim k As Integer = KindOf(v)
            If kind = -1 OrElse kind = k Then
                kind = k
            ElseIf kind >= KInt AndAlso kind <= KDecimal AndAlso k >= KInt AndAlso k <= KDecimal Then
                kind = If(kind = KFloat OrElse k = KFloat, KFloat, KDecimal)
            Else
                kind = KString
            End If
        Next
        If kind = -1 Then kind = KString
        scale = 0
        big = False
        For Each row As Object() In rows
            Dim v As Object = CellOf(row, c)
            If v Is Nothing Then Continue For
            If kind = KDecimal AndAlso TypeOf v Is Decimal Then scale = Math.Max(scale, (Decimal.GetBits(CDec(v))(3) >> 16) And 255)
            If kind = KString AndAlso AsText(v).Length > 4000 Then big = True
            If kind = KBinary AndAlso CType(v, Byte()).Length > 8000 Then big = True
        Next
        If kind = KDecimal Then
            ' lower the scale until every value still fits the 96 bits of a .NET Decimal
            Do While scale > 0
                Dim fits As Boolean = True
                For Each row As Object() In rows
                    Dim v As Object = CellOf(row, c)
                    If v IsNot Nothing AndAlso ScaledWords(Convert.ToDecimal(v), scale)(3) <> 0 Then fits = False
                Next
                If fits Then Exit Do
                scale -= 1
            Loop
        End If
        Return kind
    End Function

    Private Shared Sub WriteValue(ByVal w As TokenWriter, ByVal kind As Integer, ByVal scale As Integer, ByVal big As Boolean, ByVal v As Object)
        If v Is Nothing Then
            If kind = KString OrElse kind = KBinary Then
                If big Then w.I64(-1) Else w.U16(&HFFFF)
            Else
                w.U8(0)
            End If
            Return
        End If
        Select Case kind
            Case KInt
                w.U8(8)
                w.I64(If(TypeOf v Is Boolean, If(CBool(v), 1L, 0L), Convert.ToInt64(v)))
            Case KFloat
                ' a Single (SQLite's REAL through Mono.Data.Sqlite) goes by its shortest text, so 12.345F stays 12.345
                Dim x As Double = If(TypeOf v Is Single, Double.Parse(CSng(v).ToString("R", CultureInfo.InvariantCulture), CultureInfo.InvariantCulture), Convert.ToDouble(v))
                w.U8(8)
                w.Bytes(BitConverter.GetBytes(x))
            Case KDecimal
                Dim words() As UInteger = ScaledWords(Convert.ToDecimal(v), scale)
                Dim zero As Boolean = words(0) = 0 AndAlso words(1) = 0 AndAlso words(2) = 0 AndAlso words(3) = 0
                w.U8(17)
                w.U8(If(Convert.ToDecimal(v) < 0 AndAlso Not zero, 0, 1))
                For i As Integer = 0 To 3
                    w.U32(words(i))
                Next
            Case KDate
                WriteDateTime(w, CDate(v))
            Case Else
                Dim data() As Byte = If(kind = KBinary, CType(v, Byte()), Encoding.Unicode.GetBytes(AsText(v)))
                If big Then
                    w.I64(data.Length)
                    If data.Length > 0 Then
                        w.U32(data.Length)
                        w.Bytes(data)
                    End If
                    w.U32(0)
                Else
                    w.U16(data.Length)
                    w.Bytes(data)
                End If
        End Select
    End Sub

    ' The magnitude of a decimal rounded to the scale, as four little-endian 32-bit words.
    Private Shared Function ScaledWords(ByVal d As Decimal, ByVal scale As Integer) As UInteger()
        d = Decimal.Round(d, scale, MidpointRounding.AwayFromZero)
        Dim bits() As Integer = Decimal.GetBits(d)
        Dim words() As UInteger = {CUInt(bits(0) And &HFFFFFFFFL), CUInt(bits(1) And &HFFFFFFFFL), CUInt(bits(2) And &HFFFFFFFFL), 0UI}
        For i As Integer = ((bits(3) >> 16) And 255) + 1 To scale
            Dim carry As ULong = 0
            For j As Integer = 0 To 3
                Dim x As ULong = CULng(words(j)) * 10UL + carry
                words(j) = CUInt(x And &HFFFFFFFFUL)
                carry = x >> 32
            Next
        Next
        Return words
    End Function

    ' DATETIME: days since 1900-01-01 and 1/300 seconds since midnight.
    Private Shared Sub WriteDateTime(ByVal w As TokenWriter, ByVal d As Date)
        If d < New Date(1753, 1, 1) Then d = New Date(1753, 1, 1)
        Dim days As Integer = (d.Date - New Date(1900, 1, 1)).Days
        Dim ticks As Long = CLng(Math.Floor(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond + 0.5))
        If ticks > 25919999 Then ticks = 25919999
        w.U8(8)
        w.I32(days)
        w.U32(ticks)
    End Sub

    Private Shared Function AsText(ByVal v As Object) As String
        If TypeOf v Is String Then Return CStr(v)
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is Byte() Then Return "0x" & BitConverter.ToString(CType(v, Byte())).Replace("-", "")
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Single Then Return CSng(v).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

End Class

' Builds a token stream (little-endian, as TDS writes its numbers).
Friend Class TokenWriter
    Private ReadOnly ms As New MemoryStream()

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(ms.Length)
        End Get
    End Property

    Public Sub U8(ByVal v As Integer)
        ms.WriteByte(CByte(v And 255))
    End Sub

    Public Sub U16(ByVal v As Integer)
        U8(v)
        U8(v >> 8)
    End Sub

    Public Sub U32(ByVal v As Long)
        For i As Integer = 0 To 3
            U8(CInt((v >> (8 * i)) And 255))
        Next
    End Sub

    Public Sub I32(ByVal v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub I64(ByVal v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub Bytes(ByVal b() As Byte)
        ms.Write(b, 0, b.Length)
    End Sub

    ' B_VARCHAR: a length in characters (one byte), then UCS-2.
    Public Sub BVarChar(ByVal s As String)
        U8(s.Length)
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ' A token whose body is prefixed by its USHORT length (ENVCHANGE, LOGINACK, ERROR).
    Public Sub Token(ByVal type As Integer, ByVal body As TokenWriter)
        U8(type)
        U16(body.Length)
        Bytes(body.ToArray())
    End Sub

    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function
End Class

' Reads a request's payload.
Friend Class PayloadReader
    Private ReadOnly data() As Byte
    Private pos As Integer

    Public Sub New(ByVal data() As Byte, ByVal start As Integer)
        Me.data = data
        Me.pos = start
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return pos >= data.Length
        End Get
    End Property

    Public Function Peek() As Integer
        Return data(pos)
    End Function

    Public Function Bytes(ByVal n As Integer) As Byte()
        If n < 0 OrElse pos + n > data.Length Then Throw New InvalidDataException("The RPC request is shorter than its contents say.")
        Dim b(n - 1) As Byte
        Buffer.BlockCopy(data, pos, b, 0, n)
        pos += n
        Return b
    End Function

    Public Function U8() As Integer
        Return Bytes(1)(0)
    End Function

    Public Function U16() As Integer
        Return BitConverter.ToUInt16(Bytes(2), 0)
    End Function

    Public Function I16() As Short
        Return BitConverter.ToInt16(Bytes(2), 0)
    End Function

    Public Function I32() As Integer
        Return BitConverter.ToInt32(Bytes(4), 0)
    End Function

    Public Function I64() As Long
        Return BitConverter.ToInt64(Bytes(8), 0)
    End Function

    Public Function Text(ByVal chars As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(chars * 2))
    End Function

    Public Function BVarChar() As String
        Return Text(U8())
    End Function

    ' PLP: total length (all ones for NULL), then chunks each with its length, ended by a zero-length chunk.
    Public Function Plp() As Byte()
        Dim total As Long = I64()
        If total = -1 Then Return Nothing
        Dim buf As New MemoryStream()
        Do
            Dim n As Integer = I32()
            If n = 0 Then Exit Do
            buf.Write(Bytes(n), 0, n)
        Loop
        Return buf.ToArray()
    End Function
End Class
