' Foreign assets and quarantine through the Silos their screens call, against the program's own
' database (DatabaseFixture): the action file import as ExcelImport_ForeignAssetAction.Editor and
' ForeignAssetActionImport.Details run it, shown on Foreign Assets (Pending); a quarantine transfer order.
Imports System.IO
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.FileImportHelper
Imports GALROREN.Common.Helpers.FileImportHelper.Model
Imports Microsoft.Data.SqlClient
Imports OfficeOpenXml
Imports Xunit

''' <summary>Rows the screen tests start from, made in plain SQL; the steps under test go through the Silos.</summary>
Friend Module ScreenTestData

  Friend Function RunSql(db As DatabaseFixture, sql As String, ParamArray values() As Object) As Object
    Using conn As New SqlConnection($"Data Source=127.0.0.1,{db.Port};Initial Catalog={DatabaseFixture.Database};User ID={DatabaseFixture.UserName};Password={DatabaseFixture.Password};Encrypt=False"),
          cmd As New SqlCommand(sql, conn)
      conn.Open()
      For i = 0 To values.Length - 1
        cmd.Parameters.AddWithValue($"@p{i}", values(i))
      Next
      Return cmd.ExecuteScalar()
    End Using
  End Function

  Friend Function OpenDal(db As DatabaseFixture) As AppDBService
    Dim dal = db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)
    Return dal
  End Function

  ''' <summary>A new client; its name carries a fresh suffix.</summary>
  Friend Function NewClient(db As DatabaseFixture, name As String) As Integer
    Return CInt(RunSql(db, "INSERT INTO dbo.Client (ClientName) VALUES (@p0) RETURNING ClientID", name & " " & Guid.NewGuid().ToString("N").Substring(0, 6)))
  End Function

  ''' <summary>Checks the serial numbers in (the check-in screen's procedure) on a new order of the client at the location.</summary>
  Friend Function CheckInOrder(db As DatabaseFixture, dal As AppDBService, clientId As Integer, locationId As Integer?, cage As String, ParamArray serials() As String) As Integer
    Dim orderId = CInt(RunSql(db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderNo, LocationID) VALUES (@p0, @p0, nullif(@p1, 0)) RETURNING SalesOrderID", clientId, If(locationId, 0)))
    For Each serial In serials
      Dim r = dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=orderId, AssetSerialNo:=serial, StockCageStockLocationName:=cage)
      Assert.True(r.Success, r.ErrorMessage)
    Next
    Return orderId
  End Function

End Module

<Collection("database")>
Public Class ForeignAssetTests

  Private ReadOnly _db As DatabaseFixture

  Public Sub New(db As DatabaseFixture)
    _db = db
  End Sub

  ''' <summary>
  ''' Assets of another owner checked in for a client are its pending foreign assets. An action file is read,
  ''' stamped and bulk-copied as the editor does; a serial that is no pending foreign asset is invalid and blocks
  ''' the commit until discarded; the commit puts the action text on the asset, whose decision is then in progress.
  ''' </summary>
  <Fact>
  Public Sub ActionFileImportCommitsTheValidRowsOntoThePendingForeignAssets()
    Dim dal = OpenDal(_db)
    Dim client = NewClient(_db, "Consignor")
    Dim owner = NewClient(_db, "Owner")
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    RunSql(_db, "INSERT INTO dbo.ClientAsset (AssetSerialNo, ClientID) VALUES ('FA1-' || @p1, @p0), ('FA2-' || @p1, @p0)", owner, tag)
    Dim orderId = CheckInOrder(_db, dal, client, Nothing, Nothing, "FA1-" & tag, "FA2-" & tag, "OWN-" & tag)

    Dim summary = dal.SalesOrderLine_ForeignAssetPendingSummaryList.Get(client)
    Assert.True(summary.Success AndAlso summary.IsSingleRow, summary.ExtendedErrorMessage)
    Assert.Equal(2, summary.Data.Rows(0).Field(Of Integer)(Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.FOREIGNASSETPENDINGCOUNT))

    Dim workbook = Path.Combine(Path.GetTempPath(), $"actions-{tag}.xlsx")
    Using package As New ExcelPackage(New FileInfo(workbook))
      Dim sheet = package.Workbook.Worksheets.Add("Actions")
      Dim rows = {({"Serial No", "Action Text"}), ({"FA1-" & tag, "Return to owner"}), ({"OWN-" & tag, "Not foreign"})}
      For r = 0 To rows.Length - 1
        For c = 0 To 1
          sheet.Cells(r + 1, c + 1).Value = rows(r)(c)
        Next
      Next
      package.Save()
    End Using
    Dim model As New ImportFileModel(workbook, headerRowNo:=1)
    model.AddColumn("RowNo", Nothing, GetType(Int32))
    model.AddColumn("AssetSerialNo", "Serial No", GetType(String), 25)
    model.AddColumn("ActionText", "Action Text", GetType(String))
    model.AddColumn("IsValid", Nothing, GetType(Boolean))
    model.AddColumn("ErrorMessage", Nothing, GetType(String))
    Dim helper As New ExcelImportHelper(model)
    Dim read = helper.Import(Function(n, row) New SaveRowResult(Nothing, True))
    Assert.True(read.IsSuccess, read.ErrorMessage)
    helper.ImportData.Columns.Add("ConsignmentClientID", GetType(Int32))
    For Each row As DataRow In helper.ImportData.Rows
      row.SetField("ConsignmentClientID", client)
    Next
    Dim copied = helper.SQLBulkCopy("ForeignAssetActionImport")
    Assert.True(copied.IsSuccess, copied.ErrorMessage)
    Assert.True(dal.ForeignAssetActionImport_Validate.Execute(client).Success)

    Dim valid = dal.ForeignAssetAction_ValidImport.Get(client)
    Dim invalid = dal.ForeignAssetAction_InvalidImport.Get(client)
    Assert.Equal({"FA1-" & tag}, valid.Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.ForeignAssetAction_ValidImport.Fields.ASSETSERIALNO)))
    Assert.Equal("OWN-" & tag, invalid.Data.Rows.Cast(Of DataRow)().Single().Field(Of String)(Silos.ForeignAssetAction_InvalidImport.Fields.ASSETSERIALNO))
    Assert.Contains("not a pending foreign asset", invalid.Data.Rows(0).Field(Of String)(Silos.ForeignAssetAction_InvalidImport.Fields.ERRORMESSAGE))

    Dim refused = dal.ForeignAssetAction_Commit.Execute(client)
    Assert.False(refused.Success)
    Assert.True(dal.ForeignAssetActionImport_DeleteInvalid.Execute(client).Success)
    Dim committed = dal.ForeignAssetAction_Commit.Execute(client)
    Assert.True(committed.Success, committed.ErrorMessage)
    Assert.Equal("Return to owner/4", RunSql(_db, "SELECT ForeignAssetActionText || '/' || ForeignAssetStatusID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", "FA1-" & tag))
    Assert.Equal(0L, RunSql(_db, "SELECT count(*) FROM dbo.ForeignAssetActionImport WHERE ""ConsignmentClientID"" = @p0", client))

    dal.ExpireAllCache()
    Threading.Thread.Sleep(1)
    summary = dal.SalesOrderLine_ForeignAssetPendingSummaryList.Get(client)
    Assert.Equal(1, summary.Data.Rows(0).Field(Of Integer)(Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTDECISIONINPROGRESSCOUNT))
    File.Delete(workbook)
  End Sub

  ''' <summary>
  ''' Check-in makes a serial of another client's asset owner library a pending foreign asset, a new one an additional
  ''' asset. Once their action file is committed the Foreign Assets (Decision) lists name their type and action texts;
  ''' Apply All of one action text confirms its line, a Repatriation makes the other a repat line of its suggested
  ''' owner; Foreign Decision Review lists the decided lines only, by decision.
  ''' </summary>
  <Fact>
  Public Sub CheckedInSerialOfAnotherOwnerIsAForeignAssetThatItsDecisionMovesOn()
    Dim dal = OpenDal(_db)
    Dim client = NewClient(_db, "Foreign consignor"), owner = NewClient(_db, "Library owner")
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    RunSql(_db, "INSERT INTO dbo.ClientAsset (AssetSerialNo, ClientID) VALUES ('LIB1-' || @p1, @p0), ('LIB2-' || @p1, @p0)", owner, tag)
    Dim orderId = CheckInOrder(_db, dal, client, Nothing, Nothing, "LIB1-" & tag, "LIB2-" & tag, "NEW-" & tag)
    Assert.Equal("4,4,2", RunSql(_db, "SELECT string_agg(AssetMatchTypeID::text, ',' ORDER BY AssetSerialNo) FROM dbo.SalesOrderLine WHERE SalesOrderID = @p0", orderId))
    ' the lists' serial numbers are the asset's (check-in records them there)
    RunSql(_db, "UPDATE dbo.Asset SET ManufacturerSerialNo = 'M-' || AssetSerialNo, ModuleSerialNo = 'D-' || AssetSerialNo WHERE AssetSerialNo LIKE 'LIB_-' || @p0", tag)
    Dim pending = dal.SalesOrderLine_ForeignAssetPendingList.Get(AssetSerialNo:="LIB2-" & tag).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({"M-LIB2-" & tag, "D-LIB2-" & tag}, {pending.Field(Of String)("MANUFACTURERSERIALNO"), pending.Field(Of String)("MODULESERIALNO")})
    RunSql(_db, "UPDATE dbo.SalesOrderLine SET AssetTypeID = 1 WHERE SalesOrderID = @p0", orderId)
    RunSql(_db, "INSERT INTO dbo.ForeignAssetActionImport (""ConsignmentClientID"", ""RowNo"", ""AssetSerialNo"", ""ActionText"") VALUES (@p0, 1, 'LIB1-' || @p1, 'Return'), (@p0, 2, 'LIB2-' || @p1, 'Keep')", client, tag)
    Assert.True(dal.ForeignAssetActionImport_Validate.Execute(client).Success)
    Assert.True(dal.ForeignAssetAction_Commit.Execute(client).Success)

    Assert.Equal("Gas Meter (2)", dal.AssetType_ForeignAssetDecisionInProgress.Get(client).Data.Rows(0).Field(Of String)("ASSETTYPEFULLNAME"))
    Dim keep = dal.SalesOrderLine_ForeignAssetActionText.Get(1, Nothing, client).Data.AsEnumerable().Single(Function(r) r.Field(Of String)("FOREIGNASSETACTIONFULLTEXT") = "Keep (1)")
    Assert.True(dal.SalesOrderLine_ForeignAssetDecision.Execute(Nothing, 1, client, keep.Field(Of Integer)("FOREIGNASSETACTIONTEXTID"), 3).Success)
    Dim other = dal.SalesOrderLine_ForeignAssetDecisionInProgressList.Get(Nothing, 1, client, Nothing, Nothing).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal("LIB1-" & tag, other.Field(Of String)("ASSETSERIALNO"))
    Assert.True(dal.SalesOrderLine_ForeignAssetDecision.Execute(ForeignAssetDecisionID:=2, SalesOrderLineID:=other.Field(Of Integer)("SALESORDERLINEID"), SuggestedOwnerClientID:=owner).Success)
    Dim confirmed = dal.SalesOrderLine_ForeignAssetConfirmedList.Get(AssetSerialNo:="LIB2-" & tag).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({"M-LIB2-" & tag, "D-LIB2-" & tag}, {confirmed.Field(Of String)("MANUFACTURERSERIALNO"), confirmed.Field(Of String)("MODULESERIALNO")})
    Assert.Equal($"11//1/{owner},10/5//", RunSql(_db, "SELECT string_agg(concat_ws('/', AssetMatchTypeID, coalesce(ForeignAssetStatusID::text, ''), coalesce(RepatAssetStatusID::text, ''), coalesce(CompositeOwnerClientID::text, '')), ',' ORDER BY AssetSerialNo) FROM dbo.SalesOrderLine WHERE SalesOrderID = @p0 AND AssetSerialNo LIKE 'LIB%'", orderId))

    Assert.Equal(2, dal.SalesOrderLine_ForeignAssetDecisionReviewList.Get(ConsignmentClientID:=client).Data.Rows.Count)
    ' the breakdowns' status filters: the consignment client's stages, the originator's
    Dim statuses = Function(consignment As Boolean) dal.ForeignAssetStatus.Get(consignment, Not consignment).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("FOREIGNASSETSTATUSNAME")).ToArray()
    Assert.Equal({"Consignment Email Not Sent", "Consignment Email Sent", "Consignment Import In Progress", "Consignment Decision In Progress"}, statuses(True))
    Assert.Equal("Originator Email Not Sent", statuses(False).First())
    Dim reviewed = dal.SalesOrderLine_ForeignAssetDecisionReviewList.Get(ConsignmentClientID:=client, ForeignAssetDecisionID:=3).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal("LIB2-" & tag, reviewed.Field(Of String)("ASSETSERIALNO"))
    ' its "Foreign Decision By": who decided and when, not the decision
    Assert.Contains(Date.Now.ToString("dd/MM/yyyy"), reviewed.Field(Of String)("DECISIONTEXT"))
    Assert.DoesNotContain("Foreign", reviewed.Field(Of String)("DECISIONTEXT"))
  End Sub

  ''' <summary>
  ''' A line checked in on a Repatriation contract awaits its suggested owner's e-mail, which Email All Suggested
  ''' finds; it is no pending foreign asset, and the owner's Repat Asset Breakdown has it, where it stands (the cage's
  ''' place and layer), not the consignor's plain line. The owner's committed action file puts it in Repat Assets (Decision), offered the owner's contract, and
  ''' Apply All of Destruction Approved approves it for destruction, as Repat Decision Review (the user's last decisions,
  ''' by decision), the action's lines (and its file, with when it was added) and Repat Assets (Dispatch and Destruction)
  ''' show; the owner's undo import takes that back.
  ''' </summary>
  <Fact>
  Public Sub RepatriationLineAwaitsItsSuggestedOwnerUntilTheOwnersDecision()
    Dim dal = OpenDal(_db)
    Dim client = NewClient(_db, "Repat consignor"), owner = NewClient(_db, "Repat owner")
    Dim serial = "REP-" & Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim contract = CInt(RunSql(_db, "INSERT INTO dbo.ServiceContract (ServiceContractName, ClientID, IsRepatriation, IsActive) VALUES ('Repat', @p0, true, true) RETURNING ServiceContractID", client))
    Dim orderId = CInt(RunSql(_db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderNo) VALUES (@p0, @p0) RETURNING SalesOrderID", client))
    Dim lineId = CInt(RunSql(_db, "INSERT INTO dbo.SalesOrderLine (SalesOrderID, AssetSerialNo, SuggestedOwnerClientID) VALUES (@p0, @p1, @p2) RETURNING SalesOrderLineID", orderId, serial, owner))
    ' checked in to a cage standing in a warehouse place (Data Admin > Stock Locations)
    Dim place = "P" & serial
    RunSql(_db, "SELECT dbo.usp_SaveStockLocation_StockLocation(true, 1, NULL, @p0)", place)
    Dim cage = "C" & CInt(RunSql(_db, "SELECT dbo.usp_ProcessStockLocation_AddStockCage(layercount => 1, parentstocklocationname => @p0)", place))
    Assert.True(dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=orderId, AssetSerialNo:=serial, SalesOrderLineID:=lineId, ServiceContractID:=contract, AssetTypeID:=1, StockCageStockLocationName:=cage, StockLayerStockLocationName:="1",
                                                   BadgeClientID:=owner, LabelClientID:=client, ModuleSerialNo:="D" & serial, ManufacturerSerialNo:="M" & serial).Success)
    Dim plainOrder = CheckInOrder(_db, dal, client, Nothing, Nothing, "PLN-" & serial)
    For Each id In {orderId, plainOrder}
      Assert.True(dal.SalesOrder_CalcTotals.Execute(id, Nothing, Nothing, Nothing, False, Nothing).Success)
    Next
    Assert.Equal(0, dal.SalesOrderLine_ForeignAssetPendingSummaryList.Get(client).Data.Rows.Count)
    Assert.Equal(0, dal.SalesOrderLine_RepatList.Get(CompositeOwnerClientID:=client).Data.Rows.Count)
    Dim breakdown = dal.SalesOrderLine_RepatList.Get(CompositeOwnerClientID:=owner).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({serial, place, cage & " - L1"}, {breakdown.Field(Of String)("ASSETSERIALNO"), breakdown.Field(Of String)("STOCKLOCATIONSTOCKLOCATIONNAME"), breakdown.Field(Of String)("STOCKLOCATIONNAME")})
    ' its badge, label and serial numbers, on the breakdown and on the order's lines tab (whose row menu opens the asset)
    Dim names = {"BADGECLIENTNAME", "LABELCLIENTNAME", "MODULESERIALNO", "MANUFACTURERSERIALNO"}
    Dim expected = {CStr(RunSql(_db, "SELECT ClientName FROM dbo.Client WHERE ClientID = @p0", owner)), CStr(RunSql(_db, "SELECT ClientName FROM dbo.Client WHERE ClientID = @p0", client)), "D" & serial, "M" & serial}
    Assert.Equal(expected, names.Select(Function(c) breakdown.Field(Of String)(c)))
    Dim orderLine = dal.SalesOrderLine_List.Get(orderId).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(expected, names.Select(Function(c) orderLine.Field(Of String)(c)))
    Assert.True(orderLine.Field(Of Boolean)("HASDROPDOWN"))
    Dim ownerContract = CInt(RunSql(_db, "INSERT INTO dbo.ServiceContract (ServiceContractName, ClientID, AssetTypeID, IsActive, IsConfirmed, IsDefault) VALUES ('Owned', @p0, 1, true, true, true) RETURNING ServiceContractID", owner))
    Assert.True(dal.Contact.Save(Nothing, owner, Nothing, Nothing, "own@example.com", Nothing, "Own", True, False, "Er", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False, True, False, False).Success)

    Dim summary = dal.SalesOrderLine_RepatSummaryList.Get(owner, True, False)
    Assert.Equal(1, summary.Data.Rows.Cast(Of DataRow)().Single().Field(Of Integer)("SUGGESTEDOWNEREMAILNOTSENTCOUNT"))
    Dim action = dal.RepatAssetAction.Save("Ours", owner, Nothing, CInt(Constants.Enums.YNAnswer.Yes))
    RunSql(_db, "INSERT INTO dbo.RepatAssetActionImport (""RepatAssetActionID"", ""RowNo"", ""AssetSerialNo"") VALUES (@p0, 1, @p1)", action.ReturnValue, serial)
    Assert.True(dal.RepatAssetActionImport_Validate.Execute(action.ReturnValue).Success)
    Assert.True(dal.RepatAssetAction_Commit.Execute(action.ReturnValue).Success)
    ' Repat Asset Imports' Added Date filter: the day it was added
    Dim addedOn = Function(day As Date) dal.RepatAssetAction_List.Get(owner, day).Data.Rows.Count
    Assert.Equal({1, 0}, {addedOn(Date.Today), addedOn(Date.Today.AddDays(-1))})

    Dim inDecision = dal.SalesOrderLine_RepatAssetDecisionInProgressList.Get(ClientID:=owner).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({serial, CStr(ownerContract)}, {inDecision.Field(Of String)("ASSETSERIALNO"), CStr(inDecision.Field(Of Integer?)("SERVICECONTRACTID"))})
    Assert.True(dal.SalesOrderLine_RepatAssetDecision.Execute(OwnerClientID:=owner, RepatAssetDecisionID:=CInt(Constants.Enums.RepatAssetDecision.DestructionApproved)).Success)
    Assert.Equal(CInt(Constants.Enums.RepatAssetStatus.ApprovedForDestruction), RunSql(_db, "SELECT RepatAssetStatusID FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lineId))
    ' Repat Decision Review and the action's lines
    Dim reviewed = Function(decision As Integer?, isLast As Boolean) dal.SalesOrderLine_RepatAssetDecisionReviewList.Get(OwnerClientID:=owner, CompositeRepatAssetDecisionID:=decision, IsCompositeLastRepatAssetDecision:=isLast).Data.Rows.Count
    Assert.Equal({1, 1, 0}, {reviewed(Nothing, True), reviewed(CInt(Constants.Enums.RepatAssetDecision.DestructionApproved), False), reviewed(CInt(Constants.Enums.RepatAssetDecision.DispatchRequired), False)})
    ' its "Repat Decision By" (grid and Excel): who decided and when, not the decision
    Dim decidedBy = dal.SalesOrderLine_RepatAssetDecisionReviewList.Get(OwnerClientID:=owner, IsCompositeLastRepatAssetDecision:=True).Data.Rows(0).Field(Of String)("COMPOSITEREPATASSETDECISIONTEXT")
    Assert.Contains(Date.Now.ToString("dd/MM/yyyy"), decidedBy)
    Assert.DoesNotContain("Destruction", decidedBy)
    Assert.Equal(serial, dal.SalesOrderLine_RepatAssetActionList.Get(CInt(action.ReturnValue)).Data.Rows.Cast(Of DataRow)().Single().Field(Of String)("ASSETSERIALNO"))
    Assert.Empty(dal.SalesOrderLine_RepatAssetActionList.Get(CInt(action.ReturnValue) + 1000).Data.Rows.Cast(Of DataRow)())
    Dim fileRef = CInt(dal.FileRef.Save("0", ".pdf", "Claim", Nothing, Constants.Enums.FileSubType.RepatAssetAction, Nothing, 0D, Nothing).ReturnValue)
    Assert.True(dal.RepatAssetActionFile.Save(fileRef, Nothing, CInt(action.ReturnValue)).Success)
    Dim file = dal.RepatAssetActionFile.Get(CInt(action.ReturnValue)).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal("Claim.pdf", file.Field(Of String)("FILEREFFULLNAME"))
    Assert.Contains(Date.Now.ToString("dd/MM/yyyy"), file.Field(Of String)("ADDEDTEXT"))
    Dim approved = dal.SalesOrderLine_RepatAssetDispatchDestructionList.Get(owner).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({1, 0, 0}, {approved.Field(Of Integer)("APPROVEDFORDESTRUCTIONCOUNT"), approved.Field(Of Integer)("DISPATCHREQUIREDCOUNT"), approved.Field(Of Integer)("ALLOWNERSNOTIFICATIONEXPIREDCOUNT")})
    Assert.Equal({False, False}, {approved.Field(Of Boolean)("ISAPPROVABLE"), approved.Field(Of Boolean)("ISDISPATCHABLE")})
    Assert.Empty(dal.SalesOrderLine_RepatAssetDispatchDestructionList.Get(client).Data.Rows.Cast(Of DataRow)())
    dal.ExpireAllCache()
    Assert.True(dal.SalesOrderLine_RepatSummaryList.Get(owner, False, False).Data.Rows(0).Field(Of Boolean)("HASDISPATCHANDDESTRUCTION"))

    ' The undo import's rows as ExcelImport_UndoRepatAssetAction reads and bulk-copies them (the valid rows by their
    ' sheet row); Confirm commits them.
    Dim workbook = Path.Combine(Path.GetTempPath(), $"undo-{serial}.xlsx")
    Using package As New ExcelPackage(New FileInfo(workbook))
      Dim sheet = package.Workbook.Worksheets.Add("Undo")
      sheet.Cells(1, 1).Value = "Serial No"
      sheet.Cells(2, 1).Value = serial
      package.Save()
    End Using
    Dim model As New ImportFileModel(workbook, Nothing, False, 1, 2)
    model.AddColumn("RowNo", Nothing, GetType(Integer), Nothing, False)
    model.AddColumn("AssetSerialNo", "Serial No", GetType(String), 25, False)
    model.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
    model.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)
    Dim helper As New ExcelImportHelper(model)
    Assert.True(helper.Import(Function(n, row) New SaveRowResult(Nothing, True)).IsSuccess)
    helper.ImportData.Columns.Add("OwnerClientID", GetType(Integer))
    For Each row As DataRow In helper.ImportData.Rows
      row.SetField(Of Integer?)("OwnerClientID", owner)
    Next
    Assert.True(helper.SQLBulkCopy("UndoRepatAssetActionImport", Nothing).IsSuccess)
    IO.File.Delete(workbook)
    Assert.True(dal.UndoRepatAssetActionImport_Validate.Execute(owner).Success)
    Assert.Equal(2, dal.UndoRepatAssetAction_ValidImport.Get(owner).Data.Rows.Cast(Of DataRow)().Single().Field(Of Integer?)("ROWNO"))
    Assert.True(dal.UndoRepatAssetAction_Commit.Execute(owner).Success)
    Assert.Equal("1/", RunSql(_db, "SELECT RepatAssetStatusID || '/' || coalesce(OwnerClientID::text, '') FROM dbo.SalesOrderLine WHERE SalesOrderLineID = @p0", lineId))
    ' Marked sent as Email All Suggested marks it, so that job's runs in other tests (SchedulerTests) find no line of this owner.
    Assert.True(dal.SalesOrderLine_RepatSuggestedOwnerEmailSent.Execute(lineId).Success)
  End Sub

  ''' <summary>
  ''' Quarantine Req: a line whose suggested contract is a quarantine one is counted to add; a Quarantine Transfer
  ''' (Add) order of the client takes it as a transfer line to that contract, and the list shows it pending on that order.
  ''' </summary>
  <Fact>
  Public Sub QuarantineTransferOrderTakesTheLinesToQuarantine()
    Dim dal = OpenDal(_db)
    Dim client = NewClient(_db, "Quarantined")
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    CheckInOrder(_db, dal, client, Nothing, Nothing, "Q-" & tag)
    Dim normal = CInt(RunSql(_db, "INSERT INTO dbo.ServiceContract (ServiceContractName, ClientID, IsQuarantine) VALUES ('Normal', @p0, false) RETURNING ServiceContractID", client))
    Dim quarantine = CInt(RunSql(_db, "INSERT INTO dbo.ServiceContract (ServiceContractName, ClientID, IsQuarantine) VALUES ('Quarantine', @p0, true) RETURNING ServiceContractID", client))
    RunSql(_db, "UPDATE dbo.SalesOrderLine SET ServiceContractID = @p0, SuggestedServiceContractID = @p1 WHERE AssetSerialNo = @p2", normal, quarantine, "Q-" & tag)

    Dim list = dal.SalesOrderLine_QuarantineList.Get(client)
    Assert.True(list.Success AndAlso list.IsSingleRow, list.ExtendedErrorMessage)
    Assert.Equal(1, list.Data.Rows(0).Field(Of Integer)(Silos.SalesOrderLine_QuarantineList.Fields.QUARANTINEADDCOUNT))

    ' As the list's "Add Quarantine Transfer (Add) Order" does outside the EXC instance.
    Dim saved = dal.SalesOrder.Save(client, Nothing, Nothing, False, Nothing, Nothing, Nothing, False, Nothing, Nothing, CInt(Constants.Enums.SalesOrderType.QuarantineTransferAdd), Nothing, Nothing, Nothing, Nothing, 1)
    Assert.True(saved.Success, saved.ErrorMessage)
    Dim transfer = dal.SalesOrderTransferLine_ServiceContractID.Execute(CInt(saved.ReturnValue))
    Assert.True(transfer.Success, transfer.ErrorMessage)
    Assert.Equal(quarantine, RunSql(_db, "SELECT ServiceContractID FROM dbo.SalesOrderTransferLine WHERE SalesOrderID = @p0", CInt(saved.ReturnValue)))

    dal.ExpireAllCache()
    Threading.Thread.Sleep(1)
    list = dal.SalesOrderLine_QuarantineList.Get(client)
    Assert.Equal(1, list.Data.Rows(0).Field(Of Integer)(Silos.SalesOrderLine_QuarantineList.Fields.QUARANTINEADDPENDINGTRANSFERCOUNT))
    Assert.Equal(CInt(saved.ReturnValue), list.Data.Rows(0).Field(Of Integer?)(Silos.SalesOrderLine_QuarantineList.Fields.QUARANTINEADDSALESORDERID))
    ' the line's own order shows the order it is transferred to (its row menu opens it)
    Dim line = dal.SalesOrderLine_List.Get(CInt(RunSql(_db, "SELECT SalesOrderID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", "Q-" & tag))).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({CStr(saved.ReturnValue), CStr(RunSql(_db, "SELECT SalesOrderNo FROM dbo.SalesOrder WHERE SalesOrderID = @p0", CInt(saved.ReturnValue)))},
                 {CStr(line.Field(Of Integer?)("TRANSFERTOSALESORDERID")), line.Field(Of String)("TRANSFERTOSALESORDERNO")})
  End Sub

End Class

''' <summary>The tabs of an import details screen (valid and invalid rows), as ForeignAssetActionImport.Details uses them.</summary>
Public Class ImportTabsTests

  ''' <summary>
  ''' The screen's first refresh selects the invalid tab, whose TabChanged refreshes again and selects it again:
  ''' selecting the tab shown raises nothing (else the screen loops). Once the invalid rows are discarded the
  ''' invalid tab is hidden and the valid tab, selected in its place, shows its grid.
  ''' </summary>
  <Fact>
  Public Sub SelectingTheShownTabRaisesNothingAndHidingItShowsTheOther()
    Dim valid As New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Valid"}, invalid As New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Invalid"}
    Dim strip As New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({valid, invalid}), "Valid")
    strip.AddTabToTabDock("Valid", New System.Windows.Forms.Panel)
    strip.AddTabToTabDock("Invalid", New System.Windows.Forms.Panel)
    Dim changes = 0
    AddHandler strip.TabChanged, Sub(s, e) changes += 1
    strip.SelectTab("Invalid")
    strip.SelectTab("Invalid")
    Assert.Equal(1, changes)

    invalid.Window.Hide()
    strip.SelectDefaultTab()
    Assert.Equal("Valid", strip.SelectedTab)
    Assert.True(valid.Window.Visible)
  End Sub

End Class
