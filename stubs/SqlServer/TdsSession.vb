' Stand-in for SQL Server (part of stubs/SqlServer): one TDS client connection, served on its own thread,
' with its own PostgreSQL connection (Npgsql) opened with the login's user name and password.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports Npgsql

Public Class TdsSession
  ' TDS message types
  Private Const PKT_SQLBATCH As Byte = &H1, PKT_RPC As Byte = &H3, PKT_REPLY As Byte = &H4, PKT_ATTENTION As Byte = &H6
  Private Const PKT_BULKLOAD As Byte = &H7, PKT_TRANSMGR As Byte = &HE, PKT_LOGIN7 As Byte = &H10, PKT_PRELOGIN As Byte = &H12
  ' tokens
  Private Const TOK_COLMETADATA As Byte = &H81, TOK_ROW As Byte = &HD1, TOK_DONE As Byte = &HFD, TOK_DONEPROC As Byte = &HFE
  Private Const TOK_DONEINPROC As Byte = &HFF, TOK_ERROR As Byte = &HAA, TOK_INFO As Byte = &HAB, TOK_LOGINACK As Byte = &HAD
  Private Const TOK_ENVCHANGE As Byte = &HE3, TOK_RETURNSTATUS As Byte = &H79, TOK_RETURNVALUE As Byte = &HAC
  ' DONE status bits
  Private Const DONE_MORE As Integer = &H1, DONE_ERROR As Integer = &H2, DONE_COUNT As Integer = &H10, DONE_ATTN As Integer = &H20

  ''' <summary>
  ''' ERROR and INFO tokens always carry this fixed name, where SQL Server sends its own instance
  ''' name.
  ''' </summary>
  Private Const ServerName As String = "SQLSTANDIN"
  Private Shared _nextSpid As Integer = 50
  Private Shared _nextTx As Long = 0

  Private ReadOnly _client As TcpClient
  Private ReadOnly _stream As NetworkStream
  Private ReadOnly _spid As Integer
  Private _packetSize As Integer = 4096
  Private _pg As NpgsqlConnection
  Private _out As New TdsWriter
  Private _txDescriptor As Long = 0 ' 0: no open transaction
  Private _userName As String = ""

  Private Sub New(client As TcpClient)
    _client = client
    _client.NoDelay = True
    _stream = client.GetStream()
    _spid = Threading.Interlocked.Increment(_nextSpid)
  End Sub

  Public Shared Sub Run(client As TcpClient)
    Dim s As New TdsSession(client)
    Try
      s.Serve()
    Catch ex As Exception
      Log("connection ended: " & ex.Message)
    Finally
      Try
        s._pg?.Dispose()
      Catch
      End Try
      client.Close()
    End Try
  End Sub

