' Invoicing through the Silos its screens call (ClientPrice.Details, ClientInvoice_SalesOrder.Editor,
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

  ''' <summary>Client Details &gt; Invoice Groups: a new group saved with Is Active never ticked (its cell empty) is saved, as
  ''' an inactive group.</summary>
  <Fact>
  Public Sub NewInvoiceGroupLeftInactiveIsSaved()
    Dim dal = OpenDataLayer(_db)
    Dim clientId = NewOrder(_db, "Inactive group client").ClientID
    RalnoRo.WinForms.Settings.WFSV.CurrentUser = New RalnoRo.WinForms.Security.DBUser With {.DisplayName = "Test", .UserRole = "Admin",
      .SecurityContext = New RalnoRo.WinForms.Security.SecurityContext(dal.DBUserPermission.Get(DatabaseFixture.User).Data)}
    Try
      Dim cfg As New GALROREN.Main.Screens.Client.Details.Configuration()
      Dim fields As New GALROREN.Main.Screens.Client.Details.Fields(cfg)
      GetType(RalnoRo.WinForms.Base.Configuration).GetProperty("_fields", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(cfg, fields)
      Dim grid = fields.ClientInvoiceGroupGrid
      grid.Data = dal.ClientInvoiceGroup.Get(clientId).Data
      For Each c In {"COLUMN_ISDELETED", "COLUMN_HASCHANGED", "COLUMN_ERRORFLAG"}
        grid.Data.Columns.Add(New DataColumn(c, GetType(Boolean)) With {.DefaultValue = False})
      Next
      grid.Data.Columns.Add("COLUMN_ERRORTEXT", GetType(String))
      grid.Data.Rows.Add(grid.Data.NewRow())
      grid.Data.Rows(0)("CLIENTID") = clientId
      grid.Data.Rows(0)("CLIENTINVOICEGROUPNAME") = "South depots"
      grid.Data.Rows(0)("COLUMN_HASCHANGED") = True
      grid.IsDirty = True

      Assert.True(New GALROREN.Main.Screens.Client.Details.DataBinder(cfg).ClientInvoiceGroupGrid_Save())
    Finally
      RalnoRo.WinForms.Settings.WFSV.CurrentUser = Nothing
    End Try
    Assert.False(CBool(OrdersData.Scalar(_db, "SELECT IsActive FROM dbo.ClientInvoiceGroup WHERE ClientID = @p0 AND ClientInvoiceGroupName = 'South depots'", clientId)))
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

  ''' <summary>Client Prices: a price typed at the Price At Date is saved from that date (the row's FromDate) and shown there,
  ''' with when it was saved (Last Updated).</summary>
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
    Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), row.Field(Of String)(Silos.ClientPrice_List.Fields.LASTUPDATEDTEXT))
  End Sub

  ''' <summary>Client Price Updates: a price the Client Prices grid saved from today with no end date is Current; one
  ''' from tomorrow is not yet, nor an older one it supersedes; each shows when it was saved (Last Updated).</summary>
  <Fact>
  Public Sub PriceSavedByTheGridIsCurrentWhileTodayIsInItsDates()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Current price client")
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 38, Nothing).ReturnValue)
    For Each fromDate In {Date.Today, Date.Today.AddDays(1)}
      Assert.True(dal.ClientPriceItem.Save(4.5D, priceId, Nothing, fromDate, Nothing, order.ClientID, 38, Nothing).Success)
    Next
    ' an older price with no end date is superseded by today's: not Current
    Assert.True(dal.ClientPriceItem.Save(4D, priceId, Nothing, Date.Today.AddDays(-10), Nothing, order.ClientID, 38, Nothing).Success)

    dal.ExpireAllCache()
    Dim items = dal.ClientPriceItem.Get(priceId).Data.AsEnumerable()
    Assert.Equal({True, False, False}, items.Select(Function(r) r.Field(Of Boolean)(Silos.ClientPriceItem.Fields.ISCURRENT)))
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
    ' the new price and the one it ends show who changed them (Client Price Updates' Last Updated)
    Assert.All(dal.ClientPriceItem.Get(priceId).Data.AsEnumerable().Where(Function(r) r.Field(Of Date)(Silos.ClientPriceItem.Fields.FROMDATE) <= Date.Today),
               Sub(r) Assert.StartsWith("DA " & Date.Now.ToString("dd/MM/yyyy"), r.Field(Of String)(Silos.ClientPriceItem.Fields.LASTUPDATEDTEXT)))
  End Sub

  ''' <summary>
  ''' Client Statements: Invoiceable Activity sums the order's lines into one row; an open statement query holds the
  ''' statement at Statement Open Query, also once its resolution is saved, until it is saved with who closed it.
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
    Assert.True(dal.ClientInvoiceQuery.Save(invoiceId, CInt(query.ReturnValue), Nothing, "Price confirmed", "Price disputed", "Client", order.ClientID, Nothing).Success)
    Assert.Equal("Price confirmed", dal.ClientInvoiceQuery_List.Get(invoiceId).Data.Rows(0).Field(Of String)("QueryClosedShortNotes"))
    Assert.True(dal.ClientInvoice_CalcTotals.Execute(invoiceId).Success)
    Assert.Equal("Statement Open Query", Invoice(dal, invoiceId).Field(Of String)("InvoiceStatusName"))
    Assert.True(dal.ClientInvoiceQuery.Save(invoiceId, CInt(query.ReturnValue), 1, "Price confirmed", "Price disputed", "Client", order.ClientID, Nothing).Success)
    Assert.True(dal.ClientInvoice_CalcTotals.Execute(invoiceId).Success)
    Assert.Equal("Statement Pending", Invoice(dal, invoiceId).Field(Of String)("InvoiceStatusName"))
    Assert.Equal("Closed", dal.ClientInvoiceQuery_List.Get(invoiceId).Data.Rows(0).Field(Of String)("ClientInvoiceQueryStatusName"))
  End Sub

  ''' <summary>
  ''' Generate General Statement(s) (job 729): the checked-in lines of a client's General Invoicing orders go on one new
  ''' statement, whose Invoicing Requirement the statements list shows and filters on, with the kinds of line it holds and
  ''' its period; the job run again makes none; a Separate order's lines wait for their own statement (Separate). The
  ''' activity report lists a line with its order's warehouse location.
  ''' </summary>
  <Fact>
  Public Sub GeneralStatementsJobPutsTheGeneralInvoicingOrdersLinesOnOneStatement()
    Dim dal = OpenDataLayer(_db)
    Dim general = NewOrder(_db, "General client")
    Dim separate = CInt(Scalar(_db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderNo, ClientInvoiceGroupTypeID) VALUES (@p0, @p0, 3) RETURNING SalesOrderID", general.ClientID))
    Scalar(_db, "UPDATE dbo.SalesOrder SET ClientInvoiceGroupTypeID = 1, LocationID = 8 WHERE SalesOrderID = @p0", general.SalesOrderID)
    Dim cage = NewCage(_db)
    CheckIn(dal, general.SalesOrderID, cage, "GEN-1", "GEN-2")
    CheckIn(dal, separate, NewCage(_db), "SEP-1")
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, general.ClientID, Nothing, Nothing, 38, Nothing).ReturnValue)
    Assert.True(dal.ClientPriceItem.Save(6D, priceId, Nothing, Date.Today.AddDays(-1), Nothing, general.ClientID, 38, Nothing).Success)

    For Each run In {1, 2}
      Dim result = GALROREN.Common.Jobs.JobManager.Execute(Nothing, Constants.Enums.DBScheduleJobDef.ExecProcClientInvoiceRefresh, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Assert.True(result.Result = Constants.Enums.EventStatus.Success, result.JobErrorMessage)
    Next
    dal.ExpireAllCache()
    Dim statements = Function(typeId As Integer, fromDate As Date?) dal.ClientInvoice_List.Get(ClientID:=general.ClientID, ClientInvoiceGroupTypeID:=typeId, InvoiceFromDate:=fromDate).Data.AsEnumerable().ToList()
    Dim statement = statements(1, Date.Today).Single()
    Assert.Equal("General Invoicing", statement.Field(Of String)("CLIENTINVOICEGROUPTYPENAME"))
    Assert.Equal({True, False, False, False}, {"HASASSETACTIVITY", "HASMONTHLYFEE", "HASPALLETSTORAGE", "ISEMAILINVOICE"}.Select(Function(c) statement.Field(Of Boolean)(c)))
    Dim invoiceId = statement.Field(Of Integer)("CLIENTINVOICEID")
    Assert.Equal({"GEN-1", "GEN-2"}, dal.ClientInvoiceLine.Get(ClientInvoiceID:=invoiceId).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("ASSETSERIALNO")))
    Assert.Equal(12D, Invoice(dal, invoiceId).Field(Of Decimal)("TotalPriceExcVAT"))
    Assert.Empty(statements(1, Date.Today.AddDays(1))) ' its period starts today
    Assert.Empty(statements(3, Nothing))

    Scalar(_db, "SELECT dbo.usp_ProcessClientInvoice_AddSeparate(@p0)", separate) ' made outside the program, as a scheduler job makes statements: the list's next Filter shows it
    Assert.Equal("Separate", statements(3, Nothing).Single().Field(Of String)("CLIENTINVOICEGROUPTYPENAME"))
    Dim activity = dal.ClientInvoiceLine_ReportList.Get(Date.Today).Data.AsEnumerable().Single(Function(r) r.Field(Of String)("ASSETSERIALNO") = "GEN-1" AndAlso r.Field(Of String)("CONSIGNMENTCLIENTNAME") = "General client")
    Assert.Equal("Coventry", activity.Field(Of String)("LOCATIONNAME"))
  End Sub

  ''' <summary>A checked-in order of a client with a price, invoiced as Add Consignment Order Statement does; gives the invoice.</summary>
  Private Function PricedInvoice(dal As AppDBService, clientName As String, ParamArray serials() As String) As Integer
    Dim order = NewOrder(_db, clientName)
    Dim addressId = CInt(dal.Address.Save("1 Dock Road", Nothing, Nothing, Nothing, Nothing, "HU1 1AA", "Hull").ReturnValue)
    OrdersData.Scalar(_db, "UPDATE dbo.Client SET MainAddressID = @p0 WHERE ClientID = @p1", addressId, order.ClientID)
    CheckIn(dal, order.SalesOrderID, NewCage(_db), serials)
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 38, Nothing).ReturnValue)
    Assert.True(dal.ClientPriceItem.Save(5D, priceId, Nothing, Date.Today.AddDays(-1), Nothing, order.ClientID, 38, Nothing).Success)
    Dim added = dal.ClientInvoice_AddSeparate.Execute(order.SalesOrderID, Nothing)
    Assert.True(added.Success, added.ErrorMessage)
    Return CInt(OrdersData.Scalar(_db, "SELECT ClientInvoiceID FROM dbo.ClientInvoice WHERE SalesOrderID = @p0", order.SalesOrderID))
  End Function

  ''' <summary>
  ''' The statement document (ClientInvoice.Custom.Report, e-mailed and opened from the statement) lists its own summary
  ''' lines, then its debit and credit lines numbered on as their tabs number them, adding up to its total; a credit
  ''' line's Related Line offers its own summary lines and keeps the one chosen.
  ''' </summary>
  <Fact>
  Public Sub StatementDocumentListsItsOwnLinesThenItsDebitAndCreditLines()
    Dim dal = OpenDataLayer(_db)
    Dim invoiceId = PricedInvoice(dal, "Document client", "DOC-1", "DOC-2")
    PricedInvoice(dal, "Other document client", "DOC-3")
    Dim related = dal.ClientInvoiceSummaryLine_SimpleList.Get(invoiceId).Data.Rows.Cast(Of DataRow).Single()
    Assert.True(dal.ClientInvoiceDebitLine.Save(Nothing, invoiceId, "Haulage", 35D, 2, Nothing).Success)
    Assert.True(dal.ClientInvoiceCreditLine.Save(Nothing, invoiceId, "Goodwill", 20D, 1, Nothing, Nothing, related.Field(Of Integer)("CLIENTINVOICESUMMARYLINEID")).Success)
    Assert.True(dal.ClientInvoice_CalcTotals.Execute(invoiceId).Success)

    Dim lines = dal.ClientInvoiceSummaryLine_FullList.Get(invoiceId).Data.AsEnumerable().ToList()
    Assert.Equal({"1", "2", "3"}, lines.Select(Function(r) r.Field(Of String)("INVOICELINENO")))
    Assert.Equal({"Asset Check In", "Haulage", "Goodwill"}, lines.Select(Function(r) r.Field(Of String)("DESCRIPTION")))
    Assert.Equal({10D, 70D, -20D}, lines.Select(Function(r) r.Field(Of Decimal)("TOTALPRICEEXCVAT")))
    Assert.Equal(Invoice(dal, invoiceId).Field(Of Decimal)("TotalPriceExcVAT"), lines.Sum(Function(r) r.Field(Of Decimal)("TOTALPRICEEXCVAT")))
    Assert.Equal("1 Dock Road, Hull, HU1 1AA", Invoice(dal, invoiceId).Field(Of String)("FullAddress")) ' its Address: the client's main address
    Assert.Equal("2", dal.ClientInvoiceDebitLine_List.Get(invoiceId).Data.Rows(0).Field(Of String)("INVOICELINENO"))
    Dim credit = dal.ClientInvoiceCreditLine_List.Get(invoiceId).Data.Rows(0)
    Assert.Equal({"3", "1"}, {credit.Field(Of String)("INVOICELINENO"), credit.Field(Of String)("RELATEDCLIENTINVOICESUMMARYLINENO")}) ' its related line outlives the totals run
    Assert.Equal("1 - Asset Check In", related.Field(Of String)("CLIENTINVOICESUMMARYLINETEXT"))
    ' its activity export and the breakdown's export keep to the statement and the serial number asked for
    Assert.Equal({"DOC-1", "DOC-2"}, dal.ClientInvoiceLine_AssetActivity.Get(invoiceId).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("ASSETSERIALNO")))
    Assert.Equal({"DOC-2"}, dal.ClientInvoiceLine_ExportList.Get(AssetSerialNo:="DOC-2", ClientInvoiceID:=invoiceId).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("ASSETSERIALNO")))
  End Sub

  ''' <summary>
  ''' Invoiceable Activity's breakdown shows an invoice line's contract, storage dates and days and place as its asset's rows hold
  ''' them, and its Service Contract and Stock Item Ref filters find it; a Storage Per Asset line links to the asset's storage. The
  ''' statement's files follow its kinds of line: the pallet storage, asset storage, cost plus transport and asset activity exports
  ''' each hold their own lines; the order's transport cost is its Transport Inbound Cost Plus Basis line, priced at that cost with
  ''' the client's markup.
  ''' </summary>
  <Fact>
  Public Sub BreakdownShowsWhatTheAssetHoldsAndEachStatementExportKeepsToItsLines()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Storage client")
    Dim cage = NewCage(_db)
    CheckIn(dal, order.SalesOrderID, cage, "STORE-1")
    Dim contractId = CInt(OrdersData.Scalar(_db, "INSERT INTO dbo.ServiceContract (ClientID, ServiceContractName, AssetTypeID) VALUES (@p0, 'STORE-SC', 1) RETURNING ServiceContractID", order.ClientID))
    OrdersData.Scalar(_db, "UPDATE dbo.Asset SET ServiceContractID = @p0 WHERE AssetSerialNo = 'STORE-1'", contractId)
    OrdersData.Scalar(_db, "UPDATE dbo.SalesOrder SET TransportCost = 250 WHERE SalesOrderID = @p0", order.SalesOrderID)
    ' a Storage Per Pallet Per Week and a Storage Per Asset Per Week line of the order
    OrdersData.Scalar(_db, "INSERT INTO dbo.ClientInvoiceLine (ClientID, SalesOrderID, AssetID, InvoiceLineTypeID, ItemQty, ProcessedDate, FromDate, ToDate, LastStockLocationName) " &
                           "SELECT @p0, @p1, CASE WHEN t = 46 THEN (SELECT AssetID FROM dbo.Asset WHERE AssetSerialNo = 'STORE-1') END, t, 1, current_date, current_date - 6, current_date, @p2 FROM unnest(ARRAY[47, 46]) t", order.ClientID, order.SalesOrderID, cage)
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 38, Nothing).ReturnValue)
    Assert.True(dal.ClientPriceItem.Save(5D, priceId, Nothing, Date.Today.AddDays(-1), Nothing, order.ClientID, 38, Nothing).Success)
    Dim markupId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, 54, Nothing).ReturnValue)
    Assert.True(dal.ClientPriceItem.Save(Nothing, markupId, Nothing, Date.Today.AddDays(-1), 0.1D, order.ClientID, 54, Nothing).Success)
    Assert.True(dal.ClientInvoice_AddSeparate.Execute(order.SalesOrderID, Nothing).Success)
    Dim invoiceId = CInt(OrdersData.Scalar(_db, "SELECT ClientInvoiceID FROM dbo.ClientInvoice WHERE SalesOrderID = @p0", order.SalesOrderID))

    Dim activity = dal.ClientInvoiceLine.Get(ClientInvoiceID:=invoiceId, InvoiceLineTypeID:=38).Data.Rows(0)
    Assert.Equal({"STORE-SC", cage}, {activity.Field(Of String)("SERVICECONTRACTNAME"), activity.Field(Of String)("STOCKLOCATIONNAME")})
    Assert.Equal({Date.Today, Date.Today}, {activity.Field(Of Date)("COMPOSITESTARTDATE"), activity.Field(Of Date)("COMPOSITEENDDATE")})
    Assert.Equal(1, activity.Field(Of Integer)("NOOFDAYS"))
    Dim found = dal.ClientInvoiceLine.Get(ServiceContractID:=contractId, StockLocationName:=cage.ToLower()).Data.AsEnumerable().ToList()
    Assert.Equal({46, 38}, found.Select(Function(r) r.Field(Of Integer)("INVOICELINETYPEID")))
    Assert.Equal({True, False}, found.Select(Function(r) r.Field(Of Boolean)("ISASSETSTORAGE")))

    dal.ExpireAllCache()
    Dim statement = dal.ClientInvoice_List.Get(ClientID:=order.ClientID).Data.Rows(0)
    Assert.Equal({True, True, True}, {"HASPALLETSTORAGE", "HASASSETSTORAGE", "HASCOSTPLUSTRANSPORT"}.Select(Function(c) statement.Field(Of Boolean)(c)))
    Dim pallet = dal.ClientInvoiceLine_PalletStorage.Get(invoiceId).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal({"Storage Per Pallet Per Week", cage}, {pallet.Field(Of String)("INVOICELINETYPENAME"), pallet.Field(Of String)("LASTSTOCKLOCATIONNAME")})
    Assert.Equal({"Storage Per Asset Per Week"}, dal.ClientInvoiceLine_AssetStorage.Get(invoiceId).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("INVOICELINETYPENAME")))
    Dim transport = dal.ClientInvoiceLine_CostPlusTransport.Get(invoiceId).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal({250D, 275D}, {transport.Field(Of Decimal)("ITEMCOST"), transport.Field(Of Decimal)("LINEPRICEEXCVAT")})
    Assert.Empty(dal.ClientInvoiceLine_MonthlyFee.Get(invoiceId).Data.Rows)
    Assert.Equal({"Asset Check In"}, dal.ClientInvoiceLine_AssetActivity.Get(invoiceId).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("INVOICELINETYPENAME")))
  End Sub

  ''' <summary>
  ''' A processed service step whose service item names an invoice line type is one asset activity line of that type, named by
  ''' its step, on the order's statement and priced at the client's price; the line refresh (job 714) makes it no second time.
  ''' </summary>
  <Fact>
  Public Sub ProcessedStepIsAnActivityLineOfItsServiceItemsLineType()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Step client")
    Dim contractId = dal.ServiceContract.Save(Nothing, Nothing, True, Nothing, Nothing, "STEP-SC", Nothing, False, Nothing, True).ReturnValue
    Assert.True(dal.ServiceItem.Save(contractId, Nothing, "Step visual", 1, False, False, False, Nothing, Nothing, True, 1).Success)
    Dim lineId = dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, AssetSerialNo:="STEP-1", ServiceContractID:=contractId,
                                                    StockCageStockLocationName:=NewCage(_db), StockLayerStockLocationName:="1").ReturnValue
    Assert.True(dal.SalesOrderLine_AssetServiceItemCalcTotals.Execute(False, lineId, Nothing).Success) ' its steps
    Dim stepId = dal.AssetServiceItem_List.Get(Nothing, lineId).Data.Rows(0).Field(Of Integer)("ASSETSERVICEITEMID")
    Assert.True(dal.AssetServiceItem.Save(stepId, "no marks", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).Success)
    For Each t In {38, 1}
      Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, t, Nothing).ReturnValue)
      Assert.True(dal.ClientPriceItem.Save(t + 2D, priceId, Nothing, Date.Today.AddDays(-1), Nothing, order.ClientID, t, Nothing).Success)
    Next

    Assert.True(dal.ClientInvoice_AddSeparate.Execute(order.SalesOrderID, Nothing).Success)
    Dim job = GALROREN.Common.Jobs.JobManager.Execute(Nothing, Constants.Enums.DBScheduleJobDef.ExecProcClientInvoiceLineRefresh, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Assert.True(job.Result = Constants.Enums.EventStatus.Success, job.JobErrorMessage)
    Dim lines = dal.ClientInvoiceLine.Get(SalesOrderID:=order.SalesOrderID).Data.AsEnumerable().ToList()
    Assert.Equal({38, 1}, lines.Select(Function(r) r.Field(Of Integer)("INVOICELINETYPEID")))
    Dim stepLine = lines(1)
    Assert.Equal({"Step visual", "On Statement"}, {stepLine.Field(Of String)("SERVICEITEMNAME"), stepLine.Field(Of String)("CLIENTINVOICELINESTATUSNAME")})
    Assert.Equal((3D, True), (stepLine.Field(Of Decimal)("CLIENTPRICE"), stepLine.Field(Of Boolean)("ISASSETACTIVITY")))
  End Sub

  ''' <summary>
  ''' A dispatch load order's transport cost is, once its load is dispatched, a Transport Outbound Cost Plus Basis line on the order
  ''' of its asset, priced at that cost with the client's markup, so the order's statement can be confirmed; a cost typed for a
  ''' dispatch order with no asset on the load is one line (made once) on no order, for that dispatch order's client, on its
  ''' General statement.
  ''' </summary>
  <Fact>
  Public Sub DispatchedLoadsTransportCostIsPricedAtItsCostWithTheMarkup()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Outbound client")
    CheckIn(dal, order.SalesOrderID, NewCage(_db), "OUT-1")
    Dim dispatchOrderId = CInt(OrdersData.Scalar(_db, "INSERT INTO dbo.DispatchOrder (ConsignmentClientID, DispatchOrderNo) VALUES (@p0, @p0) RETURNING DispatchOrderID", order.ClientID))
    Dim loadId = CInt(dal.DispatchLoad.Save(Nothing, Nothing, "Driver", Nothing, 1, Nothing, "AB12 CDE", Nothing, False).ReturnValue)
    OrdersData.Scalar(_db, "UPDATE dbo.SalesOrderLine SET DispatchOrderID = @p0, DispatchLoadID = @p1, DispatchApprovedStatusID = 3 WHERE SalesOrderID = @p2", dispatchOrderId, loadId, order.SalesOrderID) ' picked onto the load
    Assert.True(dal.DispatchLoadOrder.Save(loadId, Nothing, dispatchOrderId, 40D).Success)
    Dim handOrderId = CInt(OrdersData.Scalar(_db, "INSERT INTO dbo.DispatchOrder (ConsignmentClientID, DispatchOrderNo) VALUES (@p0, @p0 + 1000) RETURNING DispatchOrderID", order.ClientID))
    Assert.True(dal.DispatchLoadOrder.Save(loadId, Nothing, handOrderId, 20D).Success) ' added by hand on the Transport Costs tab
    Assert.True(dal.DispatchLoad_Dispatch.Execute(loadId).Success)
    For Each t In {38, 55}
      Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, order.ClientID, Nothing, Nothing, t, Nothing).ReturnValue)
      Assert.True(dal.ClientPriceItem.Save(If(t = 38, 5D, CType(Nothing, Decimal?)), priceId, Nothing, Date.Today.AddDays(-1), If(t = 55, 0.25D, CType(Nothing, Decimal?)), order.ClientID, t, Nothing).Success)
    Next

    Assert.True(dal.ClientInvoice_AddSeparate.Execute(order.SalesOrderID, Nothing).Success)
    Dim invoiceId = CInt(OrdersData.Scalar(_db, "SELECT ClientInvoiceID FROM dbo.ClientInvoice WHERE SalesOrderID = @p0", order.SalesOrderID))
    Dim transport = dal.ClientInvoiceLine_CostPlusTransport.Get(invoiceId).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal({40D, 50D}, {transport.Field(Of Decimal)("ITEMCOST"), transport.Field(Of Decimal)("LINEPRICEEXCVAT")})
    Assert.Equal(loadId, transport.Field(Of Integer)("DISPATCHLOADNO"))
    Assert.True(dal.ClientInvoice_StatementConfirmed.Execute(invoiceId).Success)
    Assert.Equal(55D, Invoice(dal, invoiceId).Field(Of Decimal)("TotalPriceExcVAT"))
    For i = 1 To 2 ' Generate General Statement(s) (job 729), run twice
      Dim result = GALROREN.Common.Jobs.JobManager.Execute(Nothing, Constants.Enums.DBScheduleJobDef.ExecProcClientInvoiceRefresh, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Assert.True(result.Result = Constants.Enums.EventStatus.Success, result.JobErrorMessage)
    Next
    Assert.Equal($"1 {order.ClientID} 20 true 1", CStr(OrdersData.Scalar(_db, "SELECT concat_ws(' ', count(*), max(ClientID), max(ItemCost), (max(LinePriceExcVAT) = 25)::text, count(ClientInvoiceID)) FROM dbo.ClientInvoiceLine WHERE InvoiceLineTypeID = 55 AND SalesOrderID IS NULL AND DispatchOrderNo = @p0 + 1000", order.ClientID)))
  End Sub

  ''' <summary>
  ''' Client Statements/Invoices: a confirmed statement is past its approval warning after its client's days; an approved statement is complete and is the invoice, due after its client's credit days
  ''' with its client's footer and frequency; its journal holds its own amounts by nominal code; its lines are no longer
  ''' of a future version; an approval warning e-mail is listed with its type and when it went; the statement picker finds
  ''' it by its client's name.
  ''' </summary>
  <Fact>
  Public Sub ApprovedStatementIsTheInvoiceWithItsDueDateAndJournal()
    Dim dal = OpenDataLayer(_db)
    Dim invoiceId = PricedInvoice(dal, "Invoiced client", "INVD-1", "INVD-2")
    Dim otherId = PricedInvoice(dal, "Journal other client", "INVD-3")
    Dim clientId = Invoice(dal, invoiceId).Field(Of Integer)("ClientID")
    OrdersData.Scalar(_db, "UPDATE dbo.Client SET CreditDays = 30, InvoiceFrequencyID = 2, InvoiceFooterText = 'Pay by BACS' WHERE ClientID = @p0", clientId)
    Assert.True(dal.ClientInvoiceDebitLine.Save(Nothing, invoiceId, "Haulage", 35D, 1, Nothing).Success)
    Assert.True(dal.ClientInvoice_CalcTotals.Execute(invoiceId).Success)
    Dim statement = Invoice(dal, invoiceId)
    Assert.Equal({False, False}, {statement.Field(Of Boolean)("IsComplete"), statement.Field(Of Boolean)("IsInvoice")})
    Assert.True(dal.ClientInvoiceDebitLine.Get(CInt(dal.ClientInvoiceDebitLine_List.Get(invoiceId).Data.Rows(0)("ClientInvoiceDebitLineID"))).Data.Rows(0).Field(Of Boolean)("IsFutureVersion"))

    ' confirmed, it waits for approval: past the client's warning days (none set on the other client)
    OrdersData.Scalar(_db, "UPDATE dbo.Client SET StatementApprovalWarningDays = 0, StatementApprovalFinalLimitDays = 5 WHERE ClientID = @p0", clientId)
    For Each id In {invoiceId, otherId}
      Assert.True(dal.ClientInvoice_StatementConfirmed.Execute(id).Success)
    Next
    Assert.Equal({True, False}, {Invoice(dal, invoiceId).Field(Of Boolean)("IsStatementApprovalWarning"), Invoice(dal, invoiceId).Field(Of Boolean)("IsStatementApprovalExceeded")})
    Assert.False(Invoice(dal, otherId).Field(Of Boolean)("IsStatementApprovalWarning"))

    Assert.True(dal.ClientInvoice_StatementApproved.Execute(invoiceId, 2, "Approved by phone").Success)
    Assert.True(dal.ClientInvoiceEmail.Save(Nothing, 1, invoiceId).Success)
    Dim approved = Invoice(dal, invoiceId)
    Assert.Equal({True, True, True}, {approved.Field(Of Boolean)("IsComplete"), approved.Field(Of Boolean)("IsInvoice"), approved.Field(Of Boolean)("HasClientInvoiceEmail")})
    Assert.Equal(approved.Field(Of Date)("InvoiceDate").AddDays(30), approved.Field(Of Date)("InvoiceDueDate"))
    Assert.Equal({"Pay by BACS", "Monthly"}, {approved.Field(Of String)("ClientInvoiceFooterText"), approved.Field(Of String)("InvoiceFrequencyName")})
    Dim journal = dal.ClientInvoiceJournal.Get(invoiceId).Data.AsEnumerable().ToList()
    Assert.Equal(45D, journal.Sum(Function(r) r.Field(Of Decimal)("CreditAmtExcVAT")))
    Assert.All(journal, Sub(r) Assert.Equal(invoiceId, r.Field(Of Integer)("ClientInvoiceID")))
    Assert.Empty(dal.ClientInvoiceJournal.Get(otherId).Data.Rows) ' not approved: nothing journalled
    Assert.False(dal.ClientInvoiceDebitLine_List.Get(invoiceId).Data.Rows(0).Field(Of Boolean)("IsFutureVersion"))
    Dim email = dal.ClientInvoiceEmail.Get(invoiceId).Data.Rows(0)
    Assert.Equal("Statement Approval Warning", email.Field(Of String)("ClientInvoiceEmailTypeName"))
    Assert.Contains(Date.Today.ToString("dd/MM/yyyy"), email.Field(Of String)("SentText"))
    Assert.Equal({invoiceId}, dal.ClientInvoice_Search.Get("Invoiced client").Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("ClientInvoiceID")))
    ' the invoice and approval e-mails name their recipient, saved by first and last name
    Assert.True(dal.Contact.Save(Nothing, clientId, Nothing, Nothing, "ann@example.com", Nothing, "Ann", True, True, "Smith", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False, False, True, True).Success)
    Assert.Equal({"Ann Smith", "Ann Smith"}, {dal.Contact_InvoiceRecipientList.Get(clientId).GetSingleValue(Of String)("CONTACTNAME"),
                                              dal.Contact_StatementApprovalContactList.Get(clientId).GetSingleValue(Of String)("CONTACTNAME")})
  End Sub

  ''' <summary>Data Admin &gt; VAT Rates: a rate runs to the day before the next one starts, the one in force today is Current,
  ''' and each shows who saved it (Last Updated).</summary>
  <Fact>
  Public Sub VatRatesShowEachRatesEndAndWhoSavedIt()
    Dim dal = OpenDataLayer(_db)
    Dim vatType = CInt(OrdersData.Scalar(_db, "SELECT coalesce(max(VATTypeID), 0) + 100 FROM dbo.VATRate"))
    Dim first = dal.VATRate.Save(Date.Today.AddYears(-1), 0.175D, Nothing, vatType)
    Assert.True(first.Success, first.ErrorMessage)
    Assert.True(dal.VATRate.Save(Date.Today.AddDays(10), 0.15D, Nothing, vatType).Success)

    dal.ExpireAllCache()
    Dim rates = dal.VATRate.Get(vatType).Data.AsEnumerable().ToList()
    Assert.Equal({CType(Date.Today.AddDays(9), Date?), Nothing}, rates.Select(Function(r) r.Field(Of Date?)("ToDate")))
    Assert.Equal({True, False}, rates.Select(Function(r) r.Field(Of Boolean)("IsCurrent")))
    Assert.All(rates, Sub(r) Assert.StartsWith("DA " & Date.Now.ToString("dd/MM/yyyy"), r.Field(Of String)("LastUpdatedText")))
  End Sub

  ''' <summary>A service step's Invoice Line Type drop-down offers its step type's line types; Client Price's editor knows the Caps
  ''' Replaced type; a client price is named by its line type (the Client Price drop-downs) and a Cost Plus Basis one is priced
  ''' by mark-up, which the Client Prices export shows as a percent.</summary>
  <Fact>
  Public Sub LineTypesFollowTheirStepTypeAndAClientPriceIsNamedByItsLineType()
    Dim dal = OpenDataLayer(_db)
    Dim visual = dal.InvoiceLineType_SimpleList.Get(1).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("InvoiceLineTypeName")).ToList()
    Assert.Contains("Visual Inspection", visual)
    Assert.All(visual, Sub(n) Assert.StartsWith("Visual", n))
    Assert.Equal({40}, dal.InvoiceLineType_SimpleList.Get().Data.AsEnumerable().Where(Function(r) r.Field(Of Boolean)("IsCapsReplaced")).Select(Function(r) r.Field(Of Integer)("InvoiceLineTypeID")))

    Dim clientId = NewOrder(_db, "Named price client").ClientID
    Dim priceId = CInt(dal.ClientPrice.Save(Nothing, Nothing, clientId, Nothing, Nothing, 54, Nothing).ReturnValue)
    Dim price = dal.ClientPrice.Get(priceId).Data.Rows(0)
    Assert.Equal("Transport Inbound Cost Plus Basis", price.Field(Of String)("ClientPriceRef"))
    Assert.Equal({True, False}, {price.Field(Of Boolean)("IsCostPlus"), price.Field(Of Boolean)("IsNotCostPlus")})
    Assert.Equal("Transport Inbound Cost Plus Basis", dal.ClientPrice_SimpleList.Get(ClientID:=clientId).Data.Rows(0).Field(Of String)("ClientPriceRef"))
    ' Client Prices (its export's Pricing Description) names each price's basis
    dal.ClientPrice.Save(Nothing, Nothing, clientId, Nothing, Nothing, 47, Nothing)
    dal.ClientPrice.Save(Nothing, Nothing, clientId, Nothing, Nothing, 45, Nothing)
    dal.ClientPrice.Save(Nothing, Nothing, clientId, Nothing, Nothing, 38, Nothing)
    Assert.Equal({"Cost Plus", "Per Item", "Per Month", "Per Asset"}, dal.ClientPrice_List.Get(ClientID:=clientId).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("InvoicePriceBasisName")))
    ' and its Export to Excel shows a cost plus markup as the screen does (0.25 as 25.00%)
    Assert.True(dal.ClientPriceItem.Save(Nothing, priceId, Nothing, Date.Today.AddDays(-1), 0.25D, clientId, 54, Nothing).Success)
    Dim xlsx = New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.ClientPrice.Custom.Report(Date.Today, clientId, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)).RenderAsXLSX()
    Using package As New OfficeOpenXml.ExcelPackage(New IO.MemoryStream(xlsx))
      Assert.Contains("25.00%", package.Workbook.Worksheets(1).Cells.Select(Function(c) c.Text))
    End Using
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

  ''' <summary>A debit line deleted as the statement's Debit Lines grid deletes it leaves the statement's total at its
  ''' other lines.</summary>
  <Fact>
  Public Sub DeletedDebitLineLeavesTheStatementTotalAtItsOtherLines()
    Dim dal = OpenDataLayer(_db)
    Dim clientId = CInt(OrdersData.Scalar(_db, "INSERT INTO dbo.Client (ClientName, IsActive) VALUES ('Debit delete client', true) RETURNING ClientID"))
    Dim invoiceId = CInt(dal.ClientInvoice_AddManual.Execute(clientId).ReturnValue)
    Dim lineId = CInt(dal.ClientInvoiceDebitLine.Save(Nothing, invoiceId, "Haulage", 10D, 1, Nothing).ReturnValue)
    Assert.True(dal.ClientInvoiceDebitLine.Save(Nothing, invoiceId, "Handling", 33D, 1, Nothing).Success)
    Assert.True(dal.ClientInvoice_CalcTotals.Execute(invoiceId).Success)
    Assert.Equal(43D, Invoice(dal, invoiceId).Field(Of Decimal)("TotalPriceExcVAT"))

    Assert.True(dal.ClientInvoiceDebitLine.Delete(lineId, Nothing).Success)
    Assert.Equal(33D, Invoice(dal, invoiceId).Field(Of Decimal)("TotalPriceExcVAT"))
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

  ''' <summary>Add Manual Statement saves a statement for the client chosen and opens that statement in its Details, its status
  ''' on its traffic light's colour.</summary>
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
    Assert.Equal(System.Drawing.ColorTranslator.FromHtml("#FFC000").ToArgb(), Ui.OnUI(_form, Function() details.InvoiceStatusNameTextBox.BackColor.ToArgb())) ' Statement Pending, amber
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
