' Stand-in for SQL Server (SQL Server itself cannot be had on this machine).
' A small TDS listener on 127.0.0.1 that the real Microsoft.Data.SqlClient (3.0.0) connects to, without
' TLS; every login, stored procedure call and SQL batch is handed to PostgreSQL through Npgsql.
'
' Usage: SqlServer.exe [--port 1433] [--pg-host 127.0.0.1] [--pg-port 5432] [--verbose]
'        (SQLSTANDIN_PG_HOST / SQLSTANDIN_PG_PORT environment variables give the PostgreSQL defaults)
'
' Conventions between this stand-in and database/ (the PostgreSQL side; CONVENTIONS.md says more):
' - Login: the SQL login's user name and the Initial Catalog, LOWER-CASED, are the PostgreSQL role and
'   database; the password is the role's password. A refused login is SQL Server's error 18456
'   ("Login failed for user '<name>'."); a missing database error 4060.
' - Every PostgreSQL session has search_path = dbo, public (a startup parameter): database/ keeps all tables,
'   views and functions in schema dbo, so "dbo.Table" in plain SQL and unqualified names both work.
' - A stored procedure call (RPC) usp_GetX with parameters @ParamA, @ParamB runs
'     SELECT * FROM "usp_getx"("parama" => @p0, "paramb" => @p1)
'   i.e. the function of the procedure's name lower-cased (a "dbo." or [brackets] are kept as schema /
'   stripped), its arguments passed BY NAME: the parameter name without '@', lower-cased.
'   Parameter types: Int→integer, Bit→boolean, VarChar/NVarChar→text, Date→date, DateTime→timestamp,
'   Time→time, Decimal/Money→numeric, BigInt→bigint, Float→double precision, UniqueIdentifier→uuid.
' - A function RETURNS TABLE(...) gives the result set (columns named and typed as PostgreSQL gives them);
'   RETURNS void gives no result set. The row count is the number of rows returned.
' - InputOutput parameters are INOUT parameters of the function: the value from the result column of the
'   same name (lower-case, no '@') in the FIRST row goes back as the output value; without such a column or row the parameter
'   keeps the value it was sent with. The return status is always 0.
' - RAISE NOTICE (and INFO/WARNING) → TDS INFO (SqlConnection.InfoMessage); any PostgreSQL error (RAISE
'   EXCEPTION ...) → TDS ERROR class 16 number 50000 with PostgreSQL's message (SqlException.Message).
' - SQL batches go to PostgreSQL (see TSql below); sp_executesql text keeps its @name placeholders (Npgsql binds
'   them by name). Transaction manager requests are BEGIN / COMMIT / ROLLBACK / SAVEPOINT.
' - A pooled connection's reset (RESETCONNECTION flag) rolls back an open transaction and runs DISCARD ALL.
' - Result columns named like a parameter: RETURNS SETOF dbo.<table or composite type> (RETURNS TABLE refuses them).
' - SERVERPROPERTY('edition') etc. are answered by the stand-in and CONVERT(type, expr) becomes CAST(expr AS type)
'   (TSql.vb); the rest of a batch goes to PostgreSQL as it is.
' - SqlBulkCopy to dbo.X inserts into dbo.x; SqlBulkCopy matches column names case-sensitively, so a bulk-copy
'   target table's columns are created quoted in the DataTable's case ("RowNo", "IsValid", ...).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module Program
  Public Property PgHost As String = "127.0.0.1"
  Public Property PgPort As Integer = 5432
  Public Property Verbose As Boolean

  Public Sub Log(text As String)
    If Verbose Then Console.Error.WriteLine($"[sqlserver-standin {DateTime.Now:HH:mm:ss.fff} t{Thread.CurrentThread.ManagedThreadId}] {text}")
  End Sub

  Public Function Main(args As String()) As Integer
    Dim port = 1433
    If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("SQLSTANDIN_PG_HOST")) Then PgHost = Environment.GetEnvironmentVariable("SQLSTANDIN_PG_HOST")
    If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("SQLSTANDIN_PG_PORT")) Then PgPort = CInt(Environment.GetEnvironmentVariable("SQLSTANDIN_PG_PORT"))
    Dim i = 0
    While i < args.Length
      Select Case args(i).ToLowerInvariant()
        Case "--port", "-p" : i += 1 : port = CInt(args(i))
        Case "--pg-host" : i += 1 : PgHost = args(i)
        Case "--pg-port" : i += 1 : PgPort = CInt(args(i))
        Case "--verbose", "-v" : Verbose = True
        Case Else
          If IsNumeric(args(i)) Then
            port = CInt(args(i))
          Else
            Console.Error.WriteLine("usage: SqlServer.exe [--port 1433] [--pg-host 127.0.0.1] [--pg-port 5432] [--verbose]")
            Return 2
          End If
      End Select
      i += 1
    End While

    Dim listener As New TcpListener(IPAddress.Loopback, port)
    listener.Start()
    Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, PostgreSQL at {PgHost}:{PgPort}")
    Do
      Dim client = listener.AcceptTcpClient()
      Dim t As New Thread(Sub() TdsSession.Run(client)) With {.IsBackground = True}
      t.Start()
    Loop
  End Function
End Module
