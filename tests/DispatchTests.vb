' Dispatch orders through the Silos their screens call, as the screens call them, against the program's
' own database (DatabaseFixture): the dispatch order import and the undo-dispatch-approval import, the pick dialog
' onto a dispatch pallet, the pallet put on a dispatch load and the load dispatched. The helpers are OrdersTests'.
Imports System.IO
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.FileImportHelper
Imports GALROREN.Common.Helpers.FileImportHelper.Model
Imports OfficeOpenXml
Imports Xunit

<Collection("database")>
Public Class DispatchTests

  Private ReadOnly _db As DatabaseFixture

  Public Sub New(db As DatabaseFixture)
    _db = db
  End Sub

  ''' <summary>A dispatch order of the order's client with its address, as Dispatch Order Details saves it.</summary>
  Private Function NewDispatchOrder(dal As AppDBService, clientId As Integer, Optional isSpecifiedSerialNo As Boolean = True, Optional typeId As Integer? = Nothing) As Integer
    Dim addressId = CInt(dal.Address.Save("9 Quay Street", Nothing, Nothing, Nothing, Nothing, "HU2 2BB", "Hull").ReturnValue)
    Scalar(_db, "UPDATE dbo.Client SET MainAddressID = @p0 WHERE ClientID = @p1", addressId, clientId)
    ' The address drop-down offers the dispatch-to client's address by its short text.
    Dim offered = dal.Address_ByDispatchOrderID.Get(clientId, Nothing).Data.Rows(0)
    Assert.Equal("9 Quay Street, Hull, HU2 2BB", offered.Field(Of String)("ShortAddressText"))
    Dim saved = dal.DispatchOrder.Save("PO-1", clientId, Nothing, typeId, clientId, Nothing, addressId, isSpecifiedSerialNo, 1, False, Nothing)
    Assert.True(saved.Success, saved.ErrorMessage)
    Assert.True(dal.DispatchOrder_CalcTotals.Execute(CInt(saved.ReturnValue)).Success)
    Return CInt(saved.ReturnValue)
  End Function

  ''' <summary>Reads the workbook's serial numbers into the import table as the two import editors do.</summary>
  Private Sub StageImport(table As String, header As String, dispatchOrderId As Integer, ParamArray serials() As String)
    Dim workbook = Path.Combine(Path.GetTempPath(), $"{table}-{Guid.NewGuid():N}.xlsx")
    Using package As New ExcelPackage(New FileInfo(workbook))
      Dim sheet = package.Workbook.Worksheets.Add("Assets")
      sheet.Cells(1, 1).Value = header
      For i = 0 To serials.Length - 1
        sheet.Cells(i + 2, 1).Value = serials(i)
      Next
      package.Save()
    End Using
    Dim model As New ImportFileModel(workbook, Nothing, False, 1, 2)
    model.AddColumn("RowNo", Nothing, GetType(Integer))
    model.AddColumn("AssetSerialNo", header, GetType(String), 25, True)
    model.AddColumn("IsValid", Nothing, GetType(Boolean))
    model.AddColumn("ErrorMessage", Nothing, GetType(String))
    Dim helper As New ExcelImportHelper(model)
    Assert.True(helper.Import(Function(n, row) New SaveRowResult(Nothing, True)).IsSuccess)
    helper.ImportData.Columns.Add("DispatchOrderID", GetType(Integer))
    For Each row As DataRow In helper.ImportData.Rows
      row.SetField("DispatchOrderID", dispatchOrderId)
    Next
    Dim copied = helper.SQLBulkCopy(table)
    Assert.True(copied.IsSuccess, copied.ErrorMessage)
    File.Delete(workbook)
  End Sub

  ''' <summary>
  ''' The dispatch order import: an asset not of the client and a repeated serial number are invalid with their
  ''' reasons and block the commit; once discarded, the valid asset is approved onto the order. The undo import then
  ''' counts its own valid and invalid rows on the order (the import screen's tabs) and takes the asset off again.
  ''' </summary>
  <Fact>
  Public Sub DispatchOrderImportSplitsCommitsAndIsUndoneByItsOwnImport()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Dispatch import " & Guid.NewGuid().ToString("N").Substring(0, 6))
    CheckIn(dal, order.SalesOrderID, NewCage(_db), "DIM-1-" & order.SalesOrderID, "DIM-2-" & order.SalesOrderID)
    Dim dispatchOrderId = NewDispatchOrder(dal, order.ClientID)
    Dim one = "DIM-1-" & order.SalesOrderID, two = "DIM-2-" & order.SalesOrderID

    StageImport("DispatchOrderImport", "Serial No *", dispatchOrderId, one, "NO-SUCH-ASSET", two, two)
    Assert.True(dal.DispatchOrderImport_Validate.Execute(dispatchOrderId).Success)
    Assert.Equal({one}, dal.DispatchOrder_ValidImport.Get(dispatchOrderId).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("AssetSerialNo")))
    Dim reasons = dal.DispatchOrder_InvalidImport.Get(dispatchOrderId).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("ErrorMessage")).ToList()
    Assert.Contains("The serial number is not an asset of the consignment client in stock", reasons)
    Assert.Contains("The serial number is in the file more than once", reasons)
    Assert.StartsWith("*All invalid rows", dal.DispatchOrderImport_Commit.Execute(dispatchOrderId).ErrorMessage)
    Assert.True(dal.DispatchOrderImport_DeleteInvalid.Execute(dispatchOrderId).Success)
    Assert.True(dal.DispatchOrderImport_Commit.Execute(dispatchOrderId).Success)
    dal.ExpireAllCache()
    Assert.Equal(1, dal.DispatchOrder.Get(dispatchOrderId).Data.Rows(0).Field(Of Integer)("TotalAssetCount"))

    StageImport("UndoDispatchApprovalImport", "Serial No", dispatchOrderId, one, two)
    Assert.True(dal.UndoDispatchApprovalImport_Validate.Execute(dispatchOrderId).Success)
    dal.ExpireAllCache()
    Dim shown = dal.DispatchOrder.Get(dispatchOrderId).Data.Rows(0)
    Assert.Equal(1, shown.Field(Of Integer)("UndoDispatchApprovalImport_ValidCount"))
    Assert.True(shown.Field(Of Boolean)("HasUndoDispatchApprovalImport_InvalidImport"))
    Assert.True(dal.UndoDispatchApprovalImport_DeleteInvalid.Execute(dispatchOrderId).Success)
    Assert.True(dal.UndoDispatchApproval_Commit.Execute(dispatchOrderId).Success)
    Assert.Equal(0L, CLng(Scalar(_db, "SELECT count(*) FROM dbo.SalesOrderLine WHERE DispatchOrderID = @p0", dispatchOrderId)))
  End Sub

  ''' <summary>
  ''' Dispatch Approval lists the client's assets in stock on no dispatch order and not approved for destruction, with their
  ''' badge and label clients, stock item (its cage, by which the undo list is filtered too) and the manufacturer checked in with it;
  ''' approved, an asset leaves that list for the Undo Dispatch Approval list (only approved lines, not a picked one), whose ticked row (Undo) takes it off again.
  ''' The Owner filter and Approve All for Dispatch take the line's composite owner (check-in leaves its own owner empty), and
  ''' Approve All and Undo All by handling unit take the cage's handling unit, as the lists do (check-in leaves the line's empty).
  ''' </summary>
  <Fact>
  Public Sub DispatchApprovalListsFreeAssetsAndTheUndoListUndoesThem()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Dispatch approval " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Dim free = "DAF-" & order.SalesOrderID, doomed = "DAD-" & order.SalesOrderID, picked = "DAP-" & order.SalesOrderID
    Dim unit = "H" & CInt(Scalar(_db, "SELECT dbo.usp_ProcessStockLocation_BatchAddHandlingUnit(handlingunitcount => 1)"))
    Dim cage = "C" & CInt(Scalar(_db, "SELECT dbo.usp_ProcessStockLocation_AddStockCage(layercount => 1, parentstocklocationname => @p0)", unit))
    Dim maker = "Maker " & order.SalesOrderID ' the line's manufacturer, chosen at check-in
    Dim makerId = CInt(dal.Manufacturer.Save(Nothing, maker, Nothing, Nothing, Nothing).ReturnValue)
    Assert.True(dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, AssetSerialNo:=free, BadgeClientID:=order.ClientID, LabelClientID:=order.ClientID, StockCageStockLocationName:=cage, StockLayerStockLocationName:="1", ManufacturerID:=makerId).Success)
    CheckIn(dal, order.SalesOrderID, cage, doomed, picked)
    Assert.True(dal.SalesOrder_CalcTotals.Execute(order.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing).Success)
    Assert.True(dal.SalesOrderLine_ApproveAllForDestruction.Execute(AssetSerialNo:=doomed, SalesOrderID:=order.SalesOrderID, DestructionApprovedDate:=Date.Today).Success)
    Dim dispatchOrderId = NewDispatchOrder(dal, order.ClientID)
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET DispatchOrderID = @p0, DispatchApprovedStatusID = 2 WHERE AssetSerialNo = @p1", dispatchOrderId, picked)
    Dim listed = Function(owner As Integer?) dal.SalesOrderLine_DispatchApprovalList.Get(ConsignmentClientID:=order.ClientID, OwnerClientID:=owner, DispatchOrderID:=dispatchOrderId).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("AssetSerialNo")).ToList()
    Assert.Equal({free}, listed(Nothing))
    ' by its owner: from the database, and from the list already read (the data layer filters it on its owner column)
    Assert.Equal({free}, listed(order.ClientID))
    dal.ExpireAllCache()
    Assert.Equal({free}, listed(order.ClientID))
    Dim approvable = dal.SalesOrderLine_DispatchApprovalList.Get(ConsignmentClientID:=order.ClientID).Data.Rows(0)
    Dim clientName = CStr(Scalar(_db, "SELECT ClientName FROM dbo.Client WHERE ClientID = @p0", order.ClientID))
    Assert.Equal({clientName, clientName, cage, maker}, {approvable.Field(Of String)("BadgeClientName"), approvable.Field(Of String)("LabelClientName"), approvable.Field(Of String)("StockLocationName"), approvable.Field(Of String)("ManufacturerName")})

    Dim lineId = CInt(Scalar(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", free))
    Assert.True(dal.SalesOrderLine_ApproveDispatch.Execute(lineId, dispatchOrderId, False).Success)
    dal.ExpireAllCache()
    Assert.Empty(listed(Nothing))
    Dim row = dal.SalesOrderLine_UndoDispatchApprovalList.Get(DispatchOrderID:=dispatchOrderId, StockLocationName:=cage).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(cage, row.Field(Of String)("StockLocationName"))
    Dim undone = dal.SalesOrderLine_ApproveDispatch.Execute(lineId, dispatchOrderId, row.Field(Of Boolean?)("Undo").GetValueOrDefault())
    Assert.True(undone.Success, undone.ErrorMessage)
    Assert.Equal(1L, CLng(Scalar(_db, "SELECT count(*) FROM dbo.SalesOrderLine WHERE DispatchOrderID = @p0", dispatchOrderId)))
    Dim all = dal.SalesOrderLine_ApproveAllForDispatch.Execute(ConsignmentClientID:=order.ClientID, DispatchOrderID:=dispatchOrderId, OwnerClientID:=order.ClientID, HandlingUnitStockLocationName:=unit)
    Assert.True(all.Success, all.ErrorMessage)
    Assert.Equal(dispatchOrderId, CInt(Scalar(_db, "SELECT DispatchOrderID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lineId)))
    Dim undoneAll = dal.SalesOrderLine_UndoApproveAllForDispatch.Execute(DispatchOrderID:=dispatchOrderId, HandlingUnitStockLocationName:=unit)
    Assert.True(undoneAll.Success, undoneAll.ErrorMessage)
    Assert.Equal(1L, CLng(Scalar(_db, "SELECT count(*) FROM dbo.SalesOrderLine WHERE DispatchOrderID = @p0", dispatchOrderId)))
  End Sub

  ''' <summary>
  ''' Dispatch Approval refuses more assets than an asset line's Remaining: each line counts the order's assets
  ''' of its type against its Max Assets, the order sums its lines' Max Assets (no line hides Dispatch Approval), the
  ''' line records who saved it, and the stocktake editor's IsUpdated counts the order's totals again.
  ''' </summary>
  <Fact>
  Public Sub AssetLinesCountTheOrdersAssetsAgainstTheirMaxAssets()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Dispatch max " & Guid.NewGuid().ToString("N").Substring(0, 6))
    CheckIn(dal, order.SalesOrderID, NewCage(_db), "DMX-1-" & order.SalesOrderID, "DMX-2-" & order.SalesOrderID)
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET AssetTypeID = 1 WHERE SalesOrderID = @p0", order.SalesOrderID)
    Dim dispatchOrderId = NewDispatchOrder(dal, order.ClientID, False)
    Assert.Equal(0, dal.DispatchOrder.Get(dispatchOrderId).Data.Rows(0).Field(Of Integer?)("MaxAssetCount"))
    Assert.True(dal.DispatchOrderAssetType.Save(Nothing, 1, Nothing, dispatchOrderId, 1).Success)
    Assert.True(dal.DispatchOrderAssetType.Save(Nothing, 2, Nothing, dispatchOrderId, 3).Success)
    Dim lineId = CInt(Scalar(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", "DMX-1-" & order.SalesOrderID))
    Assert.True(dal.SalesOrderLine_ApproveDispatch.Execute(lineId, dispatchOrderId, False).Success)
    dal.ExpireAllCache()

    Dim lines = dal.DispatchOrderAssetType_List.Get(dispatchOrderId).Data.AsEnumerable().Select(
      Function(r) (r.Field(Of Integer)("AssetTypeID"), r.Field(Of Integer?)("TotalAssetCount"), r.Field(Of Integer?)("DispatchApprovedAssetCount"),
                   r.Field(Of Integer?)("RemainingAssetCount"), r.Field(Of Boolean?)("HasRemainingAsset"), r.Field(Of Boolean?)("HasSalesOrderLine"))).ToList()
    Assert.Equal({(1, CType(1, Integer?), CType(1, Integer?), CType(0, Integer?), CType(False, Boolean?), CType(True, Boolean?)),
                  (2, CType(0, Integer?), CType(0, Integer?), CType(3, Integer?), CType(True, Boolean?), CType(False, Boolean?))}, lines)
    Assert.All(dal.DispatchOrderAssetType_List.Get(dispatchOrderId).Data.AsEnumerable(), Sub(r) Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), r.Field(Of String)("LastUpdatedText")))
    Assert.Equal(4, dal.DispatchOrder.Get(dispatchOrderId).Data.Rows(0).Field(Of Integer?)("MaxAssetCount"))

    ' A stocktake re-sort put the second asset on the order; the editor's save tells the order.
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET DispatchOrderID = @p0, DispatchApprovedStatusID = 1 WHERE AssetSerialNo = @p1", dispatchOrderId, "DMX-2-" & order.SalesOrderID)
    Assert.True(dal.DispatchOrder_IsUpdated.Execute(dispatchOrderId).Success)
    dal.ExpireAllCache()
    Assert.Equal(2, dal.DispatchOrder.Get(dispatchOrderId).Data.Rows(0).Field(Of Integer)("TotalAssetCount"))
  End Sub

  ''' <summary>
  ''' Dispatch Load Details: Dispatch walks only the orders of the load's assets (not one added by hand with none), its
  ''' filters offer only its orders' dispatch-to clients, its orders grid row records who saved it and the load who added
  ''' it; the order drop-downs keep open orders (and, for a load, its own) and the load drop-downs open loads.
  ''' </summary>
  <Fact>
  Public Sub DispatchLoadWalksOnlyItsOwnOrders()
    Dim dal = OpenDataLayer(_db)
    Dim mine = NewOrder(_db, "Dispatch load mine " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Dim other = NewOrder(_db, "Dispatch load other " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Dim singleOrder = NewDispatchOrder(dal, mine.ClientID, typeId:=1), repeatOrder = NewDispatchOrder(dal, other.ClientID, typeId:=2)
    Dim load = CInt(dal.DispatchLoad.Save(Nothing, Nothing, "Driver", Nothing, 1, Nothing, "AB12 CDE", Nothing, False).ReturnValue)
    Dim otherLoad = CInt(dal.DispatchLoad.Save(Nothing, Nothing, "Driver", Nothing, 1, Nothing, "CD34 EFG", Nothing, False).ReturnValue)
    Assert.True(dal.DispatchLoadOrder.Save(load, Nothing, singleOrder, 25D).Success)
    Assert.True(dal.DispatchLoadOrder.Save(otherLoad, Nothing, repeatOrder, Nothing).Success)

    Assert.Empty(dal.DispatchOrder_ByDispatchLoadID.Get(load).Data.Rows)
    Assert.Equal({mine.ClientID}, dal.Client_DispatchToClientByDispatchLoadID.Get(load).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("DispatchToClientID")))
    Dim row = dal.DispatchLoadOrder.Get(load).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), row.Field(Of String)("LastUpdatedText"))
    Assert.StartsWith("DL", row.Field(Of String)("DispatchLoadNoText"))
    Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), dal.DispatchLoad.Get(load).Data.Rows(0).Field(Of String)("AddedText"))

    Assert.True(dal.DispatchOrder_Complete.Execute(singleOrder, False).Success)
    Assert.True(dal.DispatchLoad_Cancel.Execute(otherLoad).Success)
    dal.ExpireAllCache()
    Dim orders = Function(isAllOpen As Boolean, loadId As Integer?) dal.DispatchOrder_SimpleList.Get(Nothing, isAllOpen, loadId).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("DispatchOrderID")).ToList()
    Assert.DoesNotContain(singleOrder, orders(True, Nothing))
    Assert.Contains(repeatOrder, orders(True, Nothing))
    Assert.Contains(singleOrder, orders(False, load))
    Assert.DoesNotContain(singleOrder, orders(False, otherLoad))
    Dim loads = dal.DispatchLoad_SimpleList.Get(True).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("DispatchLoadID")).ToList()
    Assert.Contains(load, loads)
    Assert.DoesNotContain(otherLoad, loads)
  End Sub

  ''' <summary>
  ''' Dispatch Orders narrows by Dispatch Order No, the order dates, the status (-1 all open), Not Specified Serial No and
  ''' orders on a load with a transport cost, and shows each order's Max Assets.
  ''' </summary>
  <Fact>
  Public Sub DispatchOrderListAppliesEveryFilter()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Dispatch list " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Dim open = NewDispatchOrder(dal, order.ClientID), done = NewDispatchOrder(dal, order.ClientID, False)
    Assert.True(dal.DispatchOrderAssetType.Save(Nothing, 1, Nothing, done, 5).Success)
    Assert.True(dal.DispatchOrder_Complete.Execute(done, False).Success)
    Dim load = CInt(dal.DispatchLoad.Save(Nothing, Nothing, "Driver", Nothing, 1, Nothing, "AB12 CDE", Nothing, False).ReturnValue)
    Assert.True(dal.DispatchLoadOrder.Save(load, Nothing, open, 40D).Success)
    Dim no = CInt(Scalar(_db, "SELECT DispatchOrderNo FROM dbo.DispatchOrder WHERE DispatchOrderID = @p0", open))
    Dim listed = Function(f As Func(Of GALROREN.Common.DAL.Silos.DispatchOrder_List.CacheItem)) As List(Of Integer)
                   dal.ExpireAllCache()
                   Return f().Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("DispatchOrderID")).ToList()
                 End Function
    Dim c = order.ClientID
    Assert.Equal({open}, listed(Function() dal.DispatchOrder_List.Get(DispatchOrderNo:=no, ConsignmentClientID:=c)))
    Assert.Equal({open}, listed(Function() dal.DispatchOrder_List.Get(ConsignmentClientID:=c, FilterDispatchOrderStatusID:=-1)))
    Assert.Equal({done}, listed(Function() dal.DispatchOrder_List.Get(ConsignmentClientID:=c, FilterDispatchOrderStatusID:=2)))
    Assert.Equal({done}, listed(Function() dal.DispatchOrder_List.Get(ConsignmentClientID:=c, IsNotSpecifiedSerialNo:=True)))
    Assert.Equal({open}, listed(Function() dal.DispatchOrder_List.Get(ConsignmentClientID:=c, HasNonZeroTransportCostDispatchLoadOrder:=True)))
    Assert.Empty(listed(Function() dal.DispatchOrder_List.Get(ConsignmentClientID:=c, OrderDateFrom:=Date.Today.AddDays(1))))
    Assert.Equal({open, done}, listed(Function() dal.DispatchOrder_List.Get(ConsignmentClientID:=c, OrderDateFrom:=Date.Today, OrderDateTo:=Date.Today)))
    Assert.Equal(5, dal.DispatchOrder_List.Get(ConsignmentClientID:=c).Data.AsEnumerable().Single(Function(r) r.Field(Of Integer)("DispatchOrderID") = done).Field(Of Integer?)("MaxAssetCount"))
  End Sub

  ''' <summary>
  ''' A certificate of destruction names the set-up's document control text, the client's WEEE contact and the permit in
  ''' force on its destroyed date (a WEEE permit makes a WEEE certificate); Asset Destruction lists each asset of the cage
  ''' with its label client, its order's receipt reference and its owner, Destruction Approval (by the cage's handling unit)
  ''' with its label client, receipt reference and handling unit, and Batch Asset Destruction (of the handling unit) with all
  ''' of them and its cage.
  ''' </summary>
  <Fact>
  Public Sub CertificateNamesItsPermitAndWeeeContact()
    Dim dal = OpenDataLayer(_db)
    Dim name = "Certificate permit " & Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim order = NewOrder(_db, name)
    Dim unit = "H" & CInt(Scalar(_db, "SELECT dbo.usp_ProcessStockLocation_BatchAddHandlingUnit(handlingunitcount => 1)"))
    Dim cage = "C" & CInt(Scalar(_db, "SELECT dbo.usp_ProcessStockLocation_AddStockCage(layercount => 1, parentstocklocationname => @p0)", unit))
    CheckIn(dal, order.SalesOrderID, cage, "CPW-" & order.SalesOrderID)
    Assert.True(dal.SalesOrder_CalcTotals.Execute(order.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing).Success)
    Scalar(_db, "UPDATE dbo.SalesOrder SET WeighbridgeTicketName = 'WB-' || SalesOrderID WHERE SalesOrderID = @p0; UPDATE dbo.SalesOrderLine SET LabelClientID = @p1 WHERE SalesOrderID = @p0", order.SalesOrderID, order.ClientID)
    Dim listed = dal.SalesOrderLine_OperativeDestructionList.Get(cage).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal((name, "WB-" & order.SalesOrderID, name), (listed.Field(Of String)("LabelClientName"), listed.Field(Of String)("WeighbridgeTicketName"), listed.Field(Of String)("OwnerClientName")))
    Dim approvable = dal.SalesOrderLine_DestructionApprovalList.Get(SalesOrderID:=order.SalesOrderID, HandlingUnitStockLocationName:=unit).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal((name, "WB-" & order.SalesOrderID, unit), (approvable.Field(Of String)("LabelClientName"), approvable.Field(Of String)("WeighbridgeTicketName"), approvable.Field(Of String)("HandlingUnitStockLocationName")))

    Assert.True(dal.Contact.Save(Nothing, order.ClientID, Nothing, Nothing, Nothing, Nothing, "Ada", True, False, "Lane", Nothing, Nothing, Nothing, "Compliance Lead", Nothing, True, False, False, False, False, False, False).Success)
    Scalar(_db, "INSERT INTO dbo.DestructionPermit (PermitNo, FromDate, ToDate, IsWEEE) VALUES ('EPR-OLD', current_date - 400, current_date - 1, false), ('EPR-' || @p0, current_date - 1, current_date + 1, true)", order.SalesOrderID)
    Dim control = CStr(Scalar(_db, "UPDATE dbo.Config SET DestructionCertificateDocumentControlText = coalesce(DestructionCertificateDocumentControlText, 'DOC-CTL-1') RETURNING DestructionCertificateDocumentControlText"))
    Assert.True(dal.SalesOrderLine_ApproveAllForDestruction.Execute(SalesOrderID:=order.SalesOrderID, DestructionApprovedDate:=Date.Today).Success)
    Dim batch = dal.SalesOrderLine_DestructionList.Get(Date.Today, unit).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({name, name, "WB-" & order.SalesOrderID, unit, cage}, {"OwnerClientName", "LabelClientName", "WeighbridgeTicketName", "HandlingUnitStockLocationName", "StockLocationName"}.Select(Function(c) batch.Field(Of String)(c)))
    Assert.True(dal.SalesOrderLine_DestroyAll.Execute(Date.Today, unit, False).Success)
    Dim id = CInt(Scalar(_db, "SELECT DestructionCertificateID FROM dbo.DestructionCertificate WHERE ConsignmentClientID = @p0", order.ClientID))
    Dim certificate = dal.DestructionCertificate.Get(id).Data.Rows(0)
    Assert.Equal(("EPR-" & order.SalesOrderID, True, "Ada Lane", "Compliance Lead", control),
                 (certificate.Field(Of String)("PermitNo"), certificate.Field(Of Boolean)("IsWEEE"), certificate.Field(Of String)("WEEEContactName"),
                  certificate.Field(Of String)("WEEEContactPosition"), certificate.Field(Of String)("DocumentControlText")))
    Scalar(_db, "DELETE FROM dbo.DestructionPermit WHERE PermitNo IN ('EPR-OLD', 'EPR-' || @p0)", order.SalesOrderID)
  End Sub

  ''' <summary>
  ''' Picking by the pick dialog: the scanned asset of an order made available to pick goes on a new dispatch pallet
  ''' (a pallet or layer that does not exist is refused), which, closed, is offered to a dispatch load; taken off the load
  ''' again, the load drops its order but not one added by hand and is Open; put on the load and dispatched, the asset is
  ''' Dispatched, the load shows it and the pallet is Dispatched, while the order's asset on another pallet stays picked
  ''' (the order is not completed, nor the one added by hand with no asset, which Dispatch does not walk). An open pallet is not offered to a load. Dispatch Loads lists the load by its status
  ''' with its pallets and dispatch-to client and address. Assign All puts the other closed pallet, not only its assets,
  ''' on a second load (Dispatch Loads counts it).
  ''' </summary>
  <Fact>
  Public Sub PickedPalletIsLoadedOnceClosedAndDispatched()
    Dim dal = OpenDataLayer(_db)
    Dim clientName = "Dispatch pick " & Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim order = NewOrder(_db, clientName)
    Dim serial = "DPK-" & order.SalesOrderID, other = "DPO-" & order.SalesOrderID
    CheckIn(dal, order.SalesOrderID, NewCage(_db), serial, other)
    Assert.True(dal.SalesOrder_CalcTotals.Execute(order.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing).Success)
    Dim dispatchOrderId = NewDispatchOrder(dal, order.ClientID)
    Dim lineId = CInt(Scalar(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", serial))
    Dim otherId = CInt(Scalar(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", other))
    Assert.True(dal.SalesOrderLine_ApproveDispatch.Execute(lineId, dispatchOrderId, False).Success)
    Assert.True(dal.SalesOrderLine_ApproveDispatch.Execute(otherId, dispatchOrderId, False).Success)
    Assert.True(dal.DispatchOrder_AvailableToProcess.Execute(dispatchOrderId, False).Success)

    Dim asset = dal.Asset_DispatchOrderProcessing.Get(CInt(Scalar(_db, "SELECT AssetID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lineId))).Data.Rows(0)
    Assert.True(asset.Field(Of Boolean)("IsAssetDispatchOrderAvailableToProcess"))
    Assert.Equal(dispatchOrderId, asset.Field(Of Integer?)("DispatchOrderID"))
    Assert.True(dal.StockLocation_AddDispatchPallet.Execute(dispatchOrderId, 1, Nothing, Nothing).Success)
    Dim pallet = dal.StockLocation_SuggestedDispatchPallet.Get(asset.Field(Of Integer)("AssetID"), dispatchOrderId).Data.Rows(0)
    Dim palletId = pallet.Field(Of Integer)("DispatchPalletStockLocationID")
    Dim pick = Function(layerName As String, palletName As String, id As Integer) dal.SalesOrderLine_DispatchLayerStockLocationID.Execute(layerName, palletName, Nothing, id, dispatchOrderId, Nothing, Nothing, Nothing, Nothing)
    Assert.Contains("Dispatch Pallet 'P0' does not exist", pick("1", "P0", lineId).ErrorMessage)
    Assert.Contains("has no layer '9'", pick("9", pallet.Field(Of String)("DispatchPalletStockLocationName"), lineId).ErrorMessage)
    Assert.Equal(1, CInt(Scalar(_db, "SELECT DispatchApprovedStatusID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lineId)))
    Dim picked = pick("1", pallet.Field(Of String)("DispatchPalletStockLocationName"), lineId)
    Assert.True(picked.Success, picked.ErrorMessage)
    Dim otherPallet = CInt(dal.StockLocation_AddDispatchPallet.Execute(dispatchOrderId, 1, Nothing, Nothing).ReturnValue)
    Assert.True(pick("1", "P" & otherPallet, otherId).Success)
    ' The pallet's Asset Movements name who moved the asset; the order's Processed tab its owner; Dispatch Order Details
    ' its Chargeable Movement.
    Dim today = Date.Today.ToString("dd/MM/yyyy")
    Assert.Contains(today, dal.Movement_DispatchPalletList.Get(palletId).Data.Rows.Cast(Of DataRow)().Single().Field(Of String)("AddedText"))
    Assert.Equal(clientName, dal.Movement_DispatchOrderProcessedList.Get(False, False, Nothing, dispatchOrderId).Data.Rows(0).Field(Of String)("OwnerClientName"))
    Assert.Contains(today, dal.DispatchOrder.Get(dispatchOrderId).Data.Rows(0).Field(Of String)("ChargeableMovementText"))
    ' the pick is the order's movement: its Processed tab lists it and its View Movement shows
    Assert.Contains(serial, dal.Movement_DispatchOrderProcessedList.Get(False, False, Nothing, dispatchOrderId).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("AssetSerialNo")))
    Assert.True(dal.DispatchOrder.Get(dispatchOrderId).Data.Rows(0).Field(Of Boolean)("HasMovement"))
    ' The pallet's label names the order's client, dispatch-to client and address; its layer grid names layer 1 with the asset.
    Dim label = dal.StockLocation_DispatchPalletLabel.Get(palletId).Data.Rows(0)
    Assert.Equal({clientName, clientName, "9 Quay Street, Hull, HU2 2BB"}, {label.Field(Of String)("CompositeConsignmentClientName"), label.Field(Of String)("DispatchToClientName"), label.Field(Of String)("DispatchToShortAddress")})
    Assert.NotNull(label.Field(Of Date?)("AddedDateTime"))
    Dim layer = dal.StockLocation_DispatchLayerList.Get(palletId).Data.Rows(0)
    Assert.Equal(("1", 1), (layer.Field(Of String)("StockLocationName"), layer.Field(Of Integer)("AssetCount")))

    Dim offered = Function() dal.StockLocation_DispatchPalletIsCompleteOrClosedList.Get(dispatchOrderId, Nothing, Nothing, Nothing).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("DispatchPalletStockLocationID")).ToList()
    Assert.DoesNotContain(palletId, offered())
    Assert.True(dal.StockLocation_CloseDispatchPallet.Execute(False, palletId).Success)
    dal.ExpireAllCache()
    Assert.Contains(palletId, offered())

    Dim load = dal.DispatchLoad.Save(Nothing, Nothing, "Driver", Nothing, 1, Nothing, "AB12 CDE", Nothing, False)
    Assert.True(load.Success, load.ErrorMessage)
    Dim loadId = CInt(load.ReturnValue)
    ' Dispatch Pallet Details' Dispatch Load box and Save put the pallet's assets on the load; X on the load's pallet takes them
    ' off, and the load is Open again with only the order added to it by hand.
    Dim handOrder = NewDispatchOrder(dal, order.ClientID)
    Assert.True(dal.DispatchLoadOrder.Save(loadId, Nothing, handOrder, Nothing).Success)
    Assert.True(dal.StockLocation_DispatchPallet.Save(True, Nothing, palletId, loadId).Success)
    Assert.True(dal.StockLocation_AssignDispatchPalletDispatchLoadID.Execute(loadId, palletId, True).Success)
    dal.ExpireAllCache()
    Assert.Equal({handOrder}, dal.DispatchLoadOrder.Get(loadId).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("DispatchOrderID")))
    Assert.Equal("Open", dal.DispatchLoad.Get(loadId).Data.Rows(0).Field(Of String)("DispatchLoadStatusName"))
    ' The pallet's own order, saved with its cost on the Transport Costs tab, keeps its row and cost when the pallet leaves.
    Assert.True(dal.StockLocation_DispatchPallet.Save(True, Nothing, palletId, loadId).Success)
    dal.ExpireAllCache()
    Dim ownRowId = dal.DispatchLoadOrder.Get(loadId).Data.AsEnumerable().Single(Function(r) r.Field(Of Integer)("DispatchOrderID") = dispatchOrderId).Field(Of Integer)("DispatchLoadOrderID")
    Assert.True(dal.DispatchLoadOrder.Save(loadId, ownRowId, dispatchOrderId, 45D).Success)
    Assert.True(dal.StockLocation_AssignDispatchPalletDispatchLoadID.Execute(loadId, palletId, True).Success)
    dal.ExpireAllCache()
    Assert.Equal({(handOrder, CType(Nothing, Decimal?)), (dispatchOrderId, 45D)}, dal.DispatchLoadOrder.Get(loadId).Data.AsEnumerable().Select(Function(r) (r.Field(Of Integer)("DispatchOrderID"), r.Field(Of Decimal?)("TransportCost"))))
    Assert.True(dal.StockLocation_DispatchPallet.Save(True, Nothing, palletId, loadId).Success)
    Assert.True(dal.DispatchLoad_Dispatch.Execute(loadId).Success)
    dal.ExpireAllCache()
    Dim shown = dal.DispatchLoad.Get(loadId).Data.Rows(0)
    Assert.Equal("Dispatched", shown.Field(Of String)("DispatchLoadStatusName"))
    Assert.Equal(1, shown.Field(Of Integer)("AssetCount"))
    Assert.False(shown.Field(Of Boolean)("IsAllOpen"))
    Assert.Equal(7, CInt(Scalar(_db, "SELECT AssetStatusID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lineId)))
    Assert.Equal(2, CInt(Scalar(_db, "SELECT DispatchApprovedStatusID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", otherId)))
    Assert.Equal((False, Nothing), (dal.DispatchOrder.Get(dispatchOrderId).Data.Rows(0).Field(Of Boolean)("IsComplete"), dal.DispatchOrder.Get(dispatchOrderId).Data.Rows(0).Field(Of String)("CompletedText")))
    Assert.False(dal.DispatchOrder.Get(handOrder).Data.Rows(0).Field(Of Boolean)("IsComplete"))
    Assert.Equal({dispatchOrderId}, dal.DispatchOrder_ByDispatchLoadID.Get(loadId).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("DispatchOrderID")))
    Dim loadsListed = Function(status As Integer) dal.DispatchLoad_List.Get(FilterDispatchLoadStatusID:=status).Data.AsEnumerable().Where(Function(r) r.Field(Of Integer)("DispatchLoadID") = loadId).ToList()
    Assert.Empty(loadsListed(-1))
    Dim listedLoad = loadsListed(3).Single()
    Assert.Equal((1, clientName, "9 Quay Street, Hull, HU2 2BB"), (listedLoad.Field(Of Integer)("DispatchPalletCount"), listedLoad.Field(Of String)("DispatchToClientNameText"), listedLoad.Field(Of String)("DispatchToShortAddress")))
    Assert.Equal("Dispatched", dal.StockLocation_DispatchPallet.Get(palletId).Data.Rows(0).Field(Of String)("StockLocationStatusName"))
    ' The pallet's, the load's and the order's asset tabs each list the asset, with its layer, order number, approver and
    ' owner (the line's composite owner: check-in leaves its own empty).
    Dim onPallet = dal.Asset_DispatchPalletList.Get(Nothing, palletId).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal((serial, "1"), (onPallet.Field(Of String)("AssetSerialNo"), onPallet.Field(Of String)("DispatchLayerStockLocationNo")))
    Assert.Empty(dal.Asset_DispatchPalletList.Get(Nothing, palletId + 1000).Data.Rows)
    Dim onLoad = dal.SalesOrderLine_ByDispatchLoadID.Get(DispatchLoadID:=loadId).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal((CInt(Scalar(_db, "SELECT DispatchOrderNo FROM dbo.DispatchOrder WHERE DispatchOrderID = @p0", dispatchOrderId)), clientName), (onLoad.Field(Of Integer?)("DispatchOrderNo"), onLoad.Field(Of String)("OwnerClientName")))
    Assert.Empty(dal.SalesOrderLine_ByDispatchLoadID.Get(DispatchLoadID:=loadId, DispatchToClientID:=-1).Data.Rows)
    Assert.Empty(dal.SalesOrderLine_ByDispatchOrderID.Get(DispatchOrderID:=dispatchOrderId, DispatchApprovedStatusID:=1).Data.Rows)
    Dim dispatched = dal.SalesOrderLine_ByDispatchOrderID.Get(DispatchOrderID:=dispatchOrderId, DispatchApprovedStatusID:=4).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal((Scalar(_db, "SELECT UserInitials FROM dbo.DBUser WHERE DBUserID = (SELECT DispatchApprovedByUID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0)", lineId), clientName), (dispatched.Field(Of String)("DispatchApprovedUserInitials"), dispatched.Field(Of String)("OwnerClientName")))

    Assert.True(dal.StockLocation_CloseDispatchPallet.Execute(False, otherPallet).Success)
    Dim secondLoadId = CInt(dal.DispatchLoad.Save(Nothing, Nothing, "Driver", Nothing, 1, Nothing, "AB12 CDF", Nothing, False).ReturnValue)
    Assert.True(dal.StockLocation_AssignAllDispatchPalletDispatchLoadID.Execute(secondLoadId, dispatchOrderId).Success)
    dal.ExpireAllCache()
    Assert.Equal(1, dal.DispatchLoad_List.Get(FilterDispatchLoadStatusID:=-1).Data.AsEnumerable().Single(Function(r) r.Field(Of Integer)("DispatchLoadID") = secondLoadId).Field(Of Integer)("DispatchPalletCount"))
  End Sub

  ''' <summary>
  ''' Pick Whole Stock Cage puts the cage's assets on the pallet's first layer, so Dispatch Pallet Details counts them there;
  ''' a pallet that does not exist is refused and leaves them to pick. Stock Cages for Picking names the handling unit the
  ''' cage stands in and the place the unit stands in, and finds the cage by either. A new pallet is refused at a place that
  ''' does not exist and stands in the place named, so that place's stocktake lists it.
  ''' </summary>
  <Fact>
  Public Sub WholeStockCagePickedOntoAPalletIsCountedOnItsLayer()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Dispatch cage " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Dim place = "DWB-" & order.SalesOrderID
    Dim placeId = CInt(Scalar(_db, "SELECT dbo.usp_SaveStockLocation_StockLocation(true, NULL, NULL, @p0)", place))
    Dim unit = "H" & CInt(Scalar(_db, "SELECT dbo.usp_ProcessStockLocation_BatchAddHandlingUnit(handlingunitcount => 1, parentstocklocationid => @p0)", placeId))
    Dim cage = "C" & CInt(Scalar(_db, "SELECT dbo.usp_ProcessStockLocation_AddStockCage(layercount => 1, parentstocklocationname => @p0)", unit))
    CheckIn(dal, order.SalesOrderID, cage, "DWC-1-" & order.SalesOrderID, "DWC-2-" & order.SalesOrderID)
    Assert.True(dal.SalesOrder_CalcTotals.Execute(order.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing).Success)
    Dim dispatchOrderId = NewDispatchOrder(dal, order.ClientID)
    For Each lineId In {"DWC-1-", "DWC-2-"}.Select(Function(s) CInt(Scalar(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", s & order.SalesOrderID)))
      Assert.True(dal.SalesOrderLine_ApproveDispatch.Execute(lineId, dispatchOrderId, False).Success)
    Next
    Assert.True(dal.DispatchOrder_AvailableToProcess.Execute(dispatchOrderId, False).Success)
    ' Stock Cages for Picking lists the order under its cage with its two assets.
    Dim underCage = dal.DispatchOrderStockLocation_List.Get(StockCageStockLocationName:=cage).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal((dispatchOrderId, 2, CInt(cage.Substring(1))), (underCage.Field(Of Integer)("DispatchOrderID"), underCage.Field(Of Integer)("DispatchOrderAssetCount"), underCage.Field(Of Integer)("StockLocationID")))
    Assert.Empty(dal.DispatchOrderStockLocation_List.Get(DispatchOrderPriorityID:=3, StockCageStockLocationName:=cage).Data.Rows)
    For Each found In {dal.DispatchOrderStockLocation_StockCageFullList.Get(HandlingUnitStockLocationName:=unit), dal.DispatchOrderStockLocation_StockCageFullList.Get(StockLocationStockLocationID:=placeId)}
      Dim listed = found.Data.Rows.Cast(Of DataRow)().Single()
      Assert.Equal((cage, unit, place), (listed.Field(Of String)("StockCageStockLocationName"), listed.Field(Of String)("HandlingUnitStockLocationName"), listed.Field(Of String)("StockLocationStockLocationName")))
    Next
    Assert.Contains("Stock Location/Handling Unit 'DWX-" & order.SalesOrderID & "' does not exist", dal.StockLocation_AddDispatchPallet.Execute(dispatchOrderId, 2, Nothing, "DWX-" & order.SalesOrderID).ErrorMessage)
    Dim palletId = CInt(dal.StockLocation_AddDispatchPallet.Execute(dispatchOrderId, 2, Nothing, place).ReturnValue)
    Dim stocktake = CInt(dal.StockTake.Save(1, Nothing, 1, Nothing).ReturnValue) ' the pallet stands in its place: the place's stocktake lists it
    Dim line = CInt(dal.StocktakeStockLocation_StockLocation.Save(placeId, stocktake, Nothing).ReturnValue)
    Assert.Contains("P" & palletId, dal.StocktakeItem_FullList.Get(False, False, line, Nothing, Nothing, stocktake, False, False).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("StockLocationName")))

    Assert.Contains("Dispatch Pallet 'P0' does not exist", dal.SalesOrderLine_DispatchPalletStockLocationID.Execute(dispatchOrderId, "P0", Nothing, CInt(cage.Substring(1))).ErrorMessage)
    Dim picked = dal.SalesOrderLine_DispatchPalletStockLocationID.Execute(dispatchOrderId, "P" & palletId, Nothing, CInt(cage.Substring(1)))
    Assert.True(picked.Success, picked.ErrorMessage)
    Dim layers = dal.StockLocation_DispatchLayerList.Get(palletId).Data.AsEnumerable().Select(Function(r) (r.Field(Of String)("StockLocationName"), r.Field(Of Integer)("AssetCount")))
    Assert.Equal({("1", 2), ("2", 0)}, layers)
  End Sub

End Class

''' <summary>The tab strip of the import details screens (003's own TabStrip).</summary>
Public Class HiddenTabTests

  ''' <summary>
  ''' A screen whose first refresh selects its invalid-rows tab while that tab is hidden gets no TabChanged (its
  ''' handler refreshes and selects it again: it would never end); selecting the default tab raises TabChanged so
  ''' the tab now shown loads.
  ''' </summary>
  <Fact>
  Public Sub SelectingAHiddenTabRaisesNothingAndTheDefaultTabLoads()
    Dim valid As New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Valid"}, invalid As New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Invalid"}
    Dim strip As New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({valid, invalid}), "Valid")
    strip.AddTabToTabDock("Valid", New System.Windows.Forms.Panel)
    strip.AddTabToTabDock("Invalid", New System.Windows.Forms.Panel)
    strip.SelectTab("Invalid")
    Dim changes = 0
    AddHandler strip.TabChanged, Sub(s, e) changes += 1

    strip.SelectDefaultTab()
    Assert.Equal(1, changes)
    invalid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
    invalid.ControlPermissions.ApplyPermissionType()
    strip.SelectTab("Invalid")
    Assert.Equal(1, changes)
    Assert.Equal("Valid", strip.SelectedTab)
  End Sub

End Class

''' <summary>Asset Destruction (Dispatch menu), Certificate of Destruction, Dispatch Approval, Add Dispatch Pallets to Dispatch Load, Delivery Pallets and the Dispatch Orders list in the logged-in program window (LoggedInWindow of SecurityScreensTests).</summary>
<Collection("database")>
Public Class AssetDestructionScreenTests
  Implements IClassFixture(Of LoggedInWindow)

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _form As GALROREN.Main.Screens.MainForm

  Public Sub New(db As DatabaseFixture, window As LoggedInWindow)
    window.LogIn(db)
    _db = db
    _form = window.Form
  End Sub

  ''' <summary>Filtered on a cage holding an asset approved for destruction, the list offers Destroy Asset (F1).</summary>
  <Fact>
  Public Sub FilterOnACageWithApprovedAssetsOffersDestroyAsset()
    Dim dal = GALROREN.Common.Helpers.APSV.DataLayer
    Dim order = NewOrder(_db, "Operative destruction")
    Dim cage = NewCage(_db)
    CheckIn(dal, order.SalesOrderID, cage, "ODS-" & order.SalesOrderID)
    Assert.True(dal.SalesOrderLine_ApproveAllForDestruction.Execute(SalesOrderID:=order.SalesOrderID, DestructionApprovedDate:=Date.Today).Success)
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.SalesOrderLine_Destruction.List.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrderLine_Destruction.List.Configuration), New GALROREN.Main.Screens.SalesOrderLine_Destruction.List.SpawnParameters, False))

    Dim destroyEnabled = Ui.OnUI(_form, Function()
                                          fields.StockCageStockLocationNameFilterTextBox.Value = cage
                                          fields.FilterPanelFilterButton.ButtonControl.PerformClick()
                                          Return CType(fields.AddSalesOrderLine_DestructionButton.ButtonControl, System.Windows.Forms.Control).Enabled
                                        End Function)
    Assert.True(destroyEnabled)
  End Sub

  ''' <summary>Clear Filter after a search by Dispatch Order No (the super filter) sets the status back to All Open (-1).</summary>
  <Fact>
  Public Sub ClearFilterAfterAnOrderNoSearchLeavesTheStatusAllOpen()
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.DispatchOrder.List.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchOrder.List.Configuration), New GALROREN.Main.Screens.DispatchOrder.List.SpawnParameters, False))

    Dim status = Ui.OnUI(_form, Function()
                                  fields.DispatchOrderNoFilterTextBox.Value = 1
                                  fields.FilterPanelClearButton.ButtonControl.PerformClick()
                                  Return fields.FilterDispatchOrderStatusIDFilterComboBox.SelectedValue
                                End Function)
    Assert.Equal(New Integer?(-1), status)
  End Sub

  ''' <summary>
  ''' A certificate signed in this program gets its files from job 195 in the scheduler (another program): its
  ''' details, reopened from the list, show it Signed with the file to view. The signed certificate prints its weight.
  ''' </summary>
  <Fact>
  Public Sub ReopenedCertificateShowsTheFilesJob195SavedAndPrintsItsWeight()
    Dim dal = GALROREN.Common.Helpers.APSV.DataLayer
    Dim order = NewOrder(_db, "Certificate files")
    Dim cage = NewCage(_db)
    CheckIn(dal, order.SalesOrderID, cage, "CFJ-" & order.SalesOrderID)
    Assert.True(dal.SalesOrderLine_ApproveAllForDestruction.Execute(SalesOrderID:=order.SalesOrderID, DestructionApprovedDate:=Date.Today).Success)
    Assert.True(dal.SalesOrderLine_DestroyAll.Execute(Date.Today, cage, False).Success)
    Dim id = CInt(Scalar(_db, "SELECT DestructionCertificateID FROM dbo.DestructionCertificate WHERE ConsignmentClientID = @p0", order.ClientID))
    Assert.True(dal.DestructionCertificate.Save(id, 12.5D).Success)
    ' The signer's image, for this signing only (OrdersTests signs first without one).
    Dim hadImage = CBool(Scalar(_db, "SELECT SignatureImage IS NOT NULL FROM dbo.DBUser WHERE UserName = @p0", DatabaseFixture.User))
    Scalar(_db, "UPDATE dbo.DBUser SET SignatureImage = coalesce(SignatureImage, '\x89504e47'::bytea) WHERE UserName = @p0", DatabaseFixture.User)
    Dim signed = dal.DestructionCertificate_Sign.Execute(Nothing, Nothing, Nothing, Nothing, Nothing, id)
    If Not hadImage Then Scalar(_db, "UPDATE dbo.DBUser SET SignatureImage = NULL WHERE UserName = @p0", DatabaseFixture.User)
    Assert.True(signed.Success, signed.ErrorMessage)
    Assert.Equal("12.5", dal.DestructionCertificate.Get(id).Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.WEIGHTTEXT))

    Dim open = Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DestructionCertificate.Details.Configuration), New GALROREN.Main.Screens.DestructionCertificate.Details.SpawnParameters With {.DestructionCertificateID = id}, False)
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.DestructionCertificate.Details.Fields)(_form, open)
    Dim shown = Function() Ui.OnUI(_form, Function() (CStr(fields.DestructionCertificateStatusNameTextBox.Value), fields.CertificateFileRefID))
    Assert.Equal(("Signed Pending File", CType(Nothing, Integer?)), shown())
    ' Job 195's save, made by the scheduler's own data layer.
    Scalar(_db, "SELECT dbo.usp_SaveDestructionCertificate_FileRef(7, 8, @p0)", id)
    Ui.OpenScreen(Of GALROREN.Main.Screens.DestructionCertificate.Details.Fields)(_form, open)
    Assert.Equal(("Signed", CType(8, Integer?)), shown())
  End Sub

  ''' <summary>Dispatch Approval opened by a dispatch order's asset type row (Edit &gt;&gt;) lists only the order's client's assets, and so does Filter;
  ''' with an Owner chosen, Approve for Dispatch (All) approves only the listed assets, that owner's.</summary>
  <Fact>
  Public Sub DispatchApprovalFromAnOrdersAssetTypeRowListsOnlyTheOrdersClient()
    Dim dal = GALROREN.Common.Helpers.APSV.DataLayer
    Dim mine = NewOrder(_db, "Approval own " & Guid.NewGuid().ToString("N").Substring(0, 6)), other = NewOrder(_db, "Approval other " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Scalar(_db, "INSERT INTO dbo.ServiceContract (ServiceContractName, ClientID, AssetTypeID, IsActive, IsConfirmed) VALUES ('Approval', @p0, 1, true, true)", mine.ClientID) ' the client the filter offers
    Dim cage = NewCage(_db)
    Assert.True(dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=mine.SalesOrderID, AssetSerialNo:="DAM-" & mine.SalesOrderID, AssetTypeID:=1, StockCageStockLocationName:=cage, StockLayerStockLocationName:="1").Success)
    Assert.True(dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=other.SalesOrderID, AssetSerialNo:="DAX-" & other.SalesOrderID, AssetTypeID:=1, StockCageStockLocationName:=cage, StockLayerStockLocationName:="1").Success)
    Dim owned = dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=mine.SalesOrderID, AssetSerialNo:="DAO-" & mine.SalesOrderID, AssetTypeID:=1, StockCageStockLocationName:=cage, StockLayerStockLocationName:="1")
    Assert.True(dal.SalesOrderLine_UpdateOwnerClient.Execute(other.ClientID, owned.ReturnValue).Success)
    Dim dispatchOrderId = CInt(dal.DispatchOrder.Save("PO-1", mine.ClientID, Nothing, 1, mine.ClientID, Nothing, Nothing, False, 1, False, Nothing).ReturnValue)
    Assert.True(dal.DispatchOrderAssetType.Save(Nothing, 1, Nothing, dispatchOrderId, 5).Success)
    Dim order = Ui.OpenScreen(Of GALROREN.Main.Screens.DispatchOrder.Details.Fields)(_form,
                  Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchOrder.Details.Configuration), New GALROREN.Main.Screens.DispatchOrder.Details.SpawnParameters With {.DispatchOrderID = dispatchOrderId}, False))
    Dim view = Ui.OnUI(_form, Function() Ui.Descendants(order.DispatchOrderAssetTypeGrid).OfType(Of System.Windows.Forms.DataGridView)().First())
    Ui.WaitUntil(Function() Ui.OnUI(Of Boolean)(_form, Function() view.Rows.Count = 1), "the order's asset type row")
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.SalesOrderLine_DispatchApproval.Details.Fields)(_form, Sub()
                   GetType(System.Windows.Forms.DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New System.Windows.Forms.DataGridViewCellEventArgs(view.Columns("DISPATCHORDERASSETTYPEGRID_EDITSALESORDERLINE_DISPATCHAPPROVALBUTTON").Index, 0)})
                 End Sub)
    Dim clients = Function() Ui.OnUI(_form, Function() fields.SalesOrderLine_DispatchApprovalGrid.Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)(GALROREN.Common.DAL.Silos.SalesOrderLine_DispatchApprovalList.Fields.CONSIGNMENTCLIENTID)).Distinct().ToList())
    Assert.Equal({mine.ClientID}, clients())
    Ui.OnUI(_form, Function()
                     fields.FilterPanelFilterButton.ButtonControl.PerformClick()
                     Return True
                   End Function)
    Assert.Equal({mine.ClientID}, clients())
    Ui.OnUI(_form, Function()
                     fields.OwnerClientIDFilterComboBox.SelectedValue = other.ClientID
                     fields.FilterPanelFilterButton.ButtonControl.PerformClick()
                     Return True
                   End Function)
    _form.BeginInvoke(New Action(Sub() fields.SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton.ButtonControl.PerformClick()))
    Answer("Yes", "OK") ' "approve 1 Asset(s) for dispatch?", then "1 Asset(s) have been approved"
    Assert.Equal("DAO-" & mine.SalesOrderID, Scalar(_db, "SELECT string_agg(AssetSerialNo, ',') FROM dbo.SalesOrderLine WHERE DispatchOrderID = @p0", dispatchOrderId))
  End Sub

  ''' <summary>Undo Dispatch Approval (All) undoes only the listed approvals: those of the approver, then of the date, filtered on.</summary>
  <Fact>
  Public Sub UndoAllUndoesOnlyTheApprovalsOfTheApproverAndDateFilteredOn()
    Dim dal = GALROREN.Common.Helpers.APSV.DataLayer
    Dim order = NewOrder(_db, "Undo by approver")
    Dim serials = {"UDA-" & order.SalesOrderID, "UDB-" & order.SalesOrderID, "UDC-" & order.SalesOrderID}
    CheckIn(dal, order.SalesOrderID, NewCage(_db), serials)
    Dim dispatchOrderId = CInt(dal.DispatchOrder.Save("PO-1", order.ClientID, Nothing, 2, order.ClientID, Nothing, Nothing, True, 1, False, Nothing).ReturnValue)
    For Each serial In serials
      Assert.True(dal.SalesOrderLine_ApproveDispatch.Execute(CInt(Scalar(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", serial)), dispatchOrderId, False).Success)
    Next
    Dim other = CInt(Scalar(_db, "INSERT INTO dbo.DBUser (UserName, DisplayName, UserInitials, EmailAddress, UserRoleID) VALUES (@p0, 'Other approver', 'OA', 'oa@localhost', 2) RETURNING DBUserID", "oa" & order.SalesOrderID))
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET DispatchApprovedByUID = @p0 WHERE AssetSerialNo = @p1", other, serials(1))
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET DispatchApprovedDate = current_date - 1 WHERE AssetSerialNo = @p0", serials(2))
    dal.ExpireAllCache()
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.SalesOrderLine_UndoDispatchApproval.Details.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrderLine_UndoDispatchApproval.Details.Configuration), New GALROREN.Main.Screens.SalesOrderLine_UndoDispatchApproval.Details.SpawnParameters With {.DispatchOrderID = dispatchOrderId}, False))
    Dim onOrder = Function() Scalar(_db, "SELECT coalesce(string_agg(AssetSerialNo, ',' ORDER BY AssetSerialNo), '') FROM dbo.SalesOrderLine WHERE DispatchOrderID = @p0", dispatchOrderId)
    For Each shown In {Tuple.Create(CType(other, Integer?), CType(Nothing, Date?), serials(0) & "," & serials(2)), Tuple.Create(CType(Nothing, Integer?), CType(Date.Today.AddDays(-1), Date?), serials(0))}
      Ui.OnUI(_form, Function()
                       fields.DispatchApprovedByUIDFilterComboBox.SelectedValue = shown.Item1
                       fields.DispatchApprovedDateFilterDatePicker.Value = shown.Item2
                       fields.FilterPanelFilterButton.ButtonControl.PerformClick()
                       Return True
                     End Function)
      _form.BeginInvoke(New Action(Sub() fields.SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton.ButtonControl.PerformClick()))
      Answer("Yes", "OK") ' "undo Dispatch Approval for 1 Asset(s)?", then "un-done for 1 Asset(s)"
      Assert.Equal(shown.Item3, onOrder())
    Next
  End Sub

  ''' <summary>Destruction Certificates filtered by Sales Order No: Sign signs only the listed certificate, that order's.</summary>
  <Fact>
  Public Sub SignSignsOnlyTheCertificatesOfTheSalesOrderFilteredOn()
    Dim dal = GALROREN.Common.Helpers.APSV.DataLayer
    Dim orders = {NewOrder(_db, "Sign by order"), NewOrder(_db, "Sign by order other")}
    For Each order In orders
      Dim cage = NewCage(_db)
      CheckIn(dal, order.SalesOrderID, cage, "SBO-" & order.SalesOrderID)
      Assert.True(dal.SalesOrderLine_ApproveAllForDestruction.Execute(SalesOrderID:=order.SalesOrderID, DestructionApprovedDate:=Date.Today).Success)
      Assert.True(dal.SalesOrderLine_DestroyAll.Execute(Date.Today, cage, False).Success)
    Next
    Dim hadImage = CBool(Scalar(_db, "SELECT SignatureImage IS NOT NULL FROM dbo.DBUser WHERE UserName = @p0", DatabaseFixture.User))
    Scalar(_db, "UPDATE dbo.DBUser SET SignatureImage = coalesce(SignatureImage, '\x89504e47'::bytea) WHERE UserName = @p0", DatabaseFixture.User)
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.DestructionCertificate.List.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DestructionCertificate.List.Configuration), New GALROREN.Main.Screens.DestructionCertificate.List.SpawnParameters, False))
    Ui.OnUI(_form, Function()
                     fields.SalesOrderNoFilterTextBox.Value = CInt(Scalar(_db, "SELECT SalesOrderNo FROM dbo.SalesOrder WHERE SalesOrderID = @p0", orders(0).SalesOrderID))
                     fields.FilterPanelFilterButton.ButtonControl.PerformClick()
                     Return True
                   End Function)
    _form.BeginInvoke(New Action(Sub() fields.DestructionCertificate_SignButton.ButtonControl.PerformClick()))
    Answer("Yes", "OK") ' "sign these Destruction Certificate(s)?", then "successfully signed"
    If Not hadImage Then Scalar(_db, "UPDATE dbo.DBUser SET SignatureImage = NULL WHERE UserName = @p0", DatabaseFixture.User)
    Assert.Equal({True, False}, orders.Select(Function(o) CBool(Scalar(_db, "SELECT IsSigned FROM dbo.DestructionCertificate WHERE ConsignmentClientID = @p0", o.ClientID))))
  End Sub

  ''' <summary>Answers the message boxes a pressed button shows, one answer a box, in turn.</summary>
  Private Sub Answer(ParamArray answers() As String)
    For Each reply In answers
      Dim box As System.Windows.Forms.Form = Nothing
      Ui.WaitUntil(Function()
                     box = Ui.OnUI(_form, Function() System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name.Contains("MessageBox")))
                     Return box IsNot Nothing AndAlso Ui.OnUI(box, Function() Ui.Descendants(box).Any(Function(b) TypeOf b Is System.Windows.Forms.Button AndAlso b.Text.Replace("&", "") = reply))
                   End Function, reply)
      box.BeginInvoke(New Action(Sub() Ui.Descendants(box).OfType(Of System.Windows.Forms.Button)().First(Function(b) b.Text.Replace("&", "") = reply).PerformClick()))
      Ui.WaitUntil(Function() box.IsDisposed OrElse Not Ui.OnUI(_form, Function() box.Visible), "the box to close")
    Next
  End Sub

  ''' <summary>Add Dispatch Pallets to Dispatch Load: a closed pallet's Selected? takes the tick, and Assign puts the ticked pallet on the load;
  ''' a pallet ticked and unticked again stays off it. With both on it, Dispatch on Dispatch Load Details asks about the Repeat order,
  ''' all of whose assets it dispatched, and No leaves the order open.</summary>
  <Fact>
  Public Sub TickedPalletIsAssignedToTheLoad()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Pallet tick " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Dim serial = "PTK-" & order.SalesOrderID
    CheckIn(dal, order.SalesOrderID, NewCage(_db), serial, serial & "-2")
    Dim dispatchOrderId = CInt(dal.DispatchOrder.Save("PO-1", order.ClientID, Nothing, 2, order.ClientID, Nothing, Nothing, True, 1, False, Nothing).ReturnValue)
    Dim lineIds = {serial, serial & "-2"}.Select(Function(s) CInt(Scalar(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", s))).ToList()
    lineIds.ForEach(Sub(lineId) Assert.True(dal.SalesOrderLine_ApproveDispatch.Execute(lineId, dispatchOrderId, False).Success))
    Assert.True(dal.DispatchOrder_AvailableToProcess.Execute(dispatchOrderId, False).Success)
    For Each lineId In lineIds
      Dim palletId = CInt(dal.StockLocation_AddDispatchPallet.Execute(dispatchOrderId, 1, Nothing, Nothing).ReturnValue)
      Assert.True(dal.SalesOrderLine_DispatchLayerStockLocationID.Execute("1", "P" & palletId, Nothing, lineId, dispatchOrderId, Nothing, Nothing, Nothing, Nothing).Success)
      Assert.True(dal.StockLocation_CloseDispatchPallet.Execute(False, palletId).Success)
    Next
    Dim loadId = CInt(dal.DispatchLoad.Save(Nothing, Nothing, "Driver", Nothing, 1, Nothing, "AB12 CDE", Nothing, False).ReturnValue)
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.StockLocation_AssignDispatchLoad.Details.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_AssignDispatchLoad.Details.Configuration), New GALROREN.Main.Screens.StockLocation_AssignDispatchLoad.Details.SpawnParameters With {.DispatchLoadID = loadId}, False))

    ' Clicks on the pallets' Selected? boxes: the first pallet ticked and unticked again, the second ticked.
    Dim shown = Ui.OnUI(_form, Function()
                                 fields.DispatchOrderIDFilterComboBox.SelectedValue = dispatchOrderId
                                 fields.FilterPanelFilterButton.ButtonControl.PerformClick()
                                 Dim view = Ui.Descendants(fields.Grid).OfType(Of System.Windows.Forms.DataGridView)().First()
                                 For Each i In {0, 0, 1}
                                   Dim tick = view.Rows(i).Cells(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.ISSELECTED)
                                   view.CurrentCell = tick
                                   GetType(System.Windows.Forms.DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New System.Windows.Forms.DataGridViewCellEventArgs(tick.ColumnIndex, tick.RowIndex)})
                                 Next
                                 Dim pallet = Function(i As Integer) CInt(view.Rows(i).Cells(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.DISPATCHPALLETSTOCKLOCATIONID).Value)
                                 Return (Unticked:=pallet(0), Ticked:=pallet(1), AssignEnabled:=CType(fields.MainSaveButton.ButtonControl, System.Windows.Forms.Control).Enabled)
                               End Function)
    Assert.True(shown.AssignEnabled)
    _form.BeginInvoke(New Action(Sub() fields.MainSaveButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() Convert.ToString(Scalar(_db, "SELECT DispatchLoadID FROM dbo.StockLocation WHERE StockLocationID = @p0", shown.Ticked)) = CStr(loadId), "the ticked pallet on the load")
    ' The rows are saved in grid order, so the unticked pallet's turn has passed.
    Assert.Equal("", Convert.ToString(Scalar(_db, "SELECT DispatchLoadID FROM dbo.StockLocation WHERE StockLocationID = @p0", shown.Unticked)))
    Assert.True(dal.StockLocation_AssignDispatchPalletDispatchLoadID.Execute(loadId, shown.Unticked, False).Success)
    Dim load = Ui.OpenScreen(Of GALROREN.Main.Screens.DispatchLoad.Details.Fields)(_form,
                 Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchLoad.Details.Configuration), New GALROREN.Main.Screens.DispatchLoad.Details.SpawnParameters With {.DispatchLoadID = loadId}, False))
    _form.BeginInvoke(New Action(Sub() load.DispatchButton.ButtonControl.PerformClick()))
    Answer("Yes", "No") ' "dispatch 2 Dispatch Pallet(s)?", then "mark this order as 'Complete'?"
    Assert.False(CBool(Scalar(_db, "SELECT IsComplete FROM dbo.DispatchOrder WHERE DispatchOrderID = @p0", dispatchOrderId)))
  End Sub

  ''' <summary>Delivery Pallets: Complete Pallet on the last pallet of an order with no missing or foreign assets asks whether
  ''' to complete the order's check-in; No leaves the order open and shows nothing more.</summary>
  <Fact>
  Public Sub NoToCompletingTheOrdersCheckInShowsNoMissingAssetsMessage()
    Dim order = NewOrder(_db, "Pallet done " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Assert.True(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Delivery.Execute(order.SalesOrderID, 100, 7, 1).Success)
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.StockLocation_DeliveryPallet.List.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_DeliveryPallet.List.Configuration), New GALROREN.Main.Screens.StockLocation_DeliveryPallet.List.SpawnParameters, False))
    Dim menu = Ui.OnUI(_form, Function()
                                fields.SalesOrderID = order.SalesOrderID
                                fields.SalesOrderIDFilterSelector.Value = CStr(order.SalesOrderID) ' as the order selector sets both
                                fields.FilterPanelFilterButton.ButtonControl.PerformClick()
                                Dim view = Ui.Descendants(fields.Grid).OfType(Of System.Windows.Forms.DataGridView)().First()
                                GetType(System.Windows.Forms.DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New System.Windows.Forms.DataGridViewCellEventArgs(view.Columns("GridDropdownButton").Index, 0)})
                                Return CType(GetType(RalnoRo.WinForms.Controls.Grids.Grid).GetField("_actionsMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(fields.Grid), Telerik.WinControls.UI.RadContextMenu)
                              End Function)
    Dim done = False
    _form.BeginInvoke(New Action(Sub()
                                   menu.Items("GRID_STOCKLOCATION_DELIVERYPALLETCHECKINBUTTON").PerformClick()
                                   done = True
                                 End Sub))
    Answer("No") ' "Complete Check In for this Consignment Order?"
    Dim shown = Function() Ui.OnUI(_form, Function() System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Any(Function(f) f.Visible AndAlso f.GetType().Name.Contains("MessageBox")))
    Ui.WaitUntil(Function() done OrElse shown(), "Complete Pallet to finish")
    Dim told = Not done
    Ui.CloseMessageBoxes(_form)
    Ui.WaitUntil(Function() done, "Complete Pallet to finish")
    Assert.False(told)
    Assert.False(CBool(Scalar(_db, "SELECT IsCheckedIn FROM dbo.SalesOrder WHERE SalesOrderID = @p0", order.SalesOrderID)))
  End Sub

End Class
