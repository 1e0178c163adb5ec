' Uncaged assets, the warehouse stock location summary, the asset storage report and pre-check-in packets
' (issue 17) through the Silos their screens call, against the program's own database (DatabaseFixture).
Imports GALROREN.Common.DAL
Imports Xunit

<Collection("database")>
Public Class StockScreensTests

  Private ReadOnly _db As DatabaseFixture

  Public Sub New(db As DatabaseFixture)
    _db = db
  End Sub

  ''' <summary>
  ''' An asset checked in without a cage is on Uncaged Assets; moved into a cage of a warehouse stock location
  ''' (the uncaged list's move dialog's procedure) it leaves the list, and the stock location's summary counts it
  ''' with the one checked in there; both are on the asset storage report, for the days they were in stock.
  ''' </summary>
  <Fact>
  Public Sub UncagedAssetLeavesTheListOnceCagedAndTheStockReportsCountIt()
    Dim dal = OpenDal(_db)
    Dim locationId = CInt(RunSql(_db, "INSERT INTO dbo.Location (LocationName) VALUES ('Store ' || @p0) RETURNING LocationID", Guid.NewGuid().ToString("N").Substring(0, 6)))
    Dim place = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, StockLocationNoText, IsActive) VALUES (1, @p0, 'Rack', true) RETURNING StockLocationID", locationId))
    Dim cage = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, ParentStockLocationID, IsActive) VALUES (3, @p0, @p1, true) RETURNING StockLocationID", locationId, place))
    RunSql(_db, "UPDATE dbo.StockLocation SET StockLocationNoText = 'C' || StockLocationID WHERE StockLocationID = @p0", cage)
    Dim client = NewClient(_db, "Stock client")
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    CheckInOrder(_db, dal, client, locationId, "C" & cage, "CAGED-" & tag)
    CheckInOrder(_db, dal, client, locationId, Nothing, "LOOSE-" & tag)

    Dim uncaged = dal.Asset_MissingStockLocationID.Get(ConsignmentClientID:=client, LastProcessedDateFrom:=Date.Today.AddDays(-1), LastProcessedDateTo:=Date.Today)
    Assert.True(uncaged.Success, uncaged.ExtendedErrorMessage)
    Assert.Equal({"LOOSE-" & tag}, uncaged.Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.Asset_MissingStockLocationID.Fields.ASSETSERIALNO)))
    Dim summary = dal.StockLocation_Summary.Get(locationId)
    Assert.Equal(1, summary.Data.Rows.Cast(Of DataRow)().Single().Field(Of Integer)(Silos.StockLocation_Summary.Fields.ASSETCOUNT))

    Dim lineId = uncaged.Data.Rows(0).Field(Of Integer)(Silos.Asset_MissingStockLocationID.Fields.SALESORDERLINEID)
    Dim moved = dal.SalesOrderLine_StockLayerStockLocationID.Execute(lineId, "C" & cage, "1")
    Assert.True(moved.Success, moved.ErrorMessage)

    dal.ExpireAllCache()
    Threading.Thread.Sleep(1)
    uncaged = dal.Asset_MissingStockLocationID.Get(ConsignmentClientID:=client, LastProcessedDateFrom:=Date.Today.AddDays(-1), LastProcessedDateTo:=Date.Today)
    Assert.Equal(0, uncaged.Data.Rows.Count)
    summary = dal.StockLocation_Summary.Get(locationId)
    Assert.Equal(2, summary.Data.Rows(0).Field(Of Integer)(Silos.StockLocation_Summary.Fields.ASSETCOUNT))
    Assert.True(summary.Data.Rows(0).Field(Of Boolean)(Silos.StockLocation_Summary.Fields.HASASSET))

    Dim storage = dal.AssetStorage_SummaryList.Get(Date.Today.AddDays(-7), Date.Today, Nothing, Nothing, client)
    Assert.True(storage.Success, storage.ExtendedErrorMessage)
    Dim cageRow = storage.Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(2, cageRow.Field(Of Integer)(Silos.AssetStorage_SummaryList.Fields.TOTALASSETCOUNT))
    Assert.Equal(2, cageRow.Field(Of Integer)(Silos.AssetStorage_SummaryList.Fields.TOTALSTORAGEDAYCOUNT))
    Assert.Equal(cage, cageRow.Field(Of Integer?)(Silos.AssetStorage_SummaryList.Fields.STOCKCAGESTOCKLOCATIONID))
  End Sub

  ''' <summary>A packet saved with two items (the editors' procedures) lists both items under the packet for its client only.</summary>
  <Fact>
  Public Sub PacketItemsAreListedForThePacketsClient()
    Dim dal = OpenDal(_db)
    Dim client = NewClient(_db, "Packet client")
    Dim other = NewClient(_db, "Other client")
    Dim packet = dal.AssetPreCheckIn.Save(Nothing, Nothing, "TRK-" & client, client)
    Assert.True(packet.Success, packet.ErrorMessage)
    Dim packetId = CInt(packet.ReturnValue)
    For Each serial In {"PC1-", "PC2-"}
      Dim item = dal.AssetPreCheckInItem.Save(packetId, Nothing, serial & client, Nothing)
      Assert.True(item.Success, item.ErrorMessage)
    Next

    Dim items = dal.AssetPreCheckInItem_List.Get(client)
    Assert.True(items.Success, items.ExtendedErrorMessage)
    Assert.Equal({"PC1-" & client, "PC2-" & client}, items.Data.AsEnumerable().Where(Function(r) r.Field(Of Integer?)(Silos.AssetPreCheckInItem_List.Fields.ASSETPRECHECKINID) = packetId).Select(Function(r) r.Field(Of String)(Silos.AssetPreCheckInItem_List.Fields.ASSETSERIALNO)))
    Assert.Equal(0, dal.AssetPreCheckInItem_List.Get(other).Data.Rows.Count)
  End Sub

  ''' <summary>
  ''' Stock Analysis: the refresh job counts the in-stock assets of a cage; its percentages are fractions (the grid's
  ''' p2 format shows 1 as 100.00 %), and its unticked filters (contains assets, mixed status only, 100% approved) keep every cage.
  ''' </summary>
  <Fact>
  Public Sub StockAnalysisCountsTheCagesAssetsInFractions()
    Dim dal = OpenDal(_db)
    Dim locationId = CInt(RunSql(_db, "INSERT INTO dbo.Location (LocationName) VALUES ('Store ' || @p0) RETURNING LocationID", Guid.NewGuid().ToString("N").Substring(0, 6)))
    Dim cage = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, IsActive) VALUES (3, @p0, true) RETURNING StockLocationID", locationId))
    RunSql(_db, "INSERT INTO dbo.Asset (AssetSerialNo, IsInStock, StockCageStockLocationID) VALUES ('SA-' || @p0, true, @p0)", cage)
    Assert.True(dal.CalcStockLocation_StockAnalysisRefresh.Execute().Success)

    Dim list = dal.CalcStockLocation_StockAnalysis.Get(LocationID:=locationId)
    Assert.True(list.Success, list.ExtendedErrorMessage)
    Dim row = list.Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(1, row.Field(Of Integer)(Silos.CalcStockLocation_StockAnalysis.Fields.ASSETCOUNT))
    Assert.Equal(1D, Convert.ToDecimal(row(Silos.CalcStockLocation_StockAnalysis.Fields.OTHERSTATUSPERCENT)))
  End Sub

End Class
