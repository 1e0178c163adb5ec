' Tests of the data layer (002) against the program's own database: database/setup.sh builds it in a
' throwaway PostgreSQL on a free loopback port, the SQL Server stand-in (stubs/SqlServer) is started in
' front of it, and AppDBService talks to the stand-in through Microsoft.Data.SqlClient.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Xunit

''' <summary>The program's database (database/setup.sh) behind the SQL Server stand-in.</summary>
Public Class DalDatabaseFixture
  Implements IDisposable

  Public Const Database As String = "GALROREN_THN"
  Public Const UserName As String = "galroren_dal"
  Public Const Password As String = "Dal#Test-2024"

  Private ReadOnly _dir As String
  Private ReadOnly _setup As String
  Private _standIn As Process
  Public ReadOnly Property Port As Integer

  Public Sub New()
    _dir = Path.Combine(Path.GetTempPath(), "daltest-" & Guid.NewGuid().ToString("N"))
    Directory.CreateDirectory(_dir)
    Dim root = RepoRoot()
    _setup = Path.Combine(root, "database", "setup.sh")
    Dim pgPort = FreePort()
    Run("bash", $"""{_setup}"" --datadir ""{Path.Combine(_dir, "pgdata")}"" --port {pgPort} --user dal --password ""{Password}""")

    Port = FreePort()
    _standIn = Process.Start(New ProcessStartInfo("mono", $"""{FindStandIn(root)}"" --port {Port} --pg-host 127.0.0.1 --pg-port {pgPort}") With {
      .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    _standIn.BeginOutputReadLine()
    _standIn.BeginErrorReadLine()
    WaitForPort(Port)
  End Sub

  ''' <summary>A new data layer on the test database, set as the application's APSV.DataLayer.</summary>
  Public Function NewDataLayer() As AppDBService
    Dim credentials As New AppDBCredentials With {.Server = $"127.0.0.1,{Port}", .Database = Database, .UserName = UserName, .Password = Password, .APPNAMESPACE = "GALROREN"}
    Dim dal As New AppDBService(credentials)
    APSV.DataLayer = dal
    Return dal
  End Function

  Private Shared Function RepoRoot() As String
    Dim fromEnv = Environment.GetEnvironmentVariable("GALROREN_ROOT")
    If Not String.IsNullOrEmpty(fromEnv) Then Return fromEnv
    Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
    While dir IsNot Nothing AndAlso Not File.Exists(Path.Combine(dir.FullName, "database", "setup.sh"))
      dir = dir.Parent
    End While
    If dir Is Nothing Then Throw New DirectoryNotFoundException("database/setup.sh not found above the test assembly")
    Return dir.FullName
  End Function

  Private Shared Function FindStandIn(root As String) As String
    Dim fromEnv = Environment.GetEnvironmentVariable("SQLSTANDIN_EXE")
    If Not String.IsNullOrEmpty(fromEnv) Then Return fromEnv
    Dim found = Directory.GetFiles(Path.Combine(root, "stubs", "SqlServer", "bin"), "SqlServer.exe", SearchOption.AllDirectories).OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).FirstOrDefault()
    If found Is Nothing Then Throw New FileNotFoundException("stubs/SqlServer/bin/.../SqlServer.exe not found: build stubs/SqlServer/SqlServer.vbproj")
    Return found
  End Function

  Private Shared Function FreePort() As Integer
    Dim l As New TcpListener(IPAddress.Loopback, 0)
    l.Start()
    Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
    l.Stop()
    Return p
  End Function

  Private Shared Sub WaitForPort(port As Integer)
    For i = 1 To 200
      Try
        Using c As New TcpClient()
          c.Connect(IPAddress.Loopback, port)
          Return
        End Using
      Catch ex As SocketException
        Threading.Thread.Sleep(100)
      End Try
    Next
    Throw New TimeoutException($"nothing listens on port {port}")
  End Sub

  Private Shared Sub Run(exe As String, args As String)
    Dim p = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    Dim output = p.StandardOutput.ReadToEndAsync()
    Dim errors = p.StandardError.ReadToEnd()
    p.WaitForExit()
    If p.ExitCode <> 0 Then Throw New Exception($"{exe} {args} failed ({p.ExitCode}): {output.Result}{errors}")
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Try
      If _standIn IsNot Nothing AndAlso Not _standIn.HasExited Then _standIn.Kill()
      Run("bash", $"""{_setup}"" --datadir ""{Path.Combine(_dir, "pgdata")}"" --stop")
      Directory.Delete(_dir, True)
    Catch
    End Try
  End Sub

End Class

Public Class DALTests
  Implements IClassFixture(Of DalDatabaseFixture)

  Private ReadOnly _db As DalDatabaseFixture

  Public Sub New(db As DalDatabaseFixture)
    _db = db
  End Sub

  ''' <summary>Start-up: OpenConn loads DBProcData and the single Config row and takes the live flags from it.</summary>
  <Fact>
  Public Sub OpenConnLoadsTheConfigurationOfTheDatabase()
    Dim dal = _db.NewDataLayer()

    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DalDatabaseFixture.Database, DalDatabaseFixture.UserName, DalDatabaseFixture.Password), dal.DBConnection.ConnectionError)

    Dim config = dal.Config.Get(Nothing)
    Assert.True(config.Success, config.ExtendedErrorMessage)
    Assert.True(config.IsSingleRow)
    Assert.Equal(config.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISLIVEDATABASE), dal.IsLiveDatabase)
  End Sub

  ''' <summary>A cached list is served again until the cache is expired; then it is read afresh.</summary>
  <Fact>
  Public Sub ConfigIsServedFromTheCacheUntilExpired()
    Dim dal = _db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DalDatabaseFixture.Database, DalDatabaseFixture.UserName, DalDatabaseFixture.Password), dal.DBConnection.ConnectionError)

    Dim first = dal.Config.Get(Nothing)
    Dim second = dal.Config.Get(Nothing)
    Assert.Equal(first.CacheItemID, second.CacheItemID)

    dal.ExpireAllCache()
    Threading.Thread.Sleep(1)
    Dim third = dal.Config.Get(Nothing)
    Assert.True(third.Success, third.ExtendedErrorMessage)
    Assert.NotEqual(first.CacheItemID, third.CacheItemID)
  End Sub

  ''' <summary>A wrong password does not throw: OpenConn answers False and keeps the reason.</summary>
  <Fact>
  Public Sub OpenConnWithAWrongPasswordFailsWithAReason()
    Dim dal = _db.NewDataLayer()

    Assert.False(dal.OpenConn($"127.0.0.1,{_db.Port}", DalDatabaseFixture.Database, DalDatabaseFixture.UserName, "not-the-password"))
    Assert.False(String.IsNullOrEmpty(dal.DBConnection.ConnectionError))
  End Sub

End Class
