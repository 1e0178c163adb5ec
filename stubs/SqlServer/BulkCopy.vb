' Stand-in for SQL Server (part of stubs/SqlServer): SqlBulkCopy support. SqlBulkCopy first sends
' "select @@trancount; SET FMTONLY ON select * from <table> SET FMTONLY OFF exec ..sp_tablecollations_100 ..."
' and reads three result sets (the transaction count, the table's columns, one collation row per column);
' then "insert bulk <table> (...)", then a BULK LOAD message: COLMETADATA, ROW tokens, DONE. The rows are
' inserted into the PostgreSQL table with INSERT statements (the table's columns as PostgreSQL names them).
Imports Npgsql
Imports Npgsql.Schema

''' <summary>
''' Serves SqlBulkCopy in the order it talks. WriteMetadata reads the target's columns through a
''' zero-row PostgreSQL SELECT and writes the three result sets, or writes an error and a DONE if
''' PostgreSQL refuses the table. ParseInsertBulk turns the insert bulk statement into a Target
''' holding the quoted table name, and Load then takes that Target with the BULK LOAD payload. Load
''' decodes the column metadata and ROW tokens, then inserts the rows in parameterized multi-row
''' INSERTs of at most 1000 rows and about 30000 parameters (50 columns: 600 rows per statement).
''' </summary>
Public Class BulkCopy
  Private Const MetadataPrefix As String = "select @@trancount; SET FMTONLY ON select * from "

  Public Class Target
    Public Table As String
  End Class

  Public Shared Function IsMetadataQuery(sql As String) As Boolean
    Return sql.StartsWith(MetadataPrefix, StringComparison.OrdinalIgnoreCase)
  End Function

  Public Shared Function IsInsertBulk(sql As String) As Boolean
    Return sql.TrimStart().StartsWith("insert bulk ", StringComparison.OrdinalIgnoreCase)
  End Function

  Private Shared Sub WriteColumn(w As TdsWriter, name As String, t As TdsType)
    w.U32(0)
    w.U16(&H1 Or &H8) ' nullable, updatable
    t.Write(w)
    w.BVarchar(name)
  End Sub

  Private Shared Sub WriteDone(w As TdsWriter, status As Integer, count As Long)
    w.U8(&HFD)
    w.U16(status)
    w.U16(0)
    w.I64(count)
  End Sub

  ''' <summary>The table's column as SqlBulkCopy should send it.</summary>
  Private Shared Function ColumnType(c As NpgsqlDbColumn) As TdsType
    Dim ft = c.DataType
    Select Case True
      Case ft Is GetType(Boolean) : Return New TdsType(TdsType.BITN, 1)
      Case ft Is GetType(Short) : Return New TdsType(TdsType.INTN, 2)
      Case ft Is GetType(Integer) : Return New TdsType(TdsType.INTN, 4)
      Case ft Is GetType(Long) : Return New TdsType(TdsType.INTN, 8)
      Case ft Is GetType(Single) : Return New TdsType(TdsType.FLTN, 4)
      Case ft Is GetType(Double) : Return New TdsType(TdsType.FLTN, 8)
      Case ft Is GetType(Decimal)
        Dim p = If(c.NumericPrecision, 0)
        Dim s = If(c.NumericScale, 0)
        If p <= 0 OrElse p > 38 Then p = 38 : s = 10
        Return New TdsType(TdsType.DECIMALN, 17, CByte(p), CByte(s))
      Case ft Is GetType(DateTime)
        If c.DataTypeName = "date" Then Return New TdsType(TdsType.DATEN)
        Return New TdsType(TdsType.DATETIME2N, 8, 0, 7)
      Case ft Is GetType(TimeSpan) AndAlso c.DataTypeName.StartsWith("time") : Return New TdsType(TdsType.TIMEN, 5, 0, 7)
      Case ft Is GetType(Guid) : Return New TdsType(TdsType.GUIDTYPE, 16)
      Case ft Is GetType(Byte()) : Return New TdsType(TdsType.BIGVARBIN, &HFFFF)
      Case Else
        Dim size = If(c.ColumnSize, -1)
        Return New TdsType(TdsType.NVARCHAR, If(size > 0 AndAlso size <= 4000, size * 2, &HFFFF))
    End Select
  End Function

  Private Shared Function TableName(sql As String) As String
    Dim rest = sql.Substring(MetadataPrefix.Length)
    Dim endAt = rest.IndexOf(" SET FMTONLY OFF", StringComparison.OrdinalIgnoreCase)
    Return TdsSession.QuoteName(If(endAt < 0, rest, rest.Substring(0, endAt)).Trim())
  End Function

  Public Shared Sub WriteMetadata(s As TdsSession, sql As String)
    Dim table = TableName(sql)
    Dim columns As IReadOnlyList(Of NpgsqlDbColumn)
    Try
      Using cmd As New NpgsqlCommand($"SELECT * FROM {table} LIMIT 0", s.Pg)
        Using reader = cmd.ExecuteReader()
          columns = reader.GetColumnSchema()
        End Using
      End Using
    Catch ex As PostgresException
      s.Error(ex.MessageText)
      s.Done(&H2, 0)
      Return
    End Try
    Dim w = s.Output
    ' 1: @@trancount
    Dim intType As New TdsType(TdsType.INTN, 4)
    w.U8(&H81) : w.U16(1)
    WriteColumn(w, "", intType)
    w.U8(&HD1)
    ' SQL Server's @@trancount counts nested transaction levels and can exceed 1, but here any
    ' open transaction gives 1.
    intType.WriteValue(w, If(s.InOpenTransaction, 1, 0))
    WriteDone(w, &H11, 1)
    ' 2: the table's columns, no rows
    w.U8(&H81) : w.U16(columns.Count)
    For Each c In columns
      WriteColumn(w, c.ColumnName, ColumnType(c))
    Next
    WriteDone(w, &H11, 0)
    ' 3: sp_tablecollations_100: colid, name, tds_collation_100, collation_100 (NULL: no COLLATE)
    Dim nameType As New TdsType(TdsType.NVARCHAR, 256)
    Dim binType As New TdsType(TdsType.BIGVARBIN, 5)
    Dim names = {"colid", "name", "tds_collation_100", "collation_100"}
    Dim types = {intType, nameType, binType, nameType}
    w.U8(&H81) : w.U16(names.Length)
    For i = 0 To names.Length - 1
      WriteColumn(w, names(i), types(i))
    Next
    For i = 0 To columns.Count - 1
      w.U8(&HD1)
      intType.WriteValue(w, i + 1)
      nameType.WriteValue(w, columns(i).ColumnName)
      For k = 2 To 3
        types(k).WriteValue(w, DBNull.Value)
      Next
    Next
    WriteDone(w, &H10, columns.Count)
  End Sub

  Public Shared Function ParseInsertBulk(sql As String) As Target
    Dim rest = sql.TrimStart().Substring("insert bulk ".Length)
    Dim paren = rest.IndexOf("("c)
    Return New Target With {.Table = TdsSession.QuoteName(If(paren < 0, rest, rest.Substring(0, paren)).Trim())}
  End Function

  ''' <summary>Reads the BULK LOAD token stream and inserts its rows; returns the row count.</summary>
  Public Shared Function Load(s As TdsSession, t As Target, payload As Byte()) As Long
    Dim r As New TdsReader(payload)
    If r.U8() <> &H81 Then Throw New InvalidOperationException("BULK LOAD data must start with COLMETADATA")
    Dim n = r.U16()
    Dim names As New List(Of String)
    Dim types As New List(Of TdsType)
    For i = 0 To n - 1
      r.U32()
      r.U16()
      types.Add(TdsType.Read(r))
      names.Add(r.BVarchar())
    Next
    Dim rows As New List(Of Object())
    While r.Remaining > 0
      Dim token = r.U8()
      If token = &HD1 Then
        Dim values(n - 1) As Object
        For i = 0 To n - 1
          values(i) = types(i).ReadValue(r)
        Next
        rows.Add(values)
      Else
        Exit While ' DONE
      End If
    End While
    Dim columnList = String.Join(", ", names.Select(Function(x) """" & x.Replace("""", """""") & """"))
    Dim perStatement = Math.Max(1, Math.Min(1000, 30000 \ Math.Max(1, n)))
    For start = 0 To rows.Count - 1 Step perStatement
      Using cmd As New NpgsqlCommand() With {.Connection = s.Pg, .CommandTimeout = 0}
        Dim tuples As New List(Of String)
        For k = start To Math.Min(rows.Count, start + perStatement) - 1
          Dim placeholders As New List(Of String)
          For i = 0 To n - 1
            Dim name = $"r{k - start}c{i}"
            placeholders.Add("@" & name)
            Dim v = rows(k)(i)
            If TypeOf v Is Byte AndAlso types(i).Id <> TdsType.BIGVARBIN Then v = CShort(DirectCast(v, Byte))
            Dim p As New NpgsqlParameter(name, v)
            If v Is DBNull.Value Then p.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown
            cmd.Parameters.Add(p)
          Next
          tuples.Add("(" & String.Join(", ", placeholders) & ")")
        Next
        cmd.CommandText = $"INSERT INTO {t.Table} ({columnList}) VALUES {String.Join(", ", tuples)}"
        cmd.ExecuteNonQuery()
      End Using
    Next
    Return rows.Count
  End Function
End Class
