' Service contracts, their service steps and model groups, and the data-admin lookups through the Silos
' their screens call (ServiceContract.Details, ServiceItem_Copy.Editor, ServiceItem.Editor, ServiceContractAssignment,
' SalesOrderLine.Editor, Client.Details, the asset lists' filters, Data Admin), against the program's own database.
Imports System.Windows.Forms
Imports GALROREN.Common.DAL
Imports Xunit

<Collection("database")>
Public Class ServiceContractTests

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _dal As AppDBService

  Public Sub New(db As DatabaseFixture)
    _db = db
    _dal = OpenDal(db)
  End Sub

  ''' <summary>A new Electricity Meter Triage Refurbishment contract of the client, with the steps named in their order.</summary>
  Private Function NewContract(clientId As Integer, name As String, ParamArray steps() As String) As Integer
    Dim contract = _dal.ServiceContract.Save(3, clientId, True, Nothing, Nothing, name, 3, False, Nothing, True)
    Assert.True(contract.Success, contract.ErrorMessage)
    For Each stepName In steps
      Assert.True(_dal.ServiceItem.Save(contract.ReturnValue, Nothing, stepName, 1, False, False, False, Nothing, Nothing, True, Nothing).Success)
    Next
    Return CInt(contract.ReturnValue)
  End Function

  ''' <summary>An asset of the contract checked in on a new order of the client, with its processing steps.</summary>
  Private Function CheckedInLine(clientId As Integer, contractId As Integer) As Integer
    Dim orderId = CInt(RunSql(_db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderNo) VALUES (@p0, @p0) RETURNING SalesOrderID", clientId))
    Dim line = _dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=orderId, AssetSerialNo:="SC-" & contractId & "-" & orderId, ServiceContractID:=contractId, AssetTypeID:=3)
    Assert.True(line.Success, line.ErrorMessage)
    Assert.True(_dal.SalesOrderLine_AssetServiceItemCalcTotals.Execute(False, line.ReturnValue, Nothing).Success)
    Return CInt(line.ReturnValue)
  End Function

  Private Function StepNames(contractId As Integer) As String()
    _dal.ExpireAllCache()
    Return _dal.ServiceItem_List.Get(contractId).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("SORTORDER") & " " & r.Field(Of String)("SERVICEITEMNAME")).ToArray()
  End Function

  Private Function AssetStepNames(lineId As Integer) As String
    Return CStr(RunSql(_db, "SELECT string_agg(ServiceItemFullName, ',' ORDER BY AssetServiceItemID) FROM dbo.AssetServiceItem WHERE SalesOrderLineID = @p0", lineId))
  End Function

  ''' <summary>Copy Service Steps adds the other contract's steps, with their failure categories, after the contract's own
  ''' in their order, and they reach the contract's checked-in asset; the source keeps its own.</summary>
  <Fact>
  Public Sub CopiedStepsFollowTheContractsOwnAndReachItsAsset()
    Dim clientId = NewClient(_db, "Copy steps")
    Dim source = NewContract(clientId, "Copy source", "Visual", "Power")
    Dim powerId = CInt(RunSql(_db, "SELECT ServiceItemID FROM dbo.ServiceItem WHERE ServiceContractID = @p0 AND ServiceItemName = 'Power'", source))
    Assert.True(_dal.ServiceItemFailureCategory.Save(Nothing, 1, True, False, Nothing, powerId, Nothing, True, False).Success)
    Dim target = NewContract(clientId, "Copy target", "Own")
    Dim lineId = CheckedInLine(clientId, target)

    Dim copied = _dal.ServiceItem_Copy.Execute(target, source)

    Assert.True(copied.Success, copied.ErrorMessage)
    Assert.Equal(target, copied.ReturnValue)
    Assert.Equal({"1 Own", "2 Visual", "3 Power"}, StepNames(target))
    Assert.Equal({"1 Visual", "2 Power"}, StepNames(source))
    Dim categories = _dal.ServiceItemFailureCategory_List.Get(target).Data.AsEnumerable()
    Assert.Equal({"3. Power"}, categories.Select(Function(r) r.Field(Of String)("SERVICEITEMREPORTTEXT")))
    Assert.Equal("Own,Visual,Power", AssetStepNames(lineId))
  End Sub

  ''' <summary>Steps moved (^/V) and saved, then one deleted: the contract's steps are numbered again in their new order and
  ''' listed in it, and the asset's steps not yet processed follow; a processed step stays. The contract and a failure
  ''' category of the processed step say an asset's step was processed; the category takes its invoicing flags.</summary>
  <Fact>
  Public Sub MovedStepsKeepTheirOrderAndTheAssetsStepsFollow()
    Dim clientId = NewClient(_db, "Sort steps")
    Dim contract = NewContract(clientId, "Sort contract", "A", "B", "C", "D")
    Dim lineId = CheckedInLine(clientId, contract)
    Dim ids = _dal.ServiceItem_List.Get(contract).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("SERVICEITEMID")).ToArray()
    Dim firstStep = CInt(RunSql(_db, "SELECT min(AssetServiceItemID) FROM dbo.AssetServiceItem WHERE SalesOrderLineID = @p0", lineId))
    Assert.True(_dal.AssetServiceItem.Save(firstStep, "done", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).Success)

    Assert.True(_dal.ServiceItem_SortOrder.Save(ids(3), 3).Success)
    Assert.True(_dal.ServiceItem_SortOrder.Save(ids(2), 4).Success)
    Assert.True(_dal.ServiceItem.Delete(ids(1)).Success)
    Assert.True(_dal.ServiceItem_SortOrder.Execute(contract).Success)
    Assert.True(_dal.AssetServiceItem_Refresh.Execute(contract, Nothing, Nothing).Success)

    Assert.Equal({"1 A", "2 D", "3 C"}, StepNames(contract))
    Assert.Equal("A,D,C", AssetStepNames(lineId))
    Dim paint = _dal.FailureCategory.Save(Nothing, Nothing, "Paint " & contract, "PNT" & contract, True, 1, False, True, False)
    Dim onA = _dal.ServiceItemFailureCategory.Save(CInt(paint.ReturnValue), 1, True, False, Nothing, ids(0), Nothing, True, False)
    Assert.True(onA.Success, onA.ErrorMessage)
    _dal.ExpireAllCache()
    Dim category = _dal.ServiceItemFailureCategory.Get(CInt(onA.ReturnValue)).Data.Rows(0)
    Assert.True(category.Field(Of Boolean)("HASPROCESSEDASSETSERVICEITEM") AndAlso category.Field(Of Boolean)("ISINVOICEASPAINTREPAIRBOSS"))
    Dim shown = _dal.ServiceContract.Get(contract).Data.Rows(0)
    Assert.True(shown.Field(Of Boolean)("HASSALESORDERLINE") AndAlso shown.Field(Of Boolean)("HASPROCESSEDASSETSERVICEITEM"))
  End Sub

  ''' <summary>A contract's reference is SC and its number, found by the list's search; it is a gas regulator one by its
  ''' asset type; once validated, its quarantine item import counts its valid and invalid rows.</summary>
  <Fact>
  Public Sub AContractsRefFlagsAndImportCountsFollowItsRows()
    Dim clientId = NewClient(_db, "Contract flags")
    Dim contract = NewContract(clientId, "Flags")
    Dim regulator = _dal.ServiceContract.Save(2, clientId, True, Nothing, Nothing, "Regulator", 3, False, Nothing, True)
    RunSql(_db, "INSERT INTO dbo.ServiceContractItemImport (""ServiceContractID"", ""RowNo"", ""AssetSerialNo"") VALUES (@p0, 1, 'IMP' || @p0), (@p0, 2, ' ')", contract)
    Assert.True(_dal.ServiceContractItemImport_Validate.Execute(contract).Success)
    _dal.ExpireAllCache()

    Dim shown = _dal.ServiceContract.Get(contract).Data.Rows(0)
    Dim ref = shown.Field(Of String)("SERVICECONTRACTREF")
    Assert.Equal("SC" & contract.ToString("000"), ref)
    Assert.Equal({contract}, _dal.ServiceContract_List.Get(ClientID:=clientId, DBSearchText:=ref).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("SERVICECONTRACTID")))
    Assert.Equal({1, 1}, {shown.Field(Of Integer)("SERVICECONTRACTITEMIMPORT_VALIDCOUNT"), shown.Field(Of Integer)("SERVICECONTRACTITEMIMPORT_INVALIDCOUNT")})
    Assert.True(shown.Field(Of Boolean)("HASSERVICECONTRACTITEMIMPORT") AndAlso shown.Field(Of Boolean)("HASINVALIDIMPORT"))
    Assert.False(shown.Field(Of Boolean)("HASSERVICECONTRACTITEMIMPORT_REMOVE") OrElse shown.Field(Of Boolean)("ISGASREGULATOR"))
    Assert.True(_dal.ServiceContract.Get(CInt(regulator.ReturnValue)).GetSingleValue(Of Boolean)("ISGASREGULATOR", True))
  End Sub

  ''' <summary>The contract lists narrow by what their screens pass: the search text, the order's client and the line's
  ''' model, the contract's valid models, the assignments' client and asset type, the items active or removed.</summary>
  <Fact>
  Public Sub ContractListsNarrowByTheirFilters()
    Dim clientId = NewClient(_db, "Contract lists")
    Dim other = NewClient(_db, "Other contracts")
    Dim tag = clientId.ToString()
    Dim all = NewContract(clientId, "Alpha " & tag)
    Dim listed = NewContract(clientId, "Listed " & tag)
    RunSql(_db, "UPDATE dbo.ServiceContract SET IsAllAssetModel = (ServiceContractID = @p0) WHERE ServiceContractID IN (@p0, @p1)", all, listed)
    Dim model = CInt(RunSql(_db, "INSERT INTO dbo.AssetModel (AssetTypeID, AssetModelName, IsActive) VALUES (3, 'SC model ' || @p0, true) RETURNING AssetModelID", tag))
    Dim otherModel = CInt(RunSql(_db, "INSERT INTO dbo.AssetModel (AssetTypeID, AssetModelName, IsActive) VALUES (3, 'SC other ' || @p0, true) RETURNING AssetModelID", tag))
    RunSql(_db, "INSERT INTO dbo.ServiceContractModel (ServiceContractID, AssetModelID) VALUES (@p0, @p1)", listed, model)
    NewContract(other, "Alpha other " & tag)
    Dim orderId = CInt(RunSql(_db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID) VALUES (@p0) RETURNING SalesOrderID", clientId))
    Assert.True(_dal.ServiceContractAssignment.Save(Nothing, Nothing, Nothing, Nothing, Nothing, listed, False, model).Success)
    RunSql(_db, "INSERT INTO dbo.ServiceContractItem (ServiceContractID, AssetSerialNo, IsActive, IsNotActive) VALUES (@p0, 'ON', true, false), (@p0, 'OFF', false, true)", listed)
    Dim ids = Function(rows As DataTable) rows.AsEnumerable().Select(Function(r) r.Field(Of Integer)("SERVICECONTRACTID")).ToArray()

    Assert.Equal({all}, ids(_dal.ServiceContract_List.Get(DBSearchText:="alpha " & tag).Data))
    Assert.Equal({all, listed}, ids(_dal.ServiceContract_BySalesOrderID.Get(3, orderId, model).Data).OrderBy(Function(i) i))
    Assert.Equal({all}, ids(_dal.ServiceContract_BySalesOrderID.Get(3, orderId, otherModel).Data))
    Assert.Equal({model}, _dal.AssetModel_ByServiceContract.Get(listed).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("ASSETMODELID")))
    Assert.Equal(1, _dal.ServiceContractAssignment_List.Get(Nothing, 3, clientId).Data.AsEnumerable().Count(Function(r) r.Field(Of Integer)("SERVICECONTRACTID") = listed))
    Assert.Empty(_dal.ServiceContractAssignment_List.Get(listed, Nothing, other).Data.Rows)
    Dim items = Function(active As Boolean, removed As Boolean) String.Join(",", _dal.ServiceContractItem_List.Get(listed, active, removed).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("ASSETSERIALNO")))
    Assert.Equal({"ON", "OFF", "ON,OFF"}, {items(True, False), items(False, True), items(False, False)})
    Assert.Equal(1, _dal.ServiceContract_List.Get(ClientID:=clientId, DBSearchText:="listed").Data.Rows(0).Field(Of Integer)("SERVICECONTRACTITEMACTIVECOUNT"))
  End Sub

  ''' <summary>Model groups: a contract's group is a service contract one; a model keeps the groups holding it; the simple
  ''' list's workflow, consignment and owner client keep the groups of that kind and client. Client Details' repat item
  ''' drop-down offers only the client's repat groups (its call of the ModelGroup Silo).</summary>
  <Fact>
  Public Sub ModelGroupListsKeepTheGroupsTheirFiltersName()
    Dim clientId = NewClient(_db, "Model groups")
    Dim contract = NewContract(clientId, "Group contract")
    Dim group = Function(name As String, contractId As Integer?, isForeign As Boolean, isRepat As Boolean) CInt(_dal.ModelGroup.Save(3, clientId, Nothing, name, contractId, isForeign, isRepat, True).ReturnValue)
    Dim contractGroup = group("Contract", contract, False, False)
    Dim foreignGroup = group("Foreign", Nothing, True, False)
    Dim repatGroup = group("Repat", Nothing, False, True)
    Assert.True(_dal.ModelGroupItem.Save(3000, repatGroup, Nothing).Success)
    Dim ids = Function(rows As DataTable) rows.AsEnumerable().Select(Function(r) r.Field(Of Integer)("MODELGROUPID")).ToArray()

    Assert.Equal({contractGroup}, ids(_dal.ModelGroup.Get(Nothing, Nothing, 3, clientId, False, True, False, False).Data))
    Assert.Equal({repatGroup}, ids(_dal.ModelGroup.Get(3000, Nothing, 3, clientId).Data))
    Assert.Equal({repatGroup}, ids(_dal.ModelGroup.Get(Nothing, Nothing, 3, clientId, False, False, True, True).Data))
    Assert.Equal({repatGroup}, ids(_dal.ModelGroup_SimpleList.Get(OwnerClientID:=clientId).Data))
    Assert.Equal({contractGroup, foreignGroup}, ids(_dal.ModelGroup_SimpleList.Get(ConsignmentClientID:=clientId).Data).OrderBy(Function(i) i))
    Assert.Equal({foreignGroup}, ids(_dal.ModelGroup_SimpleList.Get(ConsignmentClientID:=clientId, WorkflowTypeID:=3).Data))
    Assert.Equal({contractGroup}, ids(_dal.ModelGroup_SimpleList.Get(ConsignmentClientID:=clientId, WorkflowTypeID:=1).Data))
  End Sub

  ''' <summary>Data Admin: a saved asset type, haulier and return reason say who saved them; the lookups' flags follow
  ''' their names (Gas Regulator, Critical, Functional Test, Storage, Repat Asset, Unknown), a failure category is a
  ''' cleaning check by its step type; Active Only keeps the active return reasons.</summary>
  <Fact>
  Public Sub DataAdminRowsSayWhoSavedThemAndLookupsTheirKind()
    Assert.True(_dal.AssetType.Save(5, "IHD", False, Nothing, "SC-EWC", False, False, False).Success)
    Dim haulier = _dal.Haulier.Save(Nothing, "SC Haulier " & Guid.NewGuid().ToString("N").Substring(0, 6), 1, True)
    Assert.True(haulier.Success, haulier.ErrorMessage)
    _dal.ExpireAllCache()
    Assert.False(String.IsNullOrEmpty(_dal.AssetType.Get(5).GetSingleValue(Of String)("LASTUPDATEDTEXT", True)))
    Assert.False(String.IsNullOrEmpty(_dal.Haulier.Get().Data.AsEnumerable().Single(Function(r) r.Field(Of Integer)("HAULIERID") = CInt(haulier.ReturnValue)).Field(Of String)("LASTUPDATEDTEXT")))

    Assert.True(_dal.AssetType.Get(2).GetSingleValue(Of Boolean)("ISGASREGULATOR", True))
    Assert.False(_dal.AssetType.Get(1).GetSingleValue(Of Boolean)("ISGASREGULATOR", True))
    Assert.Equal({True, False}, _dal.FailureType.Get(Nothing).Data.AsEnumerable().Select(Function(r) r.Field(Of Boolean)("ISCRITICAL")))
    Assert.True(_dal.ServiceItemType.Get(2).GetSingleValue(Of Boolean)("ISFUNCTIONALTEST", True))
    Assert.True(_dal.ServiceItemType.Get(5).GetSingleValue(Of Boolean)("ISCLEANINGCHECK", True))
    Assert.True(_dal.ServiceType.Get(5).GetSingleValue(Of Boolean)("ISSTORAGE", True))
    Assert.True(_dal.ServiceType.Get(4).GetSingleValue(Of Boolean)("ISQUARANTINE", True))
    Assert.Equal({"Repat Asset"}, _dal.WorkflowType.Get().Data.AsEnumerable().Where(Function(r) r.Field(Of Boolean)("ISREPATASSET")).Select(Function(r) r.Field(Of String)("WORKFLOWTYPENAME")))
    Assert.False(_dal.ReturnReason.Get(False).Data.AsEnumerable().Single(Function(r) r.Field(Of String)("RETURNREASONNAME") = "Unknown").Field(Of Boolean)("ISNOTUNKNOWN"))
    Assert.True(_dal.ReturnReason.Get(True).Data.AsEnumerable().All(Function(r) r.Field(Of Boolean)("ISACTIVE")))
    Assert.Equal("Storage", _dal.ServiceType_All.Get().Data.AsEnumerable().Single(Function(r) r.Field(Of Integer)("SERVICETYPEID") = 5).Field(Of String)("SERVICETYPEFULLNAME"))
    Dim wipe = _dal.FailureCategory.Save(Nothing, Nothing, "SC Wipe", "SCW" & haulier.ReturnValue.ToString(), True, 5, False, False, False)
    Assert.True(_dal.FailureCategory.Get(CInt(wipe.ReturnValue)).GetSingleValue(Of Boolean)("ISCLEANINGCHECK", True))
  End Sub

End Class

''' <summary>Client Details driven in the program's logged-in window (LoggedInWindow).</summary>
<Collection("database")>
Public Class ClientModelGroupScreenTests
  Implements IClassFixture(Of LoggedInWindow)

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _form As GALROREN.Main.Screens.MainForm

  Public Sub New(db As DatabaseFixture, window As LoggedInWindow)
    _db = db
    window.LogIn(db)
    _form = window.Form
  End Sub

  ''' <summary>Client Details' Invoice Groups reloaded after a save in which a new group (no ID yet, at the top) and then
  ''' a saved group failed: both rows are shown again, the new one at the top, and the screen stays open.</summary>
  <Fact>
  Public Sub InvoiceGroupsReloadedAfterANewAndASavedGroupFailedShowBoth()
    Dim dal = OpenDal(_db)
    Dim clientId = NewClient(_db, "Failed groups")
    Assert.True(dal.ClientInvoiceGroup.Save(clientId, Nothing, "North", Nothing, True).Success)
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.Client.Details.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Client.Details.Configuration),
                           New GALROREN.Main.Screens.Client.Details.SpawnParameters With {.ClientID = clientId}, False))
    Dim cfg = Ui.OnUI(_form, Function() CType(CType(_form.ScreenDock.ActiveWindow, RalnoRo.WinForms.Layout.Screens.ScreenWindow).Configuration, GALROREN.Main.Screens.Client.Details.Configuration))
    Dim grid = fields.ClientInvoiceGroupGrid
    Ui.OnUI(_form, Function()
                     fields.Tabs.SelectTab("ClientInvoiceGroup")
                     Return True
                   End Function)
    Ui.WaitUntil(Function() Ui.OnUI(Of Boolean)(_form, Function() grid.Data IsNot Nothing AndAlso grid.Data.Rows.Count = 1), "the client's invoice group")

    ' The failed rows as the grid's save keeps them (a copy of each, in the grid's order, with its error).
    Dim done As New Threading.ManualResetEventSlim()
    Dim isAborted As Boolean
    _form.BeginInvoke(New Action(Sub()
                                   Dim failed = grid.Data.Clone()
                                   Dim added = failed.NewRow()
                                   added("CLIENTID") = clientId
                                   added("CLIENTINVOICEGROUPNAME") = "South"
                                   failed.Rows.Add(added)
                                   failed.ImportRow(grid.Data.Rows(0))
                                   For Each row As DataRow In failed.Rows
                                     row("COLUMN_HASCHANGED") = True
                                     row("COLUMN_ERRORFLAG") = True
                                     row("COLUMN_ERRORTEXT") = "The save could not be completed:" & vbCrLf & vbCrLf & "* 'usp_SaveClientInvoiceGroup' failed to execute"
                                   Next
                                   grid.ErrorData = failed
                                   Call New GALROREN.Main.Screens.Client.Details.DataBinder(cfg).Refresh_ClientInvoiceGroupGrid()
                                   isAborted = cfg.IsAbortAndClose
                                   done.Set()
                                 End Sub))
    While Not done.Wait(200)
      Ui.CloseMessageBoxes(_form)
    End While
    Assert.False(isAborted)
    Assert.Equal({"South", "North"}, Ui.OnUI(_form, Function() grid.Data.AsEnumerable().Select(Function(r) r.Field(Of String)("CLIENTINVOICEGROUPNAME")).ToArray()))
  End Sub

  ''' <summary>Client Details' Model Group Item Repat Asset (an owner's tab): a row's Model Group drop-down and the tab's
  ''' Model Group filter offer the client's repat groups of its asset type, not its foreign ones; its Model Group Repat Asset
  ''' tab's Is Default takes no tick (no save stores it), while the group's name and Is Active take edits.</summary>
  <Fact>
  Public Sub RepatModelGroupItemOffersOnlyTheClientsRepatGroupsAndIsDefaultTakesNoTick()
    Dim dal = OpenDal(_db)
    Dim clientId = NewClient(_db, "Repat items")
    Assert.True(dal.ClientTypeItem_IsSelected.Execute(clientId, 1, True).Success)
    Assert.True(dal.ModelGroup.Save(3, clientId, Nothing, "Foreign " & clientId, Nothing, True, False, True).Success)
    Dim repatGroup = CInt(dal.ModelGroup.Save(3, clientId, Nothing, "Repat " & clientId, Nothing, False, True, True).ReturnValue)
    Assert.True(dal.ModelGroupItem.Save(3000, repatGroup, Nothing).Success)
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.Client.Details.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Client.Details.Configuration),
                           New GALROREN.Main.Screens.Client.Details.SpawnParameters With {.ClientID = clientId}, False))

    Dim offered = Ui.OnUI(_form, Function()
                                   fields.Tabs.SelectTab("ModelGroupItem_RepatAsset")
                                   Dim grid = fields.ModelGroupItem_RepatAssetGrid.Controls.OfType(Of Telerik.WinControls.UI.RadGridView)().Single().GridControl
                                   grid.CurrentCell = grid.Rows(0).Cells("MODELGROUPID")
                                   grid.BeginEdit(True)
                                   Dim names = CType(CType(grid.EditingControl, ComboBox).DataSource, DataTable).AsEnumerable().Select(Function(r) r.Field(Of String)("MODELGROUPNAME")).ToArray()
                                   grid.CancelEdit()
                                   Dim filter = fields.ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.Controls.OfType(Of Telerik.WinControls.UI.RadDropDownList)().Single()
                                   Return names.Concat(CType(filter.DataSource, DataTable).AsEnumerable().Select(Function(r) r.Field(Of String)("MODELGROUPNAME"))).ToArray()
                                 End Function)

    Assert.Equal({"Repat " & clientId, "Repat " & clientId}, offered)
    ' Model Group Repat Asset: Is Default, which no save stores, takes no tick; the name and Is Active take edits.
    Dim edits = Ui.OnUI(_form, Function()
                                 fields.Tabs.SelectTab("ModelGroup_RepatAsset")
                                 Dim grid = fields.ModelGroup_RepatAssetGrid.Controls.OfType(Of Telerik.WinControls.UI.RadGridView)().Single().GridControl
                                 Return {"ISDEFAULT", "MODELGROUPNAME", "ISACTIVE"}.Select(Function(c)
                                                                                            grid.CurrentCell = grid.Rows(0).Cells(c)
                                                                                            grid.BeginEdit(False)
                                                                                            Return grid.IsCurrentCellInEditMode AndAlso grid.CancelEdit()
                                                                                          End Function).ToArray()
                               End Function)
    Assert.Equal({False, True, True}, edits)
  End Sub

End Class
