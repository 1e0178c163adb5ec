' One asset through the asset area, through the Silos its screens call on AppDBService: check-in
' into a cage layer, processing, completing the layer, moving the cage, a transfer list and a stocktake.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Constants.Enums
Imports RalnoRo.WinForms.Security
Imports Xunit

''' <summary>
''' Joining the "database" collection gives every class in it one shared DatabaseFixture, and xUnit
''' runs those classes one after another rather than in parallel. Rows written by earlier tests
''' therefore stay in the database. Serials and names that carry an order ID or a GUID fragment keep
''' clear of them, and several counts below are filtered by client or taken before and after a step.
''' </summary>
<Collection("database")>
Public Class AssetFlowTests

  ''' <summary>
  ''' xUnit builds the class anew for each test, so each test gets its own data layer. Every Silo
  ''' read and write goes through it. Where a value was changed by raw SQL or by another Silo,
  ''' several tests call ExpireAllCache before reading it again.
  ''' </summary>
  Private ReadOnly _dal As AppDBService
  ''' <summary>
  ''' Kept for NewOrder and for Scalar, the raw SQL calls that set up or read back rows directly in
  ''' the database.
  ''' </summary>
  Private ReadOnly _db As DatabaseFixture

  Public Sub New(db As DatabaseFixture)
    _db = db
    _dal = db.NewDataLayer()
    ' Connects to the loopback address at the fixture's port. The connection's error text is the
    ' assertion message, so a failed connection stops the test with its reason before any Silo is
    ' used.
    Assert.True(_dal.OpenConn($"127.0.0.1,{db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), _dal.DBConnection.ConnectionError)
  End Sub

  ''' <summary>Checks an asset in on a new order into layer 1 of a new two-layer cage, as the check-in screen
  ''' does (check in, then the order's totals); gives the cage's ID and the order line's. Without an order given, a new one.</summary>
  Private Function CheckIn(serialNo As String, Optional serviceContractID As Integer? = Nothing, Optional salesOrderID As Integer? = Nothing,
                           Optional isCheckInPhotoReq As Boolean = False, Optional assetTypeID As Integer? = Nothing,
                           Optional assetModelID As Integer? = Nothing) As (CageID As Integer, LineID As Integer)
    ' A new order is made only when none is passed. Passing salesOrderID lets a test check in onto
    ' an order it has already shaped, such as one whose delivery time or client it has set.
    If salesOrderID Is Nothing Then
      Dim order = _dal.SalesOrder.Save(Nothing, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Assert.True(order.Success, order.ExtendedErrorMessage)
      salesOrderID = order.ReturnValue
    End If
    ' From here on the cage is addressed by name, "C" followed by its ID. Check-in, layer
    ' completion, storage, transfer and stocktake all take that name. Tests below rely on layer
    ' "2" of this cage existing and staying empty.
    Dim cage = _dal.StockLocation_AddStockCage.Execute(Nothing, 2, 1)
    Assert.True(cage.Success, cage.ExtendedErrorMessage)
    ' Named arguments leave every other check-in parameter at its default. The serial, contract,
    ' photo flag, type and model come straight from the caller, and the asset always goes into
    ' layer "1".
    Dim line = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=salesOrderID, AssetSerialNo:=serialNo, ServiceContractID:=serviceContractID,
                                                   StockCageStockLocationName:="C" & cage.ReturnValue, StockLayerStockLocationName:="1",
                                                   IsCheckInPhotoReq:=isCheckInPhotoReq, AssetTypeID:=assetTypeID, AssetModelID:=assetModelID)
    Assert.True(line.Success, line.ExtendedErrorMessage)
    ' Success of the totals run is asserted like the check-in's, so a failing totals run stops the
    ' test here instead of surfacing later as a wrong value in some unrelated read.
    Dim totals = _dal.SalesOrder_CalcTotals.Execute(salesOrderID, Nothing, Nothing, Nothing, False, Nothing)
    Assert.True(totals.Success, totals.ExtendedErrorMessage)
    ' .Value is read on both nullable IDs only after Success was asserted. A failed call therefore
    ' ends the test with its own error message rather than an exception about an empty nullable.
    Return (cage.ReturnValue.Value, line.ReturnValue.Value)
  End Function

  ''' <summary>
  ''' Finds one layer row of a cage by name from the cage's layer list. The name goes between single
  ''' quotes in a DataTable filter. Single throws when no layer or more than one carries that name,
  ''' so a wrong cage or name fails at once.
  ''' </summary>
  Private Function Layer(cageID As Integer, name As String) As DataRow
    Dim layers = _dal.StockLocation_StockLayerList.Get(False, cageID)
    Assert.True(layers.Success, layers.ExtendedErrorMessage)
    Return layers.Data.Select($"STOCKLOCATIONNAME = '{name}'").Single()
  End Function

  <Fact>
  Public Sub DeliveredOrderHasItsPalletsAndANewSerialOnItIsAnAdditionalAssetReadyForCheckIn()
    Dim order = _dal.SalesOrder.Save(Nothing, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' With 2 as the last delivery argument, the order's delivery pallet list then holds exactly 2
    ' rows.
    Assert.True(_dal.SalesOrder_Delivery.Execute(order.ReturnValue, 100, 7, 2).Success)
    Assert.Equal(2, _dal.StockLocation_DeliveryPalletList.Get(order.ReturnValue, Nothing, Nothing, Nothing).Data.Rows.Count)

    ' "AF-NEW" has no line on the order, so its match type comes back as AdditionalAsset. Single
    ' also asserts that the look-up returns exactly one row.
    Dim match = _dal.SalesOrderLine_AssetMatchTypeID.Get("AF-NEW", Nothing, Nothing, Nothing, order.ReturnValue, Nothing, Nothing)
    Assert.Equal(CInt(AssetMatchType.AdditionalAsset), match.Data.Rows.Cast(Of DataRow).Single().Field(Of Integer)(Silos.SalesOrderLine_AssetMatchTypeID.Fields.ASSETMATCHTYPEID))
    ' The contract look-up for the same serial on the same order gives one row, and its completion
    ' flag is already set even though no contract was passed.
    Dim contract = _dal.SalesOrderLine_ServiceContractID.Get(Nothing, "AF-NEW", 1, Nothing, Nothing, Nothing, order.ReturnValue, 2, Nothing, Nothing)
    Assert.True(contract.Data.Rows.Cast(Of DataRow).Single().Field(Of Boolean)(Silos.SalesOrderLine_ServiceContractID.Fields.ISSERVICECONTRACTLOOKUPCOMPLETE))
  End Sub

  ''' <summary>Asset Check In starts an expected line's asset from the type the line expects.</summary>
  <Fact>
  Public Sub ExpectedLineGivesCheckInItsAssetType()
    Dim order = _dal.SalesOrder.Save(Nothing, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The 8 given when the expected line is saved is the value the match row must return as
    ' COMPOSITEASSETTYPEID.
    Assert.True(_dal.SalesOrderLine.Save("AF-EXP", order.ReturnValue, Nothing, Nothing, 8, Nothing, Nothing, Nothing, Nothing, Nothing).Success)
    Dim match = _dal.SalesOrderLine_AssetMatchTypeID.Get("AF-EXP", Nothing, Nothing, Nothing, order.ReturnValue, Nothing, Nothing).Data.Rows.Cast(Of DataRow).Single()
    ' Assert.Equal compares the two arrays element by element. The match type must therefore be
    ' ExpectedAsset and the composite type must be 8, in that order.
    Assert.Equal({CInt(AssetMatchType.ExpectedAsset), 8}, {match.Field(Of Integer)(Silos.SalesOrderLine_AssetMatchTypeID.Fields.ASSETMATCHTYPEID),
                                                         match.Field(Of Integer)(Silos.SalesOrderLine_AssetMatchTypeID.Fields.COMPOSITEASSETTYPEID)})
  End Sub

  ''' <summary>Order Details' check-in button: a new order offers Complete Check In, which marks the expected lines not
  ''' checked in Missing, as its question says; Undo Check In gives them back as delivered, and the order back to
  ''' Delivered, where its check-in can be completed again. The checked-in refresh job changes neither.</summary>
  <Fact>
  Public Sub CompletedCheckInMarksTheLinesNotCheckedInMissingAndUndoGivesThemBack()
    Dim order = _dal.SalesOrder.Save(Nothing, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Each call reads the order again through SalesOrder.Get. The flag it returns reflects the
    ' latest step, not the state when the lambda was built.
    Dim orderFlag = Function(field As String) _dal.SalesOrder.Get(order.ReturnValue).GetSingleValue(Of Boolean)(field)
    ' A new order starts out not checked in, which is also the state the end of the test must
    ' return to.
    Assert.True(orderFlag(Silos.SalesOrder.Fields.ISNOTCHECKEDIN))
    ' The line IDs keep the serials' order: lines(0) belongs to "AF-CI-IN" and lines(1) to
    ' "AF-CI-OUT". Each check-in below passes the matching ID.
    Dim lines = {"AF-CI-IN", "AF-CI-OUT"}.Select(Function(serial) _dal.SalesOrderLine.Save(serial, order.ReturnValue, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).ReturnValue).ToArray()
    Assert.True(_dal.SalesOrder_Delivery.Execute(order.ReturnValue, 100, 7, 1).Success)
    Dim cage = "C" & _dal.StockLocation_AddStockCage.Execute(Nothing, 2, 1).ReturnValue
    ' Passing the expected line's ID along with the serial ties the check-in to that line. Both
    ' check-ins go to layer "1" of the one cage made above.
    Dim checkInLine = Sub(serial As String, lineID As Integer?) Assert.True(_dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.ReturnValue, AssetSerialNo:=serial, SalesOrderLineID:=lineID,
                                                                            StockCageStockLocationName:=cage, StockLayerStockLocationName:="1").Success)
    ' Only "AF-CI-IN" is checked in before completion. That leaves "AF-CI-OUT" as the one expected
    ' line that completion has to mark.
    checkInLine("AF-CI-IN", lines(0))
    ' Reads the "AF-CI-OUT" row afresh from the order's line list and returns its asset status and
    ' match type as a pair. These are the two values that completion and undo change.
    Dim notCheckedIn = Function()
                         Dim row = _dal.SalesOrderLine_List.Get(order.ReturnValue, Nothing, Nothing, Nothing, Nothing).Data.Select("ASSETSERIALNO = 'AF-CI-OUT'").Single()
                         Return {row.Field(Of String)(Silos.SalesOrderLine_List.Fields.ASSETSTATUSNAME), row.Field(Of String)(Silos.SalesOrderLine_List.Fields.ASSETMATCHTYPENAME)}
                       End Function

    ' False as the second argument runs the completion. The same Silo with True, further down,
    ' undoes it.
    Dim complete = _dal.SalesOrder_CheckIn.Execute(order.ReturnValue, False)
    Assert.True(complete.Success, complete.ExtendedErrorMessage)
    Assert.Equal({"Missing", "Missing"}, notCheckedIn())
    ' The refresh job runs between completion and the flag check. The checked-in flag still being
    ' set afterwards shows the job does not reverse a completed check-in.
    Assert.True(_dal.SalesOrderLine_CheckedInRefresh.Execute().Success)
    Assert.True(orderFlag(Silos.SalesOrder.Fields.ISCHECKEDIN))

    ' Undo puts the line back to "Order Delivered" with match type "Expected Asset", and the order
    ' back to status "Delivered".
    Assert.True(_dal.SalesOrder_CheckIn.Execute(order.ReturnValue, True).Success)
    Assert.Equal({"Order Delivered", "Expected Asset"}, notCheckedIn())
    Assert.Equal("Delivered", _dal.SalesOrder.Get(order.ReturnValue).GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALESORDERSTATUSNAME))
    ' After the undo, the remaining expected line can still be checked in. Even with both lines in
    ' and the refresh job run again, the order reads not checked in, so the refresh job alone does
    ' not set the checked-in flag.
    checkInLine("AF-CI-OUT", lines(1))
    Assert.True(_dal.SalesOrderLine_CheckedInRefresh.Execute().Success)
    Assert.True(orderFlag(Silos.SalesOrder.Fields.ISNOTCHECKEDIN))
  End Sub

  <Fact>
  Public Sub CheckedInAssetStandsInItsLayerAndTheLayerCompletesOnlyWithAssets()
    Dim placed = CheckIn("AF-LAYER")
    ' The asset count of layer "1" is 1 straight after check-in, because the helper always puts
    ' the asset there.
    Assert.Equal(1, Layer(placed.CageID, "1").Field(Of Integer)(Silos.StockLocation_StockLayerList.Fields.ASSETCOUNT))

    ' Layer "2" of the same cage holds nothing, so completing it is refused. The error type is
    ' SQLValidation and the message contains "is empty", a rule kept by the database rather than a
    ' connection or code failure.
    Dim empty = _dal.StockLocation_CompleteStockLayer.Execute(False, "C" & placed.CageID, "2")
    Assert.False(empty.Success)
    Assert.Equal(ErrorType.SQLValidation, empty.ErrorTypeID)
    Assert.Contains("is empty", empty.ErrorMessage)

    ' Both completions pass False as the first argument. The completion flag is then read back
    ' through Layer from the layer row itself.
    Dim complete = _dal.StockLocation_CompleteStockLayer.Execute(False, "C" & placed.CageID, "1")
    Assert.True(complete.Success, complete.ExtendedErrorMessage)
    Assert.True(Layer(placed.CageID, "1").Field(Of Boolean)(Silos.StockLocation_StockLayerList.Fields.ISSTOCKLAYERCOMPLETE))
  End Sub

  <Fact>
  Public Sub StorageOfACageStartsAndEndsForTheAssetsInIt()
    Dim placed = CheckIn("AF-STORAGE")
    ' Storage is started by cage name and returns 1, the number of assets the cage holds here.
    Dim started = _dal.AssetStorage_Add.Execute(Nothing, Nothing, "C" & placed.CageID, 1)
    Assert.True(started.Success, started.ExtendedErrorMessage)
    Assert.Equal(1, started.ReturnValue)

    ' Ending storage returns 1 the first time. A second call for the same cage returns 0, so a
    ' storage already ended is not ended again.
    Dim ended = _dal.AssetStorage_End.Execute(Nothing, Nothing, "C" & placed.CageID, 1)
    Assert.Equal(1, ended.ReturnValue)
    Assert.Equal(0, _dal.AssetStorage_End.Execute(Nothing, Nothing, "C" & placed.CageID, 1).ReturnValue) ' ended already
    ' Exactly one storage row exists for the order line, and its end date must equal Date.Today.
    ' That comparison needs the database and the test machine to agree on the day.
    Dim storage = _dal.AssetStorage.Get(placed.LineID).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal(Date.Today, storage.Field(Of Date)(Silos.AssetStorage.Fields.ENDDATE))
    Assert.NotEmpty(storage.Field(Of String)(Silos.AssetStorage.Fields.ADDEDTEXT)) ' Asset Details' storage grid
    Assert.NotEmpty(storage.Field(Of String)(Silos.AssetStorage.Fields.LASTUPDATEDTEXT))
  End Sub

  <Fact>
  Public Sub ProcessingStepsComeFromTheServiceContractAndASavedStepIsProcessed()
    ' The contract is given a single service item, "Visual", so an asset checked in on it has
    ' exactly one processing step.
    Dim contract = _dal.ServiceContract.Save(Nothing, Nothing, True, Nothing, Nothing, "AF contract", Nothing, False, Nothing, True)
    Assert.True(contract.Success, contract.ExtendedErrorMessage)
    Dim item = _dal.ServiceItem.Save(contract.ReturnValue, Nothing, "Visual", 1, False, False, False, Nothing, Nothing, True, Nothing)
    Assert.True(item.Success, item.ExtendedErrorMessage)
    ' CheckIn passes the contract's ID as serviceContractID. The steps are listed only after the
    ' line's step totals have been worked out.
    Dim placed = CheckIn("AF-PROCESS", contract.ReturnValue)

    ' False is passed as the first argument each time the step totals run. The run before the
    ' listing makes the list reflect the contract's items.
    Assert.True(_dal.SalesOrderLine_AssetServiceItemCalcTotals.Execute(False, placed.LineID, Nothing).Success)
    Dim steps = _dal.AssetServiceItem_List.Get(Nothing, placed.LineID)
    ' The step type filter of 2 returns no rows while the unfiltered list has one. This shows the
    ' filter narrows the list rather than being ignored.
    Assert.Empty(_dal.AssetServiceItem_List.Get(2, placed.LineID).Data.Rows) ' Asset Processing's step type filter
    ' Single asserts one step for the contract's one service item. That step's ID is used for the
    ' editor read and for the save.
    Dim stepID = steps.Data.Rows.Cast(Of DataRow).Single().Field(Of Integer)(Silos.AssetServiceItem_List.Fields.ASSETSERVICEITEMID)
    ' The step's editor reads its asset from the step (AssetServiceItem.Editor's DataBinder).
    Dim editor = _dal.AssetServiceItem.Get(stepID)
    Assert.True(editor.Success, editor.ExtendedErrorMessage)
    Assert.Equal("AF-PROCESS", editor.GetSingleValue(Of String)(Silos.AssetServiceItem.Fields.ASSETSERIALNO, True))
    ' Only the notes, "no marks", are given. Once the totals run again, the step's status name
    ' reads "Pass".
    Dim saved = _dal.AssetServiceItem.Save(stepID, "no marks", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Assert.True(saved.Success, saved.ExtendedErrorMessage)

    Assert.True(_dal.SalesOrderLine_AssetServiceItemCalcTotals.Execute(False, placed.LineID, Nothing).Success)
    Dim processed = _dal.AssetServiceItem_List.Get(Nothing, placed.LineID).Data.Rows(0)
    Assert.Equal("Pass", processed.Field(Of String)(Silos.AssetServiceItem_List.Fields.ASSETSERVICEITEMSTATUSNAME))

    ' a processed asset destroyed stays Destroyed when its totals are worked out again (the Destruction breakdown reads it)
    Assert.True(_dal.SalesOrderLine_ApproveAllForDestruction.Execute(SalesOrderLineID:=placed.LineID).Success)
    ' DestroyAll takes today's date and the cage name. Because approval was given just above, the
    ' asset checked in here is destroyed before the step totals run once more.
    Assert.True(_dal.SalesOrderLine_DestroyAll.Execute(Date.Today, "C" & placed.CageID).Success)
    Assert.True(_dal.SalesOrderLine_AssetServiceItemCalcTotals.Execute(False, placed.LineID, Nothing).Success)
    ' The asset's status is read straight from the Asset table through the order line's AssetID
    ' with raw SQL, so it is unaffected by what any Silo reports.
    Assert.Equal(6, Scalar(_db, "SELECT a.AssetStatusID FROM dbo.Asset a JOIN dbo.SalesOrderLine l ON l.AssetID = a.AssetID WHERE l.SalesOrderLineID = @p0", placed.LineID))
  End Sub

  ''' <summary>An asset checked in without a service contract is counted on Service Contract Req until it is given one.</summary>
  <Fact>
  Public Sub AssetWithoutAContractIsOnServiceContractReqUntilGivenOne()
    Dim order = NewOrder(_db, "AF contract req")
    ' Neither a cage nor a contract is given, only asset type 1 and a serial carrying the order
    ' ID, so the asset is left waiting for a contract.
    Dim line = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, AssetSerialNo:="AF-SCR-" & order.SalesOrderID, AssetTypeID:=1)
    Assert.True(line.Success, line.ExtendedErrorMessage)
    ' The summary is filtered to the order's client. Single therefore holds even with other
    ' clients' assets waiting in the database, and the count of 1 is this one asset.
    Dim waiting = _dal.SalesOrderLine_IsCheckedInServiceContractReqSummary.Get(ConsignmentClientID:=order.ClientID).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal(1, waiting.Field(Of Integer)(Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.Fields.ASSETCOUNT))

    ' The contract is saved for the same client before the line is given it through the
    ' ServiceContractID Silo.
    Dim contract = _dal.ServiceContract.Save(1, order.ClientID, True, Nothing, Nothing, "AF req contract", 1, False, Nothing, True)
    Assert.True(_dal.SalesOrderLine_ServiceContractID.Execute(ServiceContractID:=contract.ReturnValue, SalesOrderLineID:=line.ReturnValue).Success)
    ' The summary is read again with the same arguments as before, so the cache is expired first.
    _dal.ExpireAllCache()
    ' Once the contract is assigned, the client has no summary row at all, not a row with a count
    ' of 0. The line's asset status becomes "Checked In".
    Assert.Equal(0, _dal.SalesOrderLine_IsCheckedInServiceContractReqSummary.Get(ConsignmentClientID:=order.ClientID).Data.Rows.Count)
    Assert.Equal("Checked In", _dal.SalesOrderLine.Get(line.ReturnValue).GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.ASSETSTATUSNAME, True))
  End Sub

  <Fact>
  Public Sub MovedCageStandsInItsHandlingUnitAndAnUnknownPlaceIsRefused()
    Dim placed = CheckIn("AF-MOVE")
    ' The handling unit's returned ID is later used as "H" followed by that ID, the name the
    ' cage's move takes.
    Dim unit = _dal.StockLocation_BatchAddHandlingUnit.Execute(Nothing, 1, False, 1, Nothing)
    Assert.True(unit.Success, unit.ExtendedErrorMessage)

    ' A parent name that matches no stock location is refused with a validation error. Only then
    ' is the cage moved to the real unit.
    Dim unknown = _dal.StockLocation_StockCageParentStockLocationID.Execute("NO-SUCH-PLACE", placed.CageID)
    Assert.Equal(ErrorType.SQLValidation, unknown.ErrorTypeID)
    Dim moved = _dal.StockLocation_StockCageParentStockLocationID.Execute("H" & unit.ReturnValue, placed.CageID)
    Assert.True(moved.Success, moved.ExtendedErrorMessage)

    ' The cage is read back by its own ID. The parent name in the simple list must be the unit's
    ' "H" name.
    Dim cage = _dal.StockLocation_SimpleList.Get(placed.CageID, False, Nothing)
    Assert.Equal("H" & unit.ReturnValue, cage.Data.Rows(0).Field(Of String)(Silos.StockLocation_SimpleList.Fields.PARENTSTOCKLOCATIONNAME))
  End Sub

  <Fact>
  Public Sub CompletedTransferListTakesItsReceivedCageToTheOtherWarehouse()
    Dim placed = CheckIn("AF-TRANSFER")
    ' The list is saved with 1 and 2 as its second and third arguments. After completion, the
    ' cage's LOCATIONID reads 2, the second of the two.
    Dim list = _dal.PickList.Save(Nothing, 1, 2, Nothing, Nothing, Nothing, Nothing)
    Assert.True(list.Success, list.ExtendedErrorMessage)
    Assert.False(_dal.PickList_Confirm.Execute(list.ReturnValue, False).Success) ' nothing on it yet
    ' The cage goes on the list by name. The list is confirmed, and the cage is then received by
    ' the same name against the list's ID before the list can be completed.
    Assert.True(_dal.PickListItem.Save(list.ReturnValue, Nothing, "C" & placed.CageID).Success)
    Assert.True(_dal.PickList_Confirm.Execute(list.ReturnValue, False).Success)
    Assert.True(_dal.PickListItem_Received.Execute("C" & placed.CageID, Nothing, False, list.ReturnValue).Success)

    Dim complete = _dal.PickList_Complete.Execute(list.ReturnValue, False)
    Assert.True(complete.Success, complete.ExtendedErrorMessage)
    Assert.Equal("Complete", _dal.PickList.Get(list.ReturnValue).Data.Rows(0).Field(Of String)(Silos.PickList.Fields.PICKLISTSTATUSNAME))
    Assert.Equal(2, _dal.StockLocation_SimpleList.Get(placed.CageID, False, Nothing).Data.Rows(0).Field(Of Integer)(Silos.StockLocation_SimpleList.Fields.LOCATIONID))
  End Sub

  <Fact>
  Public Sub StocktakeOfTheCageFindsTheAssetAndCompletesOnceTheCageIs()
    Dim placed = CheckIn("AF-STOCKTAKE")
    Dim stocktake = _dal.StockTake.Save(1, Nothing, Nothing, Nothing)
    Assert.True(stocktake.Success, stocktake.ExtendedErrorMessage)
    ' The returned ID is the stocktake's own cage entry, not the cage's stock location ID. The
    ' search, the scanned asset and the cage completion all take this entry ID.
    Dim cage = _dal.StocktakeStockLocation_StockCage.Save(stocktake.ReturnValue, Nothing, "C" & placed.CageID)
    Assert.True(cage.Success, cage.ExtendedErrorMessage)
    ' the asset audit sheet (its bulk copy) names the asset: Add Stocktake Asset's search says it is found in the audit
    Scalar(_db, "INSERT INTO dbo.StocktakeAssetAuditImport (""StocktakeID"", ""AssetSerialNo"", ""RowNo"") VALUES (@p0, 'AF-STOCKTAKE', 1)", stocktake.ReturnValue)
    ' The imported rows are validated before the commit moves them into the stocktake's asset
    ' audit. The search afterwards reads its all-found flag from the committed audit.
    Assert.True(_dal.StocktakeAssetAuditImport_Validate.Execute(stocktake.ReturnValue).Success)
    Assert.True(_dal.StocktakeAssetAudit_Commit.Execute(stocktake.ReturnValue).Success)
    Assert.True(_dal.Asset_StockTakeSearch.Get(cage.ReturnValue, "AF-STOCKTAKE").Data.Rows(0).Field(Of Boolean)(Silos.Asset_StockTakeSearch.Fields.ISALLFOUNDINASSETAUDIT))
    ' The asset is recorded as scanned into the stocktake's cage entry by serial alone, with every
    ' other argument left empty.
    Dim scanned = _dal.StocktakeAsset.Save(Nothing, Nothing, "AF-STOCKTAKE", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, cage.ReturnValue, Nothing, Nothing, Nothing, Nothing, Nothing)
    Assert.True(scanned.Success, scanned.ExtendedErrorMessage)

    Assert.Equal(ErrorType.SQLValidation, _dal.Stocktake_Complete.Execute(stocktake.ReturnValue).ErrorTypeID) ' its cage is still open
    ' Completing the cage entry first is the order the stocktake's own completion requires. After
    ' it, the stocktake completes.
    Assert.True(_dal.StocktakeStockLocation_Complete.Execute(cage.ReturnValue, Nothing).Success)
    Assert.True(_dal.Stocktake_Complete.Execute(stocktake.ReturnValue).Success)

    Dim row = _dal.StockTake.Get(stocktake.ReturnValue).Data.Rows(0)
    Assert.True(row.Field(Of Boolean)(Silos.StockTake.Fields.ISCOMPLETE))
    ' The total of 1 is the one asset scanned into the one cage entry.
    Assert.Equal(1, row.Field(Of Integer)(Silos.StockTake.Fields.TOTALSTOCKTAKEASSETCOUNT))
  End Sub

  ' What check-in and processing leave on the asset for Asset Details, Asset Query, Asset Overview and the photo and
  ' pre-check-in lists.

  <Fact>
  Public Sub CheckInRefusesAStockCageThatDoesNotExist()
    ' "C999999" is used as a cage name that no cage here has. The check-in names it together with
    ' layer "1".
    Dim refused = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=NewOrder(_db, "AF no cage").SalesOrderID, AssetSerialNo:="AF-NOCAGE",
                                                      StockCageStockLocationName:="C999999", StockLayerStockLocationName:="1")
    Assert.Equal(ErrorType.SQLValidation, refused.ErrorTypeID)
    Assert.Contains("'C999999' does not exist", refused.ErrorMessage)
    ' A refused check-in leaves no asset with the serial behind, so the simple search finds 0
    ' rows.
    Assert.Equal(0, _dal.Asset_SimpleSearch.Get("AF-NOCAGE").Data.Rows.Count)
  End Sub

  ''' <summary>Asset Details shows the asset in stock with its order no, arrival date and owner (the order's client), its
  ''' audit trail starts with the check-in, and Asset Details and Asset Query move it (not on the conveyor).</summary>
  <Fact>
  Public Sub CheckedInAssetHasItsOrderOwnerAndStockOnAssetDetailsAndQuery()
    Dim order = NewOrder(_db, "AF details")
    ' The delivery time is set with the database's own local timestamp. That is what lets the
    ' composite delivery date compare equal to Date.Today.
    Scalar(_db, "UPDATE dbo.SalesOrder SET ActualDeliveryDateTime = localtimestamp WHERE SalesOrderID = @p0", order.SalesOrderID)
    CheckIn("AF-DETAILS", salesOrderID:=order.SalesOrderID)
    ' The asset's ID is taken from the first row of the simple search by serial. The editor, audit
    ' trail, query and search reads below all take that ID.
    Dim assetID = _dal.Asset_SimpleSearch.Get("AF-DETAILS").Data.Rows(0).Field(Of Integer)(Silos.Asset_SimpleSearch.Fields.ASSETID)

    Dim details = _dal.Asset_Editor.Get(assetID).Data.Rows(0)
    Assert.True(details.Field(Of Boolean)(Silos.Asset_Editor.Fields.ISALLINSTOCK))
    Assert.True(details.Field(Of Boolean)(Silos.Asset_Editor.Fields.ISNOTCONVEYOR))
    Assert.Equal(order.ClientID, details.Field(Of Integer?)(Silos.Asset_Editor.Fields.SALESORDERNO)) ' NewOrder numbers the order by its client
    Assert.Equal(Date.Today, details.Field(Of Date)(Silos.Asset_Editor.Fields.COMPOSITEDELIVERYDATE))
    Assert.Equal("AF details", details.Field(Of String)(Silos.Asset_Editor.Fields.OWNERCLIENTNAME))
    ' Row 0 of the asset's audit trail is the check-in, whose audit name starts with "Checked In".
    Assert.StartsWith("Checked In", _dal.SalesOrderLine_AuditTrail.Get(Nothing, assetID).Data.Rows(0).Field(Of String)(Silos.SalesOrderLine_AuditTrail.Fields.AUDITNAME))
    Assert.True(_dal.Asset_Query.Get(assetID).Data.Rows(0).Field(Of Boolean)(Silos.Asset_Query.Fields.ISNOTCONVEYOR))
    ' its title (full name), and Asset Query's >> search finds it by its serial alone
    Assert.Equal("AF-DETAILS", details.Field(Of String)(Silos.Asset_Editor.Fields.ASSETFULLNAME))
    ' "F-DETAIL" is "AF-DETAILS" with one character cut from each end, so the search must match
    ' part of a serial. Single also requires that no other asset matches.
    Dim found = _dal.Asset_Search.Get("F-DETAIL").Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(assetID, found.Field(Of Integer)(Silos.Asset_Search.Fields.ASSETID))
  End Sub

  ''' <summary>Asset Check In's list: the lines checked in on its delivery pallet, only the last 10, only mine.</summary>
  <Fact>
  Public Sub CheckInListShowsItsPalletsLinesTheLastTenAndMine()
    Dim order = _dal.SalesOrder.Save(Nothing, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Assert.True(_dal.SalesOrder_Delivery.Execute(order.ReturnValue, 100, 7, 2).Success)
    Dim pallets = _dal.StockLocation_DeliveryPalletList.Get(order.ReturnValue, Nothing, Nothing, Nothing).Data.Rows.Cast(Of DataRow)().ToList()
    ' There is one cage, and every one of the 11 check-ins below names the first pallet. The
    ' second pallet therefore gets none.
    Dim cage = _dal.StockLocation_AddStockCage.Execute(Nothing, 1, 1)
    ' Serials carry the order ID and a running number from 1 to 11. The loop checks them in in
    ' that order, so serial(1) is the oldest.
    Dim serial = Function(i As Integer) $"AF-CIL-{order.ReturnValue}-{i}"
    For i = 1 To 11
      Dim line = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.ReturnValue, AssetSerialNo:=serial(i), StockCageStockLocationName:="C" & cage.ReturnValue,
                                                     DeliveryPalletStockLocationID:=pallets(0).Field(Of Integer)(Silos.StockLocation_DeliveryPalletList.Fields.STOCKLOCATIONID),
                                                     StockLayerStockLocationName:="1")
      Assert.True(line.Success, line.ExtendedErrorMessage)
    Next
    ' Returns the serials on the checked-in list for a mine flag, a recent flag and a pallet. The
    ' pallet is passed by its stock location name.
    Dim listed = Function(mine As Boolean, recent As Boolean, pallet As DataRow) _dal.SalesOrderLine_CheckedInList _
        .Get(mine, recent, pallet.Field(Of String)(Silos.StockLocation_DeliveryPalletList.Fields.STOCKLOCATIONNAME)).Data.Rows.Cast(Of DataRow)() _
        .Select(Function(r) r.Field(Of String)(Silos.SalesOrderLine_CheckedInList.Fields.ASSETSERIALNO)).ToList()
    Assert.Equal(11, listed(False, False, pallets(0)).Count)
    Assert.Empty(listed(False, False, pallets(1)))
    ' The recent list holds 10 of the 11 lines. The one left out is serial(1), the first checked
    ' in.
    Dim lastTen = listed(False, True, pallets(0))
    Assert.Equal(10, lastTen.Count)
    Assert.DoesNotContain(serial(1), lastTen)

    Scalar(_db, "UPDATE dbo.SalesOrderLine SET ProcessedByUID = NULL WHERE AssetSerialNo = @p0", serial(11)) ' checked in by another user
    ' The raw update changed the line behind the data layer, so the cache is expired before the
    ' list is read again.
    _dal.ExpireAllCache()
    Dim mineOnly = listed(True, False, pallets(0))
    ' Of the 11 lines, 10 keep ProcessedByUID. The mine list therefore counts 10 and leaves out
    ' serial(11).
    Assert.Equal(10, mineOnly.Count)
    Assert.DoesNotContain(serial(11), mineOnly)
  End Sub

  ''' <summary>Assets list: Stock Item Ref is the cage ("C12"), narrowed by its Layer; the delivery dates narrow by the order's arrival,
  ''' the status filter by the asset's status.</summary>
  <Fact>
  Public Sub AssetsListFindsTheCageRefAndLayerAndTheDeliveryDates()
    Dim order = NewOrder(_db, "AF asset list")
    ' With the delivery time set to now, Date.Today works as a from-date that includes the order
    ' and tomorrow as one that excludes it.
    Scalar(_db, "UPDATE dbo.SalesOrder SET ActualDeliveryDateTime = localtimestamp WHERE SalesOrderID = @p0", order.SalesOrderID)
    Dim placed = CheckIn("AF-LIST-" & order.SalesOrderID, salesOrderID:=order.SalesOrderID)
    ' Lists the client's asset serials by cage name, layer number and delivery from-date. Each
    ' Nothing leaves that filter off, and the client filter keeps other tests' assets out.
    Dim serials = Function(cage As String, layer As Integer?, fromDate As Date?) _dal.Asset_List _
        .Get(ConsignmentClientID:=order.ClientID, InStockStockLocationName:=cage, InStockStockLocationNo:=layer, DeliveryFromDate:=fromDate).Data.Rows _
        .Cast(Of DataRow)().Select(Function(r) r.Field(Of String)(Silos.Asset_List.Fields.ASSETSERIALNO)).ToList()
    ' The cage alone finds the one asset. Cage with layer 1 and today's from-date still finds it.
    ' Layer 2 finds nothing, since the helper placed the asset in layer 1.
    Assert.Equal({"AF-LIST-" & order.SalesOrderID}, serials("C" & placed.CageID, Nothing, Nothing))
    Assert.Single(serials("C" & placed.CageID, 1, Date.Today))
    Assert.Empty(serials("C" & placed.CageID, 2, Nothing))
    Assert.Empty(serials(Nothing, Nothing, Date.Today.AddDays(1)))
    ' its Asset Status filter (no contract: Checked In Service Contract Req)
    Assert.Single(_dal.Asset_List.Get(ConsignmentClientID:=order.ClientID, FilterAssetStatusID:=26).Data.Rows)
    Assert.Empty(_dal.Asset_List.Get(ConsignmentClientID:=order.ClientID, FilterAssetStatusID:=9).Data.Rows)
  End Sub

  ''' <summary>Undo Destruction of a processed asset: the asset and its line are both Processing Complete again.</summary>
  <Fact>
  Public Sub UndoneDestructionApprovalOfAProcessedAssetLeavesLineAndAssetProcessingComplete()
    ' Six characters of a new GUID end the contract name. Repeated runs therefore make distinct
    ' contracts, and the serial carries the contract's ID.
    Dim contract = _dal.ServiceContract.Save(Nothing, Nothing, True, Nothing, Nothing, "AF undo " & Guid.NewGuid().ToString("N").Substring(0, 6), Nothing, False, Nothing, True)
    Assert.True(_dal.ServiceItem.Save(contract.ReturnValue, Nothing, "Visual", 1, False, False, False, Nothing, Nothing, True, Nothing).Success)
    Dim placed = CheckIn("AF-UNDO-" & contract.ReturnValue, contract.ReturnValue)
    ' The first listed step is taken without asserting a count; the contract was given one service
    ' item.
    Dim stepID = _dal.AssetServiceItem_List.Get(Nothing, placed.LineID).Data.Rows(0).Field(Of Integer)(Silos.AssetServiceItem_List.Fields.ASSETSERVICEITEMID)
    Assert.True(_dal.AssetServiceItem.Save(stepID, "fine", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).Success)
    ' The line's totals are worked out after the step is saved and before approval. The line
    ' therefore starts from a processed state when the undo is tried.
    Assert.True(_dal.SalesOrderLine_CalcTotals.Execute(placed.LineID, False, Nothing, Nothing, False, Nothing).Success)
    Assert.True(_dal.SalesOrderLine_ApproveAllForDestruction.Execute(SalesOrderLineID:=placed.LineID).Success)

    ' as Asset Details' Undo Destruction: the undo, then the line's totals
    Dim undone = _dal.SalesOrderLine_UndoDestructionApproval.Execute(placed.LineID)
    Assert.True(undone.Success, undone.ExtendedErrorMessage)
    Assert.True(_dal.SalesOrderLine_CalcTotals.Execute(placed.LineID, False, Nothing, Nothing, False, Nothing).Success)
    ' The cache is expired after the totals, so the line read that follows reflects the undo and
    ' recalculation.
    _dal.ExpireAllCache()
    Assert.Equal("Processing Complete", _dal.SalesOrderLine.Get(placed.LineID).GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.ASSETSTATUSNAME, True))
    ' The asset's status ID is read by raw SQL through the line's AssetID and must be 15,
    ' alongside the line's "Processing Complete".
    Assert.Equal(15, Scalar(_db, "SELECT a.AssetStatusID FROM dbo.Asset a JOIN dbo.SalesOrderLine l ON l.AssetID = a.AssetID WHERE l.SalesOrderLineID = @p0", placed.LineID))
  End Sub

  <Fact>
  Public Sub AssetOverviewListsOnlyTheCageAndLayerAsked()
    Dim placed = CheckIn("AF-OVERVIEW")
    ' Lists the overview's serials for this cage and the given layer, both passed as names.
    Dim serials = Function(layer As String) _dal.Asset_OverviewList.Get(Nothing, Nothing, "C" & placed.CageID, layer).Data.Rows.Cast(Of DataRow)() _
                                            .Select(Function(r) r.Field(Of String)(Silos.Asset_OverviewList.Fields.ASSETSERIALNO)).ToList()
    ' Layer "1" holds exactly this asset, while layer "2" of the same cage gives an empty list.
    Assert.Equal({"AF-OVERVIEW"}, serials("1"))
    Assert.Empty(serials("2"))
  End Sub

  ''' <summary>A result code the step links with a Critical failure type (Service Contract Details: the step's Add Failure
  ''' Category) is a critical fail on that step alone; it gives the asset its critical failure category, and its audit trail the
  ''' step with its notes.</summary>
  <Fact>
  Public Sub CriticalFailGivesTheAssetItsCriticalFailureCategory()
    ' One tag names the two contracts, the failure category, its code ("F" plus the tag) and the
    ' serial, so none of them clash with rows from earlier runs.
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim contract = _dal.ServiceContract.Save(Nothing, Nothing, True, Nothing, Nothing, "AF crit " & tag, Nothing, False, Nothing, True)
    Dim stepItem = _dal.ServiceItem.Save(contract.ReturnValue, Nothing, "Power", 2, False, False, False, Nothing, Nothing, True, Nothing)
    ' A second contract with its own "Power" step serves as the contrast. The category is linked
    ' to stepItem only.
    Dim otherItem = _dal.ServiceItem.Save(_dal.ServiceContract.Save(Nothing, Nothing, True, Nothing, Nothing, "AF crit other " & tag, Nothing, False, Nothing, True).ReturnValue,
                                          Nothing, "Power", 2, False, False, False, Nothing, Nothing, True, Nothing)
    Dim category = _dal.FailureCategory.Save(Nothing, Nothing, "Dead " & tag, "F" & tag, True, 2, False, False, False)
    ' The link ties the category to stepItem's ID as FailureType.Critical.
    Assert.True(_dal.ServiceItemFailureCategory.Save(category.ReturnValue, FailureType.Critical, False, False, Nothing, stepItem.ReturnValue, Nothing, True, True).Success)
    ' Looks the category's code up for one service item and reads ISCRITICAL from the first row.
    ' The same code must give True for the linked step and False for the other.
    Dim isCritical = Function(item As Framework.ProcResult) _dal.FailureCategory_ByServiceItem.Get("F" & tag, item.ReturnValue, Nothing).Data.Rows(0).Field(Of Boolean)(Silos.FailureCategory_ByServiceItem.Fields.ISCRITICAL)
    Assert.True(isCritical(stepItem)) ' the step editor's Process Result
    Assert.False(isCritical(otherItem))
    Dim placed = CheckIn("AF-CRIT-" & tag, contract.ReturnValue)
    Dim stepID = _dal.AssetServiceItem_List.Get(Nothing, placed.LineID).Data.Rows(0).Field(Of Integer)(Silos.AssetServiceItem_List.Fields.ASSETSERVICEITEMID)
    ' The step is saved with notes "dead" and failure code "F" plus the tag. The line's totals
    ' then run before the asset is read.
    Assert.True(_dal.AssetServiceItem.Save(stepID, "dead", Nothing, Nothing, Nothing, Nothing, "F" & tag, Nothing, Nothing, Nothing).Success)
    Assert.True(_dal.SalesOrderLine_CalcTotals.Execute(placed.LineID, False, Nothing, Nothing, False, Nothing).Success)

    Dim assetID = _dal.Asset_SimpleSearch.Get("AF-CRIT-" & tag).Data.Rows(0).Field(Of Integer)(Silos.Asset_SimpleSearch.Fields.ASSETID)
    Assert.Equal("Dead " & tag, _dal.Asset_Editor.Get(assetID).Data.Rows(0).Field(Of String)(Silos.Asset_Editor.Fields.CRITICALFAILURECATEGORYNAME))
    ' Row 1 of the audit trail is the entry after the check-in at row 0, and it must carry notes.
    Assert.True(_dal.SalesOrderLine_AuditTrail.Get(Nothing, assetID).Data.Rows(1).Field(Of Boolean)(Silos.SalesOrderLine_AuditTrail.Fields.HASNOTES))
    ' the Assets list and CSV: the critical step's notes, and who processed the last step when
    Dim listed = _dal.Asset_List.Get(AssetSerialNo:="AF-CRIT-" & tag).Data.Rows(0)
    Assert.Equal("dead", listed.Field(Of String)(Silos.Asset_List.Fields.CRITICALFAILSERVICEITEMSHORTNOTES))
    ' Today's date is written as dd/MM/yyyy and only required to appear inside the last-processed
    ' text. The rest of that text is not fixed.
    Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), listed.Field(Of String)(Silos.Asset_List.Fields.LASTPROCESSEDTEXT))
    Dim exported = _dal.Asset_Export.Get(AssetSerialNo:="AF-CRIT-" & tag).Data.Rows(0)
    Assert.Equal("dead", exported.Field(Of String)(Silos.Asset_Export.Fields.CRITICALFAILSERVICEITEMNOTES))
    ' The export must name some initials for the last processed step, without the test fixing
    ' which.
    Assert.False(String.IsNullOrEmpty(exported.Field(Of String)(Silos.Asset_Export.Fields.LASTPROCESSEDUSERINITIALS)))
  End Sub

  <Fact>
  Public Sub AssetCheckedInWithoutItsRequiredPhotoIsCheckInPhotoReq()
    Dim contract = _dal.ServiceContract.Save(Nothing, Nothing, True, Nothing, Nothing, "AF photo", Nothing, False, Nothing, True)
    ' The owner order comes from NewOrder, so the missing-photo list below has an owner client
    ' name to show.
    Dim placed = CheckIn("AF-PHOTO", contract.ReturnValue, NewOrder(_db, "AF photo owner").SalesOrderID, isCheckInPhotoReq:=True)
    Dim asset = _dal.Asset_SimpleSearch.Get("AF-PHOTO").Data.Rows(0)
    Assert.True(asset.Field(Of Boolean)(Silos.Asset_SimpleSearch.Fields.ISCHECKINPHOTOREQ))
    Dim row = _dal.Asset.Get(asset.Field(Of Integer)(Silos.Asset_SimpleSearch.Fields.ASSETID)).Data.Rows(0)
    Assert.Equal(24, row.Field(Of Integer?)(Silos.Asset.Fields.ASSETSTATUSID)) ' Checked In Photo Req
    Assert.Equal(9, row.Field(Of Integer?)(Silos.Asset.Fields.PROVISIONALSTATUSID)) ' Take Check In Photo: Checked In once taken
    ' Filtered by serial, the missing-photo list holds exactly one row.
    Dim listed = _dal.SalesOrderLine_MissingFileRefID.Get(AssetSerialNo:="AF-PHOTO").Data.Rows.Cast(Of DataRow).Single()
    Assert.NotNull(listed.Field(Of String)(Silos.SalesOrderLine_MissingFileRefID.Fields.OWNERCLIENTNAME))

    ' Taking the photo without one fails, with "Check In Photo" in the user message. The line ID,
    ' the cage name and layer "1" match where the helper placed the asset.
    Dim noPhoto = _dal.SalesOrderLine_CheckInPhoto.Execute(Nothing, placed.LineID, "C" & placed.CageID, "1")
    Assert.False(noPhoto.Success)
    Assert.Contains("Check In Photo", noPhoto.UserErrorMessage)
  End Sub

  ''' <summary>A pre-checked-in item takes its packet's client and return reason; checking it in counts it Checked In on
  ''' Pre Check In Summary, gives the line its return reason and, with Needs Work = Yes, puts it on Needs More Work.</summary>
  <Fact>
  Public Sub PreCheckedInItemReachesCheckInAndNeedsMoreWork()
    Dim order = NewOrder(_db, "AF pre check in")
    ' The first return reason listed is used, whichever it is. The test only compares it with
    ' itself further down.
    Dim reasonID = _dal.ReturnReason.Get(False).Data.Rows(0).Field(Of Integer)(Silos.ReturnReason.Fields.RETURNREASONID)
    Dim packet = _dal.AssetPreCheckIn.Save(Nothing, reasonID, "TRK-AF", order.ClientID)
    Assert.True(_dal.AssetPreCheckInItem.Save(packet.ReturnValue, Nothing, "AF-PRE", 4).Success) ' Needs Work at Check In: Yes
    ' Sums the item counts of today's summary rows with status ID 1, the figure for Checked In. It
    ' is taken before and after the check-in, so rows other tests added today cancel out.
    Dim checkedIn = Function() _dal.AssetPreCheckInItem_SummaryList.Get(Date.Today, Date.Today).Data.Rows.Cast(Of DataRow)() _
                                   .Where(Function(r) r.Field(Of Integer?)(Silos.AssetPreCheckInItem_SummaryList.Fields.ASSETPRECHECKINSTATUSID) = 1) _
                                   .Sum(Function(r) r.Field(Of Integer)(Silos.AssetPreCheckInItem_SummaryList.Fields.ASSETPRECHECKINITEMCOUNT))
    Dim before = checkedIn()
    ' Before any check-in, the search by serial and client finds the item carrying the packet's
    ' return reason.
    Dim found = _dal.AssetPreCheckInItem_Search.Get("AF-PRE", order.ClientID).Data.Rows(0)
    Assert.Equal(reasonID, found.Field(Of Integer?)(Silos.AssetPreCheckInItem_Search.Fields.RETURNREASONID))

    ' Only the order and the serial are passed; no cage or layer is named.
    Assert.True(_dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, AssetSerialNo:="AF-PRE").Success)
    _dal.ExpireAllCache()
    ' After the cache is expired, the summary grows by exactly 1.
    Assert.Equal(before + 1, checkedIn())
    ' The Needs More Work list for the client holds a single line with the same return reason. Its
    ' line ID opens the layer editor, whose needs-work answer must read Yes.
    Dim work = _dal.SalesOrderLine_MoreWorkReq.Get(ConsignmentClientID:=order.ClientID).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(reasonID, work.Field(Of Integer?)(Silos.SalesOrderLine_MoreWorkReq.Fields.RETURNREASONID))
    Dim editor = _dal.SalesOrderLine_StockLayerStockLocationEditor.Get(work.Field(Of Integer)(Silos.SalesOrderLine_MoreWorkReq.Fields.SALESORDERLINEID), Nothing)
    Assert.True(editor.GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKREQATCHECKINYNANSWERID_ISYES, True)) ' as Record Work reads it
  End Sub

  ''' <summary>Change Serial No gives the line and its asset the new serial, and refuses another asset's serial.</summary>
  <Fact>
  Public Sub ChangedSerialNoIsTheAssetsAndAnotherAssetsIsRefused()
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim contract = _dal.ServiceContract.Save(Nothing, Nothing, True, Nothing, Nothing, "AF serial " & tag, Nothing, False, Nothing, True)
    Assert.True(_dal.ServiceItem.Save(contract.ReturnValue, Nothing, "Visual", 1, False, False, False, Nothing, Nothing, True, Nothing).Success)
    Dim placed = CheckIn("AF-SER-" & tag, contract.ReturnValue)
    ' A second asset is checked in so that its serial is one already in use.
    CheckIn("AF-OTHER-" & tag)
    Dim assetID = _dal.Asset_SimpleSearch.Get("AF-SER-" & tag).Data.Rows(0).Field(Of Integer)(Silos.Asset_SimpleSearch.Fields.ASSETID)
    ' Changing to the other asset's serial is refused with "already in use" in the user message.
    ' The change to a fresh serial follows.
    Dim refused = _dal.SalesOrderLine_AssetSerialNo.Execute(assetID, "AF-OTHER-" & tag, placed.LineID)
    Assert.False(refused.Success)
    Assert.Contains("already in use", refused.UserErrorMessage)
    ' After the change, the asset (through Asset_Editor), the order line (by raw SQL) and the
    ' line's processing step all give the new serial.
    Assert.True(_dal.SalesOrderLine_AssetSerialNo.Execute(assetID, "AF-NEW-" & tag, placed.LineID).Success)
    Assert.Equal("AF-NEW-" & tag, _dal.Asset_Editor.Get(assetID).Data.Rows(0).Field(Of String)(Silos.Asset_Editor.Fields.ASSETSERIALNO))
    Assert.Equal("AF-NEW-" & tag, Scalar(_db, "SELECT AssetSerialNo FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", placed.LineID))
    Dim stepID = _dal.AssetServiceItem_List.Get(Nothing, placed.LineID).Data.Rows(0).Field(Of Integer)(Silos.AssetServiceItem_List.Fields.ASSETSERVICEITEMID)
    Assert.Equal("AF-NEW-" & tag, _dal.AssetServiceItem.Get(stepID).GetSingleValue(Of String)(Silos.AssetServiceItem.Fields.ASSETSERIALNO, True))
  End Sub

  ''' <summary>Change Asset Type clears the model of the asset and of its line, so Asset Check In's list shows the new type alone
  ''' and Asset Details, refreshed after the change, shows no model.</summary>
  <Fact>
  Public Sub ChangedAssetTypeClearsTheModelInTheCheckInListAndAssetDetails()
    Dim serial = "AF-TYPE-" & Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim model = _dal.AssetModel.Save(Nothing, "AF meter model", 3, False, True, Nothing, Nothing, Nothing)
    ' The model is saved with asset type 3, and the asset is checked in with type 3 and that
    ' model. The model box therefore shows the model before the change.
    CheckIn(serial, assetTypeID:=3, assetModelID:=model.ReturnValue)
    Dim assetID = _dal.Asset_SimpleSearch.Get(serial).Data.Rows(0).Field(Of Integer)(Silos.Asset_SimpleSearch.Fields.ASSETID)
    ' The screen reads the current user from a shared setting. One is set here with the
    ' permissions the fixture's user has in the database, and it stays set after the test.
    RalnoRo.WinForms.Settings.WFSV.CurrentUser = New DBUser With {.DisplayName = "Test", .UserRole = "Admin", .SecurityContext = New SecurityContext(_dal.DBUserPermission.Get(DatabaseFixture.User).Data)}
    Dim details As New GALROREN.Main.Screens.Asset.Details.Configuration()
    details.Initialise(New GALROREN.Main.Screens.Asset.Details.SpawnParameters With {.AssetID = assetID})
    Dim binder As New GALROREN.Main.Screens.Asset.Details.DataBinder(details)
    ' The first refresh fills the controls, and only afterwards is the screen marked initialised,
    ' as a screen already shown would be.
    binder.RefreshControls()
    details.IsInitialised = True ' shown
    ' The model combo is reached through the base Configuration's Fields, cast to the details
    ' screen's Fields. Its first child control holds the text shown.
    Dim modelBox = CType(CType(details, RalnoRo.WinForms.Base.Configuration).Fields, GALROREN.Main.Screens.Asset.Details.Fields).AssetModelIDComboBox.Controls(0)
    Assert.Equal("AF meter model", modelBox.Text)
    ' The type changes to 7. The same binder refreshes the controls afterwards, and the combo text
    ' must then be empty.
    Dim result = _dal.Asset_UpdateAssetType.Execute(assetID, 7)
    Assert.True(result.Success, result.ExtendedErrorMessage)
    binder.RefreshControls() ' as its Change Asset Type button has the open screen do once the change is saved
    Assert.Equal("", modelBox.Text)
    ' The checked-in list is read with no mine, recent or pallet filter and searched for the
    ' serial. Its row must show type name "AMR" and no model name.
    Dim row = _dal.SalesOrderLine_CheckedInList.Get(False, False, Nothing).Data.Rows.Cast(Of DataRow)() _
        .Single(Function(r) r.Field(Of String)(Silos.SalesOrderLine_CheckedInList.Fields.ASSETSERIALNO) = serial)
    Assert.Equal("AMR", row.Field(Of String)(Silos.SalesOrderLine_CheckedInList.Fields.ASSETTYPENAME))
    Assert.Null(row.Field(Of String)(Silos.SalesOrderLine_CheckedInList.Fields.ASSETMODELNAME))
  End Sub

  ''' <summary>An asset destroyed onto a certificate of destruction is locked for destruction on Asset Details, so Undo
  ''' Destroy is not offered.</summary>
  <Fact>
  Public Sub AssetOnACertificateOfDestructionIsDestructionLocked()
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim placed = CheckIn("AF-DC-" & tag)
    ' The line is approved, then the cage's lines are destroyed with today's date. The asset's
    ' editor row is then read for its lock flag.
    Assert.True(_dal.SalesOrderLine_ApproveAllForDestruction.Execute(SalesOrderLineID:=placed.LineID).Success)
    Dim destroyed = _dal.SalesOrderLine_DestroyAll.Execute(Date.Today, "C" & placed.CageID)
    Assert.True(destroyed.Success, destroyed.ExtendedErrorMessage)
    Dim assetID = _dal.Asset_SimpleSearch.Get("AF-DC-" & tag).Data.Rows(0).Field(Of Integer)(Silos.Asset_SimpleSearch.Fields.ASSETID)
    Assert.True(_dal.Asset_Editor.Get(assetID).Data.Rows(0).Field(Of Boolean)(Silos.Asset_Editor.Fields.ISDESTRUCTIONLOCKED))
  End Sub

  ''' <summary>A SIM recovered at destruction is on Recovered SIM IMEI on its destroyed date, and the client's imported SIM
  ''' IMEI number it carries is used by that asset (SIM IMEI Numbers' Used Only / Unused Only and dates).</summary>
  <Fact>
  Public Sub SimRecoveredAtDestructionIsListedAndTheClientsSimIsUsed()
    Dim order = NewOrder(_db, "AF SIM")
    Dim placed = CheckIn("AF-SIM", Nothing, order.SalesOrderID)
    Assert.True(_dal.SalesOrderLine_ApproveAllForDestruction.Execute(SalesOrderLineID:=placed.LineID).Success)
    ' Destroys the single line, naming "AF-IMEI-1" as the IMEI it carries.
    Dim destroyed = _dal.SalesOrderLine_Destroy.Execute(placed.LineID, False, Nothing, False, "AF-IMEI-1", 4) ' SIM Recovered? Yes
    Assert.True(destroyed.Success, destroyed.ExtendedErrorMessage)
    ' Two IMEIs are inserted for the client after the destruction. "AF-IMEI-1" is the one the
    ' destroyed asset names; no asset names "AF-IMEI-2".
    Scalar(_db, "INSERT INTO dbo.ClientSIMIMEI (ClientID, SIMIMEINo) VALUES (@p0, 'AF-IMEI-1'), (@p0, 'AF-IMEI-2')", order.ClientID)

    ' Filtered by "AF-IMEI" and the client, the recovery list holds one row dated today. A
    ' from-date of tomorrow gives none.
    Dim recovered = _dal.SIMIMEI_RecoveryList.Get("AF-IMEI", Nothing, Nothing, order.ClientID).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal(Date.Today, recovered.Field(Of Date)(Silos.SIMIMEI_RecoveryList.Fields.RECOVERYDATE))
    Assert.Empty(_dal.SIMIMEI_RecoveryList.Get(Nothing, Date.Today.AddDays(1), Nothing, order.ClientID).Data.Rows)
    ' Used Only gives "AF-IMEI-1" against "AF-SIM" with today's used date, even though the IMEI
    ' rows were added after the destruction. Unused Only gives "AF-IMEI-2", and a from-date of
    ' tomorrow leaves nothing used.
    Dim used = _dal.ClientSIMIMEI.Get(Nothing, Nothing, order.ClientID, True, False, Nothing).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal("AF-SIM", used.Field(Of String)(Silos.ClientSIMIMEI.Fields.ASSETSERIALNO))
    Assert.Equal(Date.Today, used.Field(Of Date)(Silos.ClientSIMIMEI.Fields.USEDDATE))
    Dim unused = _dal.ClientSIMIMEI.Get(Nothing, Nothing, order.ClientID, False, True, Nothing).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal("AF-IMEI-2", unused.Field(Of String)(Silos.ClientSIMIMEI.Fields.SIMIMEINO))
    Assert.Empty(_dal.ClientSIMIMEI.Get(Date.Today.AddDays(1), Nothing, order.ClientID, True, False, Nothing).Data.Rows)
  End Sub

  ''' <summary>Asset Models' rule columns follow the model's asset type (module serial no, smart meter group); Client Details'
  ''' asset models show the model's type and who saved the row.</summary>
  <Fact>
  Public Sub ModelListsTakeTheirAssetTypesRulesAndWhoSavedThem()
    ' The type's name ends with a GUID fragment, so each run saves a new type. The model list by
    ' that type's ID then holds only the model saved here.
    Dim type = _dal.AssetType.Save(Nothing, "AF type " & Guid.NewGuid().ToString("N").Substring(0, 6), True, Nothing, Nothing, False, False, True)
    Assert.True(type.Success, type.ExtendedErrorMessage)
    Dim model = _dal.AssetModel.Save(Nothing, "AF model", type.ReturnValue, False, True, Nothing, Nothing, Nothing)
    Assert.True(model.Success, model.ExtendedErrorMessage)
    ' Both rule flags on the model row read True, taken from the type saved just above.
    Dim row = _dal.AssetModel.Get(type.ReturnValue).Data.Rows.Cast(Of DataRow).Single()
    Assert.True(row.Field(Of Boolean)(Silos.AssetModel.Fields.HASASSETTYPEMODULESERIALNO))
    Assert.True(row.Field(Of Boolean)(Silos.AssetModel.Fields.HASSMARTMETERGROUP))

    Dim order = NewOrder(_db, "AF client models")
    ' The client's model row, read by client, must give the model's type ID and carry a
    ' last-updated text.
    Assert.True(_dal.ClientAssetModel.Save(model.ReturnValue, Nothing, order.ClientID, 5).Success)
    Dim clientModel = _dal.ClientAssetModel.Get(order.ClientID).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal(type.ReturnValue, clientModel.Field(Of Integer?)(Silos.ClientAssetModel.Fields.ASSETTYPEID))
    Assert.NotNull(clientModel.Field(Of String)(Silos.ClientAssetModel.Fields.LASTUPDATEDTEXT))
  End Sub

  ''' <summary>The asset screens' status drop-downs offer the statuses their flags name (Assets, Dispatch Approval,
  ''' Batch Destruction Approval, Service Contract Transfer, Add Stock Cage).</summary>
  <Fact>
  Public Sub AssetStatusDropDownsOfferTheStatusesTheirFlagsName()
    ' Returns the status IDs of one drop-down's list, keeping their order.
    Dim ids = Function(r As Framework.CacheItem) r.Data.Rows.Cast(Of DataRow).Select(Function(x) x.Field(Of Integer)(Silos.AssetStatus.Fields.ASSETSTATUSID)).ToList()
    ' Each Get sets a single flag True and the rest False. Each list is then checked for an ID it
    ' must hold and an ID it must not hold.
    Dim checkedIn = ids(_dal.AssetStatus.Get(Nothing, False, True, False, False, False, False, False))
    Assert.Contains(6, checkedIn) : Assert.DoesNotContain(17, checkedIn) : Assert.DoesNotContain(2, checkedIn)
    Dim inStock = ids(_dal.AssetStatus.Get(Nothing, False, False, True, True, False, False, False))
    Assert.Contains(18, inStock) : Assert.DoesNotContain(6, inStock)
    Dim transfer = ids(_dal.AssetStatus.Get(Nothing, True, False, False, False, False, False, False))
    Assert.Contains(9, transfer) : Assert.DoesNotContain(7, transfer)
    Dim dispatch = ids(_dal.AssetStatus.Get(Nothing, False, False, False, False, True, False, False))
    Assert.Contains(15, dispatch) : Assert.DoesNotContain(18, dispatch)
    Dim destruction = ids(_dal.AssetStatus.Get(Nothing, False, False, False, False, False, True, False))
    Assert.Contains(26, destruction) : Assert.DoesNotContain(8, destruction)
    ' The last flag alone gives a list of exactly one status, ID 20.
    Assert.Equal({20}, ids(_dal.AssetStatus.Get(Nothing, False, False, False, False, False, False, True)))
  End Sub

  ''' <summary>A checked-in line opened again in Asset Check In shows what its contract requires and the serials kept on
  ''' its asset; Dispatch Order Pick and Take Check In Photo read its cage and whether it is a gas regulator.</summary>
  <Fact>
  Public Sub CheckedInLineKeepsItsContractsRequirementsAndAssetSerials()
    Dim contract = _dal.ServiceContract.Save(Nothing, Nothing, True, Nothing, Nothing, "AF editor", Nothing, False, Nothing, True)
    ' The seventeen tick settings are positional. The editor flags read below come out True or
    ' False as these settings make them.
    Assert.True(_dal.ServiceContract_CheckIn.Save(contract.ReturnValue, True, False, True, False, False, True, False, False, True,
                                                  False, False, False, False, False, True, False).Success)
    Dim order = _dal.SalesOrder.Save(Nothing, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Dim cage = _dal.StockLocation_AddStockCage.Execute(Nothing, 2, 1)
    ' The check-in gives asset type 2 and module serial "MOD-1". The editor must keep "MOD-1" and
    ' flag the asset as a gas regulator.
    Dim line = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.ReturnValue, AssetSerialNo:="AF-EDIT", AssetTypeID:=2,
                                                   ServiceContractID:=contract.ReturnValue, ModuleSerialNo:="MOD-1",
                                                   StockCageStockLocationName:="C" & cage.ReturnValue, StockLayerStockLocationName:="1")
    Assert.True(line.Success, line.ExtendedErrorMessage)
    Assert.True(_dal.SalesOrder_CalcTotals.Execute(order.ReturnValue, Nothing, Nothing, Nothing, False, Nothing).Success)

    ' The editor is read by line ID after the order's totals have run, as when the line is opened
    ' again.
    Dim editor = _dal.SalesOrderLine_CheckInEditor.Get(line.ReturnValue).Data.Rows(0)
    Assert.True(editor.Field(Of Boolean)(Silos.SalesOrderLine_CheckInEditor.Fields.ISASSETMODELREQ))
    Assert.True(editor.Field(Of Boolean)(Silos.SalesOrderLine_CheckInEditor.Fields.ISLABELCLIENTREQ))
    Assert.True(editor.Field(Of Boolean)(Silos.SalesOrderLine_CheckInEditor.Fields.ISAUTODESTRUCTIONAPPROVEDONCHECKIN))
    Assert.True(editor.Field(Of Boolean)(Silos.SalesOrderLine_CheckInEditor.Fields.ISMANUFACTUREYEARREQ))
    ' the year it asks for can be chosen: the Year of Manufacture drop-down offers this year
    Assert.Contains(Date.Today.Year, _dal.ManufactureYear.Get(True).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)(Silos.ManufactureYear.Fields.MANUFACTUREYEAR)))
    Assert.True(editor.Field(Of Boolean)(Silos.SalesOrderLine_CheckInEditor.Fields.ISSIMRECOVERYATDESTRUCTION))
    Assert.False(editor.Field(Of Boolean)(Silos.SalesOrderLine_CheckInEditor.Fields.ISBADGECLIENTREQ))
    Assert.Equal("MOD-1", editor.Field(Of String)(Silos.SalesOrderLine_CheckInEditor.Fields.MODULESERIALNO))
    Assert.True(editor.Field(Of Boolean)(Silos.SalesOrderLine_CheckInEditor.Fields.ISGASREGULATOR))
    ' The order line's own row also flags a gas regulator and names the cage, "C" plus its ID, as
    ' its parent stock location.
    Dim row = _dal.SalesOrderLine.Get(line.ReturnValue).Data.Rows(0)
    Assert.True(row.Field(Of Boolean)(Silos.SalesOrderLine.Fields.ISGASREGULATOR))
    Assert.Equal("C" & cage.ReturnValue, row.Field(Of String)(Silos.SalesOrderLine.Fields.PARENTSTOCKLOCATIONFULLNAME))
  End Sub

End Class

' The asset area's editors as the user meets them: the boxes they ask for take input.
Public Class AssetAreaEditorTests

  ''' <summary>
  ''' Each editor's fields are built on a new configuration, with no database or window. The box the
  ''' user types into must be FullAccess.
  ''' </summary>
  <Fact>
  Public Sub CageLayerAndReceivedItemBoxesAreWritable()
    Dim complete As New GALROREN.Main.Screens.StockLocation_Complete.Editor.Fields(New GALROREN.Main.Screens.StockLocation_Complete.Editor.Configuration())
    Assert.Equal(PermissionType.FullAccess, complete.StockLayerStockLocationNameTextBox.ControlPermissions.CurrentPermissionType)
    Dim received As New GALROREN.Main.Screens.PickListItem_Received.Editor.Fields(New GALROREN.Main.Screens.PickListItem_Received.Editor.Configuration())
    Assert.Equal(PermissionType.FullAccess, received.ItemStockLocationNameTextBox.ControlPermissions.CurrentPermissionType)
  End Sub

End Class

' Processing and Add Stock Cage through their own dialogs, opened in the logged-in program's window as their
' lists open them; the rows are read back through the data layer.
<Collection("database")>
Public Class AssetFlowScreensTests
  Implements IClassFixture(Of LoggedInWindow)

  Private ReadOnly _dal As AppDBService
  ''' <summary>
  ''' The logged-in main window from the class fixture. Every dialog and screen below opens in it.
  ''' </summary>
  Private ReadOnly _form As GALROREN.Main.Screens.MainForm
  Private ReadOnly _db As DatabaseFixture

  Public Sub New(db As DatabaseFixture, window As LoggedInWindow)
    _db = db
    ' The class fixture shares one LoggedInWindow among this class's tests. LogIn runs in each
    ' test's constructor with the database fixture before the form is taken.
    window.LogIn(db)
    _form = window.Form
    _dal = db.NewDataLayer()
    Assert.True(_dal.OpenConn($"127.0.0.1,{db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), _dal.DBConnection.ConnectionError)
  End Sub

  Private Function OpenDialog(Of TFields)(configurationType As Type, spawn As RalnoRo.WinForms.Interfaces.ISpawnParameters) As RalnoRo.WinForms.Layout.Screens.DialogForm
    ' Opens a dialog by configuration type and spawn parameters through the program's main form.
    ' It returns the dialog form that Ui.OpenDialog yields for the expected Fields class.
    Return Ui.OpenDialog(Of TFields)(_form, Sub() RalnoRo.WinForms.Base.App.MainForm.OpenDialog(configurationType, spawn))
  End Function

  ''' <summary>Opens Asset Check In on the delivery pallet, types the serial and leaves the box (Tab): the serial's look-up.</summary>
  Private Function ScanIntoCheckIn(pallet As Integer, serial As String) As (Dialog As RalnoRo.WinForms.Layout.Screens.DialogForm, Fields As GALROREN.Main.Screens.SalesOrderLine_CheckIn.Editor.Fields)
    ' The spawn parameters set the delivery pallet and SalesOrderMode_IsNotCheckInPhotoReq.
    Dim dialog = OpenDialog(Of GALROREN.Main.Screens.SalesOrderLine_CheckIn.Editor.Fields)(GetType(GALROREN.Main.Screens.SalesOrderLine_CheckIn.Editor.Configuration),
                   New GALROREN.Main.Screens.SalesOrderLine_CheckIn.Editor.SpawnParameters With {.DeliveryPalletStockLocationID = pallet, .SalesOrderMode_IsNotCheckInPhotoReq = True})
    Dim fields = CType(dialog.Configuration.Fields, GALROREN.Main.Screens.SalesOrderLine_CheckIn.Editor.Fields)
    ' the screen reads its focused control as the box is left: the dialog must have taken the focus first
    Ui.WaitUntil(Function() Ui.OnUI(dialog, Function()
                                              fields.AssetSerialNoTextBox.Controls(0).Focus()
                                              Return dialog.ActiveControl IsNot Nothing
                                            End Function), "the serial box's focus")
    Ui.OnUI(dialog, Function()
                      Dim box = fields.AssetSerialNoTextBox.Controls(0)
                      box.Focus()
                      box.Text = serial
                      ' Setting Text does not move the focus. The protected OnLeave is therefore
                      ' invoked through reflection on the same box to raise Leave, which runs the
                      ' serial's look-up while the box is still focused.
                      GetType(System.Windows.Forms.Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
                      Return True
                    End Function)
    Return (dialog, fields)
  End Function

  ''' <summary>A step saved in its editor (a result code of its step type) is counted on its order line once the
  ''' editor closes: no next step, one processed, processing complete.</summary>
  <Fact>
  Public Sub SavedProcessingStepIsCountedOnTheOrderLine()
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim contract = _dal.ServiceContract.Save(3, Nothing, True, Nothing, Nothing, "AFS " & tag, 3, False, Nothing, True)
    Assert.True(_dal.ServiceItem.Save(contract.ReturnValue, Nothing, "Visual", 1, False, False, False, Nothing, Nothing, True, Nothing).Success)
    ' The failure category coded "P" plus the tag is the code typed into the step editor below.
    Assert.True(_dal.FailureCategory.Save(Nothing, Nothing, "Pass " & tag, "P" & tag, True, 1, False, False, False).Success)
    Dim order = _dal.SalesOrder.Save(Nothing, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Dim line = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.ReturnValue, AssetSerialNo:="AFS-" & tag, ServiceContractID:=contract.ReturnValue)
    Assert.True(line.Success, line.ExtendedErrorMessage)
    Assert.True(_dal.SalesOrder_CalcTotals.Execute(order.ReturnValue, Nothing, Nothing, Nothing, False, Nothing).Success) ' as check-in does
    Dim stepID = _dal.AssetServiceItem_List.Get(Nothing, line.ReturnValue).Data.Rows(0).Field(Of Integer)(Silos.AssetServiceItem_List.Fields.ASSETSERVICEITEMID)
    ' Before processing, the line's next step is the only step.
    Assert.Equal(stepID, _dal.SalesOrderLine_AssetServiceItem.Get(line.ReturnValue).Data.Rows(0).Field(Of Integer?)(Silos.SalesOrderLine_AssetServiceItem.Fields.NEXTASSETSERVICEITEMID))

    Dim dialog = OpenDialog(Of GALROREN.Main.Screens.AssetServiceItem.Editor.Fields)(GetType(GALROREN.Main.Screens.AssetServiceItem.Editor.Configuration),
                   New GALROREN.Main.Screens.AssetServiceItem.Editor.SpawnParameters With {.AssetServiceItemID = stepID})
    Dim fields = CType(dialog.Configuration.Fields, GALROREN.Main.Screens.AssetServiceItem.Editor.Fields)
    Ui.OnUI(dialog, Function()
                      fields.CompositeFailureCodeTextBox.Value = "P" & tag
                      Return True
                    End Function)
    ' The Save click is posted with BeginInvoke, so the test thread does not wait on its handling.
    ' The test then waits for the dialog to close.
    dialog.BeginInvoke(New Action(Sub() fields.MainSaveButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is Nothing, "the step editor to close")

    Dim totals = _dal.SalesOrderLine_AssetServiceItem.Get(line.ReturnValue).Data.Rows(0)
    ' Once the editor has closed, the line has no next step and the step carries a processed text.
    Assert.Null(totals.Field(Of Integer?)(Silos.SalesOrderLine_AssetServiceItem.Fields.NEXTASSETSERVICEITEMID))
    Assert.NotNull(_dal.AssetServiceItem_List.Get(Nothing, line.ReturnValue).Data.Rows(0).Field(Of String)(Silos.AssetServiceItem_List.Fields.PROCESSEDTEXT))
  End Sub

  ''' <summary>A service step's Add Failure Category (Service Contract Details) opens for that step, named by it.</summary>
  <Fact>
  Public Sub ServiceStepsAddFailureCategoryOpensForTheStep()
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim contract = _dal.ServiceContract.Save(3, Nothing, True, Nothing, Nothing, "SFC " & tag, 3, False, Nothing, True)
    Dim stepID = _dal.ServiceItem.Save(contract.ReturnValue, Nothing, "Visual " & tag, 1, False, False, False, Nothing, Nothing, True, Nothing).ReturnValue
    Dim dialog = OpenDialog(Of GALROREN.Main.Screens.ServiceItemFailureCategory.Editor.Fields)(GetType(GALROREN.Main.Screens.ServiceItemFailureCategory.Editor.Configuration),
                   New GALROREN.Main.Screens.ServiceItemFailureCategory.Editor.SpawnParameters With {.ServiceItemID = stepID})
    Dim fields = CType(dialog.Configuration.Fields, GALROREN.Main.Screens.ServiceItemFailureCategory.Editor.Fields)
    ' The step's full name is read on the dialog and must be "Visual " plus the tag.
    Assert.Equal("Visual " & tag, Ui.OnUI(dialog, Function() fields.ServiceItemFullName))
    ' Cancel is posted, then the test waits until no dialog is current, so the next test starts
    ' with none open.
    dialog.BeginInvoke(New Action(Sub() fields.MainCancelButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is Nothing, "the failure category editor to close")
  End Sub

  ''' <summary>A step's failure category opened from Service Contract Details after it is gone closes with its error;
  ''' the program's change events fire again afterwards (they are not left suppressed).</summary>
  <Fact>
  Public Sub FailureCategoryThatIsGoneClosesAndLeavesChangeEventsOn()
    ' One thousand past the highest ID in the table is taken as an ID no row has. With an empty
    ' table it is 1000.
    Dim gone = CInt(Scalar(_db, "SELECT coalesce(max(ServiceItemFailureCategoryID), 0) + 1000 FROM dbo.ServiceItemFailureCategory"))
    Dim done As New Threading.ManualResetEventSlim()
    ' The dialog is opened by a posted call that sets done once OpenDialog returns.
    _form.BeginInvoke(New Action(Sub()
                                   RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ServiceItemFailureCategory.Editor.Configuration),
                                     New GALROREN.Main.Screens.ServiceItemFailureCategory.Editor.SpawnParameters With {.ServiceItemFailureCategoryID = gone})
                                   done.Set()
                                 End Sub))
    ' Every 200 ms while OpenDialog has not returned, message boxes on the form are closed. The
    ' error box the dialog shows therefore cannot keep the call open.
    While Not done.Wait(200)
      Ui.CloseMessageBoxes(_form)
    End While
    ' The flag is read first and reset before the assertion. A failed assertion still leaves
    ' events on for later tests in the same window.
    Dim isSuppressed = RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
    Assert.False(isSuppressed)
  End Sub

  ''' <summary>Service Contract Req Details, opened from its summary with a client and asset type, enables its
  ''' drop-down of that client's contracts of the type; a row ticked with no contract chosen locks it, its Save fails,
  ''' and after Cancel the drop-down is enabled again; with a contract chosen a row takes the tick and Save assigns it.</summary>
  <Fact>
  Public Sub ServiceContractReqDetailsOffersTheClientsContractsOfTheTypeAgainAfterAFailedSaveIsCancelled()
    Dim order = NewOrder(_db, "AFS contract req")
    ' The contract is for the order's client and asset type 1 and is confirmed, so the screen can
    ' offer it.
    Dim contract = _dal.ServiceContract.Save(1, order.ClientID, True, Nothing, Nothing, "AFS req " & order.ClientID, 1, False, Nothing, True)
    Assert.True(_dal.ServiceContract_Confirm.Execute(contract.ReturnValue, False).Success)
    ' The line is checked in with no contract, so it waits on the screen.
    Dim line = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, AssetSerialNo:="AFS-SCR-" & order.SalesOrderID, AssetTypeID:=1)
    Assert.True(line.Success, line.ExtendedErrorMessage)
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.SalesOrderLine_ServiceContractReq.Details.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrderLine_ServiceContractReq.Details.Configuration),
                           New GALROREN.Main.Screens.SalesOrderLine_ServiceContractReq.Details.SpawnParameters With {.AssetTypeID = 1, .ConsignmentClientID = order.ClientID}, False))
    Dim comboPermission = Function() Ui.OnUI(_form, Function() fields.ServiceContractIDComboBox.ControlPermissions.CurrentPermissionType)
    Assert.Equal(PermissionType.FullAccess, comboPermission())
    ' The grid is polled until it holds the one waiting line.
    Ui.WaitUntil(Function() Ui.OnUI(Of Boolean)(_form, Function() fields.Grid.Data IsNot Nothing AndAlso fields.Grid.Data.Rows.Count = 1), "the asset waiting for a contract")
    Ui.OnUI(_form, Function()
                     Dim view = Ui.Descendants(fields.Grid).OfType(Of System.Windows.Forms.DataGridView)().First()
                     ' The tick is set straight on the cell's value while no contract is chosen,
                     ' which must lock the drop-down.
                     view.Rows(0).Cells(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.ISSELECTED).Value = True
                     Return True
                   End Function)
    Assert.NotEqual(PermissionType.FullAccess, comboPermission())
    ' Save then Cancel are each posted, given 1.5 seconds, and any message boxes are closed.
    ' Afterwards the line's contract must still be DBNull and the drop-down full access again.
    For Each button In {fields.GridSaveButton, fields.GridCancelButton}
      _form.BeginInvoke(New Action(Sub() button.ButtonControl.PerformClick()))
      Threading.Thread.Sleep(1500)
      Ui.CloseMessageBoxes(_form)
    Next
    Assert.Equal(DBNull.Value, Scalar(_db, "SELECT ServiceContractID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", line.ReturnValue))
    Assert.Equal(PermissionType.FullAccess, comboPermission())
    ' Once a contract is chosen the Select? tick is taken, and Save gives the ticked line the contract.
    Assert.True(Ui.OnUI(_form, Function()
                                 ' With the contract chosen, the tick cell is made current and put
                                 ' into edit mode. The lambda returns whether editing began, and
                                 ' the assertion checks it before the value is set.
                                 fields.ServiceContractIDComboBox.SelectedValue = contract.ReturnValue
                                 Dim view = Ui.Descendants(fields.Grid).OfType(Of System.Windows.Forms.DataGridView)().First()
                                 view.CurrentCell = view.Rows(0).Cells(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.ISSELECTED)
                                 view.BeginEdit(False)
                                 Dim isEditing = view.IsCurrentCellInEditMode
                                 view.EndEdit()
                                 view.CurrentCell.Value = True
                                 Return isEditing
                               End Function))
    ' Save is posted, and the test polls by raw SQL until the line's contract column is no longer
    ' null.
    _form.BeginInvoke(New Action(Sub() fields.GridSaveButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() Not IsDBNull(Scalar(_db, "SELECT ServiceContractID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", line.ReturnValue)), "the ticked line's contract")
  End Sub

  ''' <summary>A manufacturer saved in Asset Details is its order line's too, so Asset Destruction's list shows it.</summary>
  <Fact>
  Public Sub ManufacturerSavedInAssetDetailsIsShownInTheDestructionList()
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim maker = _dal.Manufacturer.Save(Nothing, "AFS maker " & tag, Nothing, Nothing, Nothing)
    Dim order = _dal.SalesOrder.Save(Nothing, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Dim cage = "C" & _dal.StockLocation_AddStockCage.Execute(Nothing, 2, 1).ReturnValue
    Dim line = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.ReturnValue, AssetSerialNo:="AFS-MF-" & tag, StockCageStockLocationName:=cage, StockLayerStockLocationName:="1")
    Assert.True(line.Success, line.ExtendedErrorMessage)
    ' The asset ID is read from the order line by raw SQL.
    Dim assetID = CInt(Scalar(_db, "SELECT AssetID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", line.ReturnValue))
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.Asset.Details.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration),
                           New GALROREN.Main.Screens.Asset.Details.SpawnParameters With {.AssetID = assetID}, False))
    Ui.OnUI(_form, Function()
                     fields.ManufacturerIDComboBox.SelectedValue = maker.ReturnValue
                     Return True
                   End Function)
    _form.BeginInvoke(New Action(Sub() fields.MainSaveButton.ButtonControl.PerformClick()))
    Ui.OnUI(_form, Function() True) ' after the click
    ' The destruction list for the cage must show the manufacturer chosen on Asset Details.
    Assert.Equal("AFS maker " & tag, _dal.SalesOrderLine_OperativeDestructionList.Get(cage).Data.Rows(0).Field(Of String)(Silos.SalesOrderLine_OperativeDestructionList.Fields.MANUFACTURERNAME))
  End Sub

  ''' <summary>Add Stock Cage takes its consignment client and tick boxes; ticking Internal Use Only locks the asset type.</summary>
  <Fact>
  Public Sub AddStockCageTakesItsClientAndTickBoxes()
    ' Add Stock Cage is opened with empty spawn parameters.
    Dim dialog = OpenDialog(Of GALROREN.Main.Screens.StockLocation_StockCage.Editor.Fields)(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Editor.Configuration),
                   New GALROREN.Main.Screens.StockLocation_StockCage.Editor.SpawnParameters())
    Dim fields = CType(dialog.Configuration.Fields, GALROREN.Main.Screens.StockLocation_StockCage.Editor.Fields)
    ' The client combo and the three tick boxes must be full access. The asset type combo is too,
    ' until Internal Use Only is ticked.
    For Each box In New RalnoRo.WinForms.Controls.Base.BaseControl() {fields.ConsignmentClientIDComboBox, fields.IsInternalCheckBox, fields.IsStockCageForeignAssetCheckBox, fields.IsStockCageRepatriationCheckBox}
      Assert.Equal(PermissionType.FullAccess, Ui.OnUI(dialog, Function() box.ControlPermissions.CurrentPermissionType))
    Next
    Assert.Equal(PermissionType.FullAccess, Ui.OnUI(dialog, Function() fields.AssetTypeIDComboBox.ControlPermissions.CurrentPermissionType))
    Ui.OnUI(dialog, Function()
                      fields.IsInternalCheckBox.IsChecked = True
                      Return True
                    End Function)
    Assert.NotEqual(PermissionType.FullAccess, Ui.OnUI(dialog, Function() fields.AssetTypeIDComboBox.ControlPermissions.CurrentPermissionType))
    dialog.BeginInvoke(New Action(Sub() fields.MainCancelButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is Nothing, "Add Stock Cage to close")
  End Sub

  ''' <summary>In the order mode Check In Photo: OFF, Asset Check In opens the cage fields for an asset whose contract asks
  ''' for a photo, so it is saved without one (and is then on Check In Photo Req).</summary>
  <Fact>
  Public Sub CheckInPhotoOffOpensTheCageFieldsWithoutThePhoto()
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    ' The client is inserted by raw SQL, and its new ID is read back through RETURNING.
    Dim clientID = CInt(Scalar(_db, "INSERT INTO dbo.Client (ClientName) VALUES (@p0) RETURNING ClientID", "AFS photo " & tag))
    Dim contract = _dal.ServiceContract.Save(3, clientID, True, Nothing, Nothing, "AFS photo " & tag, 3, False, Nothing, True)
    ' The contract's photo requirement is set with a direct update, then the contract is
    ' confirmed.
    Scalar(_db, "UPDATE dbo.ServiceContract SET IsCheckInPhotoReq = true WHERE ServiceContractID = @p0", contract.ReturnValue)
    Assert.True(_dal.ServiceContract_Confirm.Execute(contract.ReturnValue, False).Success)
    Dim order = _dal.SalesOrder.Save(clientID, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' One delivery pallet is made, and its stock location ID is what Asset Check In opens on.
    Assert.True(_dal.SalesOrder_Delivery.Execute(order.ReturnValue, 100, 7, 1).Success)
    Dim pallet = _dal.StockLocation_DeliveryPalletList.Get(order.ReturnValue, Nothing, Nothing, Nothing).Data.Rows(0).Field(Of Integer)(Silos.StockLocation_DeliveryPalletList.Fields.STOCKLOCATIONID)

    Dim scan = ScanIntoCheckIn(pallet, "AFS-PH-" & tag)
    Dim dialog = scan.Dialog, fields = scan.Fields
    ' The look-up has run once the match type has a value. Only then is asset type 3 chosen.
    Ui.WaitUntil(Function() Ui.OnUI(dialog, Function() fields.AssetMatchTypeID.HasValue), "the serial's look-up")
    Ui.OnUI(dialog, Function()
                      fields.AssetTypeIDComboBox.SelectedValue = 3
                      Return True
                    End Function)
    ' The contract's photo requirement reaches the fields only after the type is chosen. With it
    ' set, the cage box is still full access.
    Ui.WaitUntil(Function() Ui.OnUI(dialog, Function() fields.IsCheckInPhotoReq = True), "the contract's photo requirement")
    Assert.Equal(PermissionType.FullAccess, Ui.OnUI(dialog, Function() fields.StockCageStockLocationNameTextBox.ControlPermissions.CurrentPermissionType))
    dialog.BeginInvoke(New Action(Sub() fields.MainCancelButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is Nothing, "Asset Check In to close")
  End Sub

  ''' <summary>Asset Check In of an expected serial that was pre-checked in suggests the open cage made for its
  ''' attributes with the pre-check-in's return reason: the reason is read before the cage is looked up.</summary>
  <Fact>
  Public Sub PreCheckedInSerialIsSuggestedTheCageOfItsReturnReason()
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim serial = "AFS-RR-" & tag
    Dim clientID = CInt(Scalar(_db, "INSERT INTO dbo.Client (ClientName) VALUES (@p0) RETURNING ClientID", "AFS reason " & tag))
    Dim order = _dal.SalesOrder.Save(clientID, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Assert.True(_dal.SalesOrder_Delivery.Execute(order.ReturnValue, 100, 7, 1).Success)
    Dim pallet = _dal.StockLocation_DeliveryPalletList.Get(order.ReturnValue, Nothing, Nothing, Nothing).Data.Rows(0).Field(Of Integer)(Silos.StockLocation_DeliveryPalletList.Fields.STOCKLOCATIONID)
    ' The expected line is inserted straight into the table with asset type 1, so the serial is
    ' expected on the order.
    Scalar(_db, "INSERT INTO dbo.SalesOrderLine (SalesOrderID, AssetSerialNo, AssetTypeID) VALUES (@p0, @p1, 1) RETURNING SalesOrderLineID", order.ReturnValue, serial)
    Dim reasonID = _dal.ReturnReason.Get(False).Data.Rows(0).Field(Of Integer)(Silos.ReturnReason.Fields.RETURNREASONID)
    Dim packet = _dal.AssetPreCheckIn.Save(Nothing, reasonID, "TRK-" & tag, clientID)
    Assert.True(_dal.AssetPreCheckInItem.Save(packet.ReturnValue, Nothing, serial, 4).Success)
    ' the open cage of an expected asset of type 1 on this order, client and owner, without photo or contract, for this reason
    Dim cage = CInt(Scalar(_db, "SELECT dbo.usp_ProcessStockLocation_AddStockCage(layercount => 1)"))
    Scalar(_db, "UPDATE dbo.StockLocation SET AssetMatchTypeID = 1, AssetModelID = NULL, AssetTypeID = 1, ConsignmentClientID = @p1, HasCheckInPhoto = false, " &
                "LocationID = (SELECT p.LocationID FROM dbo.StockLocation p WHERE p.StockLocationID = @p2), SalesOrderID = @p3, ServiceContractID = NULL, " &
                "OwnerClientID = @p1, ReturnReasonID = @p4, IsActive = true, IsComplete = false, IsClosed = false, IsInternal = false WHERE StockLocationID = @p0",
           cage, clientID, pallet, order.ReturnValue, reasonID)

    Dim scan = ScanIntoCheckIn(pallet, serial)
    Dim dialog = scan.Dialog, fields = scan.Fields
    ' Both the match type and the return reason must have values before the suggested cage is
    ' read.
    Ui.WaitUntil(Function() Ui.OnUI(dialog, Function() fields.AssetMatchTypeID.HasValue AndAlso fields.ReturnReasonID.HasValue), "the serial's look-ups")
    ' The suggested cage must be the one made above.
    Assert.Equal(CType(cage, Integer?), Ui.OnUI(dialog, Function() fields.SuggestedStockCageStockLocationID))
    dialog.BeginInvoke(New Action(Sub() fields.MainCancelButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is Nothing, "Asset Check In to close")
  End Sub

  ''' <summary>Asset Query: a search of a serial two assets share, whose Select Asset is cancelled, keeps the asset shown.</summary>
  <Fact>
  Public Sub AssetQueryKeepsItsAssetWhenTheSelectorIsCancelled()
    Dim serial = "AQ-TWIN-" & Guid.NewGuid().ToString("N").Substring(0, 6)
    ' Three assets are made: the shown one has the serial plus "-1", and two others share the
    ' serial exactly. A search for that serial therefore matches more than one asset.
    Dim shown = CInt(Scalar(_db, "INSERT INTO dbo.Asset (AssetSerialNo) VALUES (@p0) RETURNING AssetID", serial & "-1"))
    Scalar(_db, "INSERT INTO dbo.Asset (AssetSerialNo) VALUES (@p0), (@p0) RETURNING AssetID", serial)
    Dim dialog = OpenDialog(Of GALROREN.Main.Screens.Asset_Query.Editor.Fields)(GetType(GALROREN.Main.Screens.Asset_Query.Editor.Configuration),
                   New GALROREN.Main.Screens.Asset_Query.Editor.SpawnParameters With {.AssetID = shown})
    Dim fields = CType(dialog.Configuration.Fields, GALROREN.Main.Screens.Asset_Query.Editor.Fields)
    ' Typing the shared serial and raising Leave opens Select Asset over the query dialog.
    Dim selector = Ui.OpenDialog(Of GALROREN.Main.Screens.Asset.Selector.Fields)(dialog, Sub()
                     Dim box = fields.SearchTextBox.Controls(0)
                     box.Text = serial
                     GetType(System.Windows.Forms.Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
                   End Sub)
    selector.BeginInvoke(New Action(Sub() CType(selector.Configuration.Fields, GALROREN.Main.Screens.Asset.Selector.Fields).MainCancelButton.ButtonControl.PerformClick()))
    ' The test waits until the query dialog is current again, which shows Select Asset has closed.
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is dialog, "Select Asset to close")
    ' AssetID is read before the query closes, so the value checked is the one left after the
    ' cancelled selection.
    Dim kept = Ui.OnUI(dialog, Function() fields.AssetID)
    dialog.BeginInvoke(New Action(Sub() fields.MainCancelButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is Nothing, "Asset Query to close")
    Assert.Equal(CType(shown, Integer?), kept)
  End Sub

End Class
