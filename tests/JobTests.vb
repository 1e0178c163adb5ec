' Background jobs (002 GALROREN/Common/Jobs) run through JobManager.Execute, as the program's
' MainFormHelpers.ExecuteLocalJob starts them, against the program's own database (DatabaseFixture).
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Jobs
Imports Microsoft.Data.SqlClient
Imports Xunit

''' <summary>
''' The "database" collection makes xUnit run these tests one at a time rather than in parallel, and
''' it supplies the DatabaseFixture that the constructor receives.
''' </summary>
<Collection("database")>
Public Class JobTests

  Private ReadOnly _db As DatabaseFixture

  Public Sub New(db As DatabaseFixture)
    _db = db
  End Sub

  Private Function Connect() As SqlConnection
    ' Connects straight to the fixture's server on localhost at its port, bypassing the data
    ' layer, so the test's setup and checks read the raw tables.
    Dim conn As New SqlConnection($"Data Source=127.0.0.1,{_db.Port};Initial Catalog={DatabaseFixture.Database};User ID={DatabaseFixture.UserName};Password={DatabaseFixture.Password};Encrypt=False")
    conn.Open()
    Return conn
  End Function

  ''' <summary>
  ''' DBUser_DeleteIsNotVerified: an unverified user whose verify request has expired is deleted, one
  ''' added just now stays; the run is logged in the event log with the procedure's message as notes.
  ''' </summary>
  <Fact>
  Public Sub DeleteIsNotVerifiedJobRemovesExpiredUnverifiedUsers()
    Dim dal = _db.NewDataLayer()
    ' OpenConn reports success as a Boolean, so ConnectionError is passed as the assertion message
    ' to show why a failed connection was refused.
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)

    ' Eight hex characters of a new GUID make the user names unique per run, so rows left by
    ' earlier runs cannot match the IN query below.
    Dim suffix = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim expired = "expired_" & suffix, recent = "recent_" & suffix
    ' Both users are unverified; only their added time differs, three days ago versus now, so the
    ' job's expiry rule alone decides which row goes.
    Using conn = Connect(), cmd As New SqlCommand("INSERT INTO dbo.DBUser (UserName, DisplayName, UserRoleID, IsNotVerified, AddedDateTime) " &
                                                   "VALUES (@Expired, @Expired, 1, true, localtimestamp - interval '3 days'), (@Recent, @Recent, 1, true, localtimestamp)", conn)
      cmd.Parameters.AddWithValue("@Expired", expired)
      cmd.Parameters.AddWithValue("@Recent", recent)
      cmd.ExecuteNonQuery()
    End Using

    ' The job is picked by its definition alone; every other argument is Nothing because this
    ' procedure takes no input.
    Dim result = JobManager.Execute(Nothing, DBScheduleJobDef.ExecProcDBUserDeleteIsNotVerified, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Assert.True(result.Result = EventStatus.Success, result.JobErrorMessage)
    Dim left As New List(Of String)
    Using conn = Connect(), cmd As New SqlCommand("SELECT UserName FROM dbo.DBUser WHERE UserName IN (@Expired, @Recent)", conn)
      cmd.Parameters.AddWithValue("@Expired", expired)
      cmd.Parameters.AddWithValue("@Recent", recent)
      Using reader = cmd.ExecuteReader()
        While reader.Read()
          left.Add(reader.GetString(0))
        End While
      End Using
    End Using
    ' The sequence must be exactly the recent name: the expired row gone, the recent one kept.
    Assert.Equal({recent}, left)

    Assert.True(result.EventLogID.HasValue)
    ' EventLogID ties the job run to its log row, which is read back through the data layer opened
    ' above.
    Dim logged = dal.EventLog.Get(result.EventLogID)
    Assert.True(logged.Success AndAlso logged.IsSingleRow, logged.ExtendedErrorMessage)
    Assert.Contains("unverified user(s) deleted", logged.Data.Rows(0).Field(Of String)(Silos.EventLog.Fields.NOTES))
  End Sub

  ''' <summary>AssetServiceItem_CodeAndFailureRefresh (job 547): a line none of whose steps is processed yet has no last step.</summary>
  <Fact>
  Public Sub CodeAndFailureRefreshTakesALineWithNoProcessedStep()
    OpenDal(_db)
    ' RunSql binds its extra argument to @p0 and returns the first column, here the new line's ID;
    ' the two service items added next share that line.
    Dim line = RunSql(_db, "INSERT INTO dbo.SalesOrderLine (AssetSerialNo) VALUES ('CF-' || @p0) RETURNING SalesOrderLineID", Guid.NewGuid().ToString("N").Substring(0, 8))
    RunSql(_db, "INSERT INTO dbo.AssetServiceItem (SalesOrderLineID) VALUES (@p0), (@p0)", line)
    Dim result = JobManager.Execute(Nothing, DBScheduleJobDef.ExecProcAssetServiceItemCodeAndFailureRefresh, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Assert.True(result.Result = EventStatus.Success, result.JobErrorMessage)
    ' count(*) comes back as a Long, hence 0L.
    Assert.Equal(0L, RunSql(_db, "SELECT count(*) FROM dbo.AssetServiceItem WHERE SalesOrderLineID = @p0 AND IsLast", line))
  End Sub

  ''' <summary>ClientInvoice_CalcTotals (job 588) run with "@name = value" parameter text that names only the invoice: the others are missing, not an error.</summary>
  <Fact>
  Public Sub ClientInvoiceCalcTotalsTakesAtSignParameterText()
    OpenDal(_db)
    Dim invoice = RunSql(_db, "INSERT INTO dbo.ClientInvoice (ClientID) VALUES (@p0) RETURNING ClientInvoiceID", NewClient(_db, "Calc totals"))
    RunSql(_db, "INSERT INTO dbo.ClientInvoiceDebitLine (ClientInvoiceID, ItemPrice, ItemQty) VALUES (@p0, 2.5, 4)", invoice)
    ' The eighth argument carries the parameter text naming only the invoice.
    Dim result = JobManager.Execute(Nothing, DBScheduleJobDef.ExecProcClientInvoiceCalcTotals, Nothing, Nothing, Nothing, Nothing, Nothing, $"@ClientInvoiceID = {invoice}", Nothing)
    Assert.True(result.Result = EventStatus.Success, result.JobErrorMessage)
    ' The expected 10 is the inserted ItemPrice 2.5 times ItemQty 4.
    Assert.Equal(10D, CDec(RunSql(_db, "SELECT LinePriceExcVAT FROM dbo.ClientInvoiceDebitLine WHERE ClientInvoiceID = @p0", invoice)))
  End Sub

End Class
