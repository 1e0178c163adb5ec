' Stand-in for SQL Server (part of stubs/SqlServer): TDS byte reading/writing and the TDS data types
' (TYPE_INFO and values) the stand-in receives from Microsoft.Data.SqlClient and sends back.
Imports System.IO
Imports System.Numerics
Imports System.Text

''' <summary>Reads little-endian TDS values out of one message's payload.</summary>
Public Class TdsReader
  Public ReadOnly Buf As Byte()
  Public Pos As Integer
  Public Sub New(buf As Byte(), Optional pos As Integer = 0)
    Me.Buf = buf
    Me.Pos = pos
  End Sub
  Public ReadOnly Property Remaining As Integer
    Get
      Return Buf.Length - Pos
    End Get
  End Property
  Public Function U8() As Byte
    Pos += 1
    Return Buf(Pos - 1)
  End Function
  Public Function U16() As Integer
    Dim v = BitConverter.ToUInt16(Buf, Pos)
    Pos += 2
    Return v
  End Function
  Public Function I16() As Short
    Dim v = BitConverter.ToInt16(Buf, Pos)
    Pos += 2
    Return v
  End Function
  Public Function I32() As Integer
    Dim v = BitConverter.ToInt32(Buf, Pos)
    Pos += 4
    Return v
  End Function
  Public Function U32() As UInteger
    Dim v = BitConverter.ToUInt32(Buf, Pos)
    Pos += 4
    Return v
  End Function
  Public Function U64() As ULong
    Dim v = BitConverter.ToUInt64(Buf, Pos)
    Pos += 8
    Return v
  End Function
  Public Function Bytes(n As Integer) As Byte()
    Dim b(n - 1) As Byte
    Array.Copy(Buf, Pos, b, 0, n)
    Pos += n
    Return b
  End Function
  Public Function Ucs(chars As Integer) As String
    Dim s = Encoding.Unicode.GetString(Buf, Pos, chars * 2)
    Pos += chars * 2
    Return s
  End Function
  Public Function BVarchar() As String
    Return Ucs(U8())
  End Function
  Public Function UsVarchar() As String
    Return Ucs(U16())
  End Function
  ''' <summary>Skips the ALL_HEADERS block that starts SQL batch, RPC and transaction manager requests.</summary>
  Public Sub SkipAllHeaders()
    If Remaining >= 4 Then
      Dim total = BitConverter.ToInt32(Buf, Pos)
      ' The ALL_HEADERS block is skipped unread, so its transaction descriptor and outstanding
      ' request count are ignored; SQL Server reads them.
      If total >= 4 AndAlso total <= Remaining Then Pos += total
    End If
  End Sub
End Class

