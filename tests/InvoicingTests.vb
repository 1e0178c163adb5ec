' Invoicing (issue 20) through the Silos its screens call (ClientPrice.Details, ClientInvoice_SalesOrder.Editor,
' ClientInvoiceDebitLine/CreditLine editors, ClientInvoice_StatementApproved.Editor), against the program's own
' database (DatabaseFixture).
Imports GALROREN.Common.DAL
Imports Xunit

<Collection("database")>
Public Class InvoicingTests

  Private ReadOnly _db As DatabaseFixture

  Public Sub New(db As DatabaseFixture)
    _db = db
  End Sub

  Private Function Invoice(dal As AppDBService, clientInvoiceId As Integer) As DataRow
    dal.ExpireAllCache()
    Return dal.ClientInvoice.Get(clientInvoiceId).Data.Rows(0)
  End Function

  ''' <summary>
  ''' A consignment order's checked-in assets are invoiced at the client price item in force on their check-in
  ''' date (the older item is not); a debit and a credit line move the totals by their amounts, VAT follows;
  ''' the approved statement takes no more lines.
  ''' </summary>
  <Fact>
  Public Sub InvoiceOfAnOrderIsPricedFromThePriceItemsAndTotalsFollowDebitAndCreditLines()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Priced client")
    CheckIn(dal, order.SalesOrderID, NewCage(_db), "INV-1", "INV-2", "INV-3")
    Dim price = dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 38, Nothing)
    Assert.True(price.Success, price.ErrorMessage)
    Dim priceId = CInt(price.ReturnValue)
    Assert.True(dal.ClientPriceItem.Save(8D, priceId, Nothing, Date.Today.AddYears(-2), Nothing, order.ClientID, 38, Nothing).Success)
    Assert.True(dal.ClientPriceItem.Save(12.5D, priceId, Nothing, Date.Today.AddDays(-1), Nothing, order.ClientID, 38, Nothing).Success)

    Dim added = dal.ClientInvoice_AddSeparate.Execute(order.SalesOrderID, Nothing)
    Assert.True(added.Success, added.ErrorMessage)
    Assert.Equal(1, added.ReturnValue)
    Dim invoiceId = CInt(OrdersData.Scalar(_db, "SELECT ClientInvoiceID FROM dbo.ClientInvoice WHERE SalesOrderID = @p0", order.SalesOrderID))
    Dim lines = dal.ClientInvoiceLine.Get(ClientInvoiceID:=invoiceId).Data.AsEnumerable()
    Assert.Equal({12.5D, 12.5D, 12.5D}, lines.Select(Function(l) l.Field(Of Decimal)("ClientPrice")))
    Dim vat = Invoice(dal, invoiceId).Field(Of Decimal)("VatRate") / 100
    Assert.Equal(37.5D, Invoice(dal, invoiceId).Field(Of Decimal)("TotalPriceExcVAT"))

    Assert.True(dal.ClientInvoiceDebitLine.Save(Nothing, invoiceId, "Extra handling", 5D, 2, Nothing).Success)
    Assert.True(dal.ClientInvoiceCreditLine.Save(Nothing, invoiceId, "Goodwill", 3D, 1, Nothing, Nothing, Nothing).Success)
    Assert.True(dal.ClientInvoice_CalcTotals.Execute(invoiceId).Success)
    Dim totals = Invoice(dal, invoiceId)
    Assert.Equal(44.5D, totals.Field(Of Decimal)("TotalPriceExcVAT"))
    Assert.Equal(Math.Round(44.5D * vat, 2), totals.Field(Of Decimal)("TotalPriceVAT"))
    Assert.Equal(44.5D + Math.Round(44.5D * vat, 2), totals.Field(Of Decimal)("TotalPriceIncVAT"))

    Dim approved = dal.ClientInvoice_StatementApproved.Execute(invoiceId, 1, "Approved by email")
    Assert.True(approved.Success, approved.ErrorMessage)
    Assert.Equal("Statement Approved", Invoice(dal, invoiceId).Field(Of String)("InvoiceStatusName"))
    Dim late = dal.ClientInvoiceDebitLine.Save(Nothing, invoiceId, "Too late", 1D, 1, Nothing)
    Assert.False(late.Success)
  End Sub

  ''' <summary>A consignment order of a client without a client price is not invoiced: the procedure says why.</summary>
  <Fact>
  Public Sub InvoiceForAClientWithoutAPriceShowsTheProceduresMessage()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Unpriced client")
    CheckIn(dal, order.SalesOrderID, NewCage(_db), "NOPRICE-1")

    Dim added = dal.ClientInvoice_AddSeparate.Execute(order.SalesOrderID, Nothing)

    Assert.False(added.Success)
    Assert.False(added.IsNotValidation)
    Assert.Contains("Unpriced client has no Client Price", added.UserErrorMessage())
    Assert.Equal(0L, CLng(OrdersData.Scalar(_db, "SELECT count(*) FROM dbo.ClientInvoice WHERE SalesOrderID = @p0", order.SalesOrderID)))
  End Sub

  ''' <summary>Client Details of a client with an active service contract has one (its Invoice Groups and Invoice Line Types
  ''' tabs open), as the client list says.</summary>
  <Fact>
  Public Sub ClientWithAnActiveServiceContractHasOneInItsDetails()
    Dim dal = OpenDataLayer(_db)
    Dim clientId = NewOrder(_db, "Contract client").ClientID
    Assert.True(dal.ServiceContract.Save(1, clientId, True, Nothing, Nothing, "Invoice group contract " & clientId, 1, False, Nothing, True).Success)

    Assert.True(dal.ClientInvoiceGroup.Save(clientId, Nothing, "Group " & clientId, Nothing, True).Success)

    dal.ExpireAllCache()
    Assert.True(dal.Client.Get(clientId).Data.Rows(0).Field(Of Boolean)(Silos.Client.Fields.HASSERVICECONTRACT))
    ' its Invoice Groups tab shows who last saved a group
    Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), dal.ClientInvoiceGroup.Get(clientId).Data.Rows(0).Field(Of String)(Silos.ClientInvoiceGroup.Fields.LASTUPDATEDTEXT))
  End Sub

  ''' <summary>Client Details counts the repat and foreign model groups its grids saved (their tab captions).</summary>
  <Fact>
  Public Sub ClientDetailsCountsItsRepatAndForeignModelGroups()
    Dim dal = OpenDataLayer(_db)
    Dim clientId = NewOrder(_db, "Model group client").ClientID
    Assert.True(dal.ModelGroup.Save(3, clientId, Nothing, "Repat group", Nothing, False, True, True).Success)

    dal.ExpireAllCache()
    Dim client = dal.Client.Get(clientId).Data.Rows(0)
    Assert.Equal(1, client.Field(Of Integer?)(Silos.Client.Fields.REPATASSETMODELGROUPCOUNT))
    Assert.Equal(0, client.Field(Of Integer?)(Silos.Client.Fields.FOREIGNASSETMODELGROUPCOUNT))
  End Sub

  ''' <summary>Client Prices: a price typed at the Price At Date is saved from that date (the row's FromDate) and shown there.</summary>
  <Fact>
  Public Sub PriceTypedInTheClientPricesListShowsAtItsPriceDate()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Price list client")
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 38, Nothing).ReturnValue)
    Dim priceDate = Date.Today.AddDays(-3)
    Dim row = dal.ClientPrice_List.Get(ClientID:=order.ClientID, FromDate:=priceDate).Data.Rows(0)
    Assert.True(dal.ClientPriceItem.Save(9.5D, priceId, Nothing, row.Field(Of Date?)(Silos.ClientPrice_List.Fields.FROMDATE), Nothing, order.ClientID, 38, Nothing).Success)

    dal.ExpireAllCache()
    row = dal.ClientPrice_List.Get(ClientID:=order.ClientID, FromDate:=priceDate).Data.Rows(0)
    Assert.Equal(9.5D, row.Field(Of Decimal?)(Silos.ClientPrice_List.Fields.CLIENTPRICE))
    Assert.Equal(priceDate, row.Field(Of Date)(Silos.ClientPrice_List.Fields.CURRENTFROMDATE))
  End Sub

  ''' <summary>Client Price Updates: a price the Client Prices grid saved from today with no end date is Current; one
  ''' from tomorrow is not yet; each shows when it was saved (Last Updated).</summary>
  <Fact>
  Public Sub PriceSavedByTheGridIsCurrentWhileTodayIsInItsDates()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Current price client")
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 38, Nothing).ReturnValue)
    For Each fromDate In {Date.Today, Date.Today.AddDays(1)}
      Assert.True(dal.ClientPriceItem.Save(4.5D, priceId, Nothing, fromDate, Nothing, order.ClientID, 38, Nothing).Success)
    Next

    dal.ExpireAllCache()
    Dim items = dal.ClientPriceItem.Get(priceId).Data.AsEnumerable()
    Assert.Equal({True, False}, items.Select(Function(r) r.Field(Of Boolean)(Silos.ClientPriceItem.Fields.ISCURRENT)))
    Assert.All(items, Sub(r) Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), r.Field(Of String)(Silos.ClientPriceItem.Fields.LASTUPDATEDTEXT)))
  End Sub

  ''' <summary>An asset checked in on an order counts as Checked In in Work In Progress and in Operative Activity.</summary>
  <Fact>
  Public Sub CheckedInAssetCountsInWorkInProgressAndOperativeActivity()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Activity client")
    Assert.True(dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, AssetSerialNo:="ACT-" & order.SalesOrderID, AssetTypeID:=1).Success)

    Dim wip = dal.AssetStatus_CurrentList.Get(ConsignmentClientID:=order.ClientID).Data.AsEnumerable()
    Assert.Equal(1, wip.Where(Function(r) {9, 26}.Contains(r.Field(Of Integer)("AssetStatusID"))).Sum(Function(r) r.Field(Of Integer)("TotalCount"))) ' Checked In; no contract given: Service Contract Req
    Dim activity = dal.SalesOrderLine_OperativeSummarySubTotalList.Get(ConsignmentClientID:=order.ClientID).Data.Rows(0)
    Assert.Equal(1, activity.Field(Of Integer?)("AssetCheckedInCount"))
    Assert.Equal("Activity client", activity.Field(Of String)("ConsignmentClientName"))
  End Sub

  ''' <summary>
  ''' Batch Update (ClientPriceItem.Editor): the warning counts a price with a later item, and the increment raises the price
  ''' in force the day before and overwrites that later item.
  ''' </summary>
  <Fact>
  Public Sub BatchIncrementRaisesThePriceBeforeTheDateAndOverwritesLaterItems()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Increment client")
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 38, Nothing).ReturnValue)
    Assert.True(dal.ClientPriceItem.Save(10D, priceId, Nothing, Date.Today.AddDays(-60), Nothing, order.ClientID, 38, Nothing).Success)
    Assert.True(dal.ClientPriceItem.Save(30D, priceId, Nothing, Date.Today.AddDays(10), Nothing, order.ClientID, 38, Nothing).Success)

    Dim counts = dal.ClientPriceItem_FuturePriceCount.Get(Nothing, order.ClientID, Date.Today, Nothing).Data.Rows(0)
    Assert.Equal({1, 0, 0, 1}, {"FuturePriceWithDifferentFromDateCount", "FuturePriceWithSameFromDateCount", "NoFuturePriceCount", "PriceCount"}.Select(Function(c) counts.Field(Of Integer)(c)))
    Dim increment = dal.ClientPriceItem_Increment.Execute(ClientID:=order.ClientID, FromDate:=Date.Today, IncrementAmt:=2D, IncrementPercent:=10D)
    Assert.True(increment.Success, increment.ErrorMessage)

    dal.ExpireAllCache()
    Dim later = dal.ClientPrice_List.Get(ClientID:=order.ClientID, FromDate:=Date.Today.AddDays(20)).Data.Rows(0)
    Assert.Equal(13.2D, later.Field(Of Decimal)(Silos.ClientPrice_List.Fields.CLIENTPRICE))
    Assert.Equal(Date.Today, later.Field(Of Date)(Silos.ClientPrice_List.Fields.CURRENTFROMDATE))
  End Sub

  ''' <summary>
  ''' Client Statements: Invoiceable Activity sums the order's lines into one row; an open statement query holds the
  ''' statement at Statement Open Query until it is saved with its resolution.
  ''' </summary>
  <Fact>
  Public Sub ActivityIsSummedAndAnOpenQueryHoldsTheStatementUntilResolved()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Query client")
    CheckIn(dal, order.SalesOrderID, NewCage(_db), "QRY-1", "QRY-2")
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 38, Nothing).ReturnValue)
    Assert.True(dal.ClientPriceItem.Save(7D, priceId, Nothing, Date.Today.AddDays(-1), Nothing, order.ClientID, 38, Nothing).Success)
    Assert.True(dal.ClientInvoice_AddSeparate.Execute(order.SalesOrderID, Nothing).Success)
    Dim invoiceId = CInt(OrdersData.Scalar(_db, "SELECT ClientInvoiceID FROM dbo.ClientInvoice WHERE SalesOrderID = @p0", order.SalesOrderID))
    Dim activity = dal.ClientInvoiceLine_Summary.Get(ClientID:=order.ClientID).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal(2, activity.Field(Of Integer)("ItemQty"))
    Assert.Equal(14D, activity.Field(Of Decimal)("TotalPriceExcVAT"))

    Dim query = dal.ClientInvoiceQuery.Save(invoiceId, Nothing, Nothing, Nothing, "Price disputed", "Client", order.ClientID, Nothing)
    Assert.True(query.Success, query.ErrorMessage)
    Assert.True(dal.ClientInvoice_CalcTotals.Execute(invoiceId).Success)
    Assert.Equal("Statement Open Query", Invoice(dal, invoiceId).Field(Of String)("InvoiceStatusName"))
    Assert.True(dal.ClientInvoiceQuery.Save(invoiceId, CInt(query.ReturnValue), 1, "Price confirmed", "Price disputed", "Client", order.ClientID, Nothing).Success)
    Assert.True(dal.ClientInvoice_CalcTotals.Execute(invoiceId).Success)
    Assert.Equal("Statement Pending", Invoice(dal, invoiceId).Field(Of String)("InvoiceStatusName"))
    Assert.Equal("Closed", dal.ClientInvoiceQuery_List.Get(invoiceId).Data.Rows(0).Field(Of String)("ClientInvoiceQueryStatusName"))
  End Sub

  ''' <summary>Debit &amp; Credit Line Types: a new type goes last in its invoice type's order with who saved it; the ^
  ''' button's two sort orders, saved, list the types in their new order.</summary>
  <Fact>
  Public Sub NewLineTypeGoesLastInItsInvoiceTypeAndTheListFollowsTheSavedOrder()
    Dim dal = OpenDataLayer(_db)
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim ids = {"A", "B"}.Select(Function(n) CInt(dal.DebitCreditInvoiceLineType.Save(Nothing, 5, False, $"Fee {n} {tag}", Nothing).ReturnValue)).ToArray()
    Dim listed = Function() dal.DebitCreditInvoiceLineType_List.Get(5).Data.AsEnumerable().Where(Function(r) r.Field(Of String)("LINETYPENAME").EndsWith(tag)).ToList()
    Dim rows = listed()
    Assert.Equal(ids, rows.Select(Function(r) r.Field(Of Integer)("DEBITCREDITINVOICELINETYPEID")))
    Dim orders = rows.Select(Function(r) r.Field(Of Integer)("SORTORDER")).ToArray()
    Assert.Equal(orders(0) + 1, orders(1))
    Assert.Equal("DA", rows(1).Field(Of String)("LASTUPDATEDBYUSERINITALS"))

    Assert.True(dal.DebitCreditInvoiceLineType_SortOrder.Save(ids(1), orders(0)).Success)
    Assert.True(dal.DebitCreditInvoiceLineType_SortOrder.Save(ids(0), orders(1)).Success)
    dal.ExpireAllCache()
    Assert.Equal(ids.Reverse(), listed().Select(Function(r) r.Field(Of Integer)("DEBITCREDITINVOICELINETYPEID")))
  End Sub

End Class

' Client Statements/Invoices and Invoiceable Activity driven in the logged-in program's window (LoggedInWindow of
' SecurityScreensTests), as their buttons and rows open them.
<Collection("database")>
Public Class InvoicingScreensTests
  Implements IClassFixture(Of LoggedInWindow)

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _form As GALROREN.Main.Screens.MainForm

  Public Sub New(db As DatabaseFixture, window As LoggedInWindow)
    window.LogIn(db)
    _db = db
    _form = window.Form
  End Sub

  ''' <summary>Add Manual Statement saves a statement for the client chosen and opens that statement in its Details.</summary>
  <Fact>
  Public Sub AddManualStatementOpensTheNewStatementInItsDetails()
    Dim clientId = CInt(Scalar(_db, "INSERT INTO dbo.Client (ClientName, IsActive) VALUES ('Manual statement client', true) RETURNING ClientID"))
    GALROREN.Common.Helpers.APSV.DataLayer.ExpireAllCache()
    Dim list = Ui.OpenScreen(Of GALROREN.Main.Screens.ClientInvoice.List.Fields)(_form, Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientInvoice.List.Configuration), New GALROREN.Main.Screens.ClientInvoice.List.SpawnParameters, False))
    Dim dialog = Ui.OpenDialog(Of GALROREN.Main.Screens.ClientInvoice_Manual.Editor.Fields)(_form, Sub() list.AddClientInvoice_ManualButton.ButtonControl.PerformClick())
    Dim fields = CType(dialog.Configuration.Fields, GALROREN.Main.Screens.ClientInvoice_Manual.Editor.Fields)
    Ui.OnUI(dialog, Function()
                      fields.ClientIDComboBox.SelectedValue = clientId
                      Return True
                    End Function)
    dialog.BeginInvoke(New Action(Sub() fields.MainSaveButton.ButtonControl.PerformClick()))

    Dim details = Ui.OpenScreen(Of GALROREN.Main.Screens.ClientInvoice.Details.Fields)(_form)
    Assert.Equal(CInt(Scalar(_db, "SELECT ClientInvoiceID FROM dbo.ClientInvoice WHERE ClientID = @p0", clientId)), Ui.OnUI(_form, Function() details.ClientInvoiceID))
    Assert.Equal("Manual statement client", Ui.OnUI(_form, Function() CStr(details.ClientNameTextBox.Value)))
  End Sub

  ''' <summary>Add Invoice Group Invoice(s) with a client but no group, and Statement Approval with a method and notes but
  ''' no approver: Save stays disabled until the input is complete.</summary>
  <Fact>
  Public Sub InvoiceGroupAndStatementApprovalHoldSaveUntilTheInputIsComplete()
    Dim clientId = CInt(Scalar(_db, "INSERT INTO dbo.Client (ClientName, IsActive) VALUES ('Group invoice client', true) RETURNING ClientID"))
    GALROREN.Common.Helpers.APSV.DataLayer.ExpireAllCache()
    Dim list = Ui.OpenScreen(Of GALROREN.Main.Screens.ClientInvoice.List.Fields)(_form, Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientInvoice.List.Configuration), New GALROREN.Main.Screens.ClientInvoice.List.SpawnParameters, False))
    Dim dialog = Ui.OpenDialog(Of GALROREN.Main.Screens.ClientInvoice_ClientInvoiceGroup.Editor.Fields)(_form, Sub() list.AddClientInvoice_ClientInvoiceGroupButton.ButtonControl.PerformClick())
    Dim group = CType(dialog.Configuration.Fields, GALROREN.Main.Screens.ClientInvoice_ClientInvoiceGroup.Editor.Fields)
    Dim isGroupSaveEnabled = Ui.OnUI(dialog, Function()
                                               group.ClientIDComboBox.SelectedValue = clientId
                                               Return CType(group.MainSaveButton.ButtonControl, System.Windows.Forms.Control).Enabled
                                             End Function)
    dialog.BeginInvoke(New Action(Sub() group.MainCancelButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is Nothing, "the group dialog to close")
    Assert.False(isGroupSaveEnabled)

    Dim statementId = CInt(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_AddManual.Execute(clientId).ReturnValue)
    dialog = Ui.OpenDialog(Of GALROREN.Main.Screens.ClientInvoice_StatementApproved.Editor.Fields)(_form, Sub() RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ClientInvoice_StatementApproved.Editor.Configuration),
                                                                                                      New GALROREN.Main.Screens.ClientInvoice_StatementApproved.Editor.SpawnParameters With {.ClientInvoiceID = statementId}))
    Dim approval = CType(dialog.Configuration.Fields, GALROREN.Main.Screens.ClientInvoice_StatementApproved.Editor.Fields)
    Dim isApprovalSaveEnabled = Ui.OnUI(dialog, Function()
                                                  approval.ApprovalMethodIDComboBox.SelectedValue = 2
                                                  approval.ApprovalNotesTextBox.Value = "Approved by phone"
                                                  Return CType(approval.MainSaveButton.ButtonControl, System.Windows.Forms.Control).Enabled
                                                End Function)
    dialog.BeginInvoke(New Action(Sub() approval.MainCancelButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is Nothing, "the approval dialog to close")
    Assert.False(isApprovalSaveEnabled)
  End Sub

  ''' <summary>The activity breakdown of a Gas Regulator row of the Domestic Regulator model (the model the Gas Regulator
  ''' check-in gives) opens filtered by that model.</summary>
  <Fact>
  Public Sub BreakdownOfADomesticRegulatorRowIsFilteredByItsModel()
    Dim domesticRegulator = CInt(Constants.Enums.AssetModel.DomesticRegulator)
    Dim breakdown = Ui.OpenScreen(Of GALROREN.Main.Screens.ClientInvoiceLine.List.Fields)(_form, Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientInvoiceLine.List.Configuration),
                      New GALROREN.Main.Screens.ClientInvoiceLine.List.SpawnParameters With {.AssetTypeID = CInt(Constants.Enums.AssetType.GasRegulator), .AssetModelID = domesticRegulator}, False))
    Assert.Equal(domesticRegulator, Ui.OnUI(_form, Function() breakdown.AssetModelIDFilterComboBox.SelectedValue))
  End Sub

End Class
