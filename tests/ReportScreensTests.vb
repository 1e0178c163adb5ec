' The Reporting screens (Client Summary Report, Client Processing Report, Asset Codes & Failures, Check
' In Differences, Client Portal Reports, Operative Activity's drop-down) through the Silos and the CSV exports their
' screens call, over assets checked in and processed by the check-in and processing steps' procedures.
Imports System.IO
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports Xunit

<Collection("database")>
Public Class ReportScreensTests

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _dal As AppDBService

  Public Sub New(db As DatabaseFixture)
    _db = db
    _dal = OpenDataLayer(db)
  End Sub

  ''' <summary>A client with a refurbishment contract of a visual test and a functional test, and an order; RPT-A checked in
  ''' and passed both steps, RPT-B checked in with a critical visual fail (failure code VT01, "Cracked case").</summary>
  Private Function ProcessedOrder() As (ClientID As Integer, SalesOrderID As Integer, ContractID As Integer)
    Dim order = NewOrder(_db, "Report client " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Dim contract = CInt(Scalar(_db, "INSERT INTO dbo.ServiceContract (ClientID, AssetTypeID, ServiceTypeID, ServiceContractName, IsActive, IsConfirmed) VALUES (@p0, 1, 3, 'Refurb', true, true) RETURNING ServiceContractID", order.ClientID))
    Scalar(_db, "INSERT INTO dbo.ServiceItem (ServiceContractID, ServiceItemName, ServiceItemTypeID, SortOrder, IsActive) VALUES (@p0, 'Visual Test', 1, 1, true), (@p0, 'Functional Test', 2, 2, true)", contract)
    Scalar(_db, "INSERT INTO dbo.FailureCategory (FailureCategoryName, CompositeFailureCode, ServiceItemTypeID, IsActive) SELECT 'Cracked case', 'VT01', 1, true WHERE NOT EXISTS (SELECT 1 FROM dbo.FailureCategory WHERE CompositeFailureCode = 'VT01')")
    ' critical on the visual step: its failure category with the Critical failure type (Service Contract Details' Add Failure Category)
    Scalar(_db, "INSERT INTO dbo.ServiceItemFailureCategory (ServiceItemID, FailureCategoryID, FailureTypeID, IsActive) SELECT i.ServiceItemID, f.FailureCategoryID, 1, true FROM dbo.ServiceItem i, dbo.FailureCategory f WHERE i.ServiceContractID = @p0 AND i.ServiceItemTypeID = 1 AND f.CompositeFailureCode = 'VT01'", contract)
    For Each serial In {"RPT-A", "RPT-B"}
      Dim line = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, AssetSerialNo:=serial, AssetTypeID:=1, ServiceContractID:=contract)
      Assert.True(line.Success, line.ErrorMessage)
      Assert.True(_dal.SalesOrderLine_AssetServiceItemCalcTotals.Execute(False, line.ReturnValue).Success)
      Dim first = CInt(Scalar(_db, "SELECT min(AssetServiceItemID) FROM dbo.AssetServiceItem WHERE SalesOrderLineID = @p0", line.ReturnValue))
      If serial = "RPT-A" Then
        For Each id In {first, first + 1}
          Assert.True(_dal.AssetServiceItem.Save(id, "OK", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).Success)
        Next
      Else
        Assert.True(_dal.AssetServiceItem.Save(first, "Case cracked", Nothing, Nothing, Nothing, Nothing, "VT01", Nothing, Nothing).Success)
      End If
      Assert.True(_dal.SalesOrderLine_AssetServiceItemCalcTotals.Execute(False, line.ReturnValue).Success)
    Next
    Return (order.ClientID, order.SalesOrderID, contract)
  End Function

  Private Shared Function Csv(result As GALROREN.Common.Structures.JobHelperResult) As String
    Assert.False(result.IsCriticalError, result.CriticalErrorMessage)
    Assert.NotNull(result.Information)
    Return File.ReadAllText(result.Information)
  End Function

  ''' <summary>Client Summary Report: the summary counts the client's lines by outcome (one refurbished, one still in
  ''' processing) as counts and fractions; its CSV and the asset breakdown's hold them (an asset in stock with its site and
  ''' warehouse place); a client with no lines has no data.</summary>
  <Fact>
  Public Sub ClientSummaryCountsTheLinesByOutcomeAndExportsThem()
    Dim order = ProcessedOrder()
    Dim row = _dal.SalesOrderLine_Summary_ReportList.Get(ConsignmentClientID:=order.ClientID).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal({2, 1, 1}, {row.Field(Of Integer)("TotalCount"), row.Field(Of Integer)("RefurbishedOutstandingCount"), row.Field(Of Integer)("WIPWaitingProcessingCount")})
    Assert.Equal(0.5D, row.Field(Of Decimal)("TotalRefurbishedPercentage"))

    Assert.Contains("50.00%", Csv(CSVReportHelper.ExportSalesOrderLine_AssetSummary(order.ClientID)))
    Dim breakdown = Csv(CSVReportHelper.ExportSalesOrderLine_AssetBreakdown(order.ClientID))
    Assert.Contains("RPT-A", breakdown)
    Assert.Contains("RPT-B", breakdown)
    Assert.Null(CSVReportHelper.ExportSalesOrderLine_AssetSummary(NewOrder(_db, "Quiet client").ClientID).Information)

    ' an asset in a cage of a warehouse place: the breakdown's Location is the site, its Warehouse Stock Location the place
    Dim place = "Bay " & Guid.NewGuid().ToString("N").Substring(0, 6)
    Assert.True(_dal.StockLocation_StockLocation.Save(True, 8, Nothing, place, False).Success)
    Dim cage = _dal.StockLocation_AddStockCage.Execute(LayerCount:=1, LocationID:=8, ParentStockLocationName:=place)
    Assert.True(cage.Success, cage.ErrorMessage)
    Dim placed = NewOrder(_db, "Placed client")
    CheckIn(_dal, placed.SalesOrderID, "C" & cage.ReturnValue, "RPT-P")
    Assert.True(_dal.SalesOrder_CalcTotals.Execute(placed.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing).Success)
    Dim placedRow = Csv(CSVReportHelper.ExportSalesOrderLine_AssetBreakdown(placed.ClientID)).Split({vbCrLf, vbLf}, StringSplitOptions.None).Single(Function(l) l.Contains("RPT-P"))
    Assert.Contains("Coventry", placedRow)
    Assert.Contains(place, placedRow)
  End Sub

  ''' <summary>Consignment Summary report (the order's Disposal Service Summary): its lists count the order's checked-in lines
  ''' of the service asked per asset type (expected, additional, destruction approved; the triage list the triage line only;
  ''' the repatriated list the repatriation lines dispatched),
  ''' the order says more than one asset type came for disposal, and the report's sheet shows the counts; the
  ''' Repatriation Service Summary's received-assets total caption is the sum of the counts it shows.</summary>
  <Fact>
  Public Sub ConsignmentSummaryCountsTheOrdersLinesOfTheServicePerAssetType()
    Dim order = NewOrder(_db, "Summary client " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Dim contract = Function(serviceType As Integer) CInt(Scalar(_db, "INSERT INTO dbo.ServiceContract (ClientID, AssetTypeID, ServiceTypeID, ServiceContractName, IsActive, IsConfirmed) VALUES (@p0, 1, @p1, 'Summary', true, true) RETURNING ServiceContractID", order.ClientID, serviceType))
    Dim disposal = contract(1), repatriation = contract(2), triage = contract(3)
    Dim expected = CInt(Scalar(_db, "INSERT INTO dbo.SalesOrderLine (SalesOrderID, AssetSerialNo, ConsignmentClientID) VALUES (@p0, 'SUM-E', @p1) RETURNING SalesOrderLineID", order.SalesOrderID, order.ClientID))
    For Each line In {("SUM-E", 1, disposal, expected), ("SUM-A", 1, disposal, 0), ("SUM-R", 2, disposal, 0), ("SUM-T", 1, triage, 0), ("SUM-P", 1, repatriation, 0), ("SUM-Q", 1, repatriation, 0), ("SUM-S", 2, repatriation, 0)}
      Dim r = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, AssetSerialNo:=line.Item1, AssetTypeID:=line.Item2, ServiceContractID:=line.Item3, SalesOrderLineID:=If(line.Item4 = 0, CType(Nothing, Integer?), line.Item4))
      Assert.True(r.Success, r.ErrorMessage)
    Next
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET IsDestructionApproved = true WHERE SalesOrderID = @p0 AND AssetSerialNo = 'SUM-E'", order.SalesOrderID)
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET DispatchedDate = current_date WHERE SalesOrderID = @p0 AND AssetSerialNo IN ('SUM-P', 'SUM-Q')", order.SalesOrderID)

    Dim counts = Function(c As Framework.CacheItem) String.Join(", ", c.Data.AsEnumerable().Select(Function(r) r.Field(Of String)("AssetTypeName") & " " & r.Field(Of Integer)("TotalAssetCount")))
    Assert.Equal("Gas Meter 1", counts(_dal.SalesOrderLine_ExpectedAsset_ReportList.Get(True, False, order.SalesOrderID)))
    Assert.Equal("", counts(_dal.SalesOrderLine_ExpectedAsset_ReportList.Get(False, True, order.SalesOrderID)))
    Assert.Equal("Gas Meter 1, Gas Regulator 1", counts(_dal.SalesOrderLine_AdditionalAsset_ReportList.Get(True, False, order.SalesOrderID)))
    Assert.Equal("Gas Meter 1", counts(_dal.SalesOrderLine_DestructionApproved_ReportList.Get(True, False, order.SalesOrderID)))
    Assert.Equal("Gas Meter 1", counts(_dal.SalesOrderLine_TriageAsset_ReportList.Get(order.SalesOrderID)))
    Assert.Equal("Gas Meter 2", counts(_dal.SalesOrderLine_Repatriated_ReportList.Get(order.SalesOrderID)))
    Dim header = _dal.SalesOrder_Report.Get(order.SalesOrderID)
    Assert.Equal({True, False}, {header.GetSingleValue(Of Boolean)(Silos.SalesOrder_Report.Fields.HASMULTIPLEDISPOSALASSETTYPE), header.GetSingleValue(Of Boolean)(Silos.SalesOrder_Report.Fields.HASMULTIPLETRIAGEREFURBISHMENTASSETTYPE)})
    Assert.Equal(Date.Today, header.GetSingleValue(Of Date)(Silos.SalesOrder_Report.Fields.REPORTDATE))

    Dim xlsx = New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.SalesOrder_Summary.Custom.Report(order.SalesOrderID, True)).RenderAsXLSX()
    Using package As New OfficeOpenXml.ExcelPackage(New MemoryStream(xlsx))
      Dim cells = package.Workbook.Worksheets(1).Cells.Select(Function(c) c.Text).ToList()
      Assert.Contains("Gas Regulator", cells)
      Assert.Contains("2", cells) ' the additional assets' total caption
    End Using
    xlsx = New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.SalesOrder_Summary.Custom.Report(order.SalesOrderID, isRepatriation:=True)).RenderAsXLSX()
    Using package As New OfficeOpenXml.ExcelPackage(New MemoryStream(xlsx))
      Dim sheet = package.Workbook.Worksheets(1)
      Dim caption = sheet.Cells.Last(Function(c) c.Text = "Assets Received").Start.Row
      Dim total = sheet.Cells.First(Function(c) c.Start.Row > caption AndAlso c.Text = "Total:").Start.Row
      Dim count = Function(row As Integer) CInt(sheet.Cells.Single(Function(c) c.Start.Row = row AndAlso c.Start.Column > 1).Text)
      Assert.Equal(Enumerable.Range(caption + 1, total - caption - 1).Sum(count), count(caption)) ' the received assets' total caption
    End Using
  End Sub

  ''' <summary>Client Processing Report and Asset Codes &amp; Failures: the steps' results are counted per model (a visual
  ''' pass, a visual critical fail, one asset complete); the critical step is listed with the failure category of its
  ''' code, and the in-stock filter leaves out steps of assets not in a cage.</summary>
  <Fact>
  Public Sub ProcessingReportAndCodesAndFailuresShowTheStepsResults()
    Dim order = ProcessedOrder()
    Dim summary = _dal.SalesOrderLine_ProcessingSummaryList.Get(Date.Today, Date.Today, ConsignmentClientID:=order.ClientID).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal({2, 1, 1, 1, 1}, {"TotalCheckedInAssetCount", "TotalVisualTestPassCount", "TotalVisualTestCriticalFailCount", "TotalFunctionalTestPassCount", "ProcessingCompleteCount"}.Select(Function(c) summary.Field(Of Integer)(c)))
    Assert.Contains("RPT-B", Csv(CSVReportHelper.ExportSalesOrderLine_ProcessingBreakdown(order.ClientID, Date.Today, Date.Today)))

    Dim steps = _dal.AssetServiceItem_CodeAndFailureList.Get(Date.Today, Date.Today, ConsignmentClientID:=order.ClientID, IsInStock:=False, IsLast:=True).Data.AsEnumerable()
    Assert.Equal(3, steps.Count())
    Dim critical = steps.Single(Function(r) r.Field(Of String)("AssetServiceItemStatusName") = "Critical Fail")
    Assert.Equal({"RPT-B", "Cracked case"}, {critical.Field(Of String)("AssetSerialNo"), critical.Field(Of String)("FailureCategoryName")})
    _dal.ExpireAllCache()
    Assert.Equal(0, _dal.AssetServiceItem_CodeAndFailureList.Get(Date.Today, Date.Today, ConsignmentClientID:=order.ClientID, IsInStock:=True).Data.Rows.Count)
  End Sub

  ''' <summary>Client Processing Report's breakdown: "Completed Processing Without Critical Fail?" is Yes for RPT-A, which
  ''' passed both steps, and not for RPT-B, whose steps are all processed but one failed critically.</summary>
  <Fact>
  Public Sub ProcessingBreakdownCompletesWithoutCriticalFailOnlyTheLineThatHadNone()
    Dim order = ProcessedOrder()
    Dim line = CInt(Scalar(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE SalesOrderID = @p0 AND AssetSerialNo = 'RPT-B'", order.SalesOrderID))
    Assert.True(_dal.AssetServiceItem.Save(CInt(Scalar(_db, "SELECT max(AssetServiceItemID) FROM dbo.AssetServiceItem WHERE SalesOrderLineID = @p0", line)), "OK", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).Success)
    Assert.True(_dal.SalesOrderLine_AssetServiceItemCalcTotals.Execute(False, line).Success)

    Dim rows = _dal.SalesOrderLine_ProcessingList.Get(Date.Today, Date.Today, ConsignmentClientID:=order.ClientID).Data.AsEnumerable()
    Assert.Equal({"RPT-A True", "RPT-B False"}, rows.Select(Function(r) r.Field(Of String)("AssetSerialNo") & " " & r.Field(Of Boolean)("HasProcessingComplete")).OrderBy(Function(s) s))
  End Sub

  ''' <summary>Check In Differences: a line the order expected as one model that was checked in as another is listed with
  ''' both; with "Has Service Contract Diff?" it is not, its contract being the expected one.</summary>
  <Fact>
  Public Sub CheckInDifferencesListsALineCheckedInAsAnotherModel()
    Dim order = ProcessedOrder()
    Dim expected = CInt(Scalar(_db, "INSERT INTO dbo.AssetModel (AssetModelName, AssetTypeID) VALUES ('Expected model', 1) RETURNING AssetModelID"))
    Dim found = CInt(Scalar(_db, "INSERT INTO dbo.AssetModel (AssetModelName, AssetTypeID) VALUES ('Found model', 1) RETURNING AssetModelID"))
    Dim lineId = CInt(Scalar(_db, "INSERT INTO dbo.SalesOrderLine (SalesOrderID, AssetSerialNo, ConsignmentClientID, AssetModelID, OriginalAssetModelID, ServiceContractID, OriginalServiceContractID) VALUES (@p0, 'RPT-C', @p1, @p2, @p2, @p3, @p3) RETURNING SalesOrderLineID", order.SalesOrderID, order.ClientID, expected, order.ContractID))
    Assert.True(_dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, SalesOrderLineID:=lineId, AssetSerialNo:="RPT-C", AssetTypeID:=1, AssetModelID:=found, ServiceContractID:=order.ContractID).Success)

    Dim row = _dal.SalesOrderLine_CheckInChangeList.Get(Nothing, order.ClientID, Nothing, Nothing, False).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal({"RPT-C", "Found model", "Expected model"}, {"AssetSerialNo", "AssetModelName", "OriginalAssetModelName"}.Select(Function(c) row.Field(Of String)(c)))
    Assert.Equal(0, _dal.SalesOrderLine_CheckInChangeList.Get(Nothing, order.ClientID, Nothing, Nothing, True).Data.Rows.Count)
  End Sub

  ''' <summary>Client Portal Reports: a report file is Pending until the job gives it its file (Created); one the job found
  ''' no data for is No Data and left out when No Data is excluded; Remove File makes it Pending again.</summary>
  <Fact>
  Public Sub ReportFileStatusFollowsItsFileAndTheJobsNoData()
    Dim order = NewOrder(_db, "Portal client")
    Dim ids = {1, 2}.Select(Function(t) CInt(Scalar(_db, "INSERT INTO dbo.ReportFile (ClientID, ReportTypeID, IsMonth, IsWeek, IsActive, FromDate, ToDate, DateRangeText) VALUES (@p0, @p1, true, false, true, date '2026-01-01', date '2026-01-31', 'January 2026') RETURNING ReportFileID", order.ClientID, t))).ToArray()
    Dim fileRef = CInt(Scalar(_db, "INSERT INTO dbo.FileRef (FileName, FileExtension) VALUES ('Portal', '.csv') RETURNING FileRefID"))
    Assert.True(_dal.ReportFile_FileRefID.Save(fileRef, ids(0)).Success)
    Assert.True(_dal.ReportFile_IsActive.Save(False, ids(1)).Success)
    Dim status = Function(active As Boolean) _dal.ReportFile.Get(order.ClientID, Nothing, True, False, active, New Date(2026, 1, 1), New Date(2026, 12, 31)).Data.AsEnumerable().
      Select(Function(r) r.Field(Of String)("ReportStatusName") & " " & r.Field(Of String)("FileRefFullName")).ToList()

    Assert.Equal({"Created Portal.csv", "No Data "}, status(False))
    Assert.Equal({"Created Portal.csv"}, status(True))
    Assert.True(_dal.ReportFile_FileRefID.Save(Nothing, ids(0)).Success)
    _dal.ExpireAllCache()
    Assert.Equal({"Pending "}, status(True))
  End Sub

  ''' <summary>Operative Activity's Processed By lists the active internal users, not a client's own user.</summary>
  <Fact>
  Public Sub ProcessedByListsInternalUsersOnly()
    Dim order = NewOrder(_db, "Web client")
    _dal.ExpireAllCache()
    Scalar(_db, "INSERT INTO dbo.DBUser (UserName, DisplayName, UserInitials, UserRoleID, ClientID, IsActive) VALUES ('clientuser' || @p0, 'Client user', 'CU', 1, @p0, true)", order.ClientID)
    Dim initials = _dal.DBUser_SimpleList.Get(True, Nothing, True, False).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("UserInitials")).ToList()
    Assert.NotEmpty(initials)
    Assert.DoesNotContain("CU", initials)
  End Sub

  ''' <summary>Asset Storage Report: each line shows its asset's status as it stands (RPT-A Processing Complete after its
  ''' steps), in the grid and in the summary by status.</summary>
  <Fact>
  Public Sub AssetStorageShowsEachAssetsStatus()
    Dim order = ProcessedOrder()
    Dim rows = _dal.AssetStorage_List.Get(Date.Today, Date.Today, ConsignmentClientID:=order.ClientID).Data.AsEnumerable()
    Assert.Equal("Processing Complete", rows.Single(Function(r) r.Field(Of String)("AssetSerialNo") = "RPT-A").Field(Of String)("AssetStatusName"))
    Assert.All(_dal.AssetStorage_SummaryList.Get(Date.Today, Date.Today, ConsignmentClientID:=order.ClientID).Data.AsEnumerable(), Sub(r) Assert.NotNull(r.Field(Of String)("AssetStatusName")))
  End Sub

End Class