#Region "Packets"
  Private Function ReadFully(buf As Byte(), offset As Integer, count As Integer) As Boolean
    While count > 0
      Dim n = _stream.Read(buf, offset, count)
      If n <= 0 Then Return False
      offset += n
      count -= n
    End While
    Return True
  End Function

  ''' <summary>Reads one whole message (all its packets); Nothing at end of stream.</summary>
  Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
    Dim ms As New MemoryStream
    Dim header(7) As Byte
    Dim first = True
    Do
      If Not ReadFully(header, 0, 8) Then Return Nothing
      If first Then
        type = header(0)
        status = header(1)
        first = False
      End If
      Dim length = (CInt(header(2)) << 8) Or header(3)
      Dim body(length - 9) As Byte
      If length > 8 AndAlso Not ReadFully(body, 0, length - 8) Then Return Nothing
      ms.Write(body, 0, length - 8)
      If (header(1) And &H1) <> 0 Then Exit Do
    Loop
    Return ms.ToArray()
  End Function

  Private Sub SendMessage(type As Byte, payload As Byte())
    Dim max = _packetSize - 8
    Dim offset = 0
    Dim packetId = 1
    Do
      Dim n = Math.Min(max, payload.Length - offset)
      Dim last = offset + n >= payload.Length
      Dim packet(n + 7) As Byte
      packet(0) = type
      packet(1) = If(last, CByte(1), CByte(0))
      packet(2) = CByte(((n + 8) >> 8) And &HFF)
      packet(3) = CByte((n + 8) And &HFF)
      packet(4) = CByte((_spid >> 8) And &HFF)
      packet(5) = CByte(_spid And &HFF)
      packet(6) = CByte(packetId And &HFF)
      packet(7) = 0
      Array.Copy(payload, offset, packet, 8, n)
      _stream.Write(packet, 0, packet.Length)
      offset += n
      packetId += 1
      If last Then Exit Do
    Loop
    _stream.Flush()
  End Sub

  Private Sub FlushReply()
    SendMessage(PKT_REPLY, _out.ToArray())
    _out = New TdsWriter
  End Sub
#End Region

#Region "Tokens"
  Private Sub WriteDone(token As Byte, status As Integer, rowCount As Long)
    _out.U8(token)
    _out.U16(status)
    _out.U16(0)
    _out.I64(Math.Max(0, rowCount))
  End Sub

  Private Sub WriteMessage(token As Byte, number As Integer, state As Integer, cls As Integer, text As String, Optional proc As String = "", Optional line As Integer = 1)
    If text.Length > 4000 Then text = text.Substring(0, 4000)
    Dim body As New TdsWriter
    body.I32(number)
    body.U8(state)
    body.U8(cls)
    body.UsVarchar(text)
    body.BVarchar(ServerName)
    body.BVarchar(If(proc, ""))
    body.I32(line)
    _out.U8(token)
    _out.U16(body.Length)
    _out.Bytes(body.ToArray())
  End Sub

  ''' <summary>
  ''' Errors default to number 50000 and class 16, so PostgreSQL failures reach clients under one
  ''' number instead of SQL Server's per-error numbers.
  ''' </summary>
  Private Sub WriteError(text As String, Optional number As Integer = 50000, Optional cls As Integer = 16, Optional proc As String = "")
    Log("error: " & text)
    WriteMessage(TOK_ERROR, number, 1, cls, text, proc)
  End Sub

  Private Sub WriteEnvChange(type As Integer, newValue As Byte(), oldValue As Byte())
    Dim body As New TdsWriter
    body.U8(type)
    body.U8(newValue.Length)
    body.Bytes(newValue)
    body.U8(oldValue.Length)
    body.Bytes(oldValue)
    _out.U8(TOK_ENVCHANGE)
    _out.U16(body.Length)
    _out.Bytes(body.ToArray())
  End Sub

  Private Sub WriteEnvChangeString(type As Integer, newValue As String, oldValue As String)
    Dim body As New TdsWriter
    body.U8(type)
    body.BVarchar(newValue)
    body.BVarchar(oldValue)
    _out.U8(TOK_ENVCHANGE)
    _out.U16(body.Length)
    _out.Bytes(body.ToArray())
  End Sub

  Private Sub OnNotice(sender As Object, e As NpgsqlNoticeEventArgs)
    Log("notice: " & e.Notice.MessageText)
    WriteMessage(TOK_INFO, 0, 1, 0, e.Notice.MessageText)
  End Sub
#End Region

#Region "Serve"
  Private Sub Serve()
    Do
      Dim type As Byte, status As Byte
      Dim payload = ReadMessage(type, status)
      If payload Is Nothing Then Return
      ' Bits 0x08 (reset) and 0x10 (reset keeping the transaction) are treated alike: an open
      ' transaction is rolled back in both cases, whereas SQL Server keeps it for 0x10.
      If _pg IsNot Nothing AndAlso (status And &H18) <> 0 Then ResetConnection()
      Select Case type
        Case PKT_PRELOGIN
          SendMessage(PKT_REPLY, PreLoginReply())
        Case PKT_LOGIN7
          If Not Login(payload) Then
            FlushReply()
            Return
          End If
        Case PKT_SQLBATCH
          SqlBatch(payload)
        Case PKT_RPC
          Rpc(payload)
        Case PKT_TRANSMGR
          TransactionManager(payload)
        Case PKT_BULKLOAD
          BulkLoad(payload)
        Case PKT_ATTENTION
          ' Each request has already run to its end before the next message is read, so attention
          ' cancels nothing here and only gets a DONE with the attention bit, unlike SQL Server,
          ' which stops the running request.
          WriteDone(TOK_DONE, DONE_ATTN, 0)
        Case Else
          WriteError($"TDS message type 0x{type:X2} is not supported by the SQL Server stand-in")
          WriteDone(TOK_DONE, DONE_ERROR, 0)
      End Select
      If _out.Length > 0 Then FlushReply()
    Loop
  End Sub

  Private Function PreLoginReply() As Byte()
    ' options: VERSION, ENCRYPTION (ENCRYPT_NOT_SUP: no TLS), INSTOPT, THREADID, MARS, terminator
    Dim data As Byte()() = {
      New Byte() {15, 0, &H7, &HD0, 0, 0},
      New Byte() {2},
      New Byte() {0},
      New Byte() {},
      New Byte() {0}}
    Dim headerLen = data.Length * 5 + 1
    Dim w As New TdsWriter
    Dim offset = headerLen
    For i = 0 To data.Length - 1
      w.U8(i)
      w.U8(offset >> 8) : w.U8(offset And &HFF)
      w.U8(data(i).Length >> 8) : w.U8(data(i).Length And &HFF)
      offset += data(i).Length
    Next
    w.U8(&HFF)
    For Each d In data
      w.Bytes(d)
    Next
    Return w.ToArray()
  End Function

  Private Shared Function LoginString(p As Byte(), at As Integer) As String
    Dim ib = BitConverter.ToUInt16(p, at)
    Dim cch = BitConverter.ToUInt16(p, at + 2)
    If cch = 0 Then Return ""
    Return Encoding.Unicode.GetString(p, ib, cch * 2)
  End Function

  Private Function Login(p As Byte()) As Boolean
    Dim requestedPacketSize = BitConverter.ToInt32(p, 8)
    _userName = LoginString(p, 40)
    ' The password is sent with each byte's nibbles swapped and XORed with 0xA5 (TDS LOGIN7 encoding).
    Dim ib = BitConverter.ToUInt16(p, 44)
    Dim cch = BitConverter.ToUInt16(p, 46)
    Dim pw(cch * 2 - 1) As Byte
    For i = 0 To pw.Length - 1
      Dim b = p(ib + i) Xor &HA5
      pw(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
    Next
    Dim password = Encoding.Unicode.GetString(pw)
    Dim appName = LoginString(p, 48)
    Dim database = LoginString(p, 68)
    Log($"login user={_userName} database={database} app={appName}")

    ' PostgreSQL checks the login instead of SQL Server logins. User and database names are
    ' lower-cased, and an empty or master database maps to postgres, so user SA asking for master
    ' opens postgres as sa.
    Dim csb As New NpgsqlConnectionStringBuilder With {
      .Host = PgHost, .Port = PgPort,
      .Username = _userName.ToLowerInvariant(), .Password = password,
      .Database = If(database = "" OrElse database.Equals("master", StringComparison.OrdinalIgnoreCase), "postgres", database.ToLowerInvariant()),
      .SearchPath = "dbo,public", .Pooling = False, .Enlist = False, .Timeout = 15,
      .ApplicationName = If(appName.Length > 60, appName.Substring(0, 60), appName)}
    Dim pg As New NpgsqlConnection(csb.ConnectionString)
    Try
      pg.Open()
    Catch ex As PostgresException When ex.SqlState = "3D000"
      WriteError($"Cannot open database ""{database}"" requested by the login. The login failed.", 4060, 11)
      WriteError($"Login failed for user '{_userName}'.", 18456, 14)
      WriteDone(TOK_DONE, DONE_ERROR, 0)
      Return False
    Catch ex As Exception
      Log("login refused: " & ex.Message)
      WriteError($"Login failed for user '{_userName}'.", 18456, 14)
      WriteDone(TOK_DONE, DONE_ERROR, 0)
      Return False
    End Try
    _pg = pg
    AddHandler _pg.Notice, AddressOf OnNotice

    WriteEnvChangeString(1, If(database = "", "master", database), "master")
    WriteEnvChange(7, TdsType.DefaultCollation, New Byte() {})
    WriteEnvChangeString(2, "us_english", "")
    If requestedPacketSize < 512 OrElse requestedPacketSize > 32767 Then requestedPacketSize = 4096
    WriteEnvChangeString(4, requestedPacketSize.ToString(), "4096")
    ' LOGINACK: interface SQL, TDS 7.4, program name and version 15.0.2000
    Dim ack As New TdsWriter
    ack.U8(1)
    ack.Bytes(New Byte() {&H74, 0, 0, &H4})
    ack.BVarchar("Microsoft SQL Server")
    ack.Bytes(New Byte() {15, 0, &H7, &HD0})
    _out.U8(TOK_LOGINACK)
    _out.U16(ack.Length)
    _out.Bytes(ack.ToArray())
    WriteDone(TOK_DONE, 0, 0)
    FlushReply()
    _packetSize = requestedPacketSize
    Return True
  End Function

  Private Sub ResetConnection()
    Log("reset connection")
    Try
      If _txDescriptor <> 0 Then
        Execute("ROLLBACK")
        _txDescriptor = 0
      End If
      Execute("DISCARD ALL")
    Catch ex As Exception
      Log("reset failed: " & ex.Message)
    End Try
    WriteEnvChange(18, New Byte() {}, New Byte() {})
  End Sub

  Private Sub Execute(sql As String)
    Using cmd As New NpgsqlCommand(sql, _pg)
      cmd.ExecuteNonQuery()
    End Using
  End Sub
#End Region

#Region "Result sets"
  ''' <summary>Writes the reader's current result as COLMETADATA + ROWs; returns the row count, or -1 for
  ''' a function returning void (no result set sent).</summary>
  Private Function WriteResultSet(reader As NpgsqlDataReader, ByRef firstRow As Object(), ByRef names As String()) As Long
    Dim n = reader.FieldCount
    Dim rows As New List(Of Object())
    While reader.Read()
      Dim values(n - 1) As Object
      reader.GetValues(values)
      rows.Add(values)
    End While
    names = New String(n - 1) {}
    For i = 0 To n - 1
      names(i) = reader.GetName(i)
    Next
    firstRow = If(rows.Count > 0, rows(0), Nothing)
    If n = 1 AndAlso reader.GetDataTypeName(0) = "void" Then Return -1

    Dim types(n - 1) As TdsType
    For i = 0 To n - 1
      types(i) = ColumnType(reader.GetFieldType(i), reader.GetDataTypeName(i), rows, i)
    Next
    _out.U8(TOK_COLMETADATA)
    _out.U16(n)
    ' Each column is flagged nullable whatever PostgreSQL allows, where SQL Server sends each
    ' column's real nullability.
    For i = 0 To n - 1
      _out.U32(0) ' user type
      _out.U16(&H1) ' nullable
      types(i).Write(_out)
      _out.BVarchar(If(names(i).Length > 128, names(i).Substring(0, 128), names(i)))
    Next
    For Each row In rows
      _out.U8(TOK_ROW)
      For i = 0 To n - 1
        types(i).WriteValue(_out, ColumnValue(types(i), row(i)))
      Next
    Next
    Return rows.Count
  End Function

  Private Shared Function ColumnValue(t As TdsType, v As Object) As Object
    If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
    If t.IsCharType AndAlso TypeOf v Is Array AndAlso Not TypeOf v Is Byte() Then
      Dim parts As New List(Of String)
      For Each item In DirectCast(v, Array)
        parts.Add(Convert.ToString(item, Globalization.CultureInfo.InvariantCulture))
      Next
      Return "{" & String.Join(",", parts) & "}"
    End If
    If t.IsCharType AndAlso TypeOf v Is Boolean Then Return If(CBool(v), "true", "false")
    Return v
  End Function

  ''' <summary>
  ''' Types follow the .NET field type and the fetched values, not declared column types as in SQL
  ''' Server. Text is nvarchar of 8000 bytes, or max past 4000 characters. Decimals are precision 38
  ''' with the largest scale seen, capped to fit 28 digits (12345.678 gives scale 3).
  ''' </summary>
  Private Shared Function ColumnType(ft As Type, pgType As String, rows As List(Of Object()), col As Integer) As TdsType
    Select Case True
      Case ft Is GetType(Boolean) : Return New TdsType(TdsType.BITN, 1)
      Case ft Is GetType(Byte), ft Is GetType(SByte), ft Is GetType(Short) : Return New TdsType(TdsType.INTN, 2)
      Case ft Is GetType(Integer) : Return New TdsType(TdsType.INTN, 4)
      Case ft Is GetType(Long), ft Is GetType(UInteger) : Return New TdsType(TdsType.INTN, 8)
      Case ft Is GetType(Single) : Return New TdsType(TdsType.FLTN, 4)
      Case ft Is GetType(Double) : Return New TdsType(TdsType.FLTN, 8)
      Case ft Is GetType(Decimal)
        Dim scale = 0, intDigits = 1
        For Each r In rows
          If TypeOf r(col) Is Decimal Then
            Dim d = DirectCast(r(col), Decimal)
            scale = Math.Max(scale, (Decimal.GetBits(d)(3) >> 16) And &HFF)
            intDigits = Math.Max(intDigits, Math.Truncate(Math.Abs(d)).ToString(Globalization.CultureInfo.InvariantCulture).Length)
          End If
        Next
        scale = Math.Min(scale, Math.Max(0, 28 - intDigits))
        Return New TdsType(TdsType.DECIMALN, 17, 38, CByte(scale))
      Case ft Is GetType(DateTime)
        If pgType = "date" Then Return New TdsType(TdsType.DATEN)
        Return New TdsType(TdsType.DATETIME2N, 8, 0, 7)
      Case ft Is GetType(TimeSpan) AndAlso pgType.StartsWith("time")
        Return New TdsType(TdsType.TIMEN, 5, 0, 7)
      Case ft Is GetType(DateTimeOffset) : Return New TdsType(TdsType.DATETIMEOFFSETN, 10, 0, 7)
      Case ft Is GetType(Guid) : Return New TdsType(TdsType.GUIDTYPE, 16)
      Case ft Is GetType(Byte())
        Dim longest = 0
        For Each r In rows
          If TypeOf r(col) Is Byte() Then longest = Math.Max(longest, DirectCast(r(col), Byte()).Length)
        Next
        Return New TdsType(TdsType.BIGVARBIN, If(longest > 8000, &HFFFF, 8000))
      Case Else
        Dim longest = 0
        For Each r In rows
          If r(col) IsNot Nothing AndAlso Not TypeOf r(col) Is DBNull Then longest = Math.Max(longest, Convert.ToString(r(col), Globalization.CultureInfo.InvariantCulture).Length)
        Next
        Return New TdsType(TdsType.NVARCHAR, If(longest > 4000, &HFFFF, 8000))
    End Select
  End Function
