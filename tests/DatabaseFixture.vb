' The program's own database for the tests: database/setup.sh builds it in a throwaway PostgreSQL on a
' free loopback port, the SQL Server stand-in (stubs/SqlServer) and the security web service stand-in
' (stubs/SecurityWebService) are started in front of it. One instance serves the whole "database"
' collection.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Xunit

''' <summary>The program's database (database/setup.sh) behind the SQL Server and security web service stand-ins.</summary>
Public Class DatabaseFixture
  Implements IDisposable

  ''' <summary>
  ''' Tests build their connection strings from these constants; User is passed to setup.sh as
  ''' --user, while UserName and Password form the SQL login that the data layer and the tests use.
  ''' </summary>
  Public Const Database As String = "GALROREN_THN"
  Public Const User As String = "dal"
  Public Const UserName As String = "galroren_dal"
  Public Const Password As String = "Dal#Test-2024"

  Private ReadOnly _dir As String
  Private ReadOnly _setup As String
  ''' <summary>
  ''' Both processes run until Dispose kills them.
  ''' </summary>
  Private _standIn As Process
  Private _security As Process
  Public ReadOnly Property Port As Integer
  Public ReadOnly Property PgPort As Integer
  Public ReadOnly Property SecurityWebServiceURL As String

  Public Sub New()
    ' A fresh temporary directory for each fixture keeps the PostgreSQL data directory of one run
    ' apart from any other.
    _dir = Path.Combine(Path.GetTempPath(), "daltest-" & Guid.NewGuid().ToString("N"))
    Directory.CreateDirectory(_dir)
    Dim root = RepoRoot()
    _setup = Path.Combine(root, "database", "setup.sh")
    PgPort = FreePort()
    Dim securityPort = FreePort()
    ' setup.sh must finish before either server starts, because both connect to PostgreSQL on
    ' PgPort; Run throws if the script exits non-zero.
    Run("bash", $"""{_setup}"" --datadir ""{Path.Combine(_dir, "pgdata")}"" --port {pgPort} --security-port {securityPort} --user {User} --password ""{Password}""")

    Port = FreePort()
    _standIn = Start(FindExe(root, "SqlServer"), $"--port {Port} --pg-host 127.0.0.1 --pg-port {pgPort}")
    _security = Start(FindExe(root, "SecurityWebService"), $"--port {securityPort} --pg-port {pgPort}")
    SecurityWebServiceURL = $"http://127.0.0.1:{securityPort}/"
    ' The constructor returns only once the SQL port accepts connections and the security service
    ' answers HTTP, so the first test never meets a server that is still starting.
    WaitForPort(Port)
    WaitForAnswer(SecurityWebServiceURL)
  End Sub

  Private Shared Function Start(exe As String, args As String) As Process
    ' Output and error are redirected and drained asynchronously and never read, so a chatty
    ' server cannot block on a full pipe.
    Dim p = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" {args}") With {
      .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    p.BeginOutputReadLine()
    p.BeginErrorReadLine()
    Return p
  End Function

  ''' <summary>A new data layer on the test database, set as the application's APSV.DataLayer.</summary>
  Public Function NewDataLayer() As AppDBService
    Dim credentials As New AppDBCredentials With {.Server = $"127.0.0.1,{Port}", .Database = Database, .UserName = UserName, .Password = Password, .APPNAMESPACE = "GALROREN"}
    Dim dal As New AppDBService(credentials)
    ' Each call replaces the global APSV.DataLayer, so helpers that read it use the data layer
    ' made most recently.
    APSV.DataLayer = dal
    Return dal
  End Function

  Private Shared Function RepoRoot() As String
    ' A non-empty GALROREN_ROOT wins; otherwise the search climbs from the test assembly's
    ' directory to the first one holding database/setup.sh.
    Dim fromEnv = Environment.GetEnvironmentVariable("GALROREN_ROOT")
    If Not String.IsNullOrEmpty(fromEnv) Then Return fromEnv
    Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
    While dir IsNot Nothing AndAlso Not File.Exists(Path.Combine(dir.FullName, "database", "setup.sh"))
      dir = dir.Parent
    End While
    If dir Is Nothing Then Throw New DirectoryNotFoundException("database/setup.sh not found above the test assembly")
    Return dir.FullName
  End Function

  Private Shared Function FindExe(root As String, name As String) As String
    ' When several build configurations hold the exe, the one written most recently is chosen.
    Dim found = Directory.GetFiles(Path.Combine(root, "stubs", name, "bin"), name & ".exe", SearchOption.AllDirectories).OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).FirstOrDefault()
    If found Is Nothing Then Throw New FileNotFoundException($"stubs/{name}/bin/.../{name}.exe not found: build the solution")
    Return found
  End Function

  Private Shared Function FreePort() As Integer
    ' Port 0 makes the operating system choose a free loopback port, which is freed again once the
    ' listener stops.
    Dim l As New TcpListener(IPAddress.Loopback, 0)
    l.Start()
    Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
    l.Stop()
    Return p
  End Function

  Private Shared Sub WaitForPort(port As Integer)
    ' 200 tries at 100 ms each wait about 20 seconds before giving up.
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

  ''' <summary>Waits for the web service's first HTTP answer (any status), not only its port.</summary>
  Private Shared Sub WaitForAnswer(url As String)
    For i = 1 To 200
      Try
        Using CType(WebRequest.Create(url), HttpWebRequest).GetResponse()
          Return
        End Using
      Catch ex As WebException When ex.Response IsNot Nothing
        ex.Response.Dispose()
        Return
      Catch ex As WebException
        Threading.Thread.Sleep(100)
      End Try
    Next
    Throw New TimeoutException($"no answer from {url}")
  End Sub

  Private Shared Sub Run(exe As String, args As String)
    Dim p = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    ' Standard output is read asynchronously while standard error is read to its end, so a full
    ' pipe on either stream cannot deadlock the wait.
    Dim output = p.StandardOutput.ReadToEndAsync()
    Dim errors = p.StandardError.ReadToEnd()
    p.WaitForExit()
    If p.ExitCode <> 0 Then Throw New Exception($"{exe} {args} failed ({p.ExitCode}): {output.Result}{errors}")
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Teardown kills the servers, then stops PostgreSQL through setup.sh and deletes the
    ' directory; any failure is swallowed so disposal never throws.
    Try
      For Each p In {_standIn, _security}
        If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
      Next
      Run("bash", $"""{_setup}"" --datadir ""{Path.Combine(_dir, "pgdata")}"" --stop")
      Directory.Delete(_dir, True)
    Catch
    End Try
  End Sub

End Class

''' <summary>
''' xUnit makes one DatabaseFixture for every class in the "database" collection and runs those
''' classes one after another, not in parallel.
''' </summary>
<CollectionDefinition("database")>
Public Class DatabaseCollection
  Implements ICollectionFixture(Of DatabaseFixture)
End Class
