' Uncaged assets and their move dialog, the warehouse stock location summary, the asset storage report (its typed dates,
' its CSV) and pre-check-in packets through the screens and the Silos they call, against the database.
Imports GALROREN.Common.DAL
Imports Xunit

''' <summary>
''' xUnit runs the tests of one collection one after another and never in parallel with each other.
''' They share the database fixture and the shared current-user setting that every constructor
''' overwrites, so two tests running at once would swap users under each other.
''' </summary>
<Collection("database")>
Public Class StockScreensTests
  Implements IDisposable

  ''' <summary>
  ''' The collection's fixture, given to each test instance by xUnit. All database work goes through
  ''' it, either via the data access layer or via raw SQL.
  ''' </summary>
  Private ReadOnly _db As DatabaseFixture

  ''' <summary>The screens are built for the signed-in user (its name in their headers, its rights).</summary>
  Public Sub New(db As DatabaseFixture)
    ' xUnit builds a new instance for each test, so this runs before every test and Dispose runs
    ' after it.
    _db = db
    ' Screens and procedures read the signed-in user from this shared setting. Its security
    ' context is built from the fixture user's permission rows, so rights checks see real
    ' permissions rather than an empty set.
    RalnoRo.WinForms.Settings.WFSV.CurrentUser = New RalnoRo.WinForms.Security.DBUser With {.DisplayName = "Test", .UserRole = "Admin",
      .SecurityContext = New RalnoRo.WinForms.Security.SecurityContext(OpenDal(db).DBUserPermission.Get(DatabaseFixture.User).Data)}
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Clears the shared user so that a later test, or other code in the same process, does not
    ' inherit it.
    RalnoRo.WinForms.Settings.WFSV.CurrentUser = Nothing
  End Sub

  ''' <summary>
  ''' An asset checked in without a cage is on Uncaged Assets; moved into a cage of a warehouse stock location
  ''' (the uncaged list's move dialog's procedure) it leaves the list, and the stock location's summary counts it
  ''' with the one checked in there; both are on the asset storage report, for the days they were in stock.
  ''' </summary>
  <Fact>
  Public Sub UncagedAssetLeavesTheListOnceCagedAndTheStockReportsCountIt()
    ' A fresh data access object per test. Its cache is expired by hand further down whenever a
    ' list must be read again after changes.
    Dim dal = OpenDal(_db)
    ' The first six hex digits of a new Guid ("N" format has no dashes) make the location's name
    ' differ from run to run. RETURNING hands back the new ID, which CInt converts.
    Dim locationId = CInt(RunSql(_db, "INSERT INTO dbo.Location (LocationName) VALUES ('Store ' || @p0) RETURNING LocationID", Guid.NewGuid().ToString("N").Substring(0, 6)))
    ' The top-level row under the new location, which the test calls the place. Its ID becomes the
    ' cage row's parent.
    Dim place = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, StockLocationNoText, IsActive) VALUES (1, @p0, 'Rack', true) RETURNING StockLocationID", locationId))
    ' Parented to the place so the stock location reports group the cage under this location.
    Dim cage = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, ParentStockLocationID, IsActive) VALUES (3, @p0, @p1, true) RETURNING StockLocationID", locationId, place))
    ' The cage is named "C" plus its own ID. The ID exists only after the insert, so the name is
    ' set in a second statement. Every later lookup by name builds the same text, e.g. ID 57 gives
    ' "C57".
    RunSql(_db, "UPDATE dbo.StockLocation SET StockLocationNoText = 'C' || StockLocationID WHERE StockLocationID = @p0", cage)
    Dim client = NewClient(_db, "Stock client")
    ' Unique suffix for this run's serials, so the serial filters below match only this test's
    ' assets.
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    ' A child of the cage numbered 1. The layer name "1" used below refers to it, and "9" names no
    ' row created under the cage.
    RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, ParentStockLocationID, StockLocationNo, IsActive) VALUES (4, @p0, @p1, 1, true)", locationId, cage)
    ' The caged asset's order, checked in against the cage by its "C" name. It is the asset
    ' counted in the stock location summary before the move.
    Dim order = CheckInOrder(_db, dal, client, locationId, "C" & cage, "CAGED-" & tag)
    ' Sets the layer name on the order's lines directly, then recalculates the order's totals so
    ' the stock lists reflect it.
    RunSql(_db, "UPDATE dbo.SalesOrderLine SET StockLayerStockLocationName = '1' WHERE SalesOrderID = @p0", order)
    Assert.True(dal.SalesOrder_CalcTotals.Execute(order, Nothing, Nothing, Nothing, False, Nothing).Success)
    ' A second order checked in with no cage. Its asset is the one expected on the uncaged list.
    Dim looseOrder = CheckInOrder(_db, dal, client, locationId, Nothing)
    Assert.True(dal.SalesOrder_Delivery.Execute(looseOrder, 100, 77, 1).Success) ' its weighbridge ticket WB77
    ' Checks in the loose asset with both its asset and module serials. The processing search
    ' below reads the module serial back.
    Assert.True(dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=looseOrder, AssetSerialNo:="LOOSE-" & tag, ModuleSerialNo:="MOD-" & tag).Success)

    ' The last-processed window runs from yesterday to today, so it covers an asset processed
    ' during this run.
    Dim uncaged = dal.Asset_MissingStockLocationID.Get(ConsignmentClientID:=client, LastProcessedDateFrom:=Date.Today.AddDays(-1), LastProcessedDateTo:=Date.Today)
    Assert.True(uncaged.Success, uncaged.ExtendedErrorMessage)
    ' Exactly one serial is listed. The caged asset has a cage and is excluded, and the client
    ' filter keeps other tests' assets out.
    Assert.Equal({"LOOSE-" & tag}, uncaged.Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.Asset_MissingStockLocationID.Fields.ASSETSERIALNO)))
    Assert.Equal("WB77", uncaged.Data.Rows(0).Field(Of String)(Silos.Asset_MissingStockLocationID.Fields.WEIGHBRIDGETICKETNAME)) ' Receipt Ref
    ' The processing search finds the line by its asset serial and shows the same ticket and the
    ' module serial given at check-in.
    Dim processing = dal.SalesOrderLine_ProcessingSearch.Get("LOOSE-" & tag).Data.Rows(0) ' Asset Processing's search
    Assert.Equal(("WB77", "MOD-" & tag), (processing.Field(Of String)(Silos.SalesOrderLine_ProcessingSearch.Fields.WEIGHBRIDGETICKETNAME),
                                          processing.Field(Of String)(Silos.SalesOrderLine_ProcessingSearch.Fields.MODULESERIALNO)))
    Dim summary = dal.StockLocation_Summary.Get(locationId)
    ' Single() also proves the location has just one summary row. The count of 1 is the caged
    ' asset alone, since the loose one has no cage yet.
    Assert.Equal(1, summary.Data.Rows.Cast(Of DataRow)().Single().Field(Of Integer)(Silos.StockLocation_Summary.Fields.ASSETCOUNT))

    ' The uncaged row carries the order line ID that the move dialog is opened with.
    Dim lineId = uncaged.Data.Rows(0).Field(Of Integer)(Silos.Asset_MissingStockLocationID.Fields.SALESORDERLINEID)
    Dim dialog As New GALROREN.Main.Screens.SalesOrderLine_StockLayerStockLocationID.Editor.Configuration()
    ' Initialise loads the dialog for that line. IsAbortAndClose would be set if it could not, and
    ' the abort message then becomes the failure text.
    dialog.Initialise(New GALROREN.Main.Screens.SalesOrderLine_StockLayerStockLocationID.Editor.SpawnParameters With {.SalesOrderLineID = lineId})
    Assert.False(dialog.IsAbortAndClose, dialog.AbortErrorMessage)
    ' A layer name that does not exist under the cage must make the move procedure fail, leaving
    ' the asset uncaged.
    Assert.False(dal.SalesOrderLine_StockLayerStockLocationID.Execute(lineId, "C" & cage, "9").Success)
    ' The same procedure the dialog uses, with the valid layer "1" of the cage.
    Dim moved = dal.SalesOrderLine_StockLayerStockLocationID.Execute(lineId, "C" & cage, "1")
    Assert.True(moved.Success, moved.ErrorMessage)
    ' Reads the asset row directly: it must still be in stock and now point at the cage's ID.
    Assert.Equal(cage, CInt(RunSql(_db, "SELECT StockCageStockLocationID FROM dbo.Asset WHERE AssetSerialNo = @p0 AND IsInStock", "LOOSE-" & tag)))

    ' Expires cached lists so the next reads see the move instead of the results cached above.
    dal.ExpireAllCache()
    ' The one-millisecond pause keeps the following reads strictly later than the cache expiry.
    Threading.Thread.Sleep(1)
    uncaged = dal.Asset_MissingStockLocationID.Get(ConsignmentClientID:=client, LastProcessedDateFrom:=Date.Today.AddDays(-1), LastProcessedDateTo:=Date.Today)
    ' Same query and window as before the move; the caged asset is no longer listed.
    Assert.Equal(0, uncaged.Data.Rows.Count)
    summary = dal.StockLocation_Summary.Get(locationId)
    ' The summary now counts both assets, the original caged one plus the one just moved, and
    ' flags the location as holding assets.
    Assert.Equal(2, summary.Data.Rows(0).Field(Of Integer)(Silos.StockLocation_Summary.Fields.ASSETCOUNT))
    Assert.True(summary.Data.Rows(0).Field(Of Boolean)(Silos.StockLocation_Summary.Fields.HASASSET))

    ' Seven days back to today, with the two middle filters empty and only the client set.
    Dim storage = dal.AssetStorage_SummaryList.Get(Date.Today.AddDays(-7), Date.Today, Nothing, Nothing, client)
    Assert.True(storage.Success, storage.ExtendedErrorMessage)
    ' Both assets sit in the one cage, so the report has a single row for it.
    Dim cageRow = storage.Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(2, cageRow.Field(Of Integer)(Silos.AssetStorage_SummaryList.Fields.TOTALASSETCOUNT))
    ' Both assets have been in stock only today, so one day each gives a total of 2.
    Assert.Equal(2, cageRow.Field(Of Integer)(Silos.AssetStorage_SummaryList.Fields.TOTALSTORAGEDAYCOUNT))
    Assert.Equal(cage, cageRow.Field(Of Integer?)(Silos.AssetStorage_SummaryList.Fields.STOCKCAGESTOCKLOCATIONID))
    ' The export writes a file and returns its path in Information. IsCriticalError reports
    ' whether the export failed.
    Dim csv = GALROREN.Common.Helpers.CSVReportHelper.ExportAssetStorage(Date.Today.AddDays(-7), Date.Today, client)
    Assert.False(csv.IsCriticalError, csv.CriticalErrorMessage)
    Dim text = IO.File.ReadAllText(csv.Information)
    Assert.Contains("CAGED-" & tag, text)
    Assert.Contains("LOOSE-" & tag, text)
    ' The item report for the location counts the same two assets in its single row.
    Dim items = dal.StockLocation_ItemReportList.Get(False, False, locationId)
    Assert.Equal(2, items.Data.Rows.Cast(Of DataRow)().Single().Field(Of Integer)(Silos.StockLocation_ItemReportList.Fields.ASSETCOUNT))
  End Sub

  ''' <summary>
  ''' Handling Units, Stock Cages and Stock Item Movements name stock locations by their own names: a batch of units names its
  ''' first and only its units are the last added (Batch Add prints their labels); each lists its place, its cages and when
  ''' it was added; a cage moved from one unit into the other lists that unit and its place, and the movements list and its
  ''' CSV keep to the filter, naming the cage, units and place.
  ''' </summary>
  <Fact>
  Public Sub HandlingUnitsCagesAndMovementsAreNamedByTheirStockLocations()
    Dim dal = OpenDal(_db)
    Dim locationId = CInt(RunSql(_db, "INSERT INTO dbo.Location (LocationName) VALUES ('Store ' || @p0) RETURNING LocationID", Guid.NewGuid().ToString("N").Substring(0, 6)))
    ' The place's name embeds the location ID, so it is unique and can be compared exactly in the
    ' lists.
    Dim rack = "RACK-" & locationId
    Dim place = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, StockLocationNoText, IsActive) VALUES (1, @p0, @p1, true) RETURNING StockLocationID", locationId, rack))
    ' A batch added before the one under test, at another location and with no parent. The
    ' last-added filter must then return only the later batch.
    Assert.True(dal.StockLocation_BatchAddHandlingUnit.Execute(Nothing, 1, True, 1, Nothing).Success) ' an earlier batch
    ' Two handling units at the new location under the place. ReturnValue is the first unit's ID.
    Dim added = dal.StockLocation_BatchAddHandlingUnit.Execute(Nothing, 2, True, locationId, place)
    Assert.True(added.Success, added.ErrorMessage)
    ' Units of a batch take consecutive IDs and are named "H" plus ID. A return value of 40 would
    ' give H40 and H41.
    Dim first = "H" & CInt(added.ReturnValue), second = "H" & (CInt(added.ReturnValue) + 1)
    ' A cage under the first unit. Its ID is turned into its "C" name the same way the units' IDs
    ' are.
    Dim cage = "C" & CInt(dal.StockLocation_AddStockCage.Execute(Nothing, 1, locationId, ParentStockLocationName:=first).ReturnValue)
    ' Moves the cage into the second unit. Substring(1) strips the "C" to get the ID back, e.g.
    ' "C57" gives 57.
    Assert.True(dal.StockLocation_StockCageParentStockLocationID.Execute(second, CInt(cage.Substring(1))).Success)

    ' Units listed for the location, in the order the test expects them: first, then second.
    Dim units = dal.StockLocation_HandlingUnitList.Get(False, locationId).Data.AsEnumerable().ToList()
    Assert.Equal({first, second}, units.Select(Function(r) r.Field(Of String)(Silos.StockLocation_HandlingUnitList.Fields.STOCKLOCATIONNAME)))
    ' The last-added filter ignores location and returns exactly this batch, which is what Batch
    ' Add prints labels for.
    Assert.Equal({first, second}, dal.StockLocation_HandlingUnitList.Get(IsLastAdded:=True).Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.StockLocation_HandlingUnitList.Fields.STOCKLOCATIONNAME)))
    ' Each unit's parent is shown by the place's name, not by its ID.
    Assert.All(units, Sub(r) Assert.Equal(rack, r.Field(Of String)(Silos.StockLocation_HandlingUnitList.Fields.PARENTSTOCKLOCATIONNAME)))
    Assert.Equal(rack, dal.StockLocation_HandlingUnit.Get(CInt(added.ReturnValue)).Data.Rows(0).Field(Of String)(Silos.StockLocation_HandlingUnit.Fields.PARENTSTOCKLOCATIONNAME)) ' Handling Unit Details
    ' After the move the first unit holds no cage and the second holds one.
    Assert.Equal({0, 1}, units.Select(Function(r) r.Field(Of Integer)(Silos.StockLocation_HandlingUnitList.Fields.STOCKCAGECOUNT)))
    ' The added text embeds today's date as day/month/year, alongside other text, so Contains is
    ' used.
    Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), units(0).Field(Of String)(Silos.StockLocation_HandlingUnitList.Fields.ADDEDTEXT))
    ' Filtering on the second unit and on the place still finds the moved cage, and only it.
    Dim cageRow = dal.StockLocation_StockCageList.Get(False, locationId, HandlingUnitStockLocationName:=second, StockLocationStockLocationID:=place).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(rack, cageRow.Field(Of String)(Silos.StockLocation_StockCageList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME))

    ' Filtering movements on the destination unit leaves just the one move.
    Dim moved = dal.StockLocationMovement_List.Get(ToHandlingUnitStockLocationName:=second).Data.Rows.Cast(Of DataRow)().Single()
    ' The move names the cage, the unit it left, and the place of the unit it went to.
    Assert.Equal({cage, first, rack}, {moved.Field(Of String)(Silos.StockLocationMovement_List.Fields.ITEMSTOCKLOCATIONNAME), moved.Field(Of String)(Silos.StockLocationMovement_List.Fields.FROMHANDLINGUNITSTOCKLOCATIONNAME), moved.Field(Of String)(Silos.StockLocationMovement_List.Fields.TOSTOCKLOCATIONSTOCKLOCATIONNAME)})
    ' Only the destination-unit filter is set, so the CSV should hold the same single movement as
    ' the grid.
    Dim csv = GALROREN.Common.Helpers.CSVReportHelper.ExportStockLocationMovement_List(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, second, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing)
    Assert.False(csv.IsCriticalError, csv.CriticalErrorMessage)
    Dim lines = IO.File.ReadAllLines(csv.Information)
    ' One header line plus one data line.
    Assert.Equal(2, lines.Length)
    ' Removing quotes and equals signs leaves bare cell text for exact matching. Splitting on
    ' commas relies on no name holding a comma.
    Dim cells = lines(1).Replace("""", "").Replace("=", "").Split(","c)
    Assert.All({cage, first, second, rack}, Sub(name) Assert.Contains(name, cells))
  End Sub

  ''' <summary>Handling Unit Details' Save stores the unit's Active?: saved inactive, then active again, returning its ID.</summary>
  <Fact>
  Public Sub HandlingUnitIsSavedInactiveThenActiveAgain()
    Dim dal = OpenDal(_db)
    ' A unit made alone, with no place, only to be saved back and forth.
    Dim unit = CInt(dal.StockLocation_BatchAddHandlingUnit.Execute(Nothing, 1, True, 1, Nothing).ReturnValue)
    ' Saved inactive first so that the second pass proves the save can set it active again, not
    ' just leave it unchanged.
    For Each active In {False, True}
      Dim saved = dal.StockLocation_HandlingUnit.Save(active, unit)
      Assert.True(saved.Success, saved.ErrorMessage)
      ' Save returns the same ID, so the unit is updated rather than duplicated.
      Assert.Equal(unit, CInt(saved.ReturnValue))
      ' Read from the table directly, bypassing the data access layer's cache.
      Assert.Equal(active, CBool(RunSql(_db, "SELECT IsActive FROM dbo.StockLocation WHERE StockLocationID = @p0", unit)))
    Next
  End Sub

  ''' <summary>
  ''' Lists show what their rows hold: an asset checked in to a cage of a place has the place as its Stock
  ''' Location in Assets and its CSV (with its contract's service type), its layer on Needs More Work and who moved it on
  ''' its movements; a failure category its description, a template its file's name and who added and saved it, a nominal code who saved it, new
  ''' service steps their Step No, a place stocktake's items that place as expected, a conveyor check-in its status and arrival.
  ''' </summary>
  <Fact>
  Public Sub ListsShowTheValuesTheirRowsHold()
    Dim dal = OpenDal(_db)
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim locationId = CInt(RunSql(_db, "INSERT INTO dbo.Location (LocationName) VALUES ('Store ' || @p0) RETURNING LocationID", tag))
    Dim rack = "RACK-" & locationId
    Dim place = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, StockLocationNoText, IsActive) VALUES (1, @p0, @p1, true) RETURNING StockLocationID", locationId, rack))
    ' The cage is added under the place by the place's name. Its "C" name comes from the returned
    ' ID.
    Dim cage = "C" & CInt(dal.StockLocation_AddStockCage.Execute(Nothing, 1, locationId, ParentStockLocationName:=rack).ReturnValue)
    Dim client = NewClient(_db, "List client")
    ' An active, confirmed contract for the new client. The export below expects the contract's
    ' service type name.
    Dim contract = CInt(RunSql(_db, "INSERT INTO dbo.ServiceContract (ClientID, AssetTypeID, ServiceTypeID, ServiceContractName, IsActive, IsConfirmed) VALUES (@p0, 1, 3, 'Refurb', true, true) RETURNING ServiceContractID", client))
    ' The client ID doubles as the order's number, which keeps it unique without a separate
    ' counter.
    Dim order = CInt(RunSql(_db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderNo, LocationID, ScheduledDeliveryDate) VALUES (@p0, @p0, @p1, current_date) RETURNING SalesOrderID", client, locationId))
    ' Checks in one asset to the cage's layer 1 under the contract, in one call.
    Assert.True(dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order, AssetSerialNo:="LST-" & tag, AssetTypeID:=1, StockCageStockLocationName:=cage, StockLayerStockLocationName:="1", ServiceContractID:=contract).Success)
    ' The more-work answer is set directly on the line, so the Needs More Work query below finds
    ' it.
    RunSql(_db, "UPDATE dbo.SalesOrderLine SET MoreWorkReqYNAnswerID = 4 WHERE SalesOrderID = @p0", order)
    Assert.True(dal.SalesOrder_CalcTotals.Execute(order, Nothing, Nothing, Nothing, False, Nothing).Success)

    Dim asset = dal.Asset_List.Get(ConsignmentClientID:=client).Data.Rows.Cast(Of DataRow)().Single()
    ' The asset's in-stock location is reported as the place holding the cage, not as the cage.
    Assert.Equal(rack, asset.Field(Of String)(Silos.Asset_List.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME))
    Dim exported = dal.Asset_Export.Get(ConsignmentClientID:=client).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({rack, "Triage Refurbishment"}, {exported.Field(Of String)(Silos.Asset_Export.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME), exported.Field(Of String)(Silos.Asset_Export.Fields.SERVICETYPENAME)})
    ' The layer number the asset was checked in to.
    Assert.Equal(1, dal.SalesOrderLine_MoreWorkReq.Get(ConsignmentClientID:=client).Data.Rows(0).Field(Of Integer)(Silos.SalesOrderLine_MoreWorkReq.Fields.INSTOCKSTOCKLOCATIONNO))
    ' The asset's first movement, from check-in, carries today's date in its added text.
    Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), dal.Movement_AssetList.Get(asset.Field(Of Integer)(Silos.Asset_List.Fields.ASSETID)).Data.Rows(0).Field(Of String)(Silos.Movement_AssetList.Fields.ADDEDTEXT))

    Dim category = CInt(dal.FailureCategory.Save("Scratched case " & tag, Nothing, "Scratch " & tag, "S" & tag, True, 1, False, False, False).ReturnValue)
    ' The list's short description is the first value given to Save.
    Assert.Equal("Scratched case " & tag, dal.FailureCategory_List.Get(category).Data.Rows(0).Field(Of String)(Silos.FailureCategory_List.Fields.FAILURECATEGORYSHORTDESC))
    ' A file reference saved with an extension and a name. The template's full file name joins
    ' them.
    Dim file = CInt(dal.FileRef.Save(Nothing, ".xlsx", "Template " & tag, Nothing, Nothing, Nothing, Nothing, Nothing).ReturnValue)
    Dim template = CInt(dal.TemplateFile.Save(file, Nothing, Nothing, "Import " & tag).ReturnValue)
    Dim templateRow = dal.TemplateFile.Get(template).Data.Rows(0)
    ' Name plus extension, e.g. "Template ab12cd" and ".xlsx" give "Template ab12cd.xlsx".
    Assert.Equal($"Template {tag}.xlsx", templateRow.Field(Of String)(Silos.TemplateFile.Fields.FILEREFFULLNAME))
    Assert.All({Silos.TemplateFile.Fields.ADDEDTEXT, Silos.TemplateFile.Fields.LASTUPDATEDTEXT}, Sub(f) Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), templateRow.Field(Of String)(f)))
    Dim code = CInt(dal.NominalCode.Save(True, "N" & tag, Nothing, "Sales " & tag).ReturnValue)
    ' Two steps saved the same way. The list numbers them 1 and 2 in the order saved.
    For Each stepName In {"Visual", "Functional"}
      Assert.True(dal.ServiceItem.Save(contract, Nothing, stepName, 1, False, False, False, Nothing, Nothing, True, Nothing).Success)
    Next
    ' A stocktake at the location, then the place added to it. Its expected items are the cage
    ' under the place.
    Dim stocktake = CInt(dal.StockTake.Save(locationId, Nothing, 1, Nothing).ReturnValue)
    Assert.True(dal.StocktakeStockLocation_StockLocation.Save(place, stocktake, Nothing).Success)
    ' A pallet row tied to the order and named "D" plus its ID, for the conveyor check-in.
    Dim pallet = "D" & CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, SalesOrderID, IsActive) VALUES (2, @p0, true) RETURNING StockLocationID", order))
    ' Puts the conveyor into check-in mode for that pallet before the conveyor call is saved and
    ' completed.
    Assert.True(dal.Config_ConveyorModeID.Execute(Constants.Enums.ConveyorMode.CheckIn, pallet).Success)
    Dim conveyorCall = CInt(dal.AssetCheckIn.Save(Nothing, Nothing, "CNV-" & tag, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "U-" & tag, Nothing, False).ReturnValue)
    ' Completing the call is what makes the conveyor list show the asset with its status.
    Assert.True(dal.AssetCheckIn_Complete.Execute(conveyorCall).Success)

    ' Expires the cache so the lists below include the rows saved above.
    dal.ExpireAllCache()
    ' Reads the whole nominal code list and picks this run's code by ID, since other codes may
    ' exist.
    Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), dal.NominalCode.Get().Data.AsEnumerable().Single(Function(r) r.Field(Of Integer)(Silos.NominalCode.Fields.NOMINALCODEID) = code).Field(Of String)(Silos.NominalCode.Fields.LASTUPDATEDTEXT))
    Assert.Equal({1, 2}, dal.ServiceItem_List.Get(contract).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)(Silos.ServiceItem_List.Fields.SORTORDER)))
    ' The stocktake has one expected item, the cage, located at the place.
    Dim item = dal.StocktakeItem_FullList.Get(StocktakeID:=stocktake).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({rack, rack}, {item.Field(Of String)(Silos.StocktakeItem_FullList.Fields.EXPECTEDSTOCKLOCATIONSTOCKLOCATIONFULLNAME), item.Field(Of String)(Silos.StocktakeItem_FullList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME)})
    Assert.Single(dal.StocktakeItem_FullList.Get(StocktakeID:=stocktake, IsAllPending:=True).Data.Rows) ' Pending Only: the cage is pending
    ' once the place's stocktake is complete, Stock Locations shows the days since it and keeps to its date filter
    Assert.True(dal.StocktakeStockLocation_Complete.Execute(CInt(RunSql(_db, "SELECT StocktakeStockLocationID FROM dbo.StocktakeStockLocation WHERE StocktakeID = @p0", stocktake)), 5).Success)
    Assert.True(dal.Stocktake_Complete.Execute(stocktake).Success)
    dal.ExpireAllCache()
    ' Reads the location's stock locations from a given date. The date filter is the only thing
    ' that varies between the two calls.
    Dim places = Function(from As Date) dal.StockLocation_StockLocationList.Get(False, locationId, Nothing, False, from, Nothing).Data.AsEnumerable().ToList()
    ' Completed today, so zero days have passed. The value comes back as text.
    Assert.Equal("0", places(Date.Today).Single().Field(Of String)(Silos.StockLocation_StockLocationList.Fields.DAYSSINCELASTSTOCKTAKE))
    ' Starting the filter tomorrow excludes a stocktake completed today, leaving no rows.
    Assert.Empty(places(Date.Today.AddDays(1)))
    Dim onConveyor = dal.SalesOrderLine_ConveyorList.Get(AssetSerialNo:="CNV-" & tag).Data.Rows(0)
    Assert.Equal("Checked In Service Contract Req", onConveyor.Field(Of String)(Silos.SalesOrderLine_ConveyorList.Fields.ASSETSTATUSNAME))
    ' The composite delivery date is today, matching the order's scheduled delivery date set with
    ' current_date.
    Assert.Equal(Date.Today, onConveyor.Field(Of Date)(Silos.SalesOrderLine_ConveyorList.Fields.COMPOSITEDELIVERYDATE))
  End Sub

  ''' <summary>A cage made at check-in (Create New Stock Cage) names its asset type on the Stock Cages list and on Stock
  ''' Cage Details, and has the status check-in gives its asset (here: no service contract).</summary>
  <Fact>
  Public Sub CageMadeAtCheckInHasItsAssetTypeAndStatus()
    Dim dal = OpenDal(_db)
    Dim locationId = CInt(RunSql(_db, "INSERT INTO dbo.Location (LocationName) VALUES ('Store ' || @p0) RETURNING LocationID", Guid.NewGuid().ToString("N").Substring(0, 6)))
    ' Generates a cage for asset type 3 with one layer. The list is expected to name that type.
    Assert.True(dal.StockLocation_GenerateStockCage.Execute(AssetTypeID:=3, LayerCount:=1, LocationID:=locationId).Success)
    Dim row = dal.StockLocation_StockCageList.Get(False, locationId).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal("Electricity Meter", row.Field(Of String)(Silos.StockLocation_StockCageList.Fields.STOCKCAGEASSETTYPENAME))
    Assert.Equal("Checked In Service Contract Req", row.Field(Of String)(Silos.StockLocation_StockCageList.Fields.STOCKCAGEASSETSTATUSNAME))
    ' Details are loaded by the ID taken from the list row, and must name the same asset type.
    Dim details = dal.StockLocation_StockCage.Get(row.Field(Of Integer)(Silos.StockLocation_StockCageList.Fields.STOCKLOCATIONID)).Data.Rows(0)
    Assert.Equal("Electricity Meter", details.Field(Of String)(Silos.StockLocation_StockCage.Fields.STOCKCAGEASSETTYPENAME))
  End Sub

  ''' <summary>A packet saved with two items (the editors' procedures) lists both items under the packet for its client only.</summary>
  <Fact>
  Public Sub PacketItemsAreListedForThePacketsClient()
    Dim dal = OpenDal(_db)
    Dim client = NewClient(_db, "Packet client")
    Dim other = NewClient(_db, "Other client")
    ' The tracking text embeds the client ID, so each run's packet is distinct.
    Dim packet = dal.AssetPreCheckIn.Save(Nothing, Nothing, "TRK-" & client, client)
    Assert.True(packet.Success, packet.ErrorMessage)
    Dim packetId = CInt(packet.ReturnValue)
    For Each serial In {"PC1-", "PC2-"}
      ' Two items under the packet. Their serials also embed the client ID.
      Dim item = dal.AssetPreCheckInItem.Save(packetId, Nothing, serial & client, Nothing)
      Assert.True(item.Success, item.ErrorMessage)
    Next

    Dim items = dal.AssetPreCheckInItem_List.Get(client)
    Assert.True(items.Success, items.ExtendedErrorMessage)
    ' The packet ID column is nullable, so it is read as Integer?. Only this packet's rows are
    ' kept, in the order saved.
    Assert.Equal({"PC1-" & client, "PC2-" & client}, items.Data.AsEnumerable().Where(Function(r) r.Field(Of Integer?)(Silos.AssetPreCheckInItem_List.Fields.ASSETPRECHECKINID) = packetId).Select(Function(r) r.Field(Of String)(Silos.AssetPreCheckInItem_List.Fields.ASSETSERIALNO)))
    ' A client created in this test has no packets, so its list is empty.
    Assert.Equal(0, dal.AssetPreCheckInItem_List.Get(other).Data.Rows.Count)
  End Sub

  ''' <summary>
  ''' Stock Analysis: the refresh job counts the in-stock assets of a cage, and those of a handling unit's cages on the handling unit; its percentages are fractions (the grid's
  ''' p2 format shows 1 as 100.00 %), and its unticked filters (contains assets, mixed status only, 100% approved) keep every cage.
  ''' </summary>
  <Fact>
  Public Sub StockAnalysisCountsTheCagesAssetsInFractions()
    Dim dal = OpenDal(_db)
    Dim locationId = CInt(RunSql(_db, "INSERT INTO dbo.Location (LocationName) VALUES ('Store ' || @p0) RETURNING LocationID", Guid.NewGuid().ToString("N").Substring(0, 6)))
    ' A cage row with no parent, holding one in-stock asset inserted directly.
    Dim cage = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, IsActive) VALUES (3, @p0, true) RETURNING StockLocationID", locationId))
    RunSql(_db, "INSERT INTO dbo.Asset (AssetSerialNo, IsInStock, StockCageStockLocationID) VALUES ('SA-' || @p0, true, @p0)", cage)
    ' a handling unit's cages are counted on the handling unit's row (the one its stocktake opens from)
    Dim unit = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, IsActive) VALUES (7, @p0, true) RETURNING StockLocationID", locationId))
    Dim unitCage = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, IsActive, HandlingUnitStockLocationID) VALUES (3, @p0, true, @p1) RETURNING StockLocationID", locationId, unit))
    ' generate_series(1, 2) adds two in-stock assets to the unit's cage, e.g. for cage ID 90:
    ' SA-90-1 and SA-90-2.
    RunSql(_db, "INSERT INTO dbo.Asset (AssetSerialNo, IsInStock, StockCageStockLocationID) SELECT 'SA-' || @p0 || '-' || n, true, @p0 FROM generate_series(1, 2) n", unitCage)
    ' The analysis list is read from what this refresh job computes, so it must run after the
    ' assets are inserted.
    Assert.True(dal.CalcStockLocation_StockAnalysisRefresh.Execute().Success)

    Dim list = dal.CalcStockLocation_StockAnalysis.Get(LocationID:=locationId)
    Assert.True(list.Success, list.ExtendedErrorMessage)
    ' ToDictionary throws on a repeated ID, so this also proves each stock location appears once.
    Dim rows = list.Data.Rows.Cast(Of DataRow)().ToDictionary(Function(r) r.Field(Of Integer)(Silos.CalcStockLocation_StockAnalysis.Fields.STOCKLOCATIONID))
    ' Ordered on both sides so row order does not matter. The unit's cage has no row of its own;
    ' it is counted on the unit.
    Assert.Equal({cage, unit}.OrderBy(Function(i) i), rows.Keys.OrderBy(Function(i) i))
    Assert.Equal(1, rows(cage).Field(Of Integer)(Silos.CalcStockLocation_StockAnalysis.Fields.ASSETCOUNT))
    ' The percentage is a fraction: 1 means all of the cage's assets, which the grid's p2 format
    ' shows as 100.00 %. Convert.ToDecimal accepts whatever numeric type the column holds.
    Assert.Equal(1D, Convert.ToDecimal(rows(cage)(Silos.CalcStockLocation_StockAnalysis.Fields.OTHERSTATUSPERCENT)))
    ' The unit's count of 2 is the two assets of its cage.
    Assert.Equal(2, rows(unit).Field(Of Integer)(Silos.CalcStockLocation_StockAnalysis.Fields.ASSETCOUNT))
    Assert.True(rows(unit).Field(Of Boolean)(Silos.CalcStockLocation_StockAnalysis.Fields.ISHANDLINGUNIT))
  End Sub

  ''' <summary>
  ''' Asset movements keep to their filters: a cage's Asset Movements tab lists what moved into and out of that
  ''' cage; Stocktake Details lists the move a re-sort made for the stocktake (of the place chosen) with the asset's stocktake
  ''' status, and both name the stocktake (which counts it); Asset Movements' CSV and grid keep to their stock location, date, owner,
  ''' warehouse and added-by filters.
  ''' </summary>
  <Fact>
  Public Sub AssetMovementsKeepToTheirCageStocktakeAndReportFilters()
    Dim dal = OpenDal(_db)
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim locationId = CInt(RunSql(_db, "INSERT INTO dbo.Location (LocationName) VALUES ('Store ' || @p0) RETURNING LocationID", tag))
    Dim rack = "RACK-" & locationId
    RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, StockLocationNoText, IsActive) VALUES (1, @p0, @p1, true)", locationId, rack)
    ' Two cages under the place by its name. Their IDs are kept and turned into "C" names where
    ' needed.
    Dim cageA = CInt(dal.StockLocation_AddStockCage.Execute(Nothing, 1, locationId, ParentStockLocationName:=rack).ReturnValue)
    Dim cageB = CInt(dal.StockLocation_AddStockCage.Execute(Nothing, 1, locationId, ParentStockLocationName:=rack).ReturnValue)
    Dim client = NewClient(_db, "Movement client")
    Dim order = CInt(RunSql(_db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderNo, LocationID, ScheduledDeliveryDate) VALUES (@p0, @p0, @p1, current_date) RETURNING SalesOrderID", client, locationId))
    ' Each pair is a serial prefix and its cage's name. MV1 goes to cage A and MV2 to cage B.
    For Each pair In {({"MV1-", "C" & cageA}), ({"MV2-", "C" & cageB})}
      Assert.True(dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order, AssetSerialNo:=pair(0) & tag, AssetTypeID:=1, StockCageStockLocationName:=pair(1), StockLayerStockLocationName:="1").Success)
    Next
    Assert.True(dal.SalesOrder_CalcTotals.Execute(order, Nothing, Nothing, Nothing, False, Nothing).Success)
    ' The line of the MV1 asset, needed to move it.
    Dim line1 = CInt(RunSql(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", "MV1-" & tag))
    ' Moves MV1 from cage A to layer 1 of cage B, giving cage A an outbound movement.
    Assert.True(dal.SalesOrderLine_StockLayerStockLocationID.Execute(line1, "C" & cageB, "1").Success)
    Dim stocktake = CInt(dal.StockTake.Save(locationId, Nothing, 2, Nothing).ReturnValue)
    ' Cage B is added first, then cage A. Each call returns the stocktake place row's ID.
    Dim placeB = CInt(dal.StocktakeStockLocation_StockCage.Save(stocktake, Nothing, "C" & cageB).ReturnValue)
    Dim placeA = CInt(dal.StocktakeStockLocation_StockCage.Save(stocktake, Nothing, "C" & cageA).ReturnValue)
    ' Scanning MV2 on cage B's stocktake place with cage A layer 1 as its destination is the
    ' re-sort. It moves MV2 into cage A and ties the move to the stocktake.
    Dim scanned = dal.StocktakeAsset.Save(Nothing, Nothing, "MV2-" & tag, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, placeB, Nothing, "C" & cageA, "1", Nothing, Nothing)
    Assert.True(scanned.Success, scanned.ErrorMessage)

    dal.ExpireAllCache()
    ' Cage A's movements: MV1's check-in, MV1's move out and MV2's re-sort move in, so three rows
    ' in that order.
    Dim cageRows = dal.Movement_StockCageAssetList.Get(cageA).Data.AsEnumerable().ToList()
    Assert.Equal(3, dal.StockLocation_StockCage.Get(cageA).Data.Rows(0).Field(Of Integer?)(Silos.StockLocation_StockCage.Fields.ASSETMOVEMENTCOUNT))
    Assert.Equal({"MV1-", "MV1-", "MV2-"}.Select(Function(x) x & tag), cageRows.Select(Function(r) r.Field(Of String)(Silos.Movement_StockCageAssetList.Fields.ASSETSERIALNO)))
    ' Only the re-sort carries a stocktake reference, "ST" plus the stocktake ID.
    Assert.Equal({Nothing, Nothing, "ST" & stocktake}, cageRows.Select(Function(r) r.Field(Of String)(Silos.Movement_StockCageAssetList.Fields.STOCKTAKEREF)))
    ' The stocktake's movement list has just the re-sort.
    Dim resort = dal.Movement_StocktakeList.Get(stocktake, Nothing).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({"MV2-" & tag, "Expected", "C" & cageA & " - L1"}, {resort.Field(Of String)(Silos.Movement_StocktakeList.Fields.ASSETSERIALNO), resort.Field(Of String)(Silos.Movement_StocktakeList.Fields.STOCKTAKEITEMSTATUSNAME), resort.Field(Of String)(Silos.Movement_StocktakeList.Fields.TOSTOCKLOCATIONFULLNAME)})
    ' The re-sort belongs to cage B's stocktake place, where MV2 was scanned.
    Assert.Equal(placeB, resort.Field(Of Integer?)(Silos.Movement_StocktakeList.Fields.STOCKTAKESTOCKLOCATIONID))
    ' Filtering on cage A's stocktake place finds nothing.
    Assert.Equal(0, dal.Movement_StocktakeList.Get(stocktake, placeA).Data.Rows.Count)
    ' The stocktake counts that one movement.
    Assert.Equal(1, dal.StockTake.Get(stocktake).Data.Rows(0).Field(Of Integer?)(Silos.StockTake.Fields.MOVEMENTCOUNT))

    ' Both owner arguments are the client, the stock location is cage A, and the date range is
    ' today only.
    Dim csv = GALROREN.Common.Helpers.CSVReportHelper.ExportMovement_List(Nothing, Nothing, client, client, Nothing, Nothing, Nothing, "C" & cageA, Date.Today, Date.Today, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Assert.False(csv.IsCriticalError, csv.CriticalErrorMessage)
    ' Skip(1) drops the header line. The second data row names the stocktake.
    Dim lines = IO.File.ReadAllLines(csv.Information).Skip(1).ToList()
    Assert.Equal(2, lines.Count)
    Assert.Contains("ST" & stocktake, lines(1))
    ' MV1 has two movements: its check-in and its move to cage B.
    Assert.Equal(2, dal.Movement_ReportList.Get(AssetSerialNo:="MV1-" & tag).Data.Rows.Count)
    ' A new owner has no movements, so the owner filter removes both.
    Assert.Equal(0, dal.Movement_ReportList.Get(AssetSerialNo:="MV1-" & tag, OwnerClientID:=NewClient(_db, "Other owner")).Data.Rows.Count)
    ' The current database user added every movement here. Combined with the from-location,
    ' from-cage A and owner filters, only MV1's move out remains.
    Dim grid = dal.Movement_List.Get(FromLocationID:=locationId, AddedByUID:=CInt(RunSql(_db, "SELECT dbo.fn_CurrentDBUserID()")), FilterFromStockLocationName:="C" & cageA, CompositeOwnerClientID:=client).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({"MV1-" & tag, "C" & cageB & " - L1"}, {grid.Field(Of String)(Silos.Movement_List.Fields.ASSETSERIALNO), grid.Field(Of String)(Silos.Movement_List.Fields.TOSTOCKLOCATIONFULLNAME)})
    ' The to-location filter on cage A with an unrelated owner returns nothing.
    Assert.Equal(0, dal.Movement_List.Get(FilterToStockLocationName:="C" & cageA, CompositeOwnerClientID:=NewClient(_db, "Other owner")).Data.Rows.Count)
  End Sub

  ''' <summary>
  ''' Stock item movements keep to their item, handling unit and stocktake: Handling Unit Details lists the cages
  ''' moved into or out of that unit (one cage when chosen), a cage's Stock Item Movements its own moves with their names, and
  ''' Stocktake Details the move of an item scanned on the stocktake, with its stocktake status (and counts it); the cage's move names the stocktake.
  ''' A handling unit moved keeps its own ID (its Details load) and counts its movements; its cage filter offers the cages moved.
  ''' </summary>
  <Fact>
  Public Sub StockItemMovementsKeepToTheirItemHandlingUnitAndStocktake()
    Dim dal = OpenDal(_db)
    Dim locationId = CInt(RunSql(_db, "INSERT INTO dbo.Location (LocationName) VALUES ('Store ' || @p0) RETURNING LocationID", Guid.NewGuid().ToString("N").Substring(0, 6)))
    Dim rack = "RACK-" & locationId
    Dim place = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, StockLocationNoText, IsActive) VALUES (1, @p0, @p1, true) RETURNING StockLocationID", locationId, rack))
    ' Two units under the place. The second unit's ID is firstUnit + 1.
    Dim firstUnit = CInt(dal.StockLocation_BatchAddHandlingUnit.Execute(Nothing, 2, True, locationId, place).ReturnValue)
    ' One cage in each unit, named after the unit by "H" plus ID.
    Dim cage = CInt(dal.StockLocation_AddStockCage.Execute(Nothing, 1, locationId, ParentStockLocationName:="H" & firstUnit).ReturnValue)
    Dim other = CInt(dal.StockLocation_AddStockCage.Execute(Nothing, 1, locationId, ParentStockLocationName:="H" & (firstUnit + 1)).ReturnValue)
    Dim stocktake = CInt(dal.StockTake.Save(locationId, Nothing, 1, Nothing).ReturnValue)
    ' The stocktake covers the place. Its only place row is read back for the item save.
    Assert.True(dal.StocktakeStockLocation_StockLocation.Save(place, stocktake, Nothing).Success)
    Dim stocktakePlace = CInt(RunSql(_db, "SELECT StocktakeStockLocationID FROM dbo.StocktakeStockLocation WHERE StocktakeID = @p0", stocktake))
    ' Records the cage as an item on that stocktake place before it is moved, so its move is tied
    ' to the stocktake.
    Assert.True(dal.StocktakeItem.Save("C" & cage, Nothing, stocktakePlace, Nothing).Success)
    ' Moves the cage into the second unit, then moves the first unit itself.
    Assert.True(dal.StockLocation_StockCageParentStockLocationID.Execute("H" & (firstUnit + 1), cage).Success)
    Assert.True(dal.StockLocation_HandlingUnitParentStockLocationID.Execute(rack, firstUnit).Success)

    dal.ExpireAllCache()
    Dim unit = dal.StockLocation_HandlingUnit.Get(firstUnit).Data.Rows(0)
    ' .Value throws if any field is null. The unit keeps its own ID, and its cage movements are
    ' the cage's creation and its move out.
    Assert.Equal({firstUnit, 2, 1}, {Silos.StockLocation_HandlingUnit.Fields.HANDLINGUNITSTOCKLOCATIONID, Silos.StockLocation_HandlingUnit.Fields.STOCKCAGEMOVEMENTCOUNT, Silos.StockLocation_HandlingUnit.Fields.HANDLINGUNITMOVEMENTCOUNT}.Select(Function(f) unit.Field(Of Integer?)(f).Value))
    Assert.Equal({"C" & cage}, dal.StockLocation_StockCageSimpleList.Get(firstUnit).Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.StockLocation_StockCageSimpleList.Fields.STOCKLOCATIONNAME)))
    ' Both of the cage's movements involving the first unit, oldest first.
    Dim unitRows = dal.StockLocationMovement_HandlingUnitStockCageList.Get(firstUnit, Nothing).Data.AsEnumerable().ToList()
    Assert.Equal({"C" & cage, "C" & cage}, unitRows.Select(Function(r) r.Field(Of String)(Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.ITEMSTOCKLOCATIONNAME)))
    Assert.Equal({"Created", "Moved"}, unitRows.Select(Function(r) r.Field(Of String)(Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.MOVEMENTTYPENAME)))
    ' The move names the unit it left and the place of the unit it went to.
    Assert.Equal({"H" & firstUnit, rack}, {unitRows(1).Field(Of String)(Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.FROMHANDLINGUNITSTOCKLOCATIONNAME), unitRows(1).Field(Of String)(Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.TOSTOCKLOCATIONSTOCKLOCATIONNAME)})
    ' The second unit sees the cage moved in plus its own cage's creation. Choosing its own cage
    ' narrows this to one row.
    Assert.Equal(2, dal.StockLocationMovement_HandlingUnitStockCageList.Get(firstUnit + 1, Nothing).Data.Rows.Count)
    Assert.Equal(1, dal.StockLocationMovement_HandlingUnitStockCageList.Get(firstUnit + 1, other).Data.Rows.Count)
    Dim own = dal.StockLocationMovement_ItemStockLocationList.Get(cage).Data.AsEnumerable().ToList()
    ' Creation has no stocktake; the move made while the cage was a stocktake item names it.
    Assert.Equal({Nothing, "ST" & stocktake}, own.Select(Function(r) r.Field(Of String)(Silos.StockLocationMovement_ItemStockLocationList.Fields.STOCKTAKEREF)))
    Assert.Equal("H" & (firstUnit + 1), own(1).Field(Of String)(Silos.StockLocationMovement_ItemStockLocationList.Fields.TOHANDLINGUNITSTOCKLOCATIONNAME))
    Dim counted = dal.StockLocationMovement_StocktakeList.Get(stocktake, stocktakePlace).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(1, dal.StockTake.Get(stocktake).Data.Rows(0).Field(Of Integer?)(Silos.StockTake.Fields.STOCKLOCATIONMOVEMENTCOUNT))
    ' Moved to another unit while expected on the stocktake, so the item's status says so.
    Assert.Equal({"C" & cage, "Expected In Different HU"}, {counted.Field(Of String)(Silos.StockLocationMovement_StocktakeList.Fields.ITEMSTOCKLOCATIONNAME), counted.Field(Of String)(Silos.StockLocationMovement_StocktakeList.Fields.STOCKTAKEITEMSTATUSNAME)})
  End Sub

  ''' <summary>
  ''' Lookups and filters keep the rows they name: the movement types of assets and of stock items, the statuses of
  ''' delivery pallets and cages and the lists filtered on them, a transfer list's Missing items (flagged Missing), the open cages Add Stock Cage
  ''' counts, the cage suggested for an asset and its place, the assets picked onto a dispatch pallet, and a transfer order's lines
  ''' with their current status, order, layer and the contract they go to.
  ''' </summary>
  <Fact>
  Public Sub LookupsAndStatusFiltersKeepTheRowsTheyName()
    Dim dal = OpenDal(_db)
    ' Asset and stock item movement types are asked for with opposite flags.
    Dim typeName = Function(asset As Boolean) dal.MovementType_SimpleList.Get(asset, Not asset).Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.MovementType_SimpleList.Fields.MOVEMENTTYPENAME)).ToList()
    Assert.Contains("Checked In", typeName(True))
    Assert.DoesNotContain("Created", typeName(True))
    Assert.Contains("Created", typeName(False))
    Assert.DoesNotContain("Checked In", typeName(False))
    ' Pallet and cage statuses are likewise asked for with opposite flags. The expected lists
    ' below are exact and ordered.
    Dim statusName = Function(isPallet As Boolean) dal.StockLocationStatus.Get(isPallet, Not isPallet, False).Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.StockLocationStatus.Fields.STOCKLOCATIONSTATUSNAME)).ToList()
    Assert.Equal({"Check In Pending", "Check In Partial", "Complete"}, statusName(True))
    Assert.Equal({"Complete", "Empty", "In Use", "Closed"}, statusName(False))

    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim locationId = CInt(RunSql(_db, "INSERT INTO dbo.Location (LocationName) VALUES ('Store ' || @p0) RETURNING LocationID", tag))
    Dim rack = "RACK-" & locationId
    RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, StockLocationNoText, IsActive) VALUES (1, @p0, @p1, true)", locationId, rack)
    Dim client = NewClient(_db, "Lookup client")
    Dim contract = CInt(RunSql(_db, "INSERT INTO dbo.ServiceContract (ClientID, AssetTypeID, ServiceTypeID, ServiceContractName, IsActive, IsConfirmed) VALUES (@p0, 1, 3, 'Refurb ' || @p0, true, true) RETURNING ServiceContractID", client))
    ' One cage with the contract and asset type set, and one without. The second stays empty.
    Dim cage = CInt(dal.StockLocation_AddStockCage.Execute(client, 1, locationId, StockCageServiceContractID:=contract, ParentStockLocationName:=rack, AssetTypeID:=1).ReturnValue)
    Dim empty = CInt(dal.StockLocation_AddStockCage.Execute(client, 1, locationId, ParentStockLocationName:=rack).ReturnValue)
    Dim order = CInt(RunSql(_db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderNo, LocationID, ScheduledDeliveryDate) VALUES (@p0, @p0, @p1, current_date) RETURNING SalesOrderID", client, locationId))
    Assert.True(dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order, AssetSerialNo:="LK-" & tag, AssetTypeID:=1, StockCageStockLocationName:="C" & cage, StockLayerStockLocationName:="1", ServiceContractID:=contract).Success)
    Assert.True(dal.SalesOrder_CalcTotals.Execute(order, Nothing, Nothing, Nothing, False, Nothing).Success)
    ' Two pallet rows for the order, one active and one not, with different statuses.
    RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, SalesOrderID, LocationID, IsActive, StockLocationStatusID) VALUES (2, @p0, @p1, true, 1), (2, @p0, @p1, false, 3)", order, locationId)

    ' Status filter 4 returns only the cage with no asset.
    Assert.Equal({empty}, dal.StockLocation_StockCageList.Get(False, locationId, FilterStockLocationStatusID:=4).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)(Silos.StockLocation_StockCageList.Fields.STOCKLOCATIONID)))
    ' Status 3 matches one of the two pallet rows inserted above.
    Assert.Equal(1, dal.StockLocation_DeliveryPalletList.Get(order, Nothing, Nothing, 3).Data.Rows.Count)
    ' The tenth argument is 1 only when a contract is given. Otherwise it stays Nothing.
    Dim count = Function(contractId As Integer?) dal.StockLocation_StockCageCount.Get(locationId, contractId, False, client, False, Nothing, Nothing, Nothing, Nothing, If(contractId Is Nothing, Nothing, CType(1, Integer?)), False, Nothing, Nothing).Data.Rows(0).Field(Of Integer)(Silos.StockLocation_StockCageCount.Fields.STOCKCAGECOUNT)
    Assert.Equal({1, 1}, {count(contract), count(Nothing)})
    Dim assetId = CInt(RunSql(_db, "SELECT AssetID FROM dbo.Asset WHERE AssetSerialNo = @p0", "LK-" & tag))
    ' Generates a new cage for the checked-in asset at the place by its name.
    Assert.True(dal.StockLocation_GenerateStockCage.Execute(assetId, Nothing, Nothing, Nothing, Nothing, False, 1, locationId, rack).Success)
    Dim suggested = dal.StockLocation_SuggestedStockCageByAssetID.Get(assetId, False).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(rack, suggested.Field(Of String)(Silos.StockLocation_SuggestedStockCageByAssetID.Fields.PARENTSTOCKLOCATIONFULLNAME))
    ' The suggestion is a cage other than the one the asset is in, under the same place.
    Assert.NotEqual(cage, suggested.Field(Of Integer?)(Silos.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONID))

    Dim list = CInt(dal.PickList.Save(Nothing, locationId, locationId, Nothing, Nothing, Nothing, Nothing).ReturnValue)
    ' One pick list item per cage, each saved by its "C" name, with IDs in the same order.
    Dim items = {cage, empty}.Select(Function(c) CInt(dal.PickListItem.Save(list, Nothing, "C" & c).ReturnValue)).ToList()
    Assert.True(dal.PickList_Confirm.Execute(list, False).Success)
    ' The list is confirmed before the second item, the empty cage, is marked missing.
    Assert.True(dal.PickListItem_Missing.Execute(items(1)).Success)
    ' Filter 4 keeps just the missing item.
    Dim missing = dal.PickListItem_List.Get(list, 4).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({items(1)}, {missing.Field(Of Integer)(Silos.PickListItem_List.Fields.PICKLISTITEMID)})
    Assert.Equal({True, False}, {missing.Field(Of Boolean)(Silos.PickListItem_List.Fields.ISMISSING), missing.Field(Of Boolean)(Silos.PickListItem_List.Fields.ISOUTBOUND)})

    Dim dispatchOrder = CInt(RunSql(_db, "INSERT INTO dbo.DispatchOrder (ConsignmentClientID, DispatchOrderNo) VALUES (@p0, @p0) RETURNING DispatchOrderID", client))
    ' The order's lines are tied to the dispatch order directly, making them available to pick.
    RunSql(_db, "UPDATE dbo.SalesOrderLine SET DispatchOrderID = @p0, DispatchApprovedStatusID = 1 WHERE SalesOrderID = @p1", dispatchOrder, order)
    Dim pallet = CInt(dal.StockLocation_AddDispatchPallet.Execute(dispatchOrder, 1, locationId, Nothing).ReturnValue)
    Dim otherPallet = CInt(dal.StockLocation_AddDispatchPallet.Execute(dispatchOrder, 1, locationId, Nothing).ReturnValue)
    ' Picks the cage's assets onto the first pallet by its "P" name.
    Assert.True(dal.SalesOrderLine_DispatchPalletStockLocationID.Execute(dispatchOrder, "P" & pallet, locationId, cage).Success)
    Dim picked = dal.Movement_DispatchPalletList.Get(pallet).Data.Rows.Cast(Of DataRow)().Single()
    ' The pick is listed with the layer of its cage and of the pallet.
    Assert.Equal({"LK-" & tag, "C" & cage & " - L1", "P" & pallet & " - L1"}, {picked.Field(Of String)(Silos.Movement_DispatchPalletList.Fields.ASSETSERIALNO), picked.Field(Of String)(Silos.Movement_DispatchPalletList.Fields.FROMSTOCKLOCATIONFULLNAME), picked.Field(Of String)(Silos.Movement_DispatchPalletList.Fields.TOSTOCKLOCATIONFULLNAME)})
    ' The second pallet received nothing.
    Assert.Equal(0, dal.Movement_DispatchPalletList.Get(otherPallet).Data.Rows.Count)

    ' A transfer order for the client. Its line is added from the checked-in order's line.
    Dim transfer = CInt(RunSql(_db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderTypeID) VALUES (@p0, 4) RETURNING SalesOrderID", client))
    Dim lineId = CInt(RunSql(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE SalesOrderID = @p0", order))
    Assert.True(dal.SalesOrderTransferLine_Add.Execute(transfer, lineId).Success)
    ' The destination contract is set directly on the transfer line.
    RunSql(_db, "UPDATE dbo.SalesOrderTransferLine SET ServiceContractID = @p0 WHERE SalesOrderID = @p1", contract, transfer)
    Dim transferLine = dal.SalesOrderTransferLine_List.Get(transfer, Nothing).Data.Rows.Cast(Of DataRow)().Single()
    ' It equals the client ID because the checked-in order stored the client ID as its number.
    Assert.Equal(client, transferLine.Field(Of Integer)(Silos.SalesOrderTransferLine_List.Fields.SALESORDERNO)) ' the current order's no
    ' The line shows the asset's current status, its cage layer and the destination contract's
    ' name.
    Assert.Equal({"Checked In", "C" & cage & " - L1", "Refurb " & client}, {transferLine.Field(Of String)(Silos.SalesOrderTransferLine_List.Fields.ASSETSTATUSNAME), transferLine.Field(Of String)(Silos.SalesOrderTransferLine_List.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME), transferLine.Field(Of String)(Silos.SalesOrderTransferLine_List.Fields.TRANSFERTOSERVICECONTRACTNAME)})
    Assert.True(transferLine.Field(Of Boolean)(Silos.SalesOrderTransferLine_List.Fields.HASTRANSFERTOSERVICECONTRACT))
  End Sub

  ''' <summary>Dates typed into the report screens' date pickers (Asset Storage Report's From and To Date) are their values.</summary>
  <Fact>
  Public Sub TypedDatesAreTheFiltersValues()
    ' The fields are built on a fresh configuration, with no database or form shown.
    Dim fields As New GALROREN.Main.Screens.AssetStorage_Report.Details.Fields(New GALROREN.Main.Screens.AssetStorage_Report.Details.Configuration())
    ' Day/month/year text, typed one key at a time.
    TypeInto(fields.FromDateFilterDatePicker, "15/11/2026")
    TypeInto(fields.ToDateFilterDatePicker, "01/12/2026")
    ' The typed text must become these exact dates, not month-first readings of the same text.
    Assert.Equal(New Date?(New Date(2026, 11, 15)), fields.FromDateFilterDatePicker.Value)
    Assert.Equal(New Date?(New Date(2026, 12, 1)), fields.ToDateFilterDatePicker.Value)
  End Sub

  ''' <summary>Each character as the keyboard gives it to the picker's text box: its key down, then (unless suppressed) its key press.</summary>
  Private Shared Sub TypeInto(picker As System.Windows.Forms.Control, text As String)
    ' Single() fails unless the picker holds exactly one text box among its nested controls.
    Dim box = Descendants(picker).OfType(Of System.Windows.Forms.TextBox)().Single()
    ' OnKeyDown, OnKeyPress and OnLeave are protected on Control, so they are found by name and
    ' argument type through reflection and invoked on the text box.
    Dim raise = Sub(name As String, e As EventArgs) GetType(System.Windows.Forms.Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(box, {e})
    For Each c In text
      ' Digits map to Keys.D0 plus their offset, e.g. '7' gives D0 + 7 = D7. Any other character
      ' is sent as Keys.Divide.
      Dim down As New System.Windows.Forms.KeyEventArgs(If(Char.IsDigit(c), System.Windows.Forms.Keys.D0 + (AscW(c) - AscW("0"c)), System.Windows.Forms.Keys.Divide))
      raise("OnKeyDown", down)
      ' A key-down handler may set SuppressKeyPress. As on the keyboard, the key press is then not
      ' sent.
      If Not down.SuppressKeyPress Then raise("OnKeyPress", New System.Windows.Forms.KeyPressEventArgs(c))
    Next
    ' Leaving the box gives the picker its chance to turn the typed text into its value.
    raise("OnLeave", EventArgs.Empty)
  End Sub

End Class