#End Region

#Region "SQL batch"
  Private Sub SqlBatch(payload As Byte())
    Dim r As New TdsReader(payload)
    r.SkipAllHeaders()
    Dim sql = r.Ucs(r.Remaining \ 2)
    Log("batch: " & sql)
    If BulkCopy.IsMetadataQuery(sql) Then
      BulkCopy.WriteMetadata(Me, sql)
      Return
    End If
    If BulkCopy.IsInsertBulk(sql) Then
      _pendingBulk = BulkCopy.ParseInsertBulk(sql)
      WriteDone(TOK_DONE, 0, 0)
      Return
    End If
    If sql.Trim().Length = 0 Then
      WriteDone(TOK_DONE, 0, 0)
      Return
    End If
    RunText(TSql.Rewrite(sql), Nothing, TOK_DONE)
  End Sub

  ''' <summary>Runs text (with optional parameters) and writes its result sets, each ending with a DONE
  ''' of the given token, and a final DONE. Errors become ERROR tokens.</summary>
  Private Sub RunText(sql As String, parameters As List(Of NpgsqlParameter), doneToken As Byte)
    Try
      Using cmd As New NpgsqlCommand(sql, _pg)
        cmd.CommandTimeout = 0
        If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters.ToArray())
        Using reader = cmd.ExecuteReader()
          Do
            If reader.FieldCount > 0 Then
              Dim firstRow As Object() = Nothing, names As String() = Nothing
              Dim count = WriteResultSet(reader, firstRow, names)
              If count >= 0 Then WriteDone(doneToken, DONE_MORE Or DONE_COUNT, count)
            End If
          Loop While reader.NextResult()
          Dim affected = reader.RecordsAffected
          If doneToken = TOK_DONE Then
            WriteDone(TOK_DONE, If(affected >= 0, DONE_COUNT, 0), affected)
          Else
            If affected >= 0 Then WriteDone(doneToken, DONE_MORE Or DONE_COUNT, affected)
            WriteDone(TOK_DONEPROC, 0, 0)
          End If
        End Using
      End Using
    Catch ex As PostgresException
      WriteError(ex.MessageText)
      WriteDone(If(doneToken = TOK_DONE, TOK_DONE, TOK_DONEPROC), DONE_ERROR, 0)
    Catch ex As Exception
      WriteError(ex.Message)
      WriteDone(If(doneToken = TOK_DONE, TOK_DONE, TOK_DONEPROC), DONE_ERROR, 0)
    End Try
  End Sub