''' <summary>Builds a TDS token stream.</summary>
Public Class TdsWriter
  Public ReadOnly Ms As New MemoryStream
  Public Sub U8(v As Integer)
    Ms.WriteByte(CByte(v And &HFF))
  End Sub
  Public Sub U16(v As Integer)
    Ms.Write(BitConverter.GetBytes(CUShort(v And &HFFFF)), 0, 2)
  End Sub
  Public Sub I32(v As Integer)
    Ms.Write(BitConverter.GetBytes(v), 0, 4)
  End Sub
  Public Sub U32(v As UInteger)
    Ms.Write(BitConverter.GetBytes(v), 0, 4)
  End Sub
  Public Sub I64(v As Long)
    Ms.Write(BitConverter.GetBytes(v), 0, 8)
  End Sub
  Public Sub U64(v As ULong)
    Ms.Write(BitConverter.GetBytes(v), 0, 8)
  End Sub
  Public Sub Bytes(b As Byte())
    Ms.Write(b, 0, b.Length)
  End Sub
  Public Sub Ucs(s As String)
    Bytes(Encoding.Unicode.GetBytes(s))
  End Sub
  Public Sub BVarchar(s As String)
    U8(s.Length)
    Ucs(s)
  End Sub
  Public Sub UsVarchar(s As String)
    U16(s.Length)
    Ucs(s)
  End Sub
  Public ReadOnly Property Length As Integer
    Get
      Return CInt(Ms.Length)
    End Get
  End Property
  Public Function ToArray() As Byte()
    Return Ms.ToArray()
  End Function
End Class

''' <summary>A TDS TYPE_INFO: the type id and its length, precision, scale and collation.</summary>
Public Class TdsType
  Public Const INT1 As Byte = &H30, BIT As Byte = &H32, INT2 As Byte = &H34, INT4 As Byte = &H38, INT8 As Byte = &H7F
  Public Const FLT4 As Byte = &H3B, FLT8 As Byte = &H3E, MONEY As Byte = &H3C, MONEY4 As Byte = &H7A
  Public Const DATETIME As Byte = &H3D, DATETIM4 As Byte = &H3A
  Public Const INTN As Byte = &H26, BITN As Byte = &H68, FLTN As Byte = &H6D, MONEYN As Byte = &H6E, DATETIMN As Byte = &H6F
  Public Const DECIMALN As Byte = &H6A, NUMERICN As Byte = &H6C, GUIDTYPE As Byte = &H24
  Public Const DATEN As Byte = &H28, TIMEN As Byte = &H29, DATETIME2N As Byte = &H2A, DATETIMEOFFSETN As Byte = &H2B
  Public Const BIGVARBIN As Byte = &HA5, BIGVARCHR As Byte = &HA7, BIGBINARY As Byte = &HAD, BIGCHAR As Byte = &HAF
  Public Const NVARCHAR As Byte = &HE7, NCHAR As Byte = &HEF

  ''' <summary>SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case-insensitive, sort id 52 (code page 1252).</summary>
  Public Shared ReadOnly DefaultCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

  Public Id As Byte
  Public MaxLen As Integer
  Public Precision As Byte
  Public Scale As Byte
  Public Collation As Byte()

  Public Sub New(id As Byte, Optional maxLen As Integer = 0, Optional precision As Byte = 0, Optional scale As Byte = 0)
    Me.Id = id
    Me.MaxLen = maxLen
    Me.Precision = precision
    Me.Scale = scale
    ' Every char type built here gets SQL_Latin1_General_CP1_CI_AS, so text columns sent back
    ' always carry this collation rather than the database's own, as SQL Server would send.
    If IsCharType Then Collation = DefaultCollation
  End Sub

  Public ReadOnly Property IsCharType As Boolean
    Get
      Return Id = BIGVARCHR OrElse Id = BIGCHAR OrElse Id = NVARCHAR OrElse Id = NCHAR
    End Get
  End Property
  Public ReadOnly Property IsUShortLen As Boolean
    Get
      Return IsCharType OrElse Id = BIGVARBIN OrElse Id = BIGBINARY
    End Get
  End Property
  Public ReadOnly Property IsPlp As Boolean
    Get
      Return IsUShortLen AndAlso MaxLen = &HFFFF
    End Get
  End Property

  Public Shared Function FixedLength(id As Byte) As Integer
    Select Case id
      Case INT1, BIT : Return 1
      Case INT2 : Return 2
      Case INT4, FLT4, MONEY4, DATETIM4 : Return 4
      Case INT8, FLT8, MONEY, DATETIME : Return 8
      Case Else : Return -1
    End Select
  End Function

  Public Shared Function Read(r As TdsReader) As TdsType
    Dim t As New TdsType(r.U8())
    If FixedLength(t.Id) >= 0 Then
      t.MaxLen = FixedLength(t.Id)
      Return t
    End If
    Select Case t.Id
      Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUIDTYPE
        t.MaxLen = r.U8()
      Case DECIMALN, NUMERICN
        t.MaxLen = r.U8()
        t.Precision = r.U8()
        t.Scale = r.U8()
      Case DATEN
        t.MaxLen = 3
      Case TIMEN, DATETIME2N, DATETIMEOFFSETN
        t.Scale = r.U8()
      Case BIGVARBIN, BIGBINARY
        t.MaxLen = r.U16()
      Case BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR
        t.MaxLen = r.U16()
        t.Collation = r.Bytes(5)
      ' Types such as xml, sql_variant, text, ntext, image and user-defined types are refused
      ' here, though SQL Server accepts them in RPC parameters and bulk loads.
      Case Else
        Throw New NotSupportedException($"TDS type 0x{t.Id:X2} is not supported by the SQL Server stand-in")
    End Select
    Return t
  End Function

  Public Sub Write(w As TdsWriter)
    w.U8(Id)
    If FixedLength(Id) >= 0 Then Return
    Select Case Id
      Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUIDTYPE
        w.U8(MaxLen)
      Case DECIMALN, NUMERICN
        w.U8(17) ' as SQL Server does; SqlBulkCopy then sends every value as 17 bytes
        w.U8(Precision)
        w.U8(Scale)
      Case DATEN
      Case TIMEN, DATETIME2N, DATETIMEOFFSETN
        w.U8(Scale)
      Case BIGVARBIN, BIGBINARY
        w.U16(MaxLen)
      Case Else
        w.U16(MaxLen)
        w.Bytes(If(Collation, DefaultCollation))
    End Select
  End Sub

  Public Shared Function DecimalLength(precision As Integer) As Integer
    If precision <= 9 Then Return 5
    If precision <= 19 Then Return 9
    If precision <= 28 Then Return 13
    Return 17
  End Function

  Private Shared Function TimeLength(scale As Integer) As Integer
    If scale <= 2 Then Return 3
    If scale <= 4 Then Return 4
    Return 5
  End Function

  ''' <summary>
  ''' Non-Unicode text uses code page 1252, or Latin-1 (28591) where 1252 is not registered,
  ''' whatever LCID or sort id the collation names. Only the UTF-8 flag in byte 3 switches it, where
  ''' SQL Server uses the collation's own code page.
  ''' </summary>
  Private Function CharEncoding() As Encoding
    If Id = NVARCHAR OrElse Id = NCHAR Then Return Encoding.Unicode
    If Collation IsNot Nothing AndAlso (Collation(3) And &H4) <> 0 Then Return Encoding.UTF8
    Try
      Return Encoding.GetEncoding(1252)
    Catch
      Return Encoding.GetEncoding(28591)
    End Try
  End Function

  ''' <summary>Reads one value of this type; DBNull for NULL.</summary>
  Public Function ReadValue(r As TdsReader) As Object
    Dim fixedLen = FixedLength(Id)
    Dim data As Byte()
    If fixedLen >= 0 Then
      data = r.Bytes(fixedLen)
    ElseIf IsPlp Then
      Dim total = r.U64()
      If total = &HFFFFFFFFFFFFFFFFUL Then Return DBNull.Value
      Dim ms As New MemoryStream
      Do
        Dim chunk = CInt(r.U32())
        If chunk = 0 Then Exit Do
        ms.Write(r.Buf, r.Pos, chunk)
        r.Pos += chunk
      Loop
      data = ms.ToArray()
    ElseIf IsUShortLen Then
      Dim n = r.U16()
      If n = &HFFFF Then Return DBNull.Value
      data = r.Bytes(n)
    Else
      Dim n = r.U8()
      If n = 0 Then Return DBNull.Value
      data = r.Bytes(n)
    End If
    Return Decode(data)
  End Function

  Private Function Decode(d As Byte()) As Object
    Select Case Id
      Case INT1 : Return d(0)
      Case INT2 : Return BitConverter.ToInt16(d, 0)
      Case INT4 : Return BitConverter.ToInt32(d, 0)
      Case INT8 : Return BitConverter.ToInt64(d, 0)
      Case INTN
        Select Case d.Length
          Case 1 : Return d(0)
          Case 2 : Return BitConverter.ToInt16(d, 0)
          Case 4 : Return BitConverter.ToInt32(d, 0)
          Case Else : Return BitConverter.ToInt64(d, 0)
        End Select
      Case BIT, BITN : Return d(0) <> 0
      Case FLT4 : Return BitConverter.ToSingle(d, 0)
      Case FLT8 : Return BitConverter.ToDouble(d, 0)
      Case FLTN : Return If(d.Length = 4, CObj(BitConverter.ToSingle(d, 0)), CObj(BitConverter.ToDouble(d, 0)))
      Case MONEY, MONEY4, MONEYN
        If d.Length = 4 Then Return CDec(BitConverter.ToInt32(d, 0)) / 10000D
        Dim v As Long = (CLng(BitConverter.ToInt32(d, 0)) << 32) Or BitConverter.ToUInt32(d, 4)
        Return CDec(v) / 10000D
      Case DATETIME, DATETIM4, DATETIMN
        If d.Length = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2))
        Dim days = BitConverter.ToInt32(d, 0)
        Dim ticks300 = BitConverter.ToUInt32(d, 4)
        Return New DateTime(1900, 1, 1).AddDays(days).AddTicks(CLng(Math.Round(ticks300 * 10000000.0 / 300.0)))
      Case DECIMALN, NUMERICN
        Dim mag(d.Length - 1) As Byte ' magnitude little-endian plus a zero byte so it is positive
        Array.Copy(d, 1, mag, 0, d.Length - 1)
        Dim bi As New BigInteger(mag)
        Dim v = CDec(bi) / CDec(BigInteger.Pow(10, Scale))
        Return If(d(0) = 0, -v, v)
      Case GUIDTYPE : Return New Guid(d)
      Case DATEN : Return DateFromBytes(d, 0)
      Case TIMEN : Return TimeFromBytes(d, 0, d.Length)
      Case DATETIME2N
        Dim tl = d.Length - 3
        Return DateFromBytes(d, tl).Add(TimeFromBytes(d, 0, tl))
      Case DATETIMEOFFSETN
        Dim tl = d.Length - 5
        Dim utc = DateFromBytes(d, tl).Add(TimeFromBytes(d, 0, tl))
        Dim offset = BitConverter.ToInt16(d, d.Length - 2)
        Return New DateTimeOffset(utc.AddMinutes(offset), TimeSpan.FromMinutes(offset))
      Case BIGVARBIN, BIGBINARY : Return d
      Case Else : Return CharEncoding().GetString(d)
    End Select
  End Function

  Private Shared Function DateFromBytes(d As Byte(), offset As Integer) As DateTime
    Dim days = d(offset) Or (CInt(d(offset + 1)) << 8) Or (CInt(d(offset + 2)) << 16)
    Return New DateTime(1, 1, 1).AddDays(days)
  End Function

  Private Function TimeFromBytes(d As Byte(), offset As Integer, length As Integer) As TimeSpan
    Dim v As Long = 0
    For i = length - 1 To 0 Step -1
      v = (v << 8) Or d(offset + i)
    Next
    For i = Scale To 6
      v *= 10
    Next
    Return TimeSpan.FromTicks(v)
  End Function

  ''' <summary>Writes one value of this type (DBNull/Nothing as NULL), converting it to the type first.</summary>
  Public Sub WriteValue(w As TdsWriter, value As Object)
    Dim isNull = value Is Nothing OrElse TypeOf value Is DBNull
    Dim fixedLen = FixedLength(Id)
    If isNull Then
      If IsPlp Then
        w.U64(&HFFFFFFFFFFFFFFFFUL)
      ElseIf IsUShortLen Then
        w.U16(&HFFFF)
      ElseIf fixedLen >= 0 Then
        Throw New InvalidOperationException("NULL in a NOT NULL column")
      Else
        w.U8(0)
      End If
      Return
    End If
    Dim d = Encode(value)
    If IsPlp Then
      w.U64(CULng(d.Length))
      If d.Length > 0 Then
        w.U32(CUInt(d.Length))
        w.Bytes(d)
      End If
      w.U32(0)
    ElseIf IsUShortLen Then
      w.U16(d.Length)
      w.Bytes(d)
    ElseIf fixedLen >= 0 Then
      w.Bytes(d)
    Else
      w.U8(d.Length)
      w.Bytes(d)
    End If
  End Sub

  Private Function Encode(value As Object) As Byte()
    Select Case Id
      Case INT1 : Return {Convert.ToByte(value)}
      Case INT2 : Return BitConverter.GetBytes(Convert.ToInt16(value))
      Case INT4 : Return BitConverter.GetBytes(Convert.ToInt32(value))
      Case INT8 : Return BitConverter.GetBytes(Convert.ToInt64(value))
      Case INTN
        Select Case MaxLen
          Case 1 : Return {Convert.ToByte(value)}
          Case 2 : Return BitConverter.GetBytes(Convert.ToInt16(value))
          Case 4 : Return BitConverter.GetBytes(Convert.ToInt32(value))
          Case Else : Return BitConverter.GetBytes(Convert.ToInt64(value))
        End Select
      Case BIT, BITN : Return {If(Convert.ToBoolean(value), CByte(1), CByte(0))}
      Case FLT4 : Return BitConverter.GetBytes(Convert.ToSingle(value))
      Case FLT8 : Return BitConverter.GetBytes(Convert.ToDouble(value))
      Case FLTN : Return If(MaxLen = 4, BitConverter.GetBytes(Convert.ToSingle(value)), BitConverter.GetBytes(Convert.ToDouble(value)))
      Case MONEY, MONEY4, MONEYN
        Dim v = CLng(Math.Round(Convert.ToDecimal(value) * 10000D))
        If MaxLen = 4 OrElse Id = MONEY4 Then Return BitConverter.GetBytes(CInt(v))
        Dim b(7) As Byte
        Array.Copy(BitConverter.GetBytes(CInt(v >> 32)), 0, b, 0, 4)
        Array.Copy(BitConverter.GetBytes(CUInt(v And &HFFFFFFFFL)), 0, b, 4, 4)
        Return b
      Case DATETIME, DATETIM4, DATETIMN
        Dim dt = ToDateTime(value)
        If MaxLen = 4 OrElse Id = DATETIM4 Then
          Dim b4(3) As Byte
          Array.Copy(BitConverter.GetBytes(CUShort((dt.Date - New DateTime(1900, 1, 1)).TotalDays)), 0, b4, 0, 2)
          ' Seconds are dropped by Math.Floor, so 10:15:45 gives 10:15, where SQL Server's
          ' smalldatetime rounds to the nearest minute (10:16).
          Array.Copy(BitConverter.GetBytes(CUShort(Math.Floor(dt.TimeOfDay.TotalMinutes))), 0, b4, 2, 2)
          Return b4
        End If
        Dim b(7) As Byte
        Array.Copy(BitConverter.GetBytes(CInt((dt.Date - New DateTime(1900, 1, 1)).TotalDays)), 0, b, 0, 4)
        Array.Copy(BitConverter.GetBytes(CUInt(Math.Round(dt.TimeOfDay.Ticks * 300.0 / 10000000.0))), 0, b, 4, 4)
        Return b
      Case DECIMALN, NUMERICN
        Dim v = Convert.ToDecimal(value)
        Dim digits = Math.Round(Math.Abs(v), Math.Min(CInt(Scale), 28)).ToString(Globalization.CultureInfo.InvariantCulture)
        Dim dot = digits.IndexOf("."c)
        Dim intPart = If(dot < 0, digits, digits.Substring(0, dot))
        Dim fracPart = If(dot < 0, "", digits.Substring(dot + 1))
        fracPart = If(fracPart.Length > Scale, fracPart.Substring(0, Scale), fracPart.PadRight(Scale, "0"c))
        Dim scaled = BigInteger.Parse(intPart & fracPart, Globalization.CultureInfo.InvariantCulture)
        Dim len = DecimalLength(Precision)
        Dim b(len - 1) As Byte
        b(0) = If(v < 0, CByte(0), CByte(1))
        Dim mag = scaled.ToByteArray()
        Array.Copy(mag, 0, b, 1, Math.Min(mag.Length, len - 1))
        Return b
      Case GUIDTYPE : Return If(TypeOf value Is Guid, DirectCast(value, Guid), New Guid(value.ToString())).ToByteArray()
      Case DATEN : Return DateBytes(ToDateTime(value))
      Case TIMEN
        Return TimeBytes(If(TypeOf value Is TimeSpan, DirectCast(value, TimeSpan), ToDateTime(value).TimeOfDay))
      Case DATETIME2N
        Dim dt = ToDateTime(value)
        Return Concat(TimeBytes(dt.TimeOfDay), DateBytes(dt))
      Case DATETIMEOFFSETN
        Dim dto = If(TypeOf value Is DateTimeOffset, DirectCast(value, DateTimeOffset), New DateTimeOffset(ToDateTime(value)))
        Dim utc = dto.UtcDateTime
        Return Concat(Concat(TimeBytes(utc.TimeOfDay), DateBytes(utc)), BitConverter.GetBytes(CShort(dto.Offset.TotalMinutes)))
      Case BIGVARBIN, BIGBINARY
        Return If(TryCast(value, Byte()), Encoding.UTF8.GetBytes(value.ToString()))
      Case Else
        Dim s = If(TypeOf value Is Boolean, If(CBool(value), "1", "0"), Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
        Return CharEncoding().GetBytes(s)
    End Select
  End Function

  Private Shared Function ToDateTime(value As Object) As DateTime
    If TypeOf value Is DateTimeOffset Then Return DirectCast(value, DateTimeOffset).DateTime
    Return Convert.ToDateTime(value, Globalization.CultureInfo.InvariantCulture)
  End Function

  Private Shared Function DateBytes(dt As DateTime) As Byte()
    Dim days = CInt((dt.Date - New DateTime(1, 1, 1)).TotalDays)
    Return {CByte(days And &HFF), CByte((days >> 8) And &HFF), CByte((days >> 16) And &HFF)}
  End Function

  ''' <summary>
  ''' Digits beyond the scale are cut off by integer division, e.g. .1235 seconds at scale 3
  ''' (1,235,000 ticks divided by 10 four times) becomes 123 ms, while SQL Server rounds to .124
  ''' when it narrows a time.
  ''' </summary>
  Private Function TimeBytes(t As TimeSpan) As Byte()
    Dim v = t.Ticks
    For i = Scale To 6
      v \= 10
    Next
    Dim len = TimeLength(Scale)
    Dim b(len - 1) As Byte
    For i = 0 To len - 1
      b(i) = CByte(v And &HFF)
      v >>= 8
    Next
    Return b
  End Function

  Private Shared Function Concat(a As Byte(), b As Byte()) As Byte()
    Dim r(a.Length + b.Length - 1) As Byte
    Array.Copy(a, r, a.Length)
    Array.Copy(b, 0, r, a.Length, b.Length)
    Return r
  End Function
End Class
