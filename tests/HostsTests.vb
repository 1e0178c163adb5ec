' E-mail and blob storage jobs against served programs on loopback: an SMTP sink (Debian's python3-aiosmtpd,
' whose Mailbox handler writes each message it receives into a maildir) and azurite (npm) with its
' development account. The RemoteServer rows that database/setup.sh writes (--smtp-port, --blob-url) are
' pointed at the free ports these programs were started on.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs
Imports Microsoft.Data.SqlClient
Imports Xunit

''' <summary>The SMTP sink and azurite, each on a free loopback port, stopped at the end.</summary>
Public Class HostsFixture
  Implements IDisposable

  ''' <summary>
  ''' Account name used in BlobUrl and written into RemoteServer 5's UserName, so the jobs reach
  ''' azurite's development account.
  ''' </summary>
  Public Const BlobAccount As String = "devstoreaccount1"
  ''' <summary>
  ''' The key that goes with BlobAccount; OpenDataLayer writes it into RemoteServer 5's
  ''' LoginPassword, and the refused-upload test writes it back after swapping it out.
  ''' </summary>
  Public Const BlobKey As String = "Eby8vdM02xNOcqFlqUwJPLlmEtlCDXJ1OUzFT50uSRZ6IFsuFq2UVErCz4I6tq/K1SZFPTOtr/KBHBeksoGMGw=="

  ''' <summary>
  ''' Per-fixture temp folder holding the maildir and azurite's storage; its GUID name keeps
  ''' parallel or repeated runs apart, and Dispose deletes it whole.
  ''' </summary>
  Private ReadOnly _dir As String
  Private ReadOnly _smtp As Process
  Private ReadOnly _blob As Process
  ''' <summary>
  ''' Collects stdout and stderr lines of both child processes, so that a startup timeout can show
  ''' why a program never listened.
  ''' </summary>
  Private ReadOnly _output As New StringBuilder
  Public ReadOnly Property SmtpPort As Integer
  Public ReadOnly Property BlobPort As Integer
  Public ReadOnly Property MailDir As String

  Public Sub New()
    ' Fields are filled in order: ports first, then both processes start, then both ports are
    ' awaited. The constructor returns only when both servers accept connections.
    _dir = Path.Combine(Path.GetTempPath(), "hoststest-" & Guid.NewGuid().ToString("N"))
    MailDir = Path.Combine(_dir, "mail")
    Directory.CreateDirectory(Path.Combine(_dir, "blob"))
    SmtpPort = FreePort()
    BlobPort = FreePort()
    ' Uses the absolute interpreter path where it exists, otherwise leaves the lookup of python3
    ' to the PATH.
    Dim python = If(File.Exists("/usr/bin/python3"), "/usr/bin/python3", "python3")
    ' -l binds the sink to loopback on the chosen port, and -c makes the Mailbox handler store
    ' each message in MailDir, where Messages reads it. The quotes keep a temp path with spaces as
    ' one argument.
    _smtp = Start(python, $"-m aiosmtpd -n -l 127.0.0.1:{SmtpPort} -c aiosmtpd.handlers.Mailbox ""{MailDir}""")
    ' Azurite keeps its blob data in the blob folder created above, so it is removed along with
    ' _dir.
    _blob = Start("azurite-blob", $"--blobHost 127.0.0.1 --blobPort {BlobPort} --location ""{Path.Combine(_dir, "blob")}"" --silent --skipApiVersionCheck")
    ' Both servers are started before either is awaited, so their startup times overlap.
    WaitForPort(SmtpPort, _smtp)
    WaitForPort(BlobPort, _blob)
  End Sub

  Public ReadOnly Property BlobUrl As String
    Get
      ' Path-style URL with the account as the first path segment; OpenDataLayer stores it as
      ' RemoteServer 5's ServerName.
      Return $"http://127.0.0.1:{BlobPort}/{BlobAccount}"
    End Get
  End Property

  ''' <summary>The messages the sink has received so far (maildir files, oldest first).</summary>
  Public Function Messages() As List(Of String)
    ' The maildir's new folder appears only once the first message has arrived, so an absent
    ' folder means zero messages.
    Dim folder = Path.Combine(MailDir, "new")
    If Not Directory.Exists(folder) Then Return New List(Of String)
    ' Sorted by write time with the file name as tie-breaker, so messages written within the same
    ' timestamp still come back in a stable order and Last is the newest.
    Return Directory.GetFiles(folder).OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).ThenBy(Function(f) f).Select(Function(f) File.ReadAllText(f)).ToList()
  End Function

  Private Function Start(exe As String, args As String) As Process
    ' Output is redirected and read asynchronously; otherwise a child that writes a lot could
    ' block on a full pipe.
    Dim p = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    AddHandler p.OutputDataReceived, AddressOf Received
    AddHandler p.ErrorDataReceived, AddressOf Received
    p.BeginOutputReadLine()
    p.BeginErrorReadLine()
    Return p
  End Function

  ''' <summary>
  ''' Output and error events of both processes fire on pool threads, so appends are serialised on
  ''' _output. A null Data at end of stream adds an empty line.
  ''' </summary>
  Private Sub Received(sender As Object, e As DataReceivedEventArgs)
    SyncLock _output
      _output.AppendLine(e.Data)
    End SyncLock
  End Sub

  ''' <summary>
  ''' Binding to port 0 lets the OS pick an unused port; the listener is stopped at once so the
  ''' child process can bind that port.
  ''' </summary>
  Private Shared Function FreePort() As Integer
    Dim l As New TcpListener(IPAddress.Loopback, 0)
    l.Start()
    Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
    l.Stop()
    Return p
  End Function

  ''' <summary>
  ''' Polls up to 300 times with 100 ms pauses, about 30 seconds, until a TCP connect to the port
  ''' succeeds.
  ''' </summary>
  Private Sub WaitForPort(port As Integer, p As Process)
    For i = 1 To 300
      Try
        Using c As New TcpClient()
          c.Connect(IPAddress.Loopback, port)
          Return
        End Using
      Catch ex As SocketException
        ' A process that has already exited will never listen, so the wait stops early and goes
        ' straight to the timeout with the captured output.
        If p.HasExited Then Exit For
        Threading.Thread.Sleep(100)
      End Try
    Next
    ' Reached both on timeout and on early exit; the message includes everything both processes
    ' have printed so far.
    Throw New TimeoutException($"nothing listens on port {port}: {_output}")
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Each process is handled in its own Try, so a failure to kill the first still lets the second
    ' be stopped and the folder be deleted.
    For Each p In {_smtp, _blob}
      Try
        ' In this single-line If, WaitForExit also runs only for a live process, waiting up to 5
        ' seconds so the folder is no longer in use when it is deleted.
        If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill() : p.WaitForExit(5000)
      Catch
      End Try
    Next
    ' Deletion errors are swallowed so disposal never fails a finished test run.
    Try
      Directory.Delete(_dir, True)
    Catch
    End Try
  End Sub

