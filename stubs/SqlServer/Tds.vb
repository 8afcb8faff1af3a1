' Stands in for SQL Server: one client connection speaking TDS 7.4 as System.Data.SqlClient uses it
' (PRELOGIN without encryption, LOGIN7, SQL batches, RPC sp_executesql, ATTENTION). Each request
' runs on the session's own PostgreSQL connection; results go back as COLMETADATA / ROW / DONE.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports Npgsql
Imports NpgsqlTypes

Public Class TdsSession

    ' SQL_Latin1_General_CP1_CI_AS: LCID 1033, flags, sort id 52.
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Epoch As New DateTime(1900, 1, 1)

    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private ReadOnly buf As New MemoryStream
    Private ReadOnly w As BinaryWriter
    Private packetSize As Integer = 4096
    Private resetRequested As Boolean
    Private pg As NpgsqlConnection

    Public Sub New(c As TcpClient)
        client = c
        net = c.GetStream()
        w = New BinaryWriter(buf)
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim msg = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10
                        If Not Login(msg) Then Send() : Exit Do
                    Case &H1 : Batch(msg)
                    Case &H3 : Rpc(msg)
                    Case &H6 : Done(&HFD, &H20, 0, 0)           ' ATTENTION: acknowledge
                    ' Requests of other types, such as transaction-manager requests, only get a
                    ' DONE here. No PostgreSQL transaction is begun, committed or rolled back, so
                    ' each statement commits on its own, unlike SQL Server.
                    Case Else : Done(&HFD, 0, 0, 0)             ' e.g. transaction manager: nothing to do
                End Select
                Send()
            Loop
        Catch ex As Exception
            Console.WriteLine("session ended: " & ex.Message)
        Finally
            If pg IsNot Nothing Then pg.Dispose()
            client.Close()
        End Try
    End Sub

    ' ---- packets ----

    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim h(7) As Byte
        Do
            If Not ReadFull(h) Then Return Nothing
            type = h(0)
            If (h(1) And &H18) <> 0 Then resetRequested = True
            Dim b(CInt(h(2)) * 256 + h(3) - 9) As Byte
            If Not ReadFull(b) Then Return Nothing
            body.Write(b, 0, b.Length)
            If (h(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadFull(b As Byte()) As Boolean
        Dim n = 0
        While n < b.Length
            Dim r = net.Read(b, n, b.Length - n)
            If r <= 0 Then Return False
            n += r
        End While
        Return True
    End Function

    Private Sub Send()
        w.Flush()
        Dim data = buf.ToArray()
        buf.SetLength(0)
        Dim pos = 0, id = 1
        While pos < data.Length
            Dim n = Math.Min(packetSize - 8, data.Length - pos)
            Dim last = pos + n = data.Length
            Dim h As Byte() = {4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, CByte(id And 255), 0}
            net.Write(h, 0, 8)
            net.Write(data, pos, n)
            pos += n : id += 1
        End While
    End Sub

    ' ---- login ----

    Private Sub PreLogin()
        ' VERSION 15.0.2000, ENCRYPTION = 2 (not supported), INSTOPT 0, MARS 0.
        w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                            15, 0, 7, &HD0, 0, 0, 2, 0, 0})
    End Sub

    ''' <summary>
    ''' The password in LOGIN7 is never read, and the user name only appears in the error text. Any
    ''' login therefore succeeds as long as the PostgreSQL database opens, whereas SQL Server checks
    ''' the credentials.
    ''' </summary>
    Private Function Login(m As Byte()) As Boolean
        Dim size = BitConverter.ToInt32(m, 8)
        If size >= 512 AndAlso size <= 32767 Then packetSize = size
        Dim user = LoginString(m, 40)
        Dim db = LoginString(m, 68)
        If db = "" Then db = "master"
        Try
            pg = New NpgsqlConnection(PgConnectionString(If(db.ToLowerInvariant() = "master", "postgres", db.ToLowerInvariant())))
            pg.Open()
        Catch ex As Exception
            pg = Nothing
            Dim pe = TryCast(ex, PostgresException)
            ErrorToken(4060, 11, "Cannot open database """ & db & """ requested by the login. " &
                       If(pe IsNot Nothing AndAlso pe.SqlState = "3D000", "The login failed.", ex.Message))
            ErrorToken(18456, 14, "Login failed for user '" & user & "'.")
            Done(&HFD, 2, 0, 0)
            Return False
        End Try
        EnvChange(1, db, "master")
        w.Write(CByte(&HE3)) : w.Write(CUShort(8)) : w.Write(CByte(7)) : w.Write(CByte(5)) : w.Write(Collation) : w.Write(CByte(0))
        Dim prog = "Microsoft SQL Server"
        w.Write(CByte(&HAD)) : w.Write(CUShort(10 + prog.Length * 2))
        w.Write(New Byte() {1, &H74, 0, 0, 4}) : BVarChar(prog) : w.Write(New Byte() {15, 0, 7, &HD0})
        EnvChange(4, packetSize.ToString(), packetSize.ToString())
        Done(&HFD, 0, 0, 0)
        Return True
    End Function

    Private Shared Function LoginString(m As Byte(), off As Integer) As String
        Return Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, off), BitConverter.ToUInt16(m, off + 2) * 2)
    End Function

    ' ---- requests ----

    Private Sub Batch(m As Byte())
        Dim p = CInt(BitConverter.ToUInt32(m, 0))           ' skip ALL_HEADERS
        Execute(Encoding.Unicode.GetString(m, p, m.Length - p), Nothing, False)
    End Sub

    Private Sub Rpc(m As Byte())
        Dim p = CInt(BitConverter.ToUInt32(m, 0))           ' skip ALL_HEADERS
        Dim proc As String
        Dim nameLen As Integer = BitConverter.ToUInt16(m, p) : p += 2
        If nameLen = &HFFFF Then
            proc = "#" & BitConverter.ToUInt16(m, p) : p += 2
        Else
            proc = Encoding.Unicode.GetString(m, p, nameLen * 2).ToLowerInvariant() : p += nameLen * 2
        End If
        p += 2                                              ' option flags
        Dim sql As String = Nothing
        Dim pars As New List(Of NpgsqlParameter)
        Dim index = 0
        While p < m.Length AndAlso m(p) <> &H80 AndAlso m(p) <> &HFF
            Dim name = Encoding.Unicode.GetString(m, p + 1, m(p) * 2)
            p += 1 + m(p) * 2 + 1                           ' name, status flags
            Dim t As NpgsqlDbType
            Dim v = ReadValue(m, p, t)
            If index = 0 Then
                sql = CStr(If(TypeOf v Is Byte(), Encoding.Unicode.GetString(CType(v, Byte())), v))
            ElseIf index >= 2 Then
                pars.Add(New NpgsqlParameter(name.TrimStart("@"c), t) With {.Value = If(v, DBNull.Value)})
            End If
            index += 1
        End While
        ' Only sp_executesql, by name or as procedure id 10, is run. Any other procedure answers
        ' error 2812, even where SQL Server would find and run it.
        If proc = "#10" OrElse proc = "sp_executesql" Then
            Execute(sql, pars, True)
        Else
            ErrorToken(2812, 16, "Could not find stored procedure '" & proc & "'.")
            Done(&HFE, 2, 0, 0)
        End If
    End Sub

    ' Reads one RPC parameter (TYPE_INFO + value) at p; returns Nothing for NULL.
    Private Shared Function ReadValue(m As Byte(), ByRef p As Integer, ByRef t As NpgsqlDbType) As Object
        Dim ty = m(p) : p += 1
        Dim n As Integer
        Select Case ty
            Case &H26                                       ' INTN
                t = If(m(p) = 8, NpgsqlDbType.Bigint, NpgsqlDbType.Integer)
                n = m(p + 1) : p += 2 + n
                Select Case n
                    Case 1 : Return CInt(m(p - 1))
                    Case 2 : Return CInt(BitConverter.ToInt16(m, p - 2))
                    Case 4 : Return BitConverter.ToInt32(m, p - 4)
                    Case 8 : Return BitConverter.ToInt64(m, p - 8)
                End Select
                Return Nothing
            Case &H68                                       ' BITN: sent as int 0/1 (the schema has no boolean columns)
                t = NpgsqlDbType.Integer
                n = m(p + 1) : p += 2 + n
                Return If(n = 0, Nothing, If(m(p - 1) <> 0, 1, 0))
            Case &H6A, &H6C                                 ' DECIMALN, NUMERICN
                t = NpgsqlDbType.Numeric
                Dim scale = m(p + 2)
                n = m(p + 3) : p += 4
                If n = 0 Then Return Nothing
                Dim mag(15) As Byte
                Array.Copy(m, p + 1, mag, 0, n - 1)
                Dim d As New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), m(p) = 0, scale)
                p += n
                Return d
            Case &H6D                                       ' FLTN
                t = NpgsqlDbType.Double
                n = m(p + 1) : p += 2 + n
                If n = 4 Then Return CDbl(BitConverter.ToSingle(m, p - 4))
                If n = 8 Then Return BitConverter.ToDouble(m, p - 8)
                Return Nothing
            Case &H6E                                       ' MONEYN
                t = NpgsqlDbType.Numeric
                n = m(p + 1) : p += 2 + n
                If n = 4 Then Return BitConverter.ToInt32(m, p - 4) / 10000D
                If n = 8 Then Return ((CLng(BitConverter.ToInt32(m, p - 8)) << 32) Or BitConverter.ToUInt32(m, p - 4)) / 10000D
                Return Nothing
            Case &H6F                                       ' DATETIMN
                t = NpgsqlDbType.Timestamp
                n = m(p + 1) : p += 2 + n
                If n = 4 Then Return Epoch.AddDays(BitConverter.ToUInt16(m, p - 4)).AddMinutes(BitConverter.ToUInt16(m, p - 2))
                If n = 8 Then Return Epoch.AddDays(BitConverter.ToInt32(m, p - 8)).AddTicks(CLng(Math.Round(BitConverter.ToUInt32(m, p - 4) * 100000.0 / 3)))
                Return Nothing
            Case &H28                                       ' DATEN
                t = NpgsqlDbType.Date
                n = m(p) : p += 1 + n
                If n = 0 Then Return Nothing
                Return DateTime.MinValue.AddDays(m(p - 3) Or (CInt(m(p - 2)) << 8) Or (CInt(m(p - 1)) << 16))
            Case &H2A                                       ' DATETIME2N
                t = NpgsqlDbType.Timestamp
                Dim scale = m(p)
                n = m(p + 1) : p += 2
                If n = 0 Then Return Nothing
                Dim tb(7) As Byte
                Array.Copy(m, p, tb, 0, n - 3)
                Dim days = m(p + n - 3) Or (CInt(m(p + n - 2)) << 8) Or (CInt(m(p + n - 1)) << 16)
                p += n
                Return DateTime.MinValue.AddDays(days).AddTicks(BitConverter.ToInt64(tb, 0) * CLng(10 ^ (7 - scale)))
            Case &H24                                       ' GUID
                t = NpgsqlDbType.Uuid
                n = m(p + 1) : p += 2 + n
                If n = 0 Then Return Nothing
                Return New Guid(m.AsSpan(p - 16, 16))
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD         ' NVARCHAR, NCHAR, VARCHAR, CHAR, VARBINARY, BINARY
                Dim maxLen As Integer = BitConverter.ToUInt16(m, p) : p += 2
                If ty <> &HA5 AndAlso ty <> &HAD Then p += 5 ' collation
                Dim data As Byte() = Nothing
                If maxLen = &HFFFF Then
                    data = ReadPlp(m, p)
                Else
                    n = BitConverter.ToUInt16(m, p) : p += 2
                    If n <> &HFFFF Then data = m.AsSpan(p, n).ToArray() : p += n
                End If
                ' Strings go as "unknown", so PostgreSQL gives them the type the context asks for
                ' (as SQL Server converts nvarchar to the column's type).
                t = If(ty = &HA5 OrElse ty = &HAD, NpgsqlDbType.Bytea, NpgsqlDbType.Unknown)
                If data Is Nothing OrElse t = NpgsqlDbType.Bytea Then Return data
                Return If(ty = &HE7 OrElse ty = &HEF, Encoding.Unicode.GetString(data), Encoding.Latin1.GetString(data))
        End Select
        Throw New NotSupportedException("TDS parameter type 0x" & ty.ToString("X2") & " is not supported by the stand-in.")
    End Function

    Private Shared Function ReadPlp(m As Byte(), ByRef p As Integer) As Byte()
        Dim total = BitConverter.ToUInt64(m, p) : p += 8
        If total = UInt64.MaxValue Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = CInt(BitConverter.ToUInt32(m, p)) : p += 4
            If n = 0 Then Return ms.ToArray()
            ms.Write(m, p, n) : p += n
        Loop
    End Function

    ' ---- execution ----

    Private Sub Execute(sql As String, pars As List(Of NpgsqlParameter), rpc As Boolean)
        Dim inner As Byte = If(rpc, &HFF, &HFD)             ' DONEINPROC inside an RPC, DONE in a batch
        Dim final As Byte = If(rpc, &HFE, &HFD)             ' DONEPROC / DONE
        If resetRequested Then                              ' ENVCHANGE 18: connection reset acknowledged
            ' Only the ENVCHANGE acknowledgement is sent. The PostgreSQL session keeps its
            ' temporary tables and settings, whereas SQL Server resets the connection's state.
            w.Write(New Byte() {&HE3, 3, 0, 18, 0, 0}) : resetRequested = False
        End If
        Try
            Dim tr = TSql.Translate(sql)
            If Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_TRACE") IsNot Nothing Then Console.WriteLine("SQL: " & tr.Text)
            Dim affected = -1
            If tr.Text.Trim() <> "" Then
                Using cmd As New NpgsqlCommand(tr.Text, pg)
                    If pars IsNot Nothing Then cmd.Parameters.AddRange(pars.ToArray())
                    Using r = cmd.ExecuteReader()
                        Do
                            If r.FieldCount > 0 Then ResultSet(r, tr.Names, inner)
                        Loop While r.NextResult()
                        affected = r.RecordsAffected
                    End Using
                End Using
            End If
            Done(final, If(affected >= 0, &H10, 0), 0, Math.Max(affected, 0))
        Catch ex As Exception
            Dim pe = TryCast(ex, PostgresException)
            Console.WriteLine("error: " & ex.Message & " in: " & sql)
            ' Every translation or PostgreSQL error goes back as number 50000, severity 16, with
            ' PostgreSQL's message text. SQL Server would send its own error numbers and messages
            ' instead.
            ErrorToken(50000, 16, If(pe IsNot Nothing, pe.MessageText, ex.Message))
            Done(final, 2, 0, 0)
        End Try
    End Sub

    Private Sub ResultSet(r As NpgsqlDataReader, names As Dictionary(Of String, String), doneToken As Byte)
        Dim n = r.FieldCount
        Dim kinds(n - 1) As Type
        Dim scales(n - 1) As Byte
        For i = 0 To n - 1
            kinds(i) = r.GetFieldType(i)
        Next
        Dim rows As New List(Of Object())
        ' The whole result is buffered before COLMETADATA, so a decimal column's scale is the
        ' largest scale seen in its values (0 when all are NULL). SQL Server takes the scale from
        ' the column's declared type instead.
        While r.Read()
            Dim row(n - 1) As Object
            For i = 0 To n - 1
                If r.IsDBNull(i) Then Continue For
                row(i) = r.GetValue(i)
                If kinds(i) Is GetType(Decimal) Then scales(i) = Math.Max(scales(i), CType(row(i), Decimal).Scale)
            Next
            rows.Add(row)
        End While
        ' COLMETADATA
        w.Write(CByte(&H81)) : w.Write(CUShort(n))
        For i = 0 To n - 1
            ' Every column is sent as nullable, whatever PostgreSQL knows of it. Decimals go with
            ' precision 38, and strings and unlisted types go as NVARCHAR(MAX), so the types and
            ' sizes a client reads differ from SQL Server's declared ones.
            w.Write(0UI) : w.Write(CUShort(9))              ' user type, flags: nullable, updatability unknown
            Select Case kinds(i)
                Case GetType(Boolean) : w.Write(New Byte() {&H68, 1})
                Case GetType(Short) : w.Write(New Byte() {&H26, 2})
                Case GetType(Integer) : w.Write(New Byte() {&H26, 4})
                Case GetType(Long), GetType(UInteger) : w.Write(New Byte() {&H26, 8})
                Case GetType(Decimal) : w.Write(New Byte() {&H6A, 17, 38, scales(i)})
                Case GetType(Single) : w.Write(New Byte() {&H6D, 4})
                Case GetType(Double) : w.Write(New Byte() {&H6D, 8})
                Case GetType(DateTime) : w.Write(New Byte() {&H6F, 8})
                Case GetType(Byte()) : w.Write(CByte(&HA5)) : w.Write(UShort.MaxValue)
                Case Else : w.Write(CByte(&HE7)) : w.Write(UShort.MaxValue) : w.Write(Collation)   ' NVARCHAR(MAX)
            End Select
            BVarChar(TSql.ColumnName(r.GetName(i), names))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i = 0 To n - 1
                WriteValue(kinds(i), scales(i), row(i))
            Next
        Next
        Done(doneToken, &H11, &HC1, rows.Count)             ' MORE | COUNT, command SELECT
    End Sub

    Private Sub WriteValue(k As Type, scale As Byte, v As Object)
        Select Case k
            Case GetType(Boolean), GetType(Short), GetType(Integer), GetType(Long), GetType(UInteger), GetType(Single), GetType(Double), GetType(DateTime), GetType(Decimal)
                If v Is Nothing Then w.Write(CByte(0)) : Return
        End Select
        Select Case k
            Case GetType(Boolean) : w.Write(CByte(1)) : w.Write(CByte(If(CBool(v), 1, 0)))
            Case GetType(Short) : w.Write(CByte(2)) : w.Write(CShort(v))
            Case GetType(Integer) : w.Write(CByte(4)) : w.Write(CInt(v))
            Case GetType(Long), GetType(UInteger) : w.Write(CByte(8)) : w.Write(CLng(v))
            Case GetType(Single) : w.Write(CByte(4)) : w.Write(CSng(v))
            Case GetType(Double) : w.Write(CByte(8)) : w.Write(CDbl(v))
            Case GetType(Decimal)
                Dim d = CDec(v) + New Decimal(0, 0, 0, False, scale)   ' brings the value to the column's scale
                Dim bits = Decimal.GetBits(d)
                w.Write(CByte(17)) : w.Write(CByte(If(d < 0, 0, 1)))
                w.Write(bits(0)) : w.Write(bits(1)) : w.Write(bits(2)) : w.Write(0)
            Case GetType(DateTime)
                Dim d = CDate(v)
                Dim ticks = Math.Min(25919999L, CLng(Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0)))
                w.Write(CByte(8)) : w.Write((d.Date - Epoch).Days) : w.Write(CUInt(ticks))
            Case Else                                       ' PLP: NVARCHAR(MAX) / VARBINARY(MAX)
                If v Is Nothing Then w.Write(UInt64.MaxValue) : Return
                Dim b = If(TypeOf v Is Byte(), CType(v, Byte()),
                           Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
                w.Write(CULng(b.Length))
                If b.Length > 0 Then w.Write(CUInt(b.Length)) : w.Write(b)
                w.Write(0UI)
        End Select
    End Sub

    ' ---- tokens ----

    Private Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
        w.Write(token) : w.Write(CUShort(status)) : w.Write(CUShort(curCmd)) : w.Write(count)
    End Sub

    Private Sub ErrorToken(number As Integer, severity As Byte, text As String)
        Dim server = "JK_SQL"
        w.Write(CByte(&HAA)) : w.Write(CUShort(4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        w.Write(number) : w.Write(CByte(1)) : w.Write(severity)
        w.Write(CUShort(text.Length)) : w.Write(Encoding.Unicode.GetBytes(text))
        BVarChar(server) : BVarChar("") : w.Write(1)
    End Sub

    Private Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + (newValue.Length + oldValue.Length) * 2))
        w.Write(type) : BVarChar(newValue) : BVarChar(oldValue)
    End Sub

    Private Sub BVarChar(s As String)
        w.Write(CByte(s.Length)) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

End Class
