' Tests of the SQL Server stand-in (stubs/SqlServer) through plain Microsoft.Data.SqlClient: each starts from a
' throwaway PostgreSQL (initdb into a temp dir, pg_ctl on a free loopback port) and the stand-in on another.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Data.SqlClient
Imports Xunit

''' <summary>A throwaway PostgreSQL and the SQL Server stand-in in front of it, shared by the tests of a class.</summary>
Public Class SqlServerStandInFixture
  Implements IDisposable

  Public Const SuperPassword As String = "pg-super-pw"
  Public Const AppUser As String = "standin_app"
  Public Const AppPassword As String = "App-pw-1"
  Public Const AppDatabase As String = "standintest"

  ''' <summary>
  ''' Temporary directory holding the password file, the data directory, the server log and
  ''' PostgreSQL's Unix socket (-k); Dispose deletes it with everything in it.
  ''' </summary>
  Private ReadOnly _dir As String
  Private ReadOnly _pgCtl As String
  ''' <summary>
  ''' initdb and pg_ctl refuse to run as root, so when the tests run as root RunPg runs them as the
  ''' postgres user through runuser.
  ''' </summary>
  Private ReadOnly _asRoot As Boolean
  Private _standIn As Process
  Public ReadOnly Property Port As Integer

  Public Sub New()
    ' The "N" format gives 32 hex digits with no dashes, so each fixture gets its own directory.
    _dir = Path.Combine(Path.GetTempPath(), "sqlstandin-" & Guid.NewGuid().ToString("N"))
    Directory.CreateDirectory(_dir)
    Dim binDir = FindPgBin()
    _pgCtl = Path.Combine(binDir, "pg_ctl")
    _asRoot = Environment.UserName = "root"
    File.WriteAllText(Path.Combine(_dir, "pw"), SuperPassword)
    ' Gives the postgres user the directory, so it can read the password file and write the data,
    ' the log and the socket.
    If _asRoot Then Run("chown", $"-R postgres ""{_dir}""")
    Dim data = Path.Combine(_dir, "data")
    RunPg(Path.Combine(binDir, "initdb"), $"-D ""{data}"" -U postgres -A scram-sha-256 --pwfile=""{Path.Combine(_dir, "pw")}"" -E UTF8 --locale=C.UTF-8")
    Dim pgPort = FreePort()
    ' -w -t 60 makes pg_ctl return only once the server accepts connections, or fail after 60
    ' seconds; the server listens on loopback only.
    RunPg(_pgCtl, $"-D ""{data}"" -w -t 60 -l ""{Path.Combine(_dir, "log")}"" -o ""-p {pgPort} -k {_dir} -c listen_addresses=127.0.0.1"" start")

    Port = FreePort()
    _standIn = Process.Start(New ProcessStartInfo("mono", $"""{FindStandIn()}"" --port {Port} --pg-host 127.0.0.1 --pg-port {pgPort}") With {
      .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    _standIn.BeginOutputReadLine()
    _standIn.BeginErrorReadLine()
    WaitForPort(Port)

    ' The test database is made through the stand-in itself, logged in as PostgreSQL's superuser.
    Using c As New SqlConnection(ConnectionString("postgres", SuperPassword, ""))
      ' Empty database means no Initial Catalog, so this first login goes to PostgreSQL's default
      ' database for the postgres role.
      c.Open()
      ' AppUser and AppPassword are spliced into the SQL, so the name must stay a plain identifier
      ' and the password must hold no single quote.
      Exec(c, $"CREATE ROLE {AppUser} LOGIN PASSWORD '{AppPassword}'")
      ' Owned by AppUser, so the schema, tables and functions created next, logged in as that
      ' user, belong to it.
      Exec(c, $"CREATE DATABASE {AppDatabase} OWNER {AppUser}")
    End Using
    Using c As New SqlConnection(ConnectionString(AppUser, AppPassword))
      c.Open()
      ' One batch of several statements; the two seeded widgets are what
      ' StoredProcedureFillsRowsWithItsParameters reads back. The quoted mixed-case columns of
      ' widgetimport match the DataTable names that BulkCopyInsertsEveryRow maps.
      Exec(c, "CREATE SCHEMA dbo;
        CREATE TABLE dbo.widget(widgetid serial PRIMARY KEY, widgetname varchar(50) NOT NULL, price numeric(18,2), isactive boolean NOT NULL DEFAULT true, madeon date);
        INSERT INTO dbo.widget(widgetname, price, madeon) VALUES ('Bolt', 1.25, '2024-01-31'), ('Nut', 0.40, NULL);
        CREATE TABLE dbo.widgetimport(""RowNo"" int, ""WidgetName"" varchar(50), ""IsValid"" boolean, ""Price"" numeric(18,2));")
      ' A result column named like a parameter cannot be a RETURNS TABLE column: SETOF the table's row type.
      Exec(c, "CREATE FUNCTION dbo.usp_GetWidget(widgetname text DEFAULT NULL, isactive boolean DEFAULT NULL)
        RETURNS SETOF dbo.widget LANGUAGE sql AS
        $$ SELECT w.* FROM dbo.widget w
           WHERE (usp_getwidget.widgetname IS NULL OR w.widgetname = usp_getwidget.widgetname)
             AND (usp_getwidget.isactive IS NULL OR w.isactive = usp_getwidget.isactive) ORDER BY w.widgetid $$")
      ' The INOUT widgetid carries the new serial back as an output parameter. A negative price
      ' raises the error that PostgresErrorArrivesAsSqlExceptionWithItsMessage expects. Otherwise
      ' the NOTICE is what NoticeArrivesAsInfoMessage catches.
      Exec(c, "CREATE FUNCTION dbo.usp_SaveWidget(INOUT widgetid int, widgetname text, price numeric) LANGUAGE plpgsql AS
        $$ BEGIN
             IF usp_savewidget.price < 0 THEN RAISE EXCEPTION 'Price of % cannot be negative', usp_savewidget.widgetname; END IF;
             INSERT INTO dbo.widget(widgetname, price) VALUES (usp_savewidget.widgetname, usp_savewidget.price)
               RETURNING dbo.widget.widgetid INTO usp_savewidget.widgetid;
             RAISE NOTICE 'Widget % saved', usp_savewidget.widgetname;
           END $$")
    End Using
  End Sub

  Public Function ConnectionString(user As String, password As String, Optional database As String = AppDatabase) As String
    Dim csb As New SqlConnectionStringBuilder With {
      .DataSource = $"127.0.0.1,{Port}", .UserID = user, .Password = password, .IntegratedSecurity = False,
      .TrustServerCertificate = True, .ConnectTimeout = 15, .Pooling = True}
    If database <> "" Then csb.InitialCatalog = database
    Return csb.ConnectionString
  End Function

  Public Shared Sub Exec(c As SqlConnection, sql As String)
    Using cmd As New SqlCommand(sql, c)
      cmd.ExecuteNonQuery()
    End Using
  End Sub

  Private Shared Function FindPgBin() As String
    Dim candidates As New List(Of String) From {"/usr/local/bin"}
    If Directory.Exists("/usr/lib/postgresql") Then candidates.AddRange(Directory.GetDirectories("/usr/lib/postgresql").OrderByDescending(Function(d) d).Select(Function(d) Path.Combine(d, "bin")))
    Return candidates.First(Function(d) File.Exists(Path.Combine(d, "initdb")))
  End Function

  ''' <summary>
  ''' SQLSTANDIN_EXE wins when set. Otherwise the search climbs from the test's base directory, and
  ''' the nearest ancestor with stubs/SqlServer/bin gives its most recently written SqlServer.exe
  ''' from any subfolder.
  ''' </summary>
  Private Shared Function FindStandIn() As String
    Dim fromEnv = Environment.GetEnvironmentVariable("SQLSTANDIN_EXE")
    If Not String.IsNullOrEmpty(fromEnv) Then Return fromEnv
    Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
    While dir IsNot Nothing
      Dim bin = Path.Combine(dir.FullName, "stubs", "SqlServer", "bin")
      If Directory.Exists(bin) Then
        Dim found = Directory.GetFiles(bin, "SqlServer.exe", SearchOption.AllDirectories).OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).FirstOrDefault()
        If found IsNot Nothing Then Return found
      End If
      dir = dir.Parent
    End While
    Throw New FileNotFoundException("stubs/SqlServer/bin/.../SqlServer.exe not found: build stubs/SqlServer/SqlServer.vbproj")
  End Function

  ''' <summary>
  ''' Binding port 0 lets the OS choose a free loopback port, which is read and then released for
  ''' the server to take.
  ''' </summary>
  Private Shared Function FreePort() As Integer
    Dim l As New TcpListener(IPAddress.Loopback, 0)
    l.Start()
    Dim p = DirectCast(l.LocalEndpoint, IPEndPoint).Port
    l.Stop()
    Return p
  End Function

  ''' <summary>
  ''' Retries a TCP connect every 100 ms; after 30 seconds the last SocketException is rethrown.
  ''' </summary>
  Private Shared Sub WaitForPort(port As Integer)
    Dim until = DateTime.Now.AddSeconds(30)
    Do
      Try
        Using c As New TcpClient()
          c.Connect(IPAddress.Loopback, port)
          Return
        End Using
      Catch ex As SocketException
        If DateTime.Now > until Then Throw
        Threading.Thread.Sleep(100)
      End Try
    Loop
  End Sub

  Private Sub RunPg(exe As String, args As String)
    If _asRoot Then
      Run("runuser", $"-u postgres -- ""{exe}"" {args}")
    Else
      Run(exe, args)
    End If
  End Sub

  ''' <summary>
  ''' Standard error is read asynchronously while standard output is read to the end, so neither
  ''' pipe fills and deadlocks the child. A nonzero exit code throws with both outputs in the
  ''' message.
  ''' </summary>
  Private Shared Sub Run(exe As String, args As String)
    Dim psi As New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
    Using p = Process.Start(psi)
      Dim err = p.StandardError.ReadToEndAsync()
      Dim out = p.StandardOutput.ReadToEnd()
      p.WaitForExit()
      If p.ExitCode <> 0 Then Throw New InvalidOperationException($"{exe} {args} failed ({p.ExitCode}): {out} {err.Result}")
    End Using
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    SqlConnection.ClearAllPools()
    Try
      If _standIn IsNot Nothing AndAlso Not _standIn.HasExited Then _standIn.Kill()
    Catch
    End Try
    Try
      RunPg(_pgCtl, $"-D ""{Path.Combine(_dir, "data")}"" -m immediate -w stop")
    Catch
    End Try
    Try
      Directory.Delete(_dir, True)
    Catch
    End Try
  End Sub