#End Region

#Region "RPC"
  Private Class RpcParam
    Public Name As String
    Public Ordinal As Integer
    Public IsOutput As Boolean
    Public Type As TdsType
    Public Value As Object
  End Class

  Private Sub Rpc(payload As Byte())
    Dim r As New TdsReader(payload)
    r.SkipAllHeaders()
    While r.Remaining > 0
      Dim nameLen = r.U16()
      Dim procName As String = Nothing
      Dim procId = 0
      If nameLen = &HFFFF Then
        procId = r.U16()
      Else
        procName = r.Ucs(nameLen)
      End If
      r.U16() ' option flags
      Dim params As New List(Of RpcParam)
      Dim ordinal = 0
      While r.Remaining > 0
        Dim b = r.Buf(r.Pos)
        If b = &HFF OrElse b = &H80 OrElse b = &HFE Then
          r.Pos += 1
          Exit While
        End If
        Dim p As New RpcParam With {.Name = r.BVarchar(), .Ordinal = ordinal}
        p.IsOutput = (r.U8() And &H1) <> 0
        p.Type = TdsType.Read(r)
        p.Value = p.Type.ReadValue(r)
        params.Add(p)
        ordinal += 1
      End While
      ' Only procedure id 10 (sp_executesql) or a name ending in sp_executesql runs as a batch;
      ' ids SQL Server also serves, such as sp_prepare (11) or sp_execute (12), get an error.
      If procId = 10 OrElse (procName IsNot Nothing AndAlso procName.ToLowerInvariant().EndsWith("sp_executesql")) Then
        ExecuteSql(params)
      ElseIf procName Is Nothing Then
        WriteError($"RPC procedure id {procId} is not supported by the SQL Server stand-in")
        WriteDone(TOK_DONEPROC, DONE_ERROR, 0)
      Else
        CallFunction(procName, params)
      End If
    End While
  End Sub

  Private Shared Function ParamName(name As String) As String
    Return name.TrimStart("@"c).ToLowerInvariant()
  End Function

  Private Shared Function ToNpgsql(name As String, p As RpcParam) As NpgsqlParameter
    Dim np As New NpgsqlParameter With {.ParameterName = name, .Value = If(p.Value, DBNull.Value)}
    Dim t As NpgsqlTypes.NpgsqlDbType
    Select Case p.Type.Id
      Case TdsType.INT1, TdsType.INT2 : t = NpgsqlTypes.NpgsqlDbType.Smallint
      Case TdsType.INT4 : t = NpgsqlTypes.NpgsqlDbType.Integer
      Case TdsType.INT8 : t = NpgsqlTypes.NpgsqlDbType.Bigint
      Case TdsType.INTN
        t = If(p.Type.MaxLen = 8, NpgsqlTypes.NpgsqlDbType.Bigint, If(p.Type.MaxLen = 4, NpgsqlTypes.NpgsqlDbType.Integer, NpgsqlTypes.NpgsqlDbType.Smallint))
        If TypeOf np.Value Is Byte Then np.Value = CShort(DirectCast(np.Value, Byte))
      Case TdsType.BIT, TdsType.BITN : t = NpgsqlTypes.NpgsqlDbType.Boolean
      Case TdsType.FLT4 : t = NpgsqlTypes.NpgsqlDbType.Real
      Case TdsType.FLT8 : t = NpgsqlTypes.NpgsqlDbType.Double
      Case TdsType.FLTN : t = If(p.Type.MaxLen = 4, NpgsqlTypes.NpgsqlDbType.Real, NpgsqlTypes.NpgsqlDbType.Double)
      Case TdsType.DECIMALN, TdsType.NUMERICN, TdsType.MONEY, TdsType.MONEY4, TdsType.MONEYN : t = NpgsqlTypes.NpgsqlDbType.Numeric
      Case TdsType.DATEN : t = NpgsqlTypes.NpgsqlDbType.Date
      Case TdsType.DATETIME, TdsType.DATETIM4, TdsType.DATETIMN, TdsType.DATETIME2N : t = NpgsqlTypes.NpgsqlDbType.Timestamp
      Case TdsType.DATETIMEOFFSETN : t = NpgsqlTypes.NpgsqlDbType.TimestampTz
      Case TdsType.TIMEN : t = NpgsqlTypes.NpgsqlDbType.Time
      Case TdsType.GUIDTYPE : t = NpgsqlTypes.NpgsqlDbType.Uuid
      Case TdsType.BIGVARBIN, TdsType.BIGBINARY : t = NpgsqlTypes.NpgsqlDbType.Bytea
      Case Else
        t = NpgsqlTypes.NpgsqlDbType.Text
        ' SQL Server takes text holding U+0000 (e.g. FileInfoHelper's checksum); PostgreSQL refuses it, so it is dropped.
        If TypeOf np.Value Is String Then np.Value = DirectCast(np.Value, String).Replace(ChrW(0), "")
    End Select
    np.NpgsqlDbType = t
    Return np
  End Function

  ''' <summary>Quotes a procedure name (optionally schema-qualified, [bracketed]) as a lower-case PostgreSQL name.</summary>
  Public Shared Function QuoteName(name As String) As String
    Dim parts = name.Replace("[", "").Replace("]", "").Replace("""", "").Split("."c).Where(Function(s) s.Trim() <> "").ToList()
    If parts.Count > 2 Then parts = parts.Skip(parts.Count - 2).ToList()
    Return String.Join(".", parts.Select(Function(s) """" & s.Trim().ToLowerInvariant() & """"))
  End Function

  Private Sub CallFunction(procName As String, params As List(Of RpcParam))
    Dim args As New List(Of String)
    Dim npParams As New List(Of NpgsqlParameter)
    For Each p In params
      Dim placeholder = "p" & p.Ordinal
      args.Add($"""{ParamName(p.Name)}"" => @{placeholder}")
      npParams.Add(ToNpgsql(placeholder, p))
    Next
    Dim sql = $"SELECT * FROM {QuoteName(procName)}({String.Join(", ", args)})"
    Log("rpc: " & procName & " -> " & sql)
    Dim firstRow As Object() = Nothing, names As String() = Nothing
    Try
      Using cmd As New NpgsqlCommand(sql, _pg)
        cmd.CommandTimeout = 0
        cmd.Parameters.AddRange(npParams.ToArray())
        Using reader = cmd.ExecuteReader()
          Dim count = WriteResultSet(reader, firstRow, names)
          If count >= 0 Then WriteDone(TOK_DONEINPROC, DONE_MORE Or DONE_COUNT, count)
        End Using
      End Using
    Catch ex As PostgresException
      WriteError(ex.MessageText, proc:=procName)
      WriteDone(TOK_DONEPROC, DONE_ERROR, 0)
      Return
    Catch ex As Exception
      WriteError(ex.Message, proc:=procName)
      WriteDone(TOK_DONEPROC, DONE_ERROR, 0)
      Return
    End Try
    ' The return status is always 0, not the procedure's RETURN value as in SQL Server. An output
    ' parameter takes the first-row column named like it without the @, else it keeps the value
    ' sent in.
    _out.U8(TOK_RETURNSTATUS)
    _out.I32(0)
    For Each p In params.Where(Function(x) x.IsOutput)
      Dim value = p.Value
      If firstRow IsNot Nothing Then
        For i = 0 To names.Length - 1
          If String.Equals(names(i), ParamName(p.Name), StringComparison.OrdinalIgnoreCase) Then value = firstRow(i)
        Next
      End If
      _out.U8(TOK_RETURNVALUE)
      _out.U16(p.Ordinal)
      _out.BVarchar(p.Name)
      _out.U8(1)
      _out.U32(0)
      _out.U16(&H1)
      p.Type.Write(_out)
      p.Type.WriteValue(_out, ColumnValue(p.Type, value))
    Next
    WriteDone(TOK_DONEPROC, 0, 0)
  End Sub

  ''' <summary>sp_executesql: @stmt, @params (declarations), then the named parameters.</summary>
  Private Sub ExecuteSql(params As List(Of RpcParam))
    If params.Count = 0 Then
      WriteDone(TOK_DONEPROC, 0, 0)
      Return
    End If
    Dim sql = Convert.ToString(params(0).Value)
    Log("sp_executesql: " & sql)
    Dim npParams As New List(Of NpgsqlParameter)
    For Each p In params.Skip(2)
      npParams.Add(ToNpgsql(p.Name.TrimStart("@"c), p))
    Next
    RunText(TSql.Rewrite(sql), npParams, TOK_DONEINPROC)
  End Sub