End Class

''' <summary>
''' Tests in the database collection run one at a time and share DatabaseFixture; IClassFixture
''' creates one HostsFixture for all tests of this class and disposes it after the last one.
''' </summary>
<Collection("database")>
Public Class HostsTests
  Implements IClassFixture(Of HostsFixture)

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _hosts As HostsFixture

  Public Sub New(db As DatabaseFixture, hosts As HostsFixture)
    _db = db
    _hosts = hosts
  End Sub

  Private Function Connect() As SqlConnection
    ' Opens a fresh connection per call to the fixture's server; encryption is off for the
    ' loopback test server.
    Dim conn As New SqlConnection($"Data Source=127.0.0.1,{_db.Port};Initial Catalog={DatabaseFixture.Database};User ID={DatabaseFixture.UserName};Password={DatabaseFixture.Password};Encrypt=False")
    conn.Open()
    Return conn
  End Function

  Private Function Scalar(sql As String, ParamArray values() As Object) As Object
    Using conn = Connect(), cmd As New SqlCommand(sql, conn)
      For i = 0 To values.Length - 1
        cmd.Parameters.AddWithValue("@p" & i, values(i))
      Next
      Return cmd.ExecuteScalar()
    End Using
  End Function

  ''' <summary>
  ''' The RemoteServer rows of the SMTP servers and of blob storage point at this test's SMTP sink and
  ''' azurite (what setup.sh --smtp-port / --blob-url writes), then a new data layer reads them.
  ''' </summary>
  Private Function OpenDataLayer(Optional smtpPort As Integer? = Nothing) As AppDBService
    ' All four SMTP rows get the same port; passing a port, as the unreachable-server test does,
    ' overrides the sink's port.
    Scalar("UPDATE dbo.RemoteServer SET ServerName = '127.0.0.1', Port = @p0 WHERE RemoteServerID IN (1, 9, 10, 13)", If(smtpPort, _hosts.SmtpPort))
    ' Rewritten on every call, which also restores RemoteServer 5 after a test changed its URL or
    ' account.
    Scalar("UPDATE dbo.RemoteServer SET ServerName = @p0, UserName = @p1, LoginPassword = @p2 WHERE RemoteServerID = 5", _hosts.BlobUrl, HostsFixture.BlobAccount, HostsFixture.BlobKey)
    Dim dal = _db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)
    Return dal
  End Function

  ''' <summary>Two repatriation lines: one waiting for the all-owner e-mail (badged by another client, labelled by its
  ''' consignor, its asset's serial numbers checked in), one at the suggested-owner stage.</summary>
  Private Function AddRepatLines(suffix As String) As (Waiting As Integer, Other As Integer)
    ' The suffix makes client names, serials and CSV content unique per test run, so assertions
    ' cannot match rows left by earlier runs.
    Dim clientID = CInt(Scalar("INSERT INTO dbo.Client (ClientName, IsActive) VALUES (@p0, true) RETURNING ClientID", "Consignor " & suffix))
    Dim badgeID = CInt(Scalar("INSERT INTO dbo.Client (ClientName, IsActive) VALUES (@p0, true) RETURNING ClientID", "Badge " & suffix))
    Dim assetID = CInt(Scalar("INSERT INTO dbo.Asset (AssetSerialNo, ManufacturerSerialNo, ModuleSerialNo) VALUES (@p0, @p1, @p2) RETURNING AssetID",
                              "WAIT" & suffix, "GUID" & suffix, "MOD" & suffix))
    ' One statement serves both lines: @p1 fills both ConsignmentClientID and LabelClientID, and
    ' nullif turns an asset ID of 0 into NULL.
    Dim sql = "INSERT INTO dbo.SalesOrderLine (AssetSerialNo, AssetTypeName, ManufacturerName, AssetModelName, ManufactureYear, SalesOrderNo, " &
              "CompositeDeliveryDate, ConsignmentClientID, IsRepatriation, RepatAssetStatusID, BadgeClientID, LabelClientID, AssetID) " &
              "VALUES (@p0, 'Gas Meter', 'Maker', 'Model X', 2015, 4711, DATE '2024-03-01', @p1, true, @p2, @p3, @p1, nullif(@p4, 0)) RETURNING SalesOrderLineID"
    ' The waiting line's serial matches the new asset's AssetSerialNo and links to its AssetID.
    Dim waiting = CInt(Scalar(sql, "WAIT" & suffix, clientID, RepatAssetStatus.AllOwnerEmailNotSent, badgeID, assetID))
    ' Passing 0 leaves the other line without an asset, and its status keeps it out of the
    ' all-owner selection.
    Dim other = CInt(Scalar(sql, "OTHER" & suffix, clientID, RepatAssetStatus.SuggestedOwnerEmailNotSent, badgeID, 0))
    Return (waiting, other)
  End Function

  ''' <summary>
  ''' countBefore is taken before the job runs, so only a message that arrived since then counts;
  ''' polls about 10 seconds.
  ''' </summary>
  Private Function WaitForMessage(countBefore As Integer) As String
    For i = 1 To 100
      Dim messages = _hosts.Messages()
      If messages.Count > countBefore Then Return messages.Last()
      Threading.Thread.Sleep(100)
    Next
    Throw New TimeoutException("the SMTP sink received no message")
  End Function

  ''' <summary>The decoded content of the message's attachment whose name ends with the given text.</summary>
  Private Shared Function Attachment(message As String, nameEnd As String) As String
    ' Finds the first occurrence of the text anywhere in the message, e.g. a file name or a
    ' Content-Type value in the part's headers.
    Dim at = message.IndexOf(nameEnd, StringComparison.Ordinal)
    Assert.True(at >= 0, "no attachment named *" & nameEnd & " in:" & vbLf & message)
    ' The first blank line after the match ends that part's headers; +2 skips the two LF
    ' characters.
    Dim bodyStart = message.IndexOf(vbLf & vbLf, at) + 2
    ' If a CRLF blank line comes earlier, the message uses CRLF endings and the body starts 4
    ' characters after it.
    If message.IndexOf(vbCrLf & vbCrLf, at) >= 0 AndAlso message.IndexOf(vbCrLf & vbCrLf, at) < bodyStart Then bodyStart = message.IndexOf(vbCrLf & vbCrLf, at) + 4
    ' The body runs up to the next line starting with "--", the MIME boundary of the following
    ' part.
    Dim bodyEnd = message.IndexOf(vbLf & "--", bodyStart)
    ' Line breaks inside the base64 body are removed before decoding, and the bytes are read as
    ' UTF-8.
    Dim base64 = message.Substring(bodyStart, bodyEnd - bodyStart).Replace(vbCr, "").Replace(vbLf, "").Trim()
    Return Encoding.UTF8.GetString(Convert.FromBase64String(base64))
  End Function

  ''' <summary>
  ''' RepatAssetAllOwnersEmailer (643): the industry list gets one e-mail through RemoteServer 10 with a CSV
  ''' of the lines waiting for the all-owner e-mail, and exactly those lines are marked sent.
  ''' </summary>
  <Fact>
  Public Sub RepatAllOwnersEmailerMailsTheWaitingLinesAndMarksThemSent()
    Dim suffix = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim lines = AddRepatLines(suffix)
    ' Emptying the list first makes the two rows below the only recipients, which the To and Cc
    ' assertions depend on.
    Scalar("DELETE FROM dbo.RepatAssetAllOwner")
    Scalar("INSERT INTO dbo.RepatAssetAllOwner (EmailAddress, DisplayName, IsCC) VALUES (@p0, 'Industry List', false), (@p1, 'Repat Desk', true)",
           "industry@example.test", "desk@example.test")
    Scalar("UPDATE dbo.Config SET Repatriation_UnknownOwnerNotificationEmailText = @p0", "Assets whose owner is unknown " & suffix)
    OpenDataLayer()
    Dim before = _hosts.Messages().Count

    Dim result = JobManager.Execute(Nothing, DBScheduleJobDef.CustomRepatAssetAllOwnersEmailer, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Assert.True(result.Result = EventStatus.Success, result.JobErrorMessage)
    Dim message = WaitForMessage(before)
    Assert.Contains("Subject: Asset Repatriation (Industry List) - ", message)
    Assert.Contains("From: ""GALROREN Repatriation"" <repatriation@localhost>", message)
    ' The recipient with IsCC false is expected on the To line, the one with IsCC true on the Cc
    ' line.
    Assert.Matches("(?m)^To: .*industry@example\.test", message)
    Assert.Matches("(?m)^Cc: .*desk@example\.test", message)
    ' The configured e-mail text is expected in the HTML part, found through its Content-Type
    ' header.
    Assert.Contains("Assets whose owner is unknown " & suffix, Attachment(message, "text/html; charset=utf-8"))
    Dim csv = Attachment(message, ".csv")
    Assert.Contains("Serial No", csv)
    Assert.Contains("WAIT" & suffix, csv)
    Assert.Contains("Consignor " & suffix, csv)
    ' The cells come in the order Badge, Label, GUID, Module Serial No, each written as ="…";
    ' Label equals the consignor because AddRepatLines sets both to the same client.
    Assert.Contains($"=""Badge {suffix}"",=""Consignor {suffix}"",=""GUID{suffix}"",=""MOD{suffix}""", csv) ' Badge, Label, GUID, Module Serial No
    Assert.DoesNotContain("OTHER" & suffix, csv)

    Assert.Equal(CInt(RepatAssetStatus.AllOwnerEmailSent), CInt(Scalar("SELECT RepatAssetStatusID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lines.Waiting)))
    Assert.NotEqual(DBNull.Value, Scalar("SELECT RepatAllOwnerEmailSentDateTime FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lines.Waiting))
    ' The line at the suggested-owner stage keeps its status, showing the job touched only lines
    ' waiting for the all-owner e-mail.
    Assert.Equal(CInt(RepatAssetStatus.SuggestedOwnerEmailNotSent), CInt(Scalar("SELECT RepatAssetStatusID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lines.Other)))
  End Sub

  ''' <summary>
  ''' When the SMTP server cannot be reached the job ends with a critical error and no line is marked sent.
  ''' </summary>
  <Fact>
  Public Sub RepatAllOwnersEmailerMarksNothingWhenTheMailCannotBeSent()
    Dim closedPort As Integer
    Dim l As New TcpListener(IPAddress.Loopback, 0)
    l.Start()
    ' Same technique as FreePort: once the listener stops, nothing listens on the port, so the
    ' SMTP connection is refused.
    closedPort = CType(l.LocalEndpoint, IPEndPoint).Port
    l.Stop()
    Dim suffix = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim lines = AddRepatLines(suffix)
    Scalar("DELETE FROM dbo.RepatAssetAllOwner")
    Scalar("INSERT INTO dbo.RepatAssetAllOwner (EmailAddress, DisplayName) VALUES (@p0, 'Industry List')", "industry@example.test")
    OpenDataLayer(closedPort)

    Dim result = JobManager.Execute(Nothing, DBScheduleJobDef.CustomRepatAssetAllOwnersEmailer, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The line checks below show that a failed send leaves both the status and the sent time
    ' untouched.
    Assert.True(result.IsCriticalError, "the job should fail: " & result.ResultText())
    Assert.Equal(CInt(RepatAssetStatus.AllOwnerEmailNotSent), CInt(Scalar("SELECT RepatAssetStatusID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lines.Waiting)))
    Assert.Equal(DBNull.Value, Scalar("SELECT RepatAllOwnerEmailSentDateTime FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lines.Waiting))
    ' The line is still waiting: once the server is back, the next run sends it.
    OpenDataLayer()
    ' Runs after OpenDataLayer has pointed the SMTP rows back at the sink.
    Dim retry = JobManager.Execute(Nothing, DBScheduleJobDef.CustomRepatAssetAllOwnersEmailer, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Assert.True(retry.Result = EventStatus.Success, retry.JobErrorMessage)
    Assert.Equal(CInt(RepatAssetStatus.AllOwnerEmailSent), CInt(Scalar("SELECT RepatAssetStatusID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lines.Waiting)))
  End Sub

  ''' <summary>
  ''' FileUploadHelper.UploadFile saves a FileRef and stores the file in blob storage (RemoteServer 5,
  ''' azurite) under the FileRef's ID; the file comes back through the FileRef's storage name, as the
  ''' screens' View buttons and e-mail attachments read it.
  ''' </summary>
  <Fact>
  Public Sub UploadedFileIsStoredInBlobStorageAndReadBackByItsFileRef()
    Dim dal = OpenDataLayer()
    Dim source = Path.Combine(Path.GetTempPath(), "upload-" & Guid.NewGuid().ToString("N") & ".txt")
    Dim content = "delivery note " & Guid.NewGuid().ToString()
    File.WriteAllText(source, content)

    ' The last argument becomes the stored file name, which is why the download below is named
    ' "Delivery Note.txt".
    Dim upload = FileUploadHelper.UploadFile(source, FileSubType.SalesOrderFile, Nothing, "Delivery Note")

    Assert.False(upload.IsCriticalError, upload.CriticalErrorMessage)
    Assert.True(upload.FileRefID.HasValue)
    ' The upload leaves the source file in place.
    Assert.True(File.Exists(source))
    Dim blobs = New BlobStorageHelper().GetBlobList()
    Assert.False(blobs.Item1.IsCriticalError, blobs.Item1.CriticalErrorMessage)
    ' Blobs are named after the FileRef ID, so the ID's text must be among the container's blob
    ' names.
    Assert.Contains(upload.FileRefID.Value.ToString(), blobs.Item2)

    Dim fileRef = dal.FileRef.Get(upload.FileRefID)
    Assert.True(fileRef.Success AndAlso fileRef.IsSingleRow, fileRef.ExtendedErrorMessage)
    Dim row = fileRef.Data.Rows(0)
    Assert.Equal(".txt", row.Field(Of String)(Silos.FileRef.Fields.FILEEXTENSION))
    Dim folder = Path.Combine(Path.GetTempPath(), "download-" & Guid.NewGuid().ToString("N"))
    Dim download = New BlobStorageHelper(RemoteServer.BlobStorage, Nothing).DownloadFile(row.Field(Of String)(Silos.FileRef.Fields.FILESTORAGENAME),
                                                                                         row.Field(Of String)(Silos.FileRef.Fields.FILENAME),
                                                                                         row.Field(Of String)(Silos.FileRef.Fields.FILEEXTENSION), folder)
    Assert.False(download.IsCriticalError, download.CriticalErrorMessage)
    ' Information carries the downloaded file's path, built from the folder, the FileRef's
    ' FileName and its extension.
    Assert.Equal(Path.Combine(folder, "Delivery Note.txt"), download.Information)
    Assert.Equal(content, File.ReadAllText(download.Information))
    Directory.Delete(folder, True)
    File.Delete(source)
  End Sub

  ''' <summary>When blob storage refuses an upload (FileUploadHelper, BlobUploadHelper), the FileRef saved for it is taken back.</summary>
  <Fact>
  Public Sub UploadThatBlobStorageRefusesLeavesNoFileRef()
    OpenDataLayer()
    ' Swaps in a different key so that blob storage refuses both uploads.
    Scalar("UPDATE dbo.RemoteServer SET LoginPassword = @p0 WHERE RemoteServerID = 5", Convert.ToBase64String(New Byte(63) {}))
    Dim source = Path.GetTempFileName()
    Dim name = "Refused " & Guid.NewGuid().ToString("N")

    Dim upload = FileUploadHelper.UploadFile(source, FileSubType.SalesOrderFile, Nothing, name)
    Dim blobUpload = BlobUploadHelper.UploadFile(source, FileSubType.SalesOrderFile, Nothing, name)

    ' Restored before the assertions, so a failing assertion does not leave RemoteServer 5
    ' unusable for later tests.
    Scalar("UPDATE dbo.RemoteServer SET LoginPassword = @p0 WHERE RemoteServerID = 5", HostsFixture.BlobKey)
    File.Delete(source)
    Assert.True(upload.IsCriticalError AndAlso blobUpload.IsCriticalError)
    ' Both helpers used the same name, so a count of 0 shows that neither left its FileRef behind.
    Assert.Equal(0L, CLng(Scalar("SELECT count(*) FROM dbo.FileRef WHERE FileName = @p0", name)))
  End Sub

  ''' <summary>Files that differ only in bytes above 127 get different FileRef checksums.</summary>
  <Fact>
  Public Sub FilesDifferingInNonAsciiBytesGetDifferentChecksums()
    Dim first = Path.GetTempFileName(), second = Path.GetTempFileName()
    ' The two files share their first three bytes and differ only in the last, and both last bytes
    ' are above 127.
    File.WriteAllBytes(first, {&H50, &H4B, &HC3, &HA4})
    File.WriteAllBytes(second, {&H50, &H4B, &HC3, &HB6})

    Dim a = FileInfoHelper.GetFileInformation(first), b = FileInfoHelper.GetFileInformation(second)

    File.Delete(first)
    File.Delete(second)
    Assert.NotEqual(a.Checksum, b.Checksum)
  End Sub

  ''' <summary>
  ''' FileChecker (88) compares the blob container with the FileRef rows: with IsAutoDelete on RemoteServer 5 a
  ''' blob no FileRef names is deleted, an uploaded file stays, and a FileRef whose blob is missing is reported.
  ''' </summary>
  <Fact>
  Public Sub FileCheckerDeletesOrphanedBlobsAndReportsMissingFiles()
    ' Set before the data layer is opened and reset right after the job, before any assertion can
    ' fail.
    Scalar("UPDATE dbo.RemoteServer SET IsAutoDelete = true WHERE RemoteServerID = 5")
    Dim dal = OpenDataLayer()
    Dim source = Path.Combine(Path.GetTempPath(), "kept-" & Guid.NewGuid().ToString("N") & ".txt")
    File.WriteAllText(source, "kept")
    Dim upload = FileUploadHelper.UploadFile(source, FileSubType.TemplateFile, Nothing)
    Assert.False(upload.IsCriticalError, upload.CriticalErrorMessage)
    File.Delete(source)
    Dim orphanName = "orphan-" & Guid.NewGuid().ToString("N")
    Dim orphanSource = Path.GetTempFileName()
    ' Uploaded straight to the container without a FileRef, so no row names this blob.
    Assert.False(New BlobStorageHelper().UploadFile(orphanName, orphanSource).IsCriticalError)
    File.Delete(orphanSource)
    ' A FileRef row saved directly with no upload behind it, so its blob is missing.
    Dim missing = dal.FileRef.Save("0", ".pdf", "Lost Certificate", Nothing, FileSubType.CertificateFile, Nothing, 0D, Nothing)
    Assert.True(missing.Success, missing.ExtendedErrorMessage)

    Dim result = JobManager.Execute(Nothing, DBScheduleJobDef.FileChecker, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Scalar("UPDATE dbo.RemoteServer SET IsAutoDelete = false WHERE RemoteServerID = 5")
    Assert.False(result.IsCriticalError, result.ResultText())
    Dim text = result.ResultText()
    Assert.Contains($"Deleted orphaned File '{orphanName}'", text)
    ' The report names the missing file by name plus extension and by the ID that Save returned.
    Assert.Contains($"Lost Certificate.pdf - FileRefID: {missing.ReturnValue}", text)
    Dim blobs = New BlobStorageHelper().GetBlobList().Item2
    Assert.DoesNotContain(orphanName, blobs)
    ' The FileRef-backed upload must survive the orphan cleanup.
    Assert.Contains(upload.FileRefID.Value.ToString(), blobs)
  End Sub

End Class
