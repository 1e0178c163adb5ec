' The conveyor web service stand-in (stubs/ConveyorWebService) as the API Testing screen
' (ConveyorTestHarness.Details) calls it: the screen's own buttons post to remote server 6, which this
' class points at a stand-in it starts on a free port, in front of DatabaseFixture's database.
Imports System.Net
Imports System.Net.Sockets
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Xunit
Imports Harness = GALROREN.Main.Screens.ConveyorTestHarness.Details
Imports Settings = GALROREN.Main.Screens.Config_ConveyorMode.Details

<Collection("database")>
Public Class ConveyorTests
  Implements IDisposable

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _conveyor As Process
  Private ReadOnly _dal As GALROREN.Common.DAL.AppDBService

  Public Sub New(db As DatabaseFixture)
    _db = db
    _dal = db.NewDataLayer()
    Dim l As New TcpListener(IPAddress.Loopback, 0)
    l.Start()
    Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
    l.Stop()
    Dim exe = IO.Directory.GetFiles(IO.Path.Combine(RepoRoot(), "stubs", "ConveyorWebService", "bin"), "ConveyorWebService.exe", IO.SearchOption.AllDirectories).First()
    _conveyor = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" --port {port} --pg-port {db.PgPort}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
    Using conn As New SqlConnection($"Data Source=127.0.0.1,{db.Port};Initial Catalog={DatabaseFixture.Database};User ID={DatabaseFixture.UserName};Password={DatabaseFixture.Password};Encrypt=False")
      conn.Open()
      Using cmd As New SqlCommand("UPDATE dbo.RemoteServer SET ServerName = '127.0.0.1', Port = @p0 WHERE RemoteServerID = 6", conn)
        cmd.Parameters.AddWithValue("@p0", port)
        cmd.ExecuteNonQuery()
      End Using
    End Using
    For i = 1 To 100
      Try
        Using c As New TcpClient("127.0.0.1", port)
          Exit For
        End Using
      Catch ex As SocketException
        Threading.Thread.Sleep(100)
      End Try
    Next
    WFSV.CurrentUser = New RalnoRo.WinForms.Security.DBUser With {.DisplayName = "Test", .UserRole = "Admin", .SecurityContext = New SecurityContext(_dal.DBUserPermission.Get(DatabaseFixture.User).Data)}
    ' Each test's stand-in has a port of its own; the helper keeps the address it read first.
    GetType(WebServiceHelper).GetField("_rootURL", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
  End Sub

  <Fact>
  Public Sub ApiTestingLogsInChecksInAndReSortsAgainstTheDatabase()
    Dim cfg As New Harness.Configuration()
    cfg.Initialise(New Harness.SpawnParameters())
    Dim fields = CType(CType(cfg, RalnoRo.WinForms.Base.Configuration).Fields, Harness.Fields)
    Dim logic As New Harness.BusinessLogic(cfg)
    Dim green = TrafficLightHelper.TrafficLightBGColour(Enums.TrafficLight.Green)
    Dim red = TrafficLightHelper.TrafficLightBGColour(Enums.TrafficLight.Red)

    ' Without a log in the service refuses; a wrong password is refused; the right one gives a key.
    logic.ConveyorMode_GetButton_Click(Nothing, Nothing)
    Shows(red, fields.ConveyorModeResponseTextBox)
    fields.UsernameTextBox.Value = DatabaseFixture.User
    fields.PasswordTextBox.Value = "not-the-password"
    logic.Login_PostButton_Click(Nothing, Nothing)
    Assert.Contains("The username or password is incorrect", CStr(fields.LoginResponseTextBox.Value))
    logic.Login_ClearButton_Click(Nothing, Nothing)
    fields.UsernameTextBox.Value = DatabaseFixture.User
    fields.PasswordTextBox.Value = DatabaseFixture.Password
    logic.Login_PostButton_Click(Nothing, Nothing)
    Shows(green, fields.LoginResponseTextBox)

    ' The mode and check-in delivery pallet come from the settings as Conveyor Settings saves them; the service
    ' keeps them until the save expires its cache.
    Dim client = NewClient(_db, "Conveyor client")
    Dim order = RunSql(_db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderNo) VALUES (@p0, @p0) RETURNING SalesOrderID", client)
    Dim pallet = "D" & CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, SalesOrderID, IsActive) VALUES (2, @p0, true) RETURNING StockLocationID", order))
    For Each mode In {Enums.ConveyorMode.PostCheckInReSort, Enums.ConveyorMode.CheckIn}
      Assert.True(_dal.Config_ConveyorModeID.Execute(mode, pallet).Success)
      Assert.False(WebServiceHelper.ExpireAllCache().IsCriticalError)
      logic.ConveyorMode_GetButton_Click(Nothing, Nothing)
      Assert.Contains($"""conveyorModeID"": {CInt(mode)},", CStr(fields.ConveyorModeResponseTextBox.Value))
    Next
    Assert.Contains("""conveyorModeName"": ""Check In""", CStr(fields.ConveyorModeResponseTextBox.Value))

    ' A check-in puts the asset on the conveyor, on that pallet and its order, and is listed with its lane among the API calls;
    ' the order's expected line keeps the asset type and contract the call does not send and gives them to the asset, which is
    ' Checked In and goes to the All Other Owners lane (3) by the owner its line's totals give it; the line, which has no
    ' manufacturer, takes the manufacturer and model the call names.
    Dim serial = "CNV" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim contract = RunSql(_db, "INSERT INTO dbo.ServiceContract (ServiceContractName) VALUES (@p0) RETURNING ServiceContractID", serial)
    RunSql(_db, "INSERT INTO dbo.SalesOrderLine (SalesOrderID, AssetSerialNo, AssetTypeID, ServiceContractID) VALUES (@p0, @p1, 1, @p2)", order, serial, contract)
    Dim model = RunSql(_db, "INSERT INTO dbo.AssetModel (AssetModelName, AssetTypeID) VALUES (@p0, 1) RETURNING AssetModelID", serial)
    RunSql(_db, "INSERT INTO dbo.Manufacturer (ManufacturerName) VALUES (@p0)", serial & " Ltd")
    logic.AssetCheckIn_ClearButton_Click(Nothing, Nothing)
    fields.AssetSerialNoTextBox.Value = serial
    fields.AssetModelTextBox.Value = serial
    fields.ManufacturerTextBox.Value = serial & " Ltd"
    logic.AssetCheckIn_PostButton_Click(Nothing, Nothing)
    Shows(green, fields.AssetCheckInResponseTextBox)
    Dim checkIn = _dal.AssetCheckIn_List.Get(Date.Today, Date.Today).Data.AsEnumerable().Single(Function(r) r.Field(Of String)("AssetSerialNo") = serial)
    Assert.Equal("Success", checkIn.Field(Of String)("ConveyorStatusName"))
    RunSql(_db, "UPDATE dbo.SalesOrderLine SET LabelClientID = @p0, BadgeClientID = @p0 WHERE AssetSerialNo = @p1", client, serial) ' its label's and badge's client
    Dim onConveyor = _dal.SalesOrderLine_ConveyorList.Get().Data.AsEnumerable().Single(Function(r) r.Field(Of String)("AssetSerialNo") = serial)
    Assert.Equal(pallet, onConveyor.Field(Of String)("DeliveryPalletStockLocationName"))
    Assert.StartsWith("Conveyor client", onConveyor.Field(Of String)("ConsignmentClientName"))
    Assert.StartsWith("Conveyor client", onConveyor.Field(Of String)("LabelClientName"))
    Assert.StartsWith("Conveyor client", onConveyor.Field(Of String)("BadgeClientName"))
    Assert.Equal(serial & " Ltd", onConveyor.Field(Of String)("ManufacturerName"))
    Assert.Equal(CInt(model), onConveyor.Field(Of Integer?)("AssetModelID"))
    Assert.Equal(1, CInt(RunSql(_db, "SELECT AssetTypeID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", serial)))
    Assert.Equal("1 9 " & CStr(contract), CStr(RunSql(_db, "SELECT AssetTypeID || ' ' || AssetStatusID || ' ' || ServiceContractID FROM dbo.Asset WHERE AssetSerialNo = @p0", serial)))
    Assert.Equal("3", checkIn.Field(Of String)("LaneNo"))

    ' Record Work and Move from Conveyor finds it (in stock, on the conveyor) and puts it in a cage: it leaves the conveyor
    ' and Conveyor CI Movements lists the move from its lane among the user's.
    Dim found = Function() _dal.Asset_SimpleSearch.Get(serial).Data.Rows(0)
    Assert.Equal({True, True}, {found().Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_SimpleSearch.Fields.ISINSTOCK), found().Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_SimpleSearch.Fields.ISCONVEYORORMOREWORKREQ)})
    Dim moved = _dal.SalesOrderLine_StockLayerStockLocationID.Execute(onConveyor.Field(Of Integer)("SalesOrderLineID"), OrdersData.NewCage(_db), "1")
    Assert.True(moved.Success, moved.ErrorMessage)
    _dal.ExpireAllCache()
    Assert.False(found().Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_SimpleSearch.Fields.ISCONVEYORORMOREWORKREQ))
    Assert.DoesNotContain(serial, _dal.SalesOrderLine_ConveyorList.Get().Data.AsEnumerable().Select(Function(r) r.Field(Of String)("AssetSerialNo")))
    Dim fromConveyor = _dal.Movement_CheckInMovedFromConveyorList.Get(True, False).Data.AsEnumerable().Single(Function(r) r.Field(Of String)("AssetSerialNo") = serial)
    Assert.Equal("Lane 3", fromConveyor.Field(Of String)("FromStockLocationName"))
    Assert.DoesNotContain("Check In", _dal.ConveyorMode.Get(Nothing, True).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("ModeName")))

    ' Conveyor Settings refuse a delivery pallet that does not exist; one that has gone since is refused at check-in, with no line made.
    Dim saved = _dal.Config_ConveyorModeID.Execute(Enums.ConveyorMode.CheckIn, "D99999999")
    Assert.False(saved.Success)
    Assert.Contains("Delivery Pallet 'D99999999' does not exist", saved.UserErrorMessage)
    RunSql(_db, "UPDATE dbo.Config SET DeliveryPalletStockLocationName = 'D99999999'")
    Assert.False(WebServiceHelper.ExpireAllCache().IsCriticalError)
    logic.AssetCheckIn_ClearButton_Click(Nothing, Nothing)
    fields.AssetSerialNoTextBox.Value = serial & "P"
    logic.AssetCheckIn_PostButton_Click(Nothing, Nothing)
    Shows(red, fields.AssetCheckInResponseTextBox)
    Assert.Contains("Delivery Pallet D99999999 does not exist", CStr(fields.AssetCheckInResponseTextBox.Value))
    Assert.Equal(0L, CLng(RunSql(_db, "SELECT count(*) FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", serial & "P")))
    Assert.True(_dal.Config_ConveyorModeID.Execute(Enums.ConveyorMode.CheckIn, pallet).Success)

    ' Re-sorting in check-in mode, or an unknown serial number, gets the service's refusal.
    logic.ConveyorLane_ByAssetSerialNo_ClearButton_Click(Nothing, Nothing)
    fields.ReSortAssetSerialNoTextBox.Value = serial
    logic.ConveyorLane_ByAssetSerialNo_PostButton_Click(Nothing, Nothing)
    Assert.Contains("The conveyor is not in a Re-Sort mode", CStr(fields.ReSortResponseTextBox.Value))
    Assert.True(_dal.Config_ConveyorModeID.Execute(Enums.ConveyorMode.PostCheckInReSort).Success)
    logic.ConveyorLane_ByAssetSerialNo_ClearButton_Click(Nothing, Nothing)
    fields.ReSortAssetSerialNoTextBox.Value = serial & "X"
    logic.ConveyorLane_ByAssetSerialNo_PostButton_Click(Nothing, Nothing)
    Shows(red, fields.ReSortResponseTextBox)
    Assert.Contains($"Asset Serial No {serial}X was not found", CStr(fields.ReSortResponseTextBox.Value))
    logic.ConveyorLane_ByAssetSerialNo_ClearButton_Click(Nothing, Nothing)
    fields.ReSortAssetSerialNoTextBox.Value = serial
    logic.ConveyorLane_ByAssetSerialNo_PostButton_Click(Nothing, Nothing)
    Shows(green, fields.ReSortResponseTextBox)
    Dim resorts = _dal.ConveyorAsset_List.Get(Date.Today, Date.Today).Data.AsEnumerable().Where(Function(r) r.Field(Of String)("AssetSerialNo").StartsWith(serial)).Select(Function(r) r.Field(Of String)("ConveyorStatusName")).ToList()
    Assert.Equal({"Error", "Error", "Success"}, resorts)
  End Sub

  ''' <summary>
  ''' Conveyor Settings gives a stock cage on an open "With Resort" stocktake a lane for Stocktake Re-Sort (Stock Cage Lane
  ''' Parameters' Save) and offers the cage for that mode with its place on the stocktake, the mode's setting; in that mode
  ''' API Testing's Re-Sort sends the cage's asset to the lane.
  ''' </summary>
  <Fact>
  Public Sub StocktakeReSortSendsACageOnTheStocktakeToItsLane()
    Dim serial = "RSO" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim cage = OrdersData.NewCage(_db)
    Dim order = OrdersData.NewOrder(_db, "Re-sort client " & serial)
    OrdersData.CheckIn(_dal, order.SalesOrderID, cage, serial)
    Dim totals = _dal.SalesOrderLine_CalcTotals.Execute(SalesOrderID:=order.SalesOrderID)
    Assert.True(totals.Success, totals.ErrorMessage)
    Dim stocktake = CInt(_dal.StockTake.Save(Nothing, Nothing, 2, Nothing).ReturnValue)
    Dim place = CInt(_dal.StocktakeStockLocation_StockCage.Save(stocktake, Nothing, cage).ReturnValue)
    Dim refreshed = _dal.ConveyorOutput_Refresh.Execute()
    Assert.True(refreshed.Success, refreshed.ErrorMessage)
    Dim cageId = CInt(RunSql(_db, "SELECT StockLocationID FROM dbo.StockLocation WHERE StockLocationName = @p0", cage))

    Dim cfg As New Settings.Configuration()
    cfg.Initialise(New Settings.SpawnParameters())
    Dim fields = CType(CType(cfg, RalnoRo.WinForms.Base.Configuration).Fields, Settings.Fields)
    Dim binder As New Settings.DataBinder(cfg)
    binder.RefreshControls()
    binder.RefreshTabFilters_ConveyorOutputTab()
    fields.ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue = Enums.ConveyorMode.StocktakeReSort
    binder.RefreshTabFilters_ConveyorOutputTab()
    fields.ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = cageId
    binder.Refresh_ConveyorOutputGrid()
    Dim row = fields.ConveyorOutputGrid.Data.Rows.Cast(Of DataRow)().Single()
    row("ConveyorLaneID") = 3
    row("COLUMN_HASCHANGED") = True
    fields.ConveyorOutputGrid.IsDirty = True
    Assert.True(binder.ConveyorOutputGrid_Save())

    Dim offered = _dal.ConveyorOutput_StockCageStockLocationName.Get(Enums.ConveyorMode.StocktakeReSort).Data.AsEnumerable().Single(Function(r) r.Field(Of Integer)("StockCageStockLocationID") = cageId)
    Assert.Equal(place, offered.Field(Of Integer?)("StocktakeStockLocationID"))
    Assert.True(_dal.Config_ConveyorModeID.Execute(Enums.ConveyorMode.StocktakeReSort, StocktakeReSortStocktakeStockLocationID:=place).Success)
    ' The settings read back (Main Details after Save) name the stocktake and cage of that place.
    Dim settings = _dal.Config_ConveyorMode.Get().Data.Rows(0)
    Assert.Equal("ST" & stocktake, settings.Field(Of String)(GALROREN.Common.DAL.Silos.Config_ConveyorMode.Fields.STOCKTAKERESORTSTOCKTAKEREF))
    Assert.Equal(stocktake, settings.Field(Of Integer)(GALROREN.Common.DAL.Silos.Config_ConveyorMode.Fields.STOCKTAKERESORTSTOCKTAKEID))
    Assert.Equal(cage, settings.Field(Of String)(GALROREN.Common.DAL.Silos.Config_ConveyorMode.Fields.STOCKTAKERESORTSTOCKCAGESTOCKLOCATIONNAME))
    Assert.False(WebServiceHelper.ExpireAllCache().IsCriticalError)
    Dim harness As New Harness.Configuration()
    harness.Initialise(New Harness.SpawnParameters())
    Dim api = CType(CType(harness, RalnoRo.WinForms.Base.Configuration).Fields, Harness.Fields)
    Dim logic As New Harness.BusinessLogic(harness)
    api.UsernameTextBox.Value = DatabaseFixture.User
    api.PasswordTextBox.Value = DatabaseFixture.Password
    logic.Login_PostButton_Click(Nothing, Nothing)
    logic.ConveyorLane_ByAssetSerialNo_ClearButton_Click(Nothing, Nothing)
    api.ReSortAssetSerialNoTextBox.Value = serial
    logic.ConveyorLane_ByAssetSerialNo_PostButton_Click(Nothing, Nothing)
    Assert.Contains("""conveyorNo"": 3", CStr(api.ReSortResponseTextBox.Value))

    ' Approved for dispatch, the cage's asset gives the refreshed cage its dispatch order (the grid's, and the Dispatch Pick cage's offer).
    Dim dispatchOrder = CInt(_dal.DispatchOrder.Save("PO-1", order.ClientID, Nothing, Nothing, order.ClientID, Nothing, Nothing, True, 1, False, Nothing).ReturnValue)
    Assert.True(_dal.SalesOrderLine_ApproveDispatch.Execute(CInt(RunSql(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", serial)), dispatchOrder, False).Success)
    Assert.True(_dal.ConveyorOutput_Refresh.Execute().Success)
    binder.Refresh_ConveyorOutputGrid()
    Assert.Equal(dispatchOrder, fields.ConveyorOutputGrid.Data.Rows.Cast(Of DataRow)().Single().Field(Of Integer?)("DispatchOrderNo"))
    Assert.Equal(dispatchOrder, _dal.ConveyorOutput_ByStockCageStockLocationID.Get(cageId).Data.AsEnumerable().Single().Field(Of Integer)("DispatchOrderID"))
  End Sub

  ''' <summary>Conveyor Settings' Save stores the mode as the screen sends it: an emptied mode, with the Check In pallet the
  ''' screen empties with it, is stored as none, and the screen reopened shows both empty.</summary>
  <Fact>
  Public Sub ConveyorSettingsStoresAnEmptiedMode()
    Dim order = OrdersData.NewOrder(_db, "Mode client " & Guid.NewGuid().ToString("N"))
    Dim pallet = "D" & CInt(RunSql(_db, "INSERT INTO dbo.StockLocation (StockLocationTypeID, SalesOrderID, IsActive) VALUES (2, @p0, true) RETURNING StockLocationID", order.SalesOrderID))
    Assert.True(_dal.Config_ConveyorModeID.Execute(Enums.ConveyorMode.CheckIn, pallet).Success)
    Dim open = Function()
                 Dim cfg As New Settings.Configuration()
                 cfg.Initialise(New Settings.SpawnParameters())
                 Dim binder As New Settings.DataBinder(cfg)
                 binder.RefreshControls()
                 Return (CType(CType(cfg, RalnoRo.WinForms.Base.Configuration).Fields, Settings.Fields), binder)
               End Function
    Dim screen = open()
    Assert.Equal(pallet, screen.Item1.DeliveryPalletStockLocationNameTextBox.Value)
    WFSV.IsSuppressEvents = True ' the boxes as the screen leaves them when the mode is emptied
    screen.Item1.ConveyorModeIDComboBox.SelectedValue = Nothing
    screen.Item1.DeliveryPalletStockLocationNameTextBox.Value = Nothing
    WFSV.IsSuppressEvents = False
    Assert.True(screen.Item2.Main_Save())
    Assert.Equal(0L, CLng(RunSql(_db, "SELECT count(*) FROM dbo.Config WHERE ConveyorModeID IS NOT NULL OR DeliveryPalletStockLocationName IS NOT NULL")))
    Dim reopened = open().Item1
    Assert.Equal({Nothing, Nothing}, {CObj(reopened.ConveyorModeIDComboBox.SelectedValue), reopened.DeliveryPalletStockLocationNameTextBox.Value})
  End Sub

  ''' <summary>Conveyor Settings' Owner Lanes grid saves a new owner's lane (its Save reads the row's state columns).</summary>
  <Fact>
  Public Sub OwnerLanesSavesAnOwnersLane()
    Dim owner = OrdersData.NewOrder(_db, "Lane owner " & Guid.NewGuid().ToString("N")).ClientID
    Dim cfg As New Settings.Configuration()
    cfg.Initialise(New Settings.SpawnParameters())
    Dim fields = CType(CType(cfg, RalnoRo.WinForms.Base.Configuration).Fields, Settings.Fields)
    Dim binder As New Settings.DataBinder(cfg)
    binder.RefreshControls()
    binder.Refresh_ConveyorLaneOwnerClientGrid()
    Dim row = fields.ConveyorLaneOwnerClientGrid.Data.Rows.Add()
    row("OWNERCLIENTID") = owner
    row("CONVEYORLANEID") = 3
    row("COLUMN_HASCHANGED") = True
    fields.ConveyorLaneOwnerClientGrid.IsDirty = True
    Assert.True(binder.ConveyorLaneOwnerClientGrid_Save())
    Assert.Equal(3, CInt(RunSql(_db, "SELECT ConveyorLaneID FROM dbo.ConveyorLaneOwnerClient WHERE OwnerClientID = @p0", owner)))
    ' the grid's Added By: who added the lane and when
    _dal.ExpireAllCache()
    Dim added = _dal.ConveyorLaneOwnerClient.Get().Data.AsEnumerable().Single(Function(r) r.Field(Of Integer?)("OWNERCLIENTID") = owner)
    Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), added.Field(Of String)("ADDEDTEXT"))
  End Sub

  ''' <summary>The response box's traffic light, with the response as the message when it differs.</summary>
  Private Shared Sub Shows(colour As Drawing.Color, response As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
    Assert.True(colour = response.ReadOnlyBackColor, CStr(response.Value))
  End Sub

  Private Shared Function RepoRoot() As String
    Dim dir = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
    While Not IO.File.Exists(IO.Path.Combine(dir.FullName, "GALROREN.slnx"))
      dir = dir.Parent
    End While
    Return dir.FullName
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    WFSV.CurrentUser = Nothing
    If Not _conveyor.HasExited Then _conveyor.Kill()
  End Sub

End Class