#End Region

#Region "Transactions"
  Private Sub TransactionManager(payload As Byte())
    Dim r As New TdsReader(payload)
    r.SkipAllHeaders()
    Dim request = r.U16()
    Try
      Select Case request
        Case 5 ' TM_BEGIN_XACT
          Dim isolation = r.U8()
          Dim level = "READ COMMITTED"
          ' Snapshot (5) becomes SERIALIZABLE, and 0 (no change in SQL Server) gives READ
          ' COMMITTED rather than keeping the current level.
          Select Case isolation
            Case 1 : level = "READ UNCOMMITTED"
            Case 3 : level = "REPEATABLE READ"
            Case 4, 5 : level = "SERIALIZABLE"
          End Select
          Execute("BEGIN ISOLATION LEVEL " & level)
          _txDescriptor = Threading.Interlocked.Increment(_nextTx)
          WriteEnvChange(8, BitConverter.GetBytes(_txDescriptor), New Byte() {})
        Case 7, 8 ' TM_COMMIT_XACT, TM_ROLLBACK_XACT
          Dim name = If(r.Remaining > 0, r.BVarchar(), "")
          If request = 8 AndAlso name <> "" Then
            Execute("ROLLBACK TO SAVEPOINT """ & name.Replace("""", """""") & """")
          Else
            Execute(If(request = 7, "COMMIT", "ROLLBACK"))
            WriteEnvChange(If(request = 7, 9, 10), New Byte() {}, BitConverter.GetBytes(_txDescriptor))
            _txDescriptor = 0
          End If
        Case 9 ' TM_SAVE_XACT
          Dim name = r.BVarchar()
          Execute("SAVEPOINT """ & name.Replace("""", """""") & """")
        ' Other requests, such as promoting to a distributed transaction, which SQL Server serves,
        ' get an error.
        Case Else
          WriteError($"Transaction manager request {request} is not supported by the SQL Server stand-in")
          WriteDone(TOK_DONE, DONE_ERROR, 0)
          Return
      End Select
      WriteDone(TOK_DONE, 0, 0)
    Catch ex As PostgresException
      WriteError(ex.MessageText)
      WriteDone(TOK_DONE, DONE_ERROR, 0)
    End Try
  End Sub
#End Region

#Region "Bulk copy"
  Private _pendingBulk As BulkCopy.Target

  Friend ReadOnly Property Pg As NpgsqlConnection
    Get
      Return _pg
    End Get
  End Property
  Friend ReadOnly Property InOpenTransaction As Boolean
    Get
      Return _txDescriptor <> 0
    End Get
  End Property
  Friend ReadOnly Property Output As TdsWriter
    Get
      Return _out
    End Get
  End Property
  Friend Sub Done(status As Integer, count As Long)
    WriteDone(TOK_DONE, status, count)
  End Sub
  Friend Sub [Error](text As String)
    WriteError(text)
  End Sub
  Friend Function ResultSet(reader As NpgsqlDataReader) As Long
    Dim firstRow As Object() = Nothing, names As String() = Nothing
    Return WriteResultSet(reader, firstRow, names)
  End Function

  Private Sub BulkLoad(payload As Byte())
    Dim target = _pendingBulk
    _pendingBulk = Nothing
    Try
      If target Is Nothing Then Throw New InvalidOperationException("BULK LOAD data without an INSERT BULK statement")
      Dim count = BulkCopy.Load(Me, target, payload)
      WriteDone(TOK_DONE, DONE_COUNT, count)
    Catch ex As PostgresException
      WriteError(ex.MessageText)
      WriteDone(TOK_DONE, DONE_ERROR, 0)
    Catch ex As Exception
      Log(ex.ToString())
      WriteError(ex.Message)
      WriteDone(TOK_DONE, DONE_ERROR, 0)
    End Try
  End Sub
#End Region
End Class
