' The jobs' host: the scheduler stand-in (stubs/Scheduler) running what a screen queued, and one job of each
' family (ExecProc, e-mail, SFTP files) through JobManager.Execute as the stand-in runs it, against the SMTP
' sink and azurite of HostsFixture and the SFTP server of stubs/Sftp/sftp.sh.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Jobs
Imports Microsoft.Data.SqlClient
Imports Xunit

''' <summary>The SFTP server (stubs/Sftp/sftp.sh) on a free loopback port, stopped at the end.</summary>
Public Class SftpFixture
  Implements IDisposable

  ''' <summary>
  ''' Each fixture gets its own temporary directory, passed to sftp.sh both when the server starts
  ''' and when it stops, and deleted on Dispose; tests read uploaded files from its files subfolder.
  ''' </summary>
  Public ReadOnly Property Dir As String = Path.Combine(Path.GetTempPath(), "sftptest-" & Guid.NewGuid().ToString("N"))
  Public ReadOnly Property Port As Integer

  Public Sub New()
    ' Binding to port 0 lets the OS choose a free loopback port; the listener is stopped at once
    ' so the server started next can bind that port.
    Dim l As New TcpListener(IPAddress.Loopback, 0)
    l.Start()
    Port = CType(l.LocalEndpoint, IPEndPoint).Port
    l.Stop()
    ' The constructor waits for sftp.sh to exit; a non-zero exit throws, so fixture creation fails
    ' before any test in the class runs.
    Run($"--dir ""{Dir}"" --port {Port}")
  End Sub

  Private Shared Sub Run(args As String)
    ' Climbs from the test binaries' directory to the first ancestor holding stubs/Sftp/sftp.sh;
    ' past the root, dir.Parent is Nothing and the next FullName throws.
    Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
    While Not File.Exists(Path.Combine(dir.FullName, "stubs", "Sftp", "sftp.sh"))
      dir = dir.Parent
    End While
    Dim p = Process.Start(New ProcessStartInfo("bash", $"""{Path.Combine(dir.FullName, "stubs", "Sftp", "sftp.sh")}"" {args}") With {
      .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    ' Standard error is read asynchronously while standard output is read to its end, so neither
    ' redirected pipe can fill and stall the script; the error text goes into the exception when
    ' the exit code is non-zero.
    Dim errors = p.StandardError.ReadToEndAsync()
    p.StandardOutput.ReadToEnd()
    p.WaitForExit()
    If p.ExitCode <> 0 Then Throw New Exception($"sftp.sh {args} failed: {errors.Result}")
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' The server is stopped first, then its directory deleted; any exception is swallowed so
    ' teardown never fails a test run.
    Try
      Run($"--dir ""{Dir}"" --stop")
      Directory.Delete(Dir, True)
    Catch
    End Try
  End Sub

End Class

''' <summary>
''' The database collection shares one DatabaseFixture with the other classes in it and keeps their
''' tests from running in parallel, since these tests change shared rows such as dbo.Config and
''' dbo.RemoteServer.
''' </summary>
<Collection("database")>
Public Class SchedulerTests
  Implements IClassFixture(Of HostsFixture), IClassFixture(Of SftpFixture)

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _hosts As HostsFixture
  Private ReadOnly _sftp As SftpFixture

  ''' <summary>
  ''' xUnit supplies the collection's DatabaseFixture and the two class fixtures; HostsFixture and
  ''' SftpFixture are created once for this class.
  ''' </summary>
  Public Sub New(db As DatabaseFixture, hosts As HostsFixture, sftp As SftpFixture)
    _db = db
    _hosts = hosts
    _sftp = sftp
  End Sub

  Private Function Scalar(sql As String, ParamArray values() As Object) As Object
    Using conn As New SqlConnection($"Data Source=127.0.0.1,{_db.Port};Initial Catalog={DatabaseFixture.Database};User ID={DatabaseFixture.UserName};Password={DatabaseFixture.Password};Encrypt=False")
      conn.Open()
      Using cmd As New SqlCommand(sql, conn)
        For i = 0 To values.Length - 1
          cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd.ExecuteScalar()
      End Using
    End Using
  End Function

  ''' <summary>The e-mail, blob and SFTP remote servers point at this test's hosts, then a data layer opens.</summary>
  Private Function OpenDataLayer() As AppDBService
    ' RemoteServer rows 1, 9, 10 and 13 are pointed at the SMTP sink, row 5 at the blob host with
    ' its account and key, and rows 11 and 12 at this class's SFTP port; these rows are set before
    ' the data layer opens.
    Scalar("UPDATE dbo.RemoteServer SET ServerName = '127.0.0.1', Port = @p0 WHERE RemoteServerID IN (1, 9, 10, 13)", _hosts.SmtpPort)
    Scalar("UPDATE dbo.RemoteServer SET ServerName = @p0, UserName = @p1, LoginPassword = @p2 WHERE RemoteServerID = 5", _hosts.BlobUrl, HostsFixture.BlobAccount, HostsFixture.BlobKey)
    Scalar("UPDATE dbo.RemoteServer SET Port = @p0 WHERE RemoteServerID IN (11, 12)", _sftp.Port)
    Dim dal = _db.NewDataLayer()
    ' When OpenConn returns False, the connection's error text becomes the assertion message.
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)
    Return dal
  End Function

  ''' <summary>
  ''' Runs one pass of the scheduler built under stubs/Scheduler, under mono, against the test
  ''' database; the walk up the directory tree finds the stubs folder from wherever the test
  ''' binaries sit.
  ''' </summary>
  Private Function RunScheduler() As String
    Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
    While Not Directory.Exists(Path.Combine(dir.FullName, "stubs", "Scheduler"))
      dir = dir.Parent
    End While
    Dim exe = Path.Combine(dir.FullName, "stubs", "Scheduler", "bin", "Debug", "net48", "Scheduler.exe")
    Dim p = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" --server 127.0.0.1,{_db.Port} --database {DatabaseFixture.Database} --once") With {
      .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    Dim errors = p.StandardError.ReadToEndAsync()
    Dim output = p.StandardOutput.ReadToEnd()
    ' WaitForExit takes milliseconds, so the pass gets two minutes; a non-zero exit fails the test
    ' with everything the process printed.
    Assert.True(p.WaitForExit(120000), "the scheduler did not end")
    Assert.True(p.ExitCode = 0, output & errors.Result)
    ' The returned text is standard output followed by standard error; tests look in it for lines
    ' such as "job N Success", where N is a DBScheduleJob value.
    Return output & errors.Result
  End Function

  ''' <summary>
  ''' A job a screen queues (DBSchedule_Immediate, as ClientInvoice.List does) and a daily schedule that has
  ''' fallen due are run once by the scheduler stand-in and logged; a second pass finds nothing left to run.
  ''' </summary>
  <Fact>
  Public Sub SchedulerStandInRunsTheQueuedJobOnce()
    Dim dal = OpenDataLayer()
    ' The flag starts false so that seeing it true after the run shows the queued job ran.
    Scalar("UPDATE dbo.Config SET IsFullValbeTroClientAssetImport = false")
    Dim queued = dal.DBSchedule_Immediate.Execute(DBScheduleJobDef.ExecProcConfigSetIsFullValbeTroClientAssetImport, "{""isOvernight"":true}")
    Assert.True(queued.Success, queued.ExtendedErrorMessage)
    ' The scheduler reports jobs by their DBScheduleJob value, not by the DBScheduleJobDef value
    ' the job was queued with.
    Dim jobID = CInt(DBScheduleJob.ExecProcConfigSetIsFullValbeTroClientAssetImportdrgthnserverDRGTHN)
    Dim overnightID = CInt(DBScheduleJob.ExecProcOvernightdrgthnserverDRGTHN)
    ' Cleared so the later non-NULL check shows the run itself wrote CurrentDateTime.
    Scalar("UPDATE dbo.Config SET CurrentDateTime = NULL")
    ' A daily time of 00:00 is at or before the current time on any day, so the first pass finds
    ' this schedule due.
    Scalar("INSERT INTO dbo.DBSchedule (ScheduleID, ScheduleName, JobDefID, ScheduleTime) VALUES (1, 'Overnight', @p0, TIME '00:00')", CInt(DBScheduleJobDef.ExecProcOvernight))

    Dim output = RunScheduler()

    Assert.Contains($"job {jobID} Success", output)
    Assert.Contains($"job {overnightID} Success", output)
    Assert.NotEqual(DBNull.Value, Scalar("SELECT CurrentDateTime FROM dbo.Config"))
    Assert.True(CBool(Scalar("SELECT IsFullValbeTroClientAssetImport FROM dbo.Config")))
    ' Exactly one Success row in the event log shows the queued job ran once.
    Assert.Equal(1, CInt(Scalar("SELECT count(*) FROM dbo.EventLog WHERE JobID = @p0 AND EventStatusID = @p1", jobID, CInt(EventStatus.Success))))
    ' Reset again: had the second pass run the queued job again, the flag would be true and the
    ' check below would fail.
    Scalar("UPDATE dbo.Config SET IsFullValbeTroClientAssetImport = false")
    Dim again = RunScheduler()
    Assert.DoesNotContain($"job {jobID}", again)
    Assert.DoesNotContain($"job {overnightID}", again)
    Assert.False(CBool(Scalar("SELECT IsFullValbeTroClientAssetImport FROM dbo.Config")))
    ' Queuing a job definition that does not exist, here 99999, is refused rather than queued.
    Dim unknown = dal.DBSchedule_Immediate.Execute(99999)
    Assert.False(unknown.Success)
  End Sub

  ''' <summary>
  ''' The database's schedule runs the invoice e-mailer (12) every 5 minutes: at its next run the scheduler stand-in
  ''' e-mails an approved statement to its client's invoice recipient and marks it Invoice Sent.
  ''' </summary>
  <Fact>
  Public Sub ScheduledInvoiceEmailerSendsAnApprovedStatementToItsInvoiceRecipient()
    ' The first eight hex digits of a new GUID keep names and e-mail addresses apart from those of
    ' earlier runs on the shared database.
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim dal = OpenDataLayer()
    Dim order = NewOrder(_db, "Emailed client " & tag)
    CheckIn(dal, order.SalesOrderID, NewCage(_db), "EML-" & tag)
    ' A price for the order's client, with an item effective from yesterday, is in place before
    ' the invoice is added from the order.
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 38, Nothing).ReturnValue)
    Assert.True(dal.ClientPriceItem.Save(5D, priceId, Nothing, Date.Today.AddDays(-1), Nothing, order.ClientID, 38, Nothing).Success)
    Assert.True(dal.ClientInvoice_AddSeparate.Execute(order.SalesOrderID, Nothing).Success)
    Dim invoiceId = CInt(Scalar("SELECT ClientInvoiceID FROM dbo.ClientInvoice WHERE SalesOrderID = @p0", order.SalesOrderID))
    ' This contact's address is the one the sent message must name below.
    Assert.True(dal.Contact.Save(Nothing, order.ClientID, Nothing, Nothing, $"pay-{tag}@example.test", Nothing, "Ann", True, False, "Payable", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False, False, True, False).Success)
    Assert.True(dal.ClientInvoice_StatementApproved.Execute(invoiceId, 1, "Approved").Success)
    ' Messages are counted before the run so only those sent after it are searched.
    Dim before = _hosts.Messages().Count
    ' Moves the five-minute schedule of job definition 12 to the current time, cut to whole
    ' seconds, so the next pass finds it due; the count from RETURNING asserts that exactly one
    ' schedule row matched.
    Assert.Equal(1, CInt(Scalar("WITH s AS (UPDATE dbo.DBSchedule SET ScheduleTime = date_trunc('second', localtime) WHERE JobDefID = 12 AND RepeatMinutes = 5 RETURNING 1) SELECT count(*) FROM s")))

    Dim output As String
    Try
      output = RunScheduler()
    Finally
      ' The finally block puts the time back even when the run fails, so the shared schedule does
      ' not stay moved for later tests.
      Scalar("UPDATE dbo.DBSchedule SET ScheduleTime = '00:00' WHERE JobDefID = 12")
    End Try

    Assert.Contains($"job {CInt(DBScheduleJob.CustomClientInvoiceEmailerdrgthnserverDRGTHN)} Success", output)
    ' The short pause gives the SMTP sink time to record the message before Messages is read; the
    ' same wait follows each later step that sends mail.
    Threading.Thread.Sleep(500)
    Assert.Contains(_hosts.Messages().Skip(before), Function(m) m.Contains($"pay-{tag}@example.test"))
    Assert.Equal("Invoice Sent", CStr(Scalar("SELECT InvoiceStatusName FROM dbo.ClientInvoice WHERE ClientInvoiceID = @p0", invoiceId)))
  End Sub

  ''' <summary>
  ''' Client Invoice File Generate (766), with statement files generated: a confirmed statement waiting for its file gets
  ''' its asset activity data file, kept as a CSV file, and its PDF; the job run again makes none.
  ''' </summary>
  <Fact>
  Public Sub ClientInvoiceFileGenerateFilesAConfirmedStatementOnce()
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim dal = OpenDataLayer()
    Dim order = NewOrder(_db, "Statement file client " & tag)
    CheckIn(dal, order.SalesOrderID, NewCage(_db), "FIL-" & tag)
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 38, Nothing).ReturnValue)
    Assert.True(dal.ClientPriceItem.Save(5D, priceId, Nothing, Date.Today.AddDays(-1), Nothing, order.ClientID, 38, Nothing).Success)
    Assert.True(dal.ClientInvoice_AddSeparate.Execute(order.SalesOrderID, Nothing).Success)
    Dim invoiceId = CInt(Scalar("SELECT ClientInvoiceID FROM dbo.ClientInvoice WHERE SalesOrderID = @p0", order.SalesOrderID))
    ' StatementConfirmed leaves the statement confirmed and waiting for its file, the case the job
    ' picks up.
    Assert.True(dal.ClientInvoice_StatementConfirmed.Execute(invoiceId).Success)
    Scalar("UPDATE dbo.Config SET IsClientInvoiceFileGenerate = true")

    ' Both runs expect the same counts, two file rows for the invoice with one of them a CSV that
    ' is not a PDF, so the second run must add nothing.
    For run = 1 To 2
      ' The job runs in-process through JobManager.Execute rather than through the scheduler;
      ' every other argument is Nothing.
      Dim result = JobManager.Execute(Nothing, DBScheduleJobDef.CustomClientInvoiceFileGenerate, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Assert.False(result.IsCriticalError, result.ResultText())
      Assert.Equal(2, CInt(Scalar("SELECT count(*) FROM dbo.ClientInvoiceFile WHERE ClientInvoiceID = @p0", invoiceId)))
      Assert.Equal(1, CInt(Scalar("SELECT count(*) FROM dbo.ClientInvoiceFile WHERE ClientInvoiceID = @p0 AND IsCSVFile AND NOT IsPDFFile", invoiceId)))
    Next
  End Sub

  ''' <summary>Address_DeleteOrphans (286): an address no row points to goes, a contact's stays.</summary>
  <Fact>
  Public Sub AddressDeleteOrphansDeletesOnlyUnreferencedAddresses()
    ' Called for its RemoteServer updates and connection check; the returned data layer is not
    ' needed here.
    OpenDataLayer()
    Dim orphan = CInt(Scalar("INSERT INTO dbo.Address (Address1) VALUES ('1 Nowhere Road') RETURNING AddressID"))
    Dim kept = CInt(Scalar("INSERT INTO dbo.Address (Address1) VALUES ('2 Contact Street') RETURNING AddressID"))
    ' Only the second address gets a row pointing at it, through this contact.
    Scalar("INSERT INTO dbo.Contact (ContactName, AddressID) VALUES ('Kept', @p0)", kept)

    Dim result = JobManager.Execute(Nothing, DBScheduleJobDef.ExecProcAddressDeleteOrphans, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Assert.True(result.Result = EventStatus.Success, result.JobErrorMessage)
    ' The result text must include the phrase the job reports its deletions with.
    Assert.Contains("orphan address(es) deleted", result.ResultText())
    Assert.Equal(0, CInt(Scalar("SELECT count(*) FROM dbo.Address WHERE AddressID = @p0", orphan)))
    Assert.Equal(1, CInt(Scalar("SELECT count(*) FROM dbo.Address WHERE AddressID = @p0", kept)))
  End Sub

  ''' <summary>
  ''' RepatAssetSuggestedOwnerEmailer (642): the suggested owner with new repatriation lines and a recipient gets
  ''' one e-mail listing them, only those lines are marked sent, and the next run sends nothing.
  ''' </summary>
  <Fact>
  Public Sub RepatSuggestedOwnerEmailerSendsEachOwnerOnce()
    Dim suffix = Guid.NewGuid().ToString("N").Substring(0, 8)
    ' Two clients: the owner gets a contact flagged as a repatriation recipient, the other gets
    ' none.
    Dim ownerID = CInt(Scalar("INSERT INTO dbo.Client (ClientName, IsActive) VALUES (@p0, true) RETURNING ClientID", "Owner " & suffix))
    Dim silentID = CInt(Scalar("INSERT INTO dbo.Client (ClientName, IsActive) VALUES (@p0, true) RETURNING ClientID", "No Recipient " & suffix))
    Scalar("INSERT INTO dbo.Contact (ClientID, ContactName, EmailAddress, IsActive, IsRepatAssetSuggestedOwnerRecipient) VALUES (@p0, 'Returns', @p1, true, true)",
           ownerID, $"returns-{suffix}@example.test")
    Dim sql = "INSERT INTO dbo.SalesOrderLine (AssetSerialNo, CompositeOwnerClientID, IsRepatriation, RepatAssetStatusID) VALUES (@p0, @p1, true, @p2) RETURNING SalesOrderLineID"
    ' Three lines: one of the owner's still waiting for its e-mail, one of the owner's already
    ' past that step, and one waiting whose client has no recipient.
    Dim line = CInt(Scalar(sql, "RP" & suffix, ownerID, RepatAssetStatus.SuggestedOwnerEmailNotSent))
    Dim decided = CInt(Scalar(sql, "DC" & suffix, ownerID, RepatAssetStatus.OwnerDecisionInProgress))
    Dim silent = CInt(Scalar(sql, "NR" & suffix, silentID, RepatAssetStatus.SuggestedOwnerEmailNotSent))
    OpenDataLayer()
    Dim before = _hosts.Messages().Count

    Dim result = JobManager.Execute(Nothing, DBScheduleJobDef.CustomRepatAssetSuggestedOwnerEmailer, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Assert.True(result.Result = EventStatus.Success, result.JobErrorMessage)
    Threading.Thread.Sleep(500)
    Dim messages = _hosts.Messages().Skip(before).ToList()
    ' Exactly one message, the owner's; the client with no recipient gets none.
    Assert.Single(messages)
    Assert.Contains($"returns-{suffix}@example.test", messages(0))
    Assert.Contains("Subject: Asset Repatriation - Owner " & suffix, messages(0))
    ' Reads a line's current repatriation status by its ID.
    Dim status = Function(id As Integer) CInt(Scalar("SELECT RepatAssetStatusID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", id))
    Assert.Equal(CInt(RepatAssetStatus.SuggestedOwnerEmailSent), status(line))
    Assert.Equal(CInt(RepatAssetStatus.OwnerDecisionInProgress), status(decided))
    ' With no one to send to, this line stays not sent.
    Assert.Equal(CInt(RepatAssetStatus.SuggestedOwnerEmailNotSent), status(silent))

    Dim again = JobManager.Execute(Nothing, DBScheduleJobDef.CustomRepatAssetSuggestedOwnerEmailer, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Assert.True(again.Result = EventStatus.Success, again.JobErrorMessage)
    Threading.Thread.Sleep(500)
    ' The second run sends nothing, so the total is still one more than before the first.
    Assert.Equal(before + 1, _hosts.Messages().Count)
  End Sub

  ''' <summary>
  ''' AssetCheckInFileImport (250): the conveyor's photo folder on the SFTP server (RemoteServer 11) goes into blob
  ''' storage as the check-in's files and the folder is removed; a folder no check-in knows is removed too; a check-in
  ''' whose line has no consignment client imports its files with no client.
  ''' </summary>
  <Fact>
  Public Sub AssetCheckInFileImportMovesTheConveyorPhotosIntoBlobStorage()
    Dim suffix = Guid.NewGuid().ToString("N").Substring(0, 8)
    OpenDataLayer()
    Dim clientID = CInt(Scalar("INSERT INTO dbo.Client (ClientName, IsActive) VALUES (@p0, true) RETURNING ClientID", "Conveyor " & suffix))
    ' This line has a consignment client and the check-in below names the same client and line;
    ' the second check-in's line has none.
    Dim line = CInt(Scalar("INSERT INTO dbo.SalesOrderLine (AssetSerialNo, ConsignmentClientID) VALUES (@p0, @p1) RETURNING SalesOrderLineID", "CV" & suffix, clientID))
    Dim checkIn = CInt(Scalar("INSERT INTO dbo.AssetCheckIn (UniqueIdentifier, ConsignmentClientID, SalesOrderLineID, IsComplete) VALUES (@p0, @p1, @p2, false) RETURNING AssetCheckInID",
                              "ci-" & suffix, clientID, line))
    Dim noClient = CInt(Scalar("INSERT INTO dbo.AssetCheckIn (UniqueIdentifier, SalesOrderLineID, IsComplete) VALUES (@p0, @p1, false) RETURNING AssetCheckInID",
                               "nc-" & suffix, CInt(Scalar("INSERT INTO dbo.SalesOrderLine (AssetSerialNo) VALUES (@p0) RETURNING SalesOrderLineID", "NC" & suffix))))
    ' The application's own SFTP helper uploads to the conveyor server, whose port OpenDataLayer
    ' set to this class's server.
    Dim sftp As New GALROREN.Common.Helpers.SFTPHelper.SFTPHelper(RemoteServer.ConveyorSFTP)
    ' Folders are named after check-in UniqueIdentifier values: ci- and nc- match the two
    ' check-ins, unknown- matches none.
    For Each name In {$"ci-{suffix}/front.jpg", $"ci-{suffix}/back.jpg", $"unknown-{suffix}/side.jpg", $"nc-{suffix}/top.jpg"}
      ' The suffix in the local file name keeps repeated runs from writing the same temporary
      ' file.
      Dim local = Path.Combine(Path.GetTempPath(), suffix & "-" & Path.GetFileName(name))
      File.WriteAllText(local, "photo " & name)
      Dim upload = sftp.UploadFile(local, name, True)
      Assert.False(upload.IsCriticalError, upload.CriticalErrorMessage)
    Next
    sftp.Disconnect()
    Dim conveyor = Path.Combine(_sftp.Dir, "files", "conveyor")
    ' Confirms the uploads landed under the server's files/conveyor directory before the job runs,
    ' so a failure below is the job's.
    Assert.True(File.Exists(Path.Combine(conveyor, $"ci-{suffix}", "front.jpg")))

    Dim result = JobManager.Execute(Nothing, DBScheduleJobDef.CustomAssetCheckInFileImport, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Assert.False(result.IsCriticalError, result.ResultText())
    ' Both photos of the check-in with a client become file rows joined to FileRef.
    Assert.Equal(2, CInt(Scalar("SELECT count(*) FROM dbo.AssetCheckInFile f JOIN dbo.FileRef r ON r.FileRefID = f.FileRefID WHERE f.AssetCheckInID = @p0", checkIn)))
    Assert.False(Directory.Exists(Path.Combine(conveyor, $"ci-{suffix}")))
    Assert.False(Directory.Exists(Path.Combine(conveyor, $"unknown-{suffix}")))
    ' Item2 of the returned tuple is the blob list; it must hold the FileRefID of the check-in's
    ' first file.
    Dim blobs = New GALROREN.Common.Helpers.BlobStorageHelper().GetBlobList().Item2
    Dim fileRefID = CInt(Scalar("SELECT min(FileRefID) FROM dbo.AssetCheckInFile WHERE AssetCheckInID = @p0", checkIn))
    Assert.Contains(fileRefID.ToString(), blobs)
    ' The line's own FileRefID is set to the lowest file reference of its check-in.
    Assert.Equal(fileRefID, CInt(Scalar("SELECT FileRefID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", line)))
    ' The check-in with no client still gets its file into blob storage.
    Assert.Contains(CInt(Scalar("SELECT min(FileRefID) FROM dbo.AssetCheckInFile WHERE AssetCheckInID = @p0", noClient)).ToString(), blobs)
  End Sub

  ''' <summary>
  ''' AssetEvent_Refresh (788) and the Asset Events report (789) it feeds: the report uploaded to the reports SFTP server
  ''' (RemoteServer 12) gives a dispatched line's Dispatched event its dispatch order's address, its Checked In event none.
  ''' </summary>
  <Fact>
  Public Sub AssetEventsReportGivesADispatchedEventItsDispatchAddress()
    Dim suffix = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim dal = OpenDataLayer()
    Dim clientID = CInt(Scalar("INSERT INTO dbo.Client (ClientName, IsActive) VALUES (@p0, true) RETURNING ClientID", "Receiver " & suffix))
    ' The address saved here is the one the Dispatched event must carry in the report.
    Dim addressID = CInt(dal.Address.Save("7 Dock Road " & suffix, Nothing, Nothing, Nothing, Nothing, "HU1 1AA", "Hull").ReturnValue)
    Dim dispatchOrder = CInt(dal.DispatchOrder.Save("PO-" & suffix, clientID, Nothing, Nothing, clientID, Nothing, addressID, True, 1, False, Nothing).ReturnValue)
    Assert.True(dal.DispatchOrder_CalcTotals.Execute(dispatchOrder).Success)
    ' Checked in yesterday and dispatched today on that dispatch order, the line gives one Checked
    ' In and one Dispatched event.
    Scalar("INSERT INTO dbo.SalesOrderLine (AssetSerialNo, CheckedInDate, DispatchOrderID, DispatchedDate) VALUES (@p0, current_date - 1, @p1, current_date)",
           "EV" & suffix, dispatchOrder)
    ' Cleared so no start point stored by an earlier run keeps this line's events out of the
    ' refresh.
    Scalar("UPDATE dbo.Config SET AssetEventFromDateTime = NULL")

    ' The refresh runs before the report generator, since the report is built from what the
    ' refresh produced.
    For Each job In {DBScheduleJobDef.ExecProcAssetEventRefresh, DBScheduleJobDef.CustomAssetEventReportGenerator}
      Dim result = JobManager.Execute(Nothing, job, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Assert.True(result.Result = EventStatus.Success, result.JobErrorMessage)
    Next

    ' Other tests write reports to the same server, so the newest matching CSV by last write time
    ' is taken.
    Dim report = Directory.GetFiles(Path.Combine(_sftp.Dir, "files"), "Asset Events Report - *.csv", SearchOption.AllDirectories).OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Last()
    Dim events = File.ReadAllLines(report).Where(Function(r) r.Contains("EV" & suffix)).ToList()
    ' Single asserts exactly one Dispatched and one Checked In row for this serial number.
    Assert.Contains("7 Dock Road " & suffix, events.Single(Function(r) r.Contains("Dispatched")))
    Assert.DoesNotContain("7 Dock Road", events.Single(Function(r) r.Contains("Checked In")))
  End Sub

  ''' <summary>
  ''' A load dispatched and an asset destroyed after the last Asset Events report (jobs 788 and 789) are in the next
  ''' report, and in none after it.
  ''' </summary>
  <Fact>
  Public Sub AssetEventsReportListsTodaysDispatchAndDestructionInTheNextReportOnly()
    Dim suffix = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim dal = OpenDataLayer()
    ' Each call notes the UTC time, runs the refresh and the report job, and returns the rows
    ' containing this test's suffix from every report written since that time.
    Dim report = Function()
                   Dim since = DateTime.UtcNow
                   For Each job In {DBScheduleJobDef.ExecProcAssetEventRefresh, DBScheduleJobDef.CustomAssetEventReportGenerator}
                     Dim result = JobManager.Execute(Nothing, job, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                     Assert.False(result.IsCriticalError, result.ResultText())
                   Next
                   Return Directory.GetFiles(Path.Combine(_sftp.Dir, "files"), "Asset Events Report - *.csv", SearchOption.AllDirectories).Where(Function(f) File.GetLastWriteTimeUtc(f) >= since) _
                     .SelectMany(Function(f) File.ReadAllLines(f)).Where(Function(r) r.Contains(suffix)).ToList()
                 End Function
    report() ' the last report, whose end starts the next one's period
    ' The load is saved first so the line below can be placed on it.
    Dim loadID = CInt(dal.DispatchLoad.Save(Nothing, Nothing, "Driver", Nothing, 1, Nothing, "AB12 CDE", Nothing, False).ReturnValue)
    Scalar("INSERT INTO dbo.SalesOrderLine (AssetSerialNo, CheckedInDate, DispatchApprovedStatusID, DispatchLoadID) VALUES (@p0, current_date, 3, @p1)", "EVD" & suffix, loadID) ' picked onto the load
    Dim destroyed = CInt(Scalar("INSERT INTO dbo.SalesOrderLine (AssetSerialNo, CheckedInDate, IsDestructionApproved) VALUES (@p0, current_date, true) RETURNING SalesOrderLineID", "EVX" & suffix))
    ' Dispatching the load and destroying the line both happen after the first report, so both
    ' fall in the next report's period.
    Assert.True(dal.DispatchLoad_Dispatch.Execute(loadID).Success)
    Assert.True(dal.SalesOrderLine_Destroy.Execute(destroyed, False, Nothing, False, Nothing, Nothing).Success)

    Dim events = report()
    Assert.Contains("Dispatched", events.Single(Function(r) r.Contains("EVD" & suffix)))
    Assert.Contains("Destroyed", events.Single(Function(r) r.Contains("EVX" & suffix)))
    ' A third report straight after holds neither line again.
    Assert.Empty(report())
  End Sub

  ''' <summary>
  ''' SecurityRefresh (596) on PostgreSQL roles, run by the scheduler stand-in under its own login: a user with no
  ''' login gets one, joins its role's SQL role and is e-mailed a temporary password that logs in; an inactive
  ''' user's login is no longer a user of the database, and its log-in is refused as inactive.
  ''' </summary>
  <Fact>
  Public Sub SecurityRefreshMakesMissingLoginsAndDropsInactiveUsers()
    Dim suffix = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim dal = OpenDataLayer()
    ' This user is written straight to the table, so it has no login until the security job makes
    ' one.
    Scalar("INSERT INTO dbo.DBUser (UserName, DisplayName, EmailAddress, UserRoleID, IsActive) VALUES (@p0, 'New', @p1, 3, true)", "new" & suffix, $"new-{suffix}@example.test")
    ' Saved through the procedure, this user does get a login, shown below as a member of
    ' galroren_users, and is then made inactive.
    Dim leftID = CInt(Scalar("SELECT DBUserID FROM dbo.usp_Permissions_SaveDBUser(UserName => @p0, DisplayName => 'Left', UserRoleID => 3)", "left" & suffix))
    Scalar("UPDATE dbo.DBUser SET IsActive = false WHERE DBUserID = @p0", leftID)
    Assert.True(CBool(Scalar("SELECT dbo.fn_IsRoleMember(@p0, 'galroren_users')", "galroren_left" & suffix)))
    Dim before = _hosts.Messages().Count
    ' Queued now, SecurityRefresh runs on the scheduler's next pass.
    Assert.True(dal.DBSchedule_Immediate.Execute(DBScheduleJobDef.SecurityRefresh).Success)

    Dim output = RunScheduler()

    ' This job is expected to end with CompletedWithWarnings, not Success; the whole output is the
    ' failure message.
    Assert.True(output.Contains($"job {CInt(DBScheduleJob.SecurityRefreshdrgthnserverDRGTHN)} CompletedWithWarnings"), output)
    Threading.Thread.Sleep(500)
    Dim mail = _hosts.Messages().Skip(before).Single(Function(m) m.Contains($"new-{suffix}@example.test"))
    Dim password = MailedPassword(mail)
    ' Opening a connection with the mailed password proves the new login exists and accepts it.
    Using conn As New SqlConnection($"Data Source=127.0.0.1,{_db.Port};Initial Catalog={DatabaseFixture.Database};User ID=GALROREN_new{suffix};Password={password};Encrypt=False")
      conn.Open()
    End Using
    Assert.True(CBool(Scalar("SELECT dbo.fn_IsRoleMember(@p0, 'db_operative')", "galroren_new" & suffix)))
    Assert.False(CBool(Scalar("SELECT dbo.fn_IsRoleMember(@p0, 'galroren_users')", "galroren_left" & suffix)))
    ' Even with the user's stored temporary password, the login check reports the account as
    ' inactive.
    Assert.Equal("Your account is inactive, please contact your administrator", GALROREN.Common.Helpers.SecurityHelper.VerifyLogin("left" & suffix,
                 CStr(Scalar("SELECT TemporaryPassword FROM dbo.DBUser WHERE DBUserID = @p0", leftID)), "test-device", _db.SecurityWebServiceURL).ErrorMessage)
  End Sub

  ''' <summary>A user added as Users' Add User saves one is e-mailed its temporary password by the security job the save queued.</summary>
  <Fact>
  Public Sub NewUserIsMailedItsTemporaryPasswordByTheSecurityJob()
    Dim name = "added" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim dal = OpenDataLayer()
    ' Saved as the Add User screen saves it; the save stores a temporary password and queues the
    ' security job that mails it.
    Dim saved = dal.DBUser.Save(Nothing, "Added", $"{name}@example.test", True, Nothing, "AD", name, 3, False, Nothing, Nothing, False, False, Nothing, False, False)
    Assert.True(saved.Success, saved.ExtendedErrorMessage)
    Dim temporary = CStr(Scalar("SELECT TemporaryPassword FROM dbo.DBUser WHERE DBUserID = @p0", saved.ReturnValue))
    Dim before = _hosts.Messages().Count

    RunScheduler()

    Threading.Thread.Sleep(500)
    Dim mail = _hosts.Messages().Skip(before).Single(Function(m) m.Contains($"{name}@example.test"))
    ' The mailed password must equal the one stored in dbo.DBUser.
    Assert.Equal(temporary, MailedPassword(mail))
  End Sub

  ''' <summary>A new user of a role with web access is mailed its verification link by the security job, once more
  ''' after Users' Resend Verification Email, and at its new address once Users' editor saves a changed one.</summary>
  <Fact>
  Public Sub ResentVerificationAndChangedAddressAreMailedByTheSecurityJob()
    Dim name = "web" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim dal = OpenDataLayer()
    ' A role saved with web access, so its users are sent a verification link.
    Dim role = dal.DBUserRole.Save(Nothing, "Role " & name, True, False, True, Nothing)
    Dim saved = dal.DBUser.Save(Nothing, "Web", $"{name}@example.test", True, Nothing, "WE", name, CInt(role.ReturnValue), False, Nothing, Nothing, False, False, Nothing, False, False)
    Assert.True(saved.Success, saved.ExtendedErrorMessage)
    ' The first pass sends the initial mail; counting afterwards leaves only the resent one to
    ' check.
    RunScheduler()
    Dim before = _hosts.Messages().Count

    Dim resent = dal.DBUser_VerifyRequest.Execute(CInt(saved.ReturnValue))
    Assert.True(resent.Success, resent.ExtendedErrorMessage)
    RunScheduler()

    Threading.Thread.Sleep(500)
    ' Single: exactly one message to this address after the resend.
    Assert.Contains("Subject: Verify your", _hosts.Messages().Skip(before).Single(Function(m) m.Contains($"{name}@example.test")))
    before = _hosts.Messages().Count
    ' The same user saved again with a changed address; the next pass must mail the new address.
    saved = dal.DBUser.Save(CInt(saved.ReturnValue), "Web", $"new-{name}@example.test", True, Nothing, "WE", name, CInt(role.ReturnValue), False, Nothing, Nothing, False, False, Nothing, False, False)
    Assert.True(saved.Success, saved.ExtendedErrorMessage)
    RunScheduler()
    Threading.Thread.Sleep(500)
    Assert.Contains("Subject: Verify your", _hosts.Messages().Skip(before).Single(Function(m) m.Contains($"new-{name}@example.test")))
  End Sub

  ''' <summary>The temporary password in a login mail (its body base64-encoded HTML).</summary>
  Private Shared Function MailedPassword(mail As String) As String
    ' Splits the raw message at the first blank line, takes the part after it as the body, drops
    ' its line breaks so the base64 decodes, and reads it as UTF-8; a body with a further blank
    ' line would give only its first block.
    Dim body = Text.Encoding.UTF8.GetString(Convert.FromBase64String(Text.RegularExpressions.Regex.Split(mail, "\r?\n\r?\n")(1).Replace(vbCr, "").Replace(vbLf, "")))
    ' \w+ takes letters, digits and underscores after "Password: ", so the match stops at the
    ' first other character; no match gives an empty string.
    Return Text.RegularExpressions.Regex.Match(body, "Password: (\w+)").Groups(1).Value
  End Function

End Class
