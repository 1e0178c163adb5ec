' Transfer lists and stocktakes driven through their own screens in the logged-in program window
' (LoggedInWindow of SecurityScreensTests): the screens' buttons open their editors, the editors' fields take
' the names a scanner would type, and a refused step shows the procedure's message in the program's box.
Imports System.Windows.Forms
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens
Imports RalnoRo.WinForms.Base
Imports Xunit
Imports Btn = RalnoRo.WinForms.Controls.Buttons.Button

<Collection("database")>
Public Class StocktakeTests
  Implements IClassFixture(Of LoggedInWindow)

  Private ReadOnly _form As GALROREN.Main.Screens.MainForm
  Private ReadOnly _dal As AppDBService
  Private ReadOnly _db As DatabaseFixture
  Private _asked As String ' the last question Press answered

  Public Sub New(db As DatabaseFixture, window As LoggedInWindow)
    _db = db
    window.LogIn(db)
    _form = window.Form
    _dal = APSV.DataLayer
  End Sub

  ''' <summary>A new two-layer cage at location 1 (in the place or handling unit named) holding a checked-in asset of that
  ''' serial; gives the cage's name.</summary>
  Private Function CagedAsset(serialNo As String, Optional parentName As String = Nothing) As String
    Dim order = _dal.SalesOrder.Save(Nothing, Nothing, Nothing, False, 1, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Dim cage = _dal.StockLocation_AddStockCage.Execute(Nothing, 2, 1, ParentStockLocationName:=parentName)
    Dim line = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.ReturnValue, AssetSerialNo:=serialNo, StockCageStockLocationName:="C" & cage.ReturnValue, StockLayerStockLocationName:="1")
    Assert.True(line.Success, line.ExtendedErrorMessage)
    Assert.True(_dal.SalesOrder_CalcTotals.Execute(order.ReturnValue, Nothing, Nothing, Nothing, False, Nothing).Success) ' as the check-in screen does
    Return "C" & cage.ReturnValue
  End Function

  <Fact>
  Public Sub TransferListTakesItsCageAcrossAndRefusesTheSameCageTwice()
    Dim cage = CagedAsset("TL-" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Dim list = _dal.PickList.Save(Nothing, 1, 2, Nothing, Nothing, Nothing, Nothing)
    Dim screen = OpenScreen(Of PickList.Details.Fields)(GetType(PickList.Details.Configuration), New PickList.Details.SpawnParameters With {.PickListID = list.ReturnValue})

    Ui.OnUI(_form, Function()
                     screen.Tabs.SelectTab(screen.PickListItemTab) ' Transfer Items
                     Return True
                   End Function)
    Dim add = OpenDialog(Of PickListItem.Editor.Fields)(screen.PickListItem_AddPickListItemButton)
    Type(add.ItemStockLocationNameTextBox, cage)
    Assert.Null(Press(add.MainSaveButton))
    Type(add.ItemStockLocationNameTextBox, cage)
    Assert.Contains($"'{cage}' is already on this Transfer List", Press(add.MainSaveButton))
    CloseDialog()
    Assert.Null(Press(screen.PickList_ConfirmButton))

    Dim received = OpenDialog(Of PickListItem_Received.Editor.Fields)(screen.PickListItem_AddPickListItem_ReceivedButton)
    Type(received.ItemStockLocationNameTextBox, cage)
    Assert.Null(Press(received.MainSaveButton))
    CloseDialog()
    Assert.Null(Press(screen.PickList_CompleteButton))

    _dal.ExpireAllCache()
    Assert.Equal("Complete", _dal.PickList.Get(list.ReturnValue).Data.Rows(0).Field(Of String)(Silos.PickList.Fields.PICKLISTSTATUSNAME))
    Assert.Equal("TL" & list.ReturnValue, _dal.PickList.Get(list.ReturnValue).Data.Rows(0).Field(Of String)(Silos.PickList.Fields.SUBTITLETEXT))
    ' Transfer Lists keeps to the cage and dates asked, and names the list's cage
    Dim listed = Function(name As String, from As Date) _dal.PickList_List.Get(DateFrom:=from, FilterStockCageStockLocationName:=name).Data.AsEnumerable() _
                                                       .Where(Function(r) r.Field(Of Integer)(Silos.PickList_List.Fields.PICKLISTID) = CInt(list.ReturnValue)).ToList()
    Assert.Equal(cage, listed(cage, Date.Today).Single().Field(Of String)(Silos.PickList_List.Fields.FILTERSTOCKCAGESTOCKLOCATIONNAME))
    Assert.Empty(listed("C0", Date.Today))
    Assert.Empty(listed(cage, Date.Today.AddDays(1)))
    Dim moved = _dal.StockLocation_SimpleList.Get(CInt(cage.Substring(1)), False, Nothing).Data.Rows(0)
    Assert.Equal(2, moved.Field(Of Integer)(Silos.StockLocation_SimpleList.Fields.LOCATIONID))
  End Sub

  <Fact>
  Public Sub StocktakeCompletesOnlyOnceItsCageIsAndAScannedAssetIsRefusedAgain()
    Dim serial = "STK-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim cage = CagedAsset(serial)
    CagedAsset(serial & "-B") ' another cage, not on the stocktake
    Dim stocktake = _dal.StockTake.Save(1, Nothing, 3, Nothing)
    Dim line = _dal.StocktakeStockLocation_StockCage.Save(stocktake.ReturnValue, Nothing, cage)
    Assert.True(line.Success, line.ExtendedErrorMessage)
    Dim screen = OpenScreen(Of Stocktake.Details.Fields)(GetType(Stocktake.Details.Configuration), New Stocktake.Details.SpawnParameters With {.StocktakeID = stocktake.ReturnValue})

    Dim scan = OpenDialog(Of StocktakeAsset.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(StocktakeAsset.Editor.Configuration), New StocktakeAsset.Editor.SpawnParameters With {.StocktakeID = stocktake.ReturnValue, .StocktakeStockLocationID = line.ReturnValue}))
    Type(scan.AssetSerialNoTextBox, serial)
    Assert.Null(Press(scan.MainSaveButton))
    Type(scan.AssetSerialNoTextBox, serial)
    Assert.Contains($"Asset '{serial}' has been scanned already", Press(scan.MainSaveButton))
    CloseDialog()
    _dal.ExpireAllCache()
    Dim assets = _dal.StocktakeAsset_FullList.Get(False, False, Nothing, stocktake.ReturnValue, Nothing, cage).Data
    Assert.Equal({"Expected"}, assets.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.StocktakeAsset_FullList.Fields.STOCKTAKEITEMSTATUSNAME)))
    Assert.True(assets.Rows(0).Field(Of Boolean)(Silos.StocktakeAsset_FullList.Fields.ISCURRENTUSER)) ' scanned by this user

    Assert.Contains("must be complete first", Press(screen.CompleteStocktakeButton, "Yes"))
    Dim complete = OpenDialog(Of StocktakeStockLocation_StockCageComplete.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(StocktakeStockLocation_StockCageComplete.Editor.Configuration), New StocktakeStockLocation_StockCageComplete.Editor.SpawnParameters With {.StocktakeStockLocationID = line.ReturnValue}))
    Press(complete.MainSaveButton, "Yes")
    If App.MainForm.CurrentDialog IsNot Nothing Then CloseDialog()
    Assert.Null(Press(screen.CompleteStocktakeButton, "Yes"))
    _dal.ExpireAllCache()
    Assert.True(_dal.StockTake.Get(stocktake.ReturnValue).Data.Rows(0).Field(Of Boolean)(Silos.StockTake.Fields.ISCOMPLETE))
    ' Stock Cages lists the cage's last stocktake and the days since, and its date filter keeps to it.
    Dim cages = Function(from As Date) _dal.StockLocation_StockCageList.Get(StockLocationName:=cage, LastNonAssetAuditStocktakeDateFrom:=from).Data.AsEnumerable().ToList()
    Assert.Equal("0", cages(Date.Today).Single().Field(Of String)(Silos.StockLocation_StockCageList.Fields.DAYSSINCELASTNONASSETAUDITSTOCKTAKE))
    Assert.Empty(cages(Date.Today.AddDays(1)))
  End Sub

  ''' <summary>Completing a stocktake's cage marks its still pending asset Missing only when "Mark Pending Assets As Missing?" is Yes.</summary>
  <Fact>
  Public Sub PendingAssetIsMissingOnlyWhenTheCompleteAnswerIsYes()
    For Each answer In {5, 4} ' No, then Yes
      Dim cage = CagedAsset("PND-" & Guid.NewGuid().ToString("N").Substring(0, 8))
      Dim stocktake = _dal.StockTake.Save(1, Nothing, 3, Nothing)
      Dim line = _dal.StocktakeStockLocation_StockCage.Save(stocktake.ReturnValue, Nothing, cage)
      Assert.True(_dal.StocktakeStockLocation_Complete.Execute(line.ReturnValue, answer).Success)
      _dal.ExpireAllCache()
      Dim asset = _dal.StocktakeAsset_FullList.Get(False, False, Nothing, stocktake.ReturnValue, Nothing, cage).Data.Rows(0)
      Assert.Equal(If(answer = 4, "Missing", "Pending"), asset.Field(Of String)(Silos.StocktakeAsset_FullList.Fields.STOCKTAKEITEMSTATUSNAME))
    Next
  End Sub

  ''' <summary>Add to Re-Sort Stocktake: a handling unit's cage comes with its assets Pending, so one scanned there is
  ''' Expected and one left unscanned is Missing when the cage is completed.</summary>
  <Fact>
  Public Sub HandlingUnitsCageComesWithItsAssetsPending()
    Dim serial = "HUS-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim unit = CInt(_dal.StockLocation_BatchAddHandlingUnit.Execute(Nothing, 1, False, 1, Nothing).ReturnValue)
    Dim cages = {CagedAsset(serial, "H" & unit), CagedAsset(serial & "-B", "H" & unit)}
    Dim stocktake = CInt(_dal.StockTake.Save(1, Nothing, 6, Nothing).ReturnValue)
    Assert.True(_dal.StocktakeStockLocation_HandlingUnit.Execute(unit, stocktake).Success) ' as the editor's Save
    Dim lines = _dal.StocktakeStockLocation_StockLocationList.Get(stocktake).Data.AsEnumerable().OrderBy(Function(r) r.Field(Of Integer)(Silos.StocktakeStockLocation_StockLocationList.Fields.STOCKLOCATIONID)).Select(Function(r) r.Field(Of Integer)(Silos.StocktakeStockLocation_StockLocationList.Fields.STOCKTAKESTOCKLOCATIONID)).ToArray()
    Assert.True(_dal.StocktakeAsset.Save(Nothing, Nothing, serial, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, lines(0), Nothing, Nothing, Nothing, Nothing, Nothing).Success)
    Assert.True(_dal.StocktakeStockLocation_Complete.Execute(lines(1), 4).Success)
    _dal.ExpireAllCache()
    Assert.Equal({"Expected", "Missing"}, cages.Select(Function(c) _dal.StocktakeAsset_FullList.Get(False, False, Nothing, stocktake, Nothing, c).Data.Rows(0).Field(Of String)(Silos.StocktakeAsset_FullList.Fields.STOCKTAKEITEMSTATUSNAME)))
  End Sub

  ''' <summary>A stocktake by warehouse stock location is offered its location's places (its Warehouse Stock Locations grid's choices);
  ''' Add Stock Item shows a known item's status before Save, and a cage scanned in its handling unit (the unit scanned first,
  ''' so it is the parent) is Expected, as the completion counts it. The cages of the place's units come on Pending In Pending HU,
  ''' Pending once their unit is scanned, those of a unit scanned there from elsewhere Pending In Unexpected HU; completion with
  ''' Yes makes them Missing, Missing In Missing HU and Missing From Unexpected HU, as Stocktake Details counts them. A dispatch pallet
  ''' in a unit comes on as its cages do, and X takes its scan back; X on an unexpected unit takes back its cages, scanned or not.</summary>
  <Fact>
  Public Sub StockLocationStocktakeIsOfferedTheLocationsPlaces()
    Dim rack = "RACK-" & Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim place = CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, LocationID, StockLocationNoText, IsActive) VALUES (1, 1, @p0, true) RETURNING StockLocationID", rack))
    _dal.ExpireAllCache()
    Dim places = _dal.StockLocation_StockLocationList.Get(False, 1, Nothing, True, Nothing, Nothing).Data
    Assert.Contains(rack, places.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)))

    Dim units = New Integer?() {place, place, Nothing, Nothing}.Select(Function(p) "H" & _dal.StockLocation_BatchAddHandlingUnit.Execute(Nothing, 1, True, 1, p).ReturnValue).ToArray() ' the 3rd and 4th elsewhere
    Dim newCage = Function(u As String) "C" & _dal.StockLocation_AddStockCage.Execute(Nothing, 2, 1, ParentStockLocationName:=u).ReturnValue
    Dim unit = units(0), cage = newCage(unit), cages = {newCage(unit), newCage(units(1)), newCage(units(2))}, stray = newCage(Nothing)
    Dim lost = {units(3), newCage(units(3)), newCage(units(3))}, pallet = "P" & _dal.StockLocation_AddDispatchPallet.Execute(Nothing, 1, 1, unit).ReturnValue
    Dim stocktake = CInt(_dal.StockTake.Save(1, Nothing, 1, Nothing).ReturnValue)
    Dim line = CInt(_dal.StocktakeStockLocation_StockLocation.Save(place, stocktake, Nothing).ReturnValue)
    Dim statusOf = Function(names As String())
                     _dal.ExpireAllCache()
                     Dim rows = _dal.StocktakeItem_FullList.Get(False, False, line, Nothing, Nothing, stocktake, False, False).Data.AsEnumerable()
                     Return names.Select(Function(c) rows.SingleOrDefault(Function(r) r.Field(Of String)(Silos.StocktakeItem_FullList.Fields.STOCKLOCATIONNAME) = c)?.Field(Of String)(Silos.StocktakeItem_FullList.Fields.STOCKTAKEITEMSTATUSNAME)).ToArray()
                   End Function
    Dim seen = statusOf({pallet}).ToList() ' the pallet's status before each scan and after
    Dim add = OpenDialog(Of StocktakeItem.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(StocktakeItem.Editor.Configuration), New StocktakeItem.Editor.SpawnParameters With {.StocktakeID = stocktake, .StocktakeStockLocationID = line}))
    For Each item In {unit, cage, pallet, units(1), stray, lost(0), lost(1), units(2)} ' typed and the box left: its look-up, then Save
      Assert.Equal(If(item = lost(1), "Expected In Unexpected HU", If({units(2), stray, lost(0)}.Contains(item), "Unexpected", "Expected")), Ui.OnUI(_form, Function()
                                                Dim box = add.StockLocationNameTextBox.Controls(0)
                                                box.Focus()
                                                box.Text = item
                                                GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
                                                Return CStr(add.StocktakeItemStatusNameTextBox.Value)
                                              End Function))
      Assert.Null(Press(add.MainSaveButton))
      seen.AddRange(statusOf({pallet}))
    Next
    Assert.Equal(units(2), add.ParentHandlingUnitStockLocationNameTextBox.Value)
    CloseDialog()
    Assert.Equal({"Pending In Pending HU", "Pending", "Expected"}, seen.Distinct())
    ' X and Save on Add Stocktake Items take back the scans of units(1) (Pending again, its cage Pending In Pending HU), stray and lost(0) (gone, with its cages) and pallet (Pending)
    Dim itemsScreen = OpenScreen(Of StocktakeItem.Details.Fields)(GetType(StocktakeItem.Details.Configuration), New StocktakeItem.Details.SpawnParameters With {.StocktakeID = stocktake, .StocktakeStockLocationID = line})
    Dim view = Ui.OnUI(_form, Function() Ui.Descendants(itemsScreen.StocktakeItemGrid).OfType(Of DataGridView)().First())
    For Each item In {units(1), stray, lost(0), pallet}
      _form.BeginInvoke(New Action(Sub()
                                     view.CurrentCell = view.Rows.Cast(Of DataGridViewRow)().Single(Function(r) item.Equals(r.Cells(Silos.StocktakeItem_FullList.Fields.STOCKLOCATIONNAME).Value)).Cells("STOCKTAKEITEMGRID_DELETEBUTTON")
                                     GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New DataGridViewCellEventArgs(view.CurrentCell.ColumnIndex, view.CurrentCell.RowIndex)})
                                   End Sub))
    Next
    Assert.Null(Press(itemsScreen.StocktakeItemSaveButton))
    Assert.Equal({Nothing, Nothing, Nothing, "Pending"}, statusOf(lost.Append(pallet).ToArray()))
    Dim counts = _dal.StocktakeStockLocation_StocktakeItemCount.Get(line).Data.Rows(0)
    Assert.Equal({1, 1, 0, 1, 1, 1, 1}, {Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDHANDLINGUNITCOUNT, Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDSTOCKCAGECOUNT,
                             Silos.StocktakeStockLocation_StocktakeItemCount.Fields.UNEXPECTEDSTOCKCAGECOUNT, Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGSTOCKCAGECOUNT,
                             Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGHANDLINGUNITCOUNT, Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGINPENDINGHUCOUNT,
                             Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGINUNEXPECTEDHUCOUNT}.Select(Function(f) counts.Field(Of Integer)(f)))
    Dim complete = OpenDialog(Of StocktakeStockLocation_StockLocationComplete.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(StocktakeStockLocation_StockLocationComplete.Editor.Configuration), New StocktakeStockLocation_StockLocationComplete.Editor.SpawnParameters With {.StocktakeStockLocationID = line}))
    Assert.Null(Press(complete.MainSaveButton, "Yes"))
    Assert.Contains("* 3 Pending Items(s) will be marked as Missing", _asked)
    Ui.WaitUntil(Function() App.MainForm.CurrentDialog Is Nothing, "the dialog to close")
    Assert.Equal({"Missing", "Missing", "Missing In Missing HU", "Missing From Unexpected HU"}, statusOf({units(1)}.Concat(cages).ToArray()))
    Dim details = _dal.StockTake.Get(stocktake).Data.Rows(0)
    Assert.Equal("1 of 6", details.Field(Of String)(Silos.StockTake.Fields.MISSINGINMISSINGHUTEXT))
  End Sub

  ''' <summary>Stocktakes' filters: the ref typed, the stocktake dates and the status each narrow the list.</summary>
  <Fact>
  Public Sub StocktakesListFiltersByRefDateAndStatus()
    Dim open = CInt(_dal.StockTake.Save(1, Nothing, 3, Nothing).ReturnValue)
    Dim cancelled = CInt(_dal.StockTake.Save(1, Nothing, 3, Nothing).ReturnValue)
    Assert.True(_dal.Stocktake_Cancel.Execute(cancelled).Success)
    _dal.ExpireAllCache()
    Dim ids = Function(list As DataTable) list.AsEnumerable().Select(Function(r) r.Field(Of Integer)(Silos.Stocktake_List.Fields.STOCKTAKEID)).Where(Function(id) id = open OrElse id = cancelled).ToArray()
    Assert.Equal({cancelled}, ids(_dal.Stocktake_List.Get(StocktakeStatusID:=3).Data))
    Assert.Equal({cancelled}, ids(_dal.Stocktake_List.Get(StocktakeRef:="st" & cancelled).Data))
    Assert.Equal({open, cancelled}, ids(_dal.Stocktake_List.Get(DateFrom:=Date.Today, DateTo:=Date.Today).Data))
    Assert.Empty(ids(_dal.Stocktake_List.Get(DateFrom:=Date.Today.AddDays(1)).Data))
    Assert.Empty(ids(_dal.Stocktake_List.Get(DateTo:=Date.Today.AddDays(-1)).Data))
  End Sub

  ''' <summary>
  ''' A With Resort stocktake: Add Stocktake Asset's search gives a cage's pending asset Expected, with the handling unit its cage
  ''' was made in, and another asset Unexpected (so a re-sort cage can be given), the Conveyor Settings' drop-down offers the open place, Stocktake Details shows its
  ''' handling unit and asset audit texts and the asset filter the asset statuses, and a completed place says who completed it.
  ''' </summary>
  <Fact>
  Public Sub WithResortStocktakeSearchStatusesCountsAndPlaces()
    Dim serial = "RES-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim unit = "H" & _dal.StockLocation_BatchAddHandlingUnit.Execute(Nothing, 1, False, 1, Nothing).ReturnValue
    Dim cage = CagedAsset(serial, unit)
    CagedAsset(serial & "-B")
    Dim stocktake = CInt(_dal.StockTake.Save(1, Nothing, 2, Nothing).ReturnValue)
    Dim place = CInt(_dal.StocktakeStockLocation_StockCage.Save(stocktake, Nothing, cage).ReturnValue)
    For Each scan In {(serial, 1, unit), (serial & "-B", 2, Nothing)}
      Dim found = _dal.Asset_StockTakeSearch.Get(place, scan.Item1).Data.Rows(0)
      Assert.Equal(scan.Item2, found.Field(Of Integer?)(Silos.Asset_StockTakeSearch.Fields.STOCKTAKEITEMSTATUSID))
      Assert.Equal(scan.Item3, found.Field(Of String)(Silos.Asset_StockTakeSearch.Fields.PARENTSTOCKLOCATIONFULLNAME))
      Assert.Equal(place, found.Field(Of Integer?)(Silos.Asset_StockTakeSearch.Fields.STOCKTAKESTOCKLOCATIONID))
    Next
    Dim offered = Function() _dal.StocktakeStockLocation_SimpleList.Get(Nothing, Nothing, False, True, True).Data.AsEnumerable().Any(Function(r) r.Field(Of Integer)(Silos.StocktakeStockLocation_SimpleList.Fields.STOCKTAKESTOCKLOCATIONID) = place)
    Assert.True(offered())
    Dim details = _dal.StockTake.Get(stocktake).Data.Rows(0)
    Assert.Equal("0 of 1", details.Field(Of String)(Silos.StockTake.Fields.PENDINGINPENDINGHUTEXT))
    Assert.Equal("0 of 1", details.Field(Of String)(Silos.StockTake.Fields.FOUNDINASSETAUDITTEXT))
    Dim statuses = _dal.StocktakeItemStatus.Get(Nothing, True, True, False).Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.StocktakeItemStatus.Fields.STOCKTAKEITEMSTATUSNAME)).ToList()
    Assert.Contains("Pending In Asset Audit", statuses)
    Assert.DoesNotContain("Pending In Pending HU", statuses)
    Assert.DoesNotContain("Duplicate", statuses)

    Assert.True(_dal.StocktakeStockLocation_Complete.Execute(place, 5).Success)
    _dal.ExpireAllCache()
    Assert.False(offered())
    Assert.False(String.IsNullOrEmpty(_dal.StocktakeStockLocation_StockLocationList.Get(stocktake).Data.Rows(0).Field(Of String)(Silos.StocktakeStockLocation_StockLocationList.Fields.COMPLETEDBYUSERINITIALS)))
  End Sub

  ''' <summary>Stock Cages after Clear: Filter on a location lists its cage, and the screen stays open.</summary>
  <Fact>
  Public Sub StockCagesAfterClearListsTheLocationsCages()
    Dim cage = CagedAsset("SCC-" & Guid.NewGuid().ToString("N").Substring(0, 8))
    _dal.ExpireAllCache()
    Dim screen = OpenScreen(Of StockLocation_StockCage.List.Fields)(GetType(StockLocation_StockCage.List.Configuration), New StockLocation_StockCage.List.SpawnParameters)
    Assert.Null(Press(screen.FilterPanelClearButton))
    _form.Invoke(New Action(Sub() screen.LocationIDFilterComboBox.SelectedValue = 1)) ' Location, as picked
    Assert.Null(Press(screen.FilterPanelFilterButton))
    Assert.Contains(cage, Ui.OnUI(_form, Function() screen.Grid.Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.StockLocation_StockCageList.Fields.STOCKLOCATIONNAME)).ToList()))
    Assert.Same(screen, Ui.OnUI(_form, Function() CType(_form.ScreenDock.ActiveWindow, RalnoRo.WinForms.Layout.Screens.ScreenWindow).Configuration.Fields))
  End Sub

  ''' <summary>Add Stocktake Assets: filtering on a cage already completed leaves Add Assets disabled.</summary>
  <Fact>
  Public Sub CompletedCageLeavesAddAssetsDisabled()
    Dim open = CagedAsset("OPN-" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Dim done = CagedAsset("CMP-" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Dim stocktake = _dal.StockTake.Save(1, Nothing, 3, Nothing)
    _dal.StocktakeStockLocation_StockCage.Save(stocktake.ReturnValue, Nothing, open)
    Dim line = _dal.StocktakeStockLocation_StockCage.Save(stocktake.ReturnValue, Nothing, done)
    Assert.True(_dal.StocktakeStockLocation_Complete.Execute(line.ReturnValue, 5).Success)
    Dim screen = OpenScreen(Of StocktakeAsset.Details.Fields)(GetType(StocktakeAsset.Details.Configuration), New StocktakeAsset.Details.SpawnParameters With {.StocktakeID = stocktake.ReturnValue, .StocktakeStockLocationName = open})
    Dim addEnabled = Function() Ui.OnUI(_form, Function() CType(screen.AddStocktakeAssetButton.ButtonControl, Control).Enabled)
    Assert.True(addEnabled())
    Type(screen.StocktakeStockLocationNameFilterTextBox, done)
    Assert.Null(Press(screen.FilterPanelFilterButton))
    Assert.False(addEnabled())
  End Sub

  Private Function OpenScreen(Of TFields)(configuration As Type, spawn As RalnoRo.WinForms.Interfaces.ISpawnParameters) As TFields
    Return Ui.OpenScreen(Of TFields)(_form, Sub() App.MainForm.OpenScreen(configuration, spawn, False))
  End Function

  ''' <summary>Opens a dialog by a screen's button (or a call as the screen makes it) and waits for its fields.</summary>
  Private Function OpenDialog(Of TFields)(button As Btn) As TFields
    Return OpenDialog(Of TFields)(Sub() button.ButtonControl.PerformClick())
  End Function

  Private Function OpenDialog(Of TFields)(open As Action) As TFields
    _form.BeginInvoke(open)
    Dim dialog As RalnoRo.WinForms.Layout.Screens.DialogForm = Nothing
    Ui.WaitUntil(Function()
                   dialog = App.MainForm.CurrentDialog
                   Return dialog IsNot Nothing AndAlso TypeOf dialog.Configuration.Fields Is TFields AndAlso dialog.IsHandleCreated AndAlso Ui.OnUI(Of Boolean)(dialog, Function() dialog.Visible)
                 End Function, GetType(TFields).FullName)
    Return CType(CObj(dialog.Configuration.Fields), TFields)
  End Function

  Private Sub CloseDialog()
    Dim dialog = App.MainForm.CurrentDialog
    Ui.OnUI(dialog, Function()
                      dialog.Close()
                      Return True
                    End Function)
    Ui.WaitUntil(Function() App.MainForm.CurrentDialog Is Nothing, "the dialog to close")
  End Sub

  Private Sub Type(box As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox, text As String)
    Ui.OnUI(_form, Function()
                     box.Value = text
                     Return True
                   End Function)
  End Sub

  ''' <summary>
  ''' Presses a button as a click does, answers its question boxes with the answer given, and gives the text of the
  ''' first other message box it shows (closed once read), or Nothing when none comes before the program is idle.
  ''' </summary>
  Private Function Press(button As Btn, Optional answer As String = Nothing) As String
    Ui.WaitUntil(Function() Ui.OnUI(_form, Function() CType(button.ButtonControl, Control).Enabled), button.Name & " enabled")
    Dim done As New Threading.ManualResetEventSlim()
    _form.BeginInvoke(New Action(Sub()
                                   button.ButtonControl.PerformClick()
                                   done.Set()
                                 End Sub))
    Dim shown As String = Nothing
    While shown Is Nothing
      Dim box = Ui.OnUI(_form, Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox")))
      If box Is Nothing Then
        If done.Wait(200) AndAlso Ui.OnUI(_form, Function() Not Application.OpenForms.Cast(Of Form)().Any(Function(f) f.GetType().Name.Contains("MessageBox"))) Then Exit While
        Continue While
      End If
      Dim text = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(box))
      Dim yes = Ui.OnUI(box, Function() Descendants(box).OfType(Of System.Windows.Forms.Button)().FirstOrDefault(Function(b) answer IsNot Nothing AndAlso b.Text.Replace("&", "") = answer))
      If yes IsNot Nothing Then
        _asked = text
        box.BeginInvoke(New Action(AddressOf yes.PerformClick))
      Else
        shown = text
        box.BeginInvoke(New Action(AddressOf box.Close))
      End If
      Ui.WaitUntil(Function() box.IsDisposed OrElse Not Ui.OnUI(_form, Function() box.Visible), "the message box to close")
    End While
    done.Wait(TimeSpan.FromSeconds(60))
    Return shown
  End Function

End Class