End Class

''' <summary>
''' One fixture, and so one database, serves every test here. Rows saved by one test stay visible to
''' the others, which is why the queries filter by name.
''' </summary>
Public Class SqlServerTests
  Implements IClassFixture(Of SqlServerStandInFixture)

  Private ReadOnly _db As SqlServerStandInFixture

  Public Sub New(db As SqlServerStandInFixture)
    _db = db
  End Sub

  ''' <summary>
  ''' The caller owns the returned open connection and disposes it.
  ''' </summary>
  Private Function Open() As SqlConnection
    Dim c As New SqlConnection(_db.ConnectionString(SqlServerStandInFixture.AppUser, SqlServerStandInFixture.AppPassword))
    c.Open()
    Return c
  End Function

  <Fact>
  Public Sub LoginWithTheRolesPasswordIsAccepted()
    Using c = Open()
      Assert.Equal(ConnectionState.Open, c.State)
    End Using
  End Sub

  <Fact>
  Public Sub LoginWithAWrongPasswordFailsAsSqlServerDoes()
    Using c As New SqlConnection(_db.ConnectionString(SqlServerStandInFixture.AppUser, "not-the-password"))
      Dim ex = Assert.Throws(Of SqlException)(Sub() c.Open())
      ' 18456 is SQL Server's error number for a failed login.
      Assert.Equal(18456, ex.Number)
      Assert.Contains($"Login failed for user '{SqlServerStandInFixture.AppUser}'", ex.Message)
    End Using
  End Sub

  <Fact>
  Public Sub StoredProcedureFillsRowsWithItsParameters()
    Using c = Open()
      ' DataRow lookups by column name fall back to a case-insensitive match, so "WidgetName"
      ' finds PostgreSQL's lower-case widgetname.
      Dim cmd As New SqlCommand("usp_GetWidget", c) With {.CommandType = CommandType.StoredProcedure}
      cmd.Parameters.Add(New SqlParameter("@WidgetName", SqlDbType.VarChar) With {.Value = "Bolt"})
      cmd.Parameters.Add(New SqlParameter("@IsActive", SqlDbType.Bit) With {.Value = True})
      Dim dt As New DataTable
      Call New SqlDataAdapter(cmd).Fill(dt)
      Assert.Equal(1, dt.Rows.Count)
      Dim row = dt.Rows(0)
      Assert.Equal("Bolt", row.Field(Of String)("WidgetName"))
      Assert.Equal(1.25D, row.Field(Of Decimal)("Price"))
      Assert.Equal(New DateTime(2024, 1, 31), row.Field(Of DateTime)("MadeOn"))
      Assert.IsType(Of Integer)(row("WidgetID"))
    End Using
  End Sub

  <Fact>
  Public Sub SaveReturnsTheNewIdThroughItsInputOutputParameter()
    Using c = Open()
      Dim cmd As New SqlCommand("usp_SaveWidget", c) With {.CommandType = CommandType.StoredProcedure}
      ' DBNull passes NULL into the INOUT argument; after execution Value holds the widgetid the
      ' INSERT returned.
      Dim id = cmd.Parameters.Add(New SqlParameter("@WidgetID", SqlDbType.Int) With {.Direction = ParameterDirection.InputOutput, .Value = DBNull.Value})
      cmd.Parameters.Add(New SqlParameter("@WidgetName", SqlDbType.VarChar) With {.Value = "Washer"})
      cmd.Parameters.Add(New SqlParameter("@Price", SqlDbType.Decimal) With {.Value = 0.05D, .Precision = 18, .Scale = 2})
      cmd.ExecuteNonQuery()
      Assert.IsType(Of Integer)(id.Value)
      Dim check As New SqlCommand("SELECT widgetname FROM dbo.widget WHERE widgetid = @id", c)
      check.Parameters.AddWithValue("@id", id.Value)
      Assert.Equal("Washer", check.ExecuteScalar())
    End Using
  End Sub

  <Fact>
  Public Sub NoticeArrivesAsInfoMessage()
    Using c = Open()
      Dim messages As New List(Of String)
      AddHandler c.InfoMessage, Sub(sender, e) messages.Add(e.Message)
      Dim cmd As New SqlCommand("usp_SaveWidget", c) With {.CommandType = CommandType.StoredProcedure}
      cmd.Parameters.Add(New SqlParameter("@WidgetID", SqlDbType.Int) With {.Direction = ParameterDirection.InputOutput, .Value = DBNull.Value})
      cmd.Parameters.Add(New SqlParameter("@WidgetName", SqlDbType.VarChar) With {.Value = "Spring"})
      ' The price is not negative, so the function gets past its check and reaches the NOTICE.
      cmd.Parameters.Add(New SqlParameter("@Price", SqlDbType.Decimal) With {.Value = 2D})
      cmd.ExecuteNonQuery()
      Assert.Contains("Widget Spring saved", messages)
    End Using
  End Sub

  <Fact>
  Public Sub PostgresErrorArrivesAsSqlExceptionWithItsMessage()
    Using c = Open()
      Dim cmd As New SqlCommand("usp_SaveWidget", c) With {.CommandType = CommandType.StoredProcedure}
      cmd.Parameters.Add(New SqlParameter("@WidgetID", SqlDbType.Int) With {.Direction = ParameterDirection.InputOutput, .Value = DBNull.Value})
      cmd.Parameters.Add(New SqlParameter("@WidgetName", SqlDbType.VarChar) With {.Value = "Gear"})
      ' -1 trips the price check. With the name "Gear", the RAISE format gives exactly the message
      ' asserted below, at severity class 16.
      cmd.Parameters.Add(New SqlParameter("@Price", SqlDbType.Decimal) With {.Value = -1D})
      Dim ex = Assert.Throws(Of SqlException)(Sub() cmd.ExecuteNonQuery())
      Assert.Equal("Price of Gear cannot be negative", ex.Message)
      Assert.Equal(16, CInt(ex.Class))
    End Using
  End Sub

  <Fact>
  Public Sub RolledBackTransactionLeavesNoRow()
    Using c = Open()
      Dim tx = c.BeginTransaction()
      Using cmd As New SqlCommand("INSERT INTO dbo.widget(widgetname) VALUES ('Ghost')", c, tx)
        Assert.Equal(1, cmd.ExecuteNonQuery())
      End Using
      tx.Rollback()
      ' PostgreSQL's count is bigint; the ::int cast makes ExecuteScalar return an Integer that
      ' equals 0.
      Using cmd As New SqlCommand("SELECT count(*)::int FROM dbo.widget WHERE widgetname = 'Ghost'", c)
        Assert.Equal(0, cmd.ExecuteScalar())
      End Using
    End Using
  End Sub

  <Fact>
  Public Sub BulkCopyInsertsEveryRow()
    Dim dt As New DataTable
    dt.Columns.Add("RowNo", GetType(Integer))
    dt.Columns.Add("WidgetName", GetType(String))
    dt.Columns.Add("IsValid", GetType(Boolean))
    dt.Columns.Add("Price", GetType(String))
    ' Every tenth row has no name, which is 150 of 1500, so 1350 are named. Each price "1.5" goes
    ' into a numeric column: 1500 × 1.5 = 2250.
    For i = 1 To 1500
      dt.Rows.Add(i, If(i Mod 10 = 0, Nothing, "W" & i), i Mod 2 = 0, "1.5")
    Next
    ' UseInternalTransaction wraps each batch in its own transaction. Columns are mapped by name
    ' onto the quoted columns of dbo.widgetimport.
    Using bulk As New SqlBulkCopy(_db.ConnectionString(SqlServerStandInFixture.AppUser, SqlServerStandInFixture.AppPassword), SqlBulkCopyOptions.UseInternalTransaction)
      bulk.DestinationTableName = "dbo.widgetimport"
      For Each col As DataColumn In dt.Columns
        bulk.ColumnMappings.Add(col.ColumnName, col.ColumnName)
      Next
      bulk.WriteToServer(dt)
    End Using
    Using c = Open()
      ' count(column) skips NULLs, which is how the unnamed rows are told apart.
      Using cmd As New SqlCommand("SELECT count(*)::int AS n, count(""WidgetName"")::int AS named, sum(""Price"") AS total FROM dbo.widgetimport", c)
        Using r = cmd.ExecuteReader()
          Assert.True(r.Read())
          Assert.Equal(1500, r.GetInt32(0))
          Assert.Equal(1350, r.GetInt32(1))
          Assert.Equal(2250D, r.GetDecimal(2))
        End Using
      End Using
    End Using
  End Sub
End Class
