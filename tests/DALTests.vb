' Tests of the data layer (002) against the program's own database (DatabaseFixture): AppDBService and
' its Silos talk to the SQL Server stand-in through Microsoft.Data.SqlClient.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Xunit

<Collection("database")>
Public Class DALTests

  Private ReadOnly _db As DatabaseFixture

  Public Sub New(db As DatabaseFixture)
    _db = db
  End Sub

  ''' <summary>Start-up: OpenConn loads DBProcData and the single Config row and takes the live flags from it.</summary>
  <Fact>
  Public Sub OpenConnLoadsTheConfigurationOfTheDatabase()
    Dim dal = _db.NewDataLayer()

    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)

    Dim config = dal.Config.Get(Nothing)
    Assert.True(config.Success, config.ExtendedErrorMessage)
    Assert.True(config.IsSingleRow)
    Assert.Equal(config.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISLIVEDATABASE), dal.IsLiveDatabase)
  End Sub

  ''' <summary>A cached list is served again until the cache is expired; then it is read afresh.</summary>
  <Fact>
  Public Sub ConfigIsServedFromTheCacheUntilExpired()
    Dim dal = _db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)

    Dim first = dal.Config.Get(Nothing)
    Dim second = dal.Config.Get(Nothing)
    Assert.Equal(first.CacheItemID, second.CacheItemID)

    dal.ExpireAllCache()
    Threading.Thread.Sleep(1)
    Dim third = dal.Config.Get(Nothing)
    Assert.True(third.Success, third.ExtendedErrorMessage)
    Assert.NotEqual(first.CacheItemID, third.CacheItemID)

    ' An expired entry is read afresh also when a fresher one was cached before it; the fresher one stays.
    Dim fresh = dal.Address_ByDispatchOrderID.Get(1, 1)
    Dim expired = dal.Address_ByDispatchOrderID.Get(1, 2)
    Assert.True(expired.Success, expired.ExtendedErrorMessage)
    expired.ExpiryDateTime = Date.Now.AddMinutes(-1)
    Assert.NotEqual(expired.CacheItemID, dal.Address_ByDispatchOrderID.Get(1, 2).CacheItemID)
    Assert.Equal(fresh.CacheItemID, dal.Address_ByDispatchOrderID.Get(1, 1).CacheItemID)

    ' DBProcData's CacheExpiryMins counts minutes: a list kept 1 minute is still served 2 seconds later.
    RunSql(_db, "UPDATE dbo.DBProcData SET CacheExpiryMins = 1 WHERE ProcID = 16085")
    Try
      Dim minuteDal = _db.NewDataLayer()
      Assert.True(minuteDal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), minuteDal.DBConnection.ConnectionError)
      Dim kept = minuteDal.Config.Get(Nothing)
      Threading.Thread.Sleep(2000)
      Assert.Equal(kept.CacheItemID, minuteDal.Config.Get(Nothing).CacheItemID)
    Finally
      RunSql(_db, "UPDATE dbo.DBProcData SET CacheExpiryMins = NULL WHERE ProcID = 16085")
    End Try
  End Sub

  ''' <summary>
  ''' Client Portal Reports queues job 178, whose scheduler run links each report's file: the list shows the file on its
  ''' next Filter, without a Refresh Cache.
  ''' </summary>
  <Fact>
  Public Sub AReportFileTheSchedulersJobLinksShowsOnTheNextFilter()
    Dim dal = _db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)
    Dim client = NewClient(_db, "Portal")
    Dim id = CInt(RunSql(_db, "INSERT INTO dbo.ReportFile (ClientID, ReportTypeID, IsMonth, IsWeek, IsActive, FromDate, ToDate, DateRangeText) VALUES (@p0, 1, true, false, true, date '2026-01-01', date '2026-01-31', 'January 2026') RETURNING ReportFileID", client))
    Dim status = Function() dal.ReportFile.Get(client, Nothing, True, False, True, New Date(2026, 1, 1), New Date(2026, 12, 31)).Data.Rows(0).Field(Of String)("ReportStatusName")
    Assert.Equal("Pending", status())

    ' The scheduler's run, in its own process: the report's file is made and linked.
    Dim fileRef = CInt(RunSql(_db, "INSERT INTO dbo.FileRef (FileName, FileExtension) VALUES ('Portal', '.csv') RETURNING FileRefID"))
    RunSql(_db, "UPDATE dbo.ReportFile SET FileRefID = @p0 WHERE ReportFileID = @p1", fileRef, id)

    Threading.Thread.Sleep(1)
    Assert.Equal("Created", status())
  End Sub

  ''' <summary>A wrong password does not throw: OpenConn answers False and keeps the reason.</summary>
  <Fact>
  Public Sub OpenConnWithAWrongPasswordFailsWithAReason()
    Dim dal = _db.NewDataLayer()

    Assert.False(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, "not-the-password"))
    Assert.False(String.IsNullOrEmpty(dal.DBConnection.ConnectionError))
  End Sub

  ''' <summary>A Silo's Save returns the new id through its InputOutput parameter; its Get reads the row back.</summary>
  <Fact>
  Public Sub EventLogSaveReturnsTheNewIdAndGetReadsItBack()
    Dim dal = _db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)

    Dim saved = dal.EventLog.Save(Nothing, "Test event", Nothing, Nothing, Nothing, Nothing, DatabaseFixture.User, Nothing)
    Assert.True(saved.Success, saved.ExtendedErrorMessage)
    Dim id = CInt(saved.ReturnValue)

    Dim read = dal.EventLog.Get(id)
    Assert.True(read.Success AndAlso read.IsSingleRow, read.ExtendedErrorMessage)
    Assert.Equal("Test event", read.Data.Rows(0).Field(Of String)(Silos.EventLog.Fields.EVENTNAME))
  End Sub

  ''' <summary>On the web a client invoice is deleted only for a WebUID that passes role and row security.</summary>
  <Fact>
  Public Sub ClientInvoiceDeleteOnTheWebWithoutAUserIsRefused()
    Dim dal = _db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)

    APSV.IsWeb = True
    Try
      Assert.False(dal.ClientInvoice.Delete(-1).Success)
    Finally
      APSV.IsWeb = False
    End Try
  End Sub

End Class
