' Consignment orders, destruction and dispatch through the Silos their screens call, against the
' program's own database (DatabaseFixture): the consignment line import as ExcelImport_SalesOrderLine and
' SalesOrderLineImport.Details run it, destruction approval to the signed certificate, and a dispatch order
' from its assets to the dispatched load.
Imports System.IO
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.FileImportHelper
Imports GALROREN.Common.Helpers.FileImportHelper.Model
Imports Microsoft.Data.SqlClient
Imports OfficeOpenXml
Imports Xunit

''' <summary>Rows the tests start from, made in plain SQL; the steps under test go through the Silos.</summary>
Friend Module OrdersData

  Friend Function Scalar(db As DatabaseFixture, sql As String, ParamArray values() As Object) As Object
    Using conn As New SqlConnection($"Data Source=127.0.0.1,{db.Port};Initial Catalog={DatabaseFixture.Database};User ID={DatabaseFixture.UserName};Password={DatabaseFixture.Password};Encrypt=False"),
          cmd As New SqlCommand(sql, conn)
      conn.Open()
      For i = 0 To values.Length - 1
        cmd.Parameters.AddWithValue($"@p{i}", values(i))
      Next
      Return cmd.ExecuteScalar()
    End Using
  End Function

  Friend Function OpenDataLayer(db As DatabaseFixture) As AppDBService
    Dim dal = db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)
    Return dal
  End Function

  ''' <summary>A new client and a consignment order of it; returns (ClientID, SalesOrderID).</summary>
  Friend Function NewOrder(db As DatabaseFixture, clientName As String) As (ClientID As Integer, SalesOrderID As Integer)
    Dim clientId = CInt(Scalar(db, "INSERT INTO dbo.Client (ClientName) VALUES (@p0) RETURNING ClientID", clientName))
    Dim orderId = CInt(Scalar(db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderNo) VALUES (@p0, @p0) RETURNING SalesOrderID", clientId))
    Return (clientId, orderId)
  End Function

  ''' <summary>A new stock cage of one layer as Add Stock Cage makes it; gives its name, C&lt;id&gt;.</summary>
  Friend Function NewCage(db As DatabaseFixture) As String
    Return "C" & CInt(Scalar(db, "SELECT dbo.usp_ProcessStockLocation_AddStockCage(layercount => 1)"))
  End Function

  ''' <summary>Checks the serial numbers in on the order (the check-in screen's procedure) into the cage given.</summary>
  Friend Sub CheckIn(dal As AppDBService, salesOrderId As Integer, cage As String, ParamArray serials() As String)
    For Each serial In serials
      Dim r = dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=salesOrderId, AssetSerialNo:=serial, StockCageStockLocationName:=cage, StockLayerStockLocationName:="1")
      Assert.True(r.Success, r.ErrorMessage)
    Next
  End Sub

End Module

<Collection("database")>
Public Class OrdersTests

  Private ReadOnly _db As DatabaseFixture

  Public Sub New(db As DatabaseFixture)
    _db = db
  End Sub

  ''' <summary>Client Details' Contacts grid names a contact saved by Contact.Editor by its first and last name, with its
  ''' address's short text; the editor reads that name and short text (Address.Editor its address's too).</summary>
  <Fact>
  Public Sub ContactSavedByItsEditorIsListedByName()
    Dim dal = OpenDataLayer(_db)
    Dim clientId = NewOrder(_db, "Contact client").ClientID
    Dim address = CInt(dal.Address.Save("9 Mill Lane", Nothing, Nothing, Nothing, Nothing, "CV1 2AB", "Coventry").ReturnValue)
    Dim saved = dal.Contact.Save(address, clientId, Nothing, Nothing, "ann@example.com", Nothing, "Ann", True, True, "Smith", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False, False, False, False)
    Assert.True(saved.Success, saved.ErrorMessage)
    Dim row = dal.Contact_List.Get(clientId, False).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({"Ann Smith", "9 Mill Lane, Coventry, CV1 2AB"}, {row.Field(Of String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.CONTACTNAME), row.Field(Of String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.SHORTADDRESS)})
    Dim contact = dal.Contact.Get(CInt(saved.ReturnValue))
    Assert.Equal({"Ann Smith", "9 Mill Lane, Coventry, CV1 2AB", "9 Mill Lane, Coventry, CV1 2AB"},
                 {contact.GetSingleValue(Of String)(Silos.Contact.Fields.CONTACTNAME), contact.GetSingleValue(Of String)(Silos.Contact.Fields.SHORTADDRESS),
                  dal.Address.Get(address).GetSingleValue(Of String)(Silos.Address.Fields.SHORTADDRESS)})
  End Sub

  ''' <summary>The order summary e-mails go to the order client's active Consignment Summary Report Recipient
  ''' contacts, which the order reports having; an originator without such a contact has none.</summary>
  <Fact>
  Public Sub OrderSummaryRecipientsAreTheClientsConsignmentSummaryContacts()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Summary client")
    Scalar(_db, "UPDATE dbo.SalesOrder SET OriginatorClientID = @p0 WHERE SalesOrderID = @p1", NewOrder(_db, "Summary originator").ClientID, order.SalesOrderID)
    Assert.True(dal.Contact.Save(Nothing, order.ClientID, Nothing, Nothing, "sue@example.com", Nothing, "Sue", True, False, "Sum", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, True, False, False, False, False).Success)
    Assert.True(dal.Contact.Save(Nothing, order.ClientID, Nothing, Nothing, "bob@example.com", Nothing, "Bob", True, True, "Key", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False, False, False, False).Success)

    Dim row = dal.SalesOrder.Get(order.SalesOrderID).Data.Rows(0)
    Assert.True(row.Field(Of Boolean)("HASCONSIGNMENTSUMMARYRECIPIENT"))
    Assert.False(row.Field(Of Boolean)("HASORIGINATORSUMMARYRECIPIENT"))
    Assert.Equal({"sue@example.com"}, dal.SalesOrder_ConsignmentRecipientList.Get(order.SalesOrderID).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("EMAILADDRESS")))
    Assert.Empty(dal.SalesOrder_OriginatorRecipientList.Get(order.SalesOrderID).Data.Rows)
  End Sub

  ''' <summary>
  ''' The consignment line import: the workbook's rows are bulk-copied and validated; a row of an unknown asset
  ''' type and a repeated serial number are invalid with their reasons, the valid rows are committed as the
  ''' order's lines only once the invalid ones are discarded, and show on the order's lines tab.
  ''' </summary>
  <Fact>
  Public Sub ConsignmentLineImportSplitsValidFromInvalidRowsAndCommitsTheValidOnes()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Import client " & Guid.NewGuid().ToString("N").Substring(0, 6))
    Dim typeName = CStr(Scalar(_db, "SELECT AssetTypeName FROM dbo.AssetType ORDER BY AssetTypeID LIMIT 1"))
    Dim workbook = Path.Combine(Path.GetTempPath(), $"lines-{Guid.NewGuid():N}.xlsx")
    Using package As New ExcelPackage(New FileInfo(workbook))
      Dim sheet = package.Workbook.Worksheets.Add("Assets")
      Dim rows = {({"Serial No *", "Suggested Owner", "Asset Type"}), ({"IMP-1", "", typeName}), ({"IMP-2", "", "No such type"}),
                  ({"IMP-3", "", ""}), ({"IMP-3", "", ""})}
      For r = 0 To rows.Length - 1
        For c = 0 To 2
          If rows(r)(c) <> "" Then sheet.Cells(r + 1, c + 1).Value = rows(r)(c)
        Next
      Next
      package.Save()
    End Using

    ' As ExcelImport_SalesOrderLine.Editor's Import reads, stamps and stages the file.
    Dim model As New ImportFileModel(workbook, Nothing, False, 1, 2)
    model.AddColumn("RowNo", Nothing, GetType(Integer), Nothing, False)
    model.AddColumn("AssetSerialNo", "Serial No *", GetType(String), 25, True)
    model.AddColumn("SuggestedOwnerClientName", "Suggested Owner", GetType(String), 50, False)
    model.AddColumn("AssetTypeName", "Asset Type", GetType(String), 25, False)
    model.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
    model.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)
    Dim helper As New ExcelImportHelper(model)
    Dim read = helper.Import(Function(n, row) New SaveRowResult(Nothing, True))
    Assert.True(read.IsSuccess, read.ErrorMessage)
    helper.ImportData.Columns.Add("SalesOrderID", GetType(Integer))
    For Each row As DataRow In helper.ImportData.Rows
      row.SetField(Of Integer?)("SalesOrderID", order.SalesOrderID)
    Next
    Dim copied = helper.SQLBulkCopy("SalesOrderLineImport", Nothing)
    Assert.True(copied.IsSuccess, copied.ErrorMessage)
    Dim validated = dal.SalesOrderLineImport_Validate.Execute(order.SalesOrderID)
    Assert.True(validated.Success, validated.ErrorMessage)

    Dim valid = dal.SalesOrderLine_ValidImport.Get(order.SalesOrderID)
    Dim invalid = dal.SalesOrderLine_InvalidImport.Get(order.SalesOrderID)
    Assert.Equal({"IMP-1"}, valid.Data.AsEnumerable().Select(Function(r) r.Field(Of String)("AssetSerialNo")))
    Dim reasons = invalid.Data.AsEnumerable().ToDictionary(Function(r) r.Field(Of Integer)("RowNo"), Function(r) r.Field(Of String)("ErrorMessage"))
    Assert.Equal({3, 4, 5}, reasons.Keys.OrderBy(Function(k) k))
    Assert.Contains("Asset type 'No such type' does not exist", reasons(3))
    Assert.Contains("more than once", reasons(4))

    ' Invalid rows block the commit (the procedure's message), until they are discarded.
    Dim refused = dal.SalesOrderLine_Commit.Execute(order.SalesOrderID)
    Assert.False(refused.Success)
    Assert.StartsWith("*All invalid rows", refused.ErrorMessage)
    Assert.True(dal.SalesOrderLineImport_DeleteInvalid.Execute(order.SalesOrderID).Success)
    Dim committed = dal.SalesOrderLine_Commit.Execute(order.SalesOrderID)
    Assert.True(committed.Success, committed.ErrorMessage)
    Assert.Equal("IMP-1", Scalar(_db, "SELECT string_agg(AssetSerialNo || '/' || AssetTypeName, ',') FROM dbo.SalesOrderLine WHERE SalesOrderID = @p0", order.SalesOrderID).ToString().Split("/"c)(0))
    Assert.Equal(typeName, Scalar(_db, "SELECT AssetTypeName FROM dbo.SalesOrderLine WHERE SalesOrderID = @p0", order.SalesOrderID))

    ' SalesOrder.Details' lines tab opens on the first match type its filter offers (All Original): the committed
    ' line is there, an expected asset of the open order that follows the order once it is confirmed.
    Dim firstFilter = dal.AssetMatchType.Get(False).Data.Rows(0).Field(Of Integer)("AssetMatchTypeID")
    Assert.Equal(-5, firstFilter)
    Dim line = Assert.Single(dal.SalesOrderLine_List.Get(order.SalesOrderID, Nothing, firstFilter).Data.AsEnumerable())
    Assert.Equal({"IMP-1", "Expected Asset", "Order Open"}, {"AssetSerialNo", "AssetMatchTypeName", "AssetStatusName"}.Select(Function(c) line.Field(Of String)(c)))
    Assert.True(dal.SalesOrder_Confirm.Execute(order.SalesOrderID, False).Success)
    Assert.Equal("Order Confirmed", Scalar(_db, "SELECT s.AssetStatusName FROM dbo.SalesOrderLine l JOIN dbo.AssetStatus s USING (AssetStatusID) WHERE l.SalesOrderID = @p0", order.SalesOrderID))
    File.Delete(workbook)
  End Sub

  ''' <summary>Consignment Loads: Load Details reads a new load's number, cancelled text (none) and status (Open), Delivered
  ''' Partial and Delivered as its orders are delivered, and once the load is cancelled the text of when.</summary>
  <Fact>
  Public Sub ConsignmentLoadDetailsReadsItsCancelledText()
    Dim dal = OpenDataLayer(_db)
    Dim saved = dal.SalesOrderLoad.Save(Nothing, "HB-1", Nothing, 1, Nothing, Nothing, "AB12CDE", Nothing, Nothing)
    Assert.True(saved.Success, saved.ErrorMessage)
    Dim load = dal.SalesOrderLoad.Get(CInt(saved.ReturnValue))
    Assert.Equal({"CL" & CInt(saved.ReturnValue).ToString("000000"), Nothing, "Open"}, {load.GetSingleValue(Of String)(Silos.SalesOrderLoad.Fields.LOADNOTEXT), load.GetSingleValue(Of String)(Silos.SalesOrderLoad.Fields.CANCELLEDTEXT), load.GetSingleValue(Of String)(Silos.SalesOrderLoad.Fields.SALESORDERLOADSTATUSNAME)})
    Dim a = NewOrder(_db, "Load delivered A"), b = NewOrder(_db, "Load delivered B")
    Assert.True(dal.SalesOrder_SalesOrderLoadID.Save(a.SalesOrderID, CInt(saved.ReturnValue)).Success)
    Assert.True(dal.SalesOrder_SalesOrderLoadID.Save(b.SalesOrderID, CInt(saved.ReturnValue)).Success)
    Dim flags = Function()
                  dal.ExpireAllCache()
                  Dim r = dal.SalesOrderLoad.Get(CInt(saved.ReturnValue)).Data.Rows(0)
                  Return (r.Field(Of Boolean)("IsDeliveredPartial"), r.Field(Of Boolean)("IsDelivered"), r.Field(Of Boolean)("IsComplete"))
                End Function
    Scalar(_db, "UPDATE dbo.SalesOrder SET ActualDeliveryDateTime = localtimestamp WHERE SalesOrderID = @p0", a.SalesOrderID)
    Assert.Equal((True, False, False), flags())
    Scalar(_db, "UPDATE dbo.SalesOrder SET ActualDeliveryDateTime = localtimestamp WHERE SalesOrderID = @p0", b.SalesOrderID)
    Assert.Equal((False, True, False), flags())
    Assert.True(dal.SalesOrderLoad_Cancel.Execute(CInt(saved.ReturnValue)).Success)
    dal.ExpireAllCache()
    Assert.StartsWith(Date.Now.ToString("dd/MM/yyyy"), dal.SalesOrderLoad.Get(CInt(saved.ReturnValue)).GetSingleValue(Of String)(Silos.SalesOrderLoad.Fields.CANCELLEDTEXT))
  End Sub

  ''' <summary>Consignment Loads: the list keeps the loads its filters ask (an order's, a client's, a haulier type's, a load
  ''' number, the open or cancelled ones, scheduled delivery dates) with their number, originators and last update; the load
  ''' selector finds an open load by its booking ref; Load Details offers the hauliers of its load type and lists its orders
  ''' with the load's delivery date.</summary>
  <Fact>
  Public Sub ConsignmentLoadsListKeepsTheLoadsItsFiltersAsk()
    Dim dal = OpenDataLayer(_db)
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim a = NewOrder(_db, "Load client " & tag), b = NewOrder(_db, "Load other " & tag)
    Scalar(_db, "UPDATE dbo.SalesOrder SET OriginatorClientID = @p1 WHERE SalesOrderID = @p0", a.SalesOrderID, b.ClientID)
    Dim haulier = CInt(Scalar(_db, "INSERT INTO dbo.Haulier (HaulierName, HaulierTypeID, IsActive, LoadTypeID) VALUES (@p0, 3, true, 2) RETURNING HaulierID", "Kite " & tag))
    Dim day = Date.Today.AddDays(300 + New Random().Next(3000))
    Dim load = Function(ref As String, haulierId As Integer?, loadType As Integer, delivery As Date) CInt(dal.SalesOrderLoad.Save(Nothing, ref & tag, haulierId, loadType, Nothing, Nothing, "KX21", Nothing, delivery).ReturnValue)
    Dim l1 = load("HB-", Nothing, 1, day), l2 = load("HC-", haulier, 2, day.AddDays(3)), l3 = load("HD-", Nothing, 1, day)
    Assert.True(dal.SalesOrder_SalesOrderLoadID.Save(a.SalesOrderID, l1).Success)
    Assert.True(dal.SalesOrder_SalesOrderLoadID.Save(b.SalesOrderID, l2).Success)
    Assert.True(dal.SalesOrderLoad_Cancel.Execute(l3).Success)
    dal.ExpireAllCache()

    Dim ids = Function(c As Framework.CacheItem) c.Data.AsEnumerable().Select(Function(r) CInt(r("SalesOrderLoadID"))).ToArray()
    Assert.Equal({l1}, ids(dal.SalesOrderLoad_List.Get(FilterSalesOrderID:=a.SalesOrderID)))
    Assert.Equal({l2}, ids(dal.SalesOrderLoad_List.Get(FilterConsignmentClientID:=b.ClientID)))
    Assert.Equal({l2}, ids(dal.SalesOrderLoad_List.Get(HaulierTypeID:=3, ScheduledDeliveryDateFrom:=day)))
    Assert.Equal({l1}, ids(dal.SalesOrderLoad_List.Get(LoadNo:=l1)))
    Assert.Equal({l1, l2}, ids(dal.SalesOrderLoad_List.Get(FilterSalesOrderLoadStatusID:=-1, ScheduledDeliveryDateFrom:=day, ScheduledDeliveryDateTo:=day.AddDays(3))))
    Assert.Equal({l1, l3}, ids(dal.SalesOrderLoad_List.Get(ScheduledDeliveryDateFrom:=day, ScheduledDeliveryDateTo:=day.AddDays(1))))
    Assert.Equal({l3}, ids(dal.SalesOrderLoad_List.Get(FilterSalesOrderLoadStatusID:=6, ScheduledDeliveryDateFrom:=day)))
    Dim row = dal.SalesOrderLoad_List.Get(LoadNo:=l1).Data.Rows(0)
    Assert.Equal(l1, row.Field(Of Integer)("LoadNo"))
    Assert.Equal(CStr(Scalar(_db, "SELECT ClientName FROM dbo.Client WHERE ClientID = @p0", b.ClientID)), row.Field(Of String)("OriginatorClientNameText"))
    Assert.Contains(Date.Now.ToString("dd/MM/yyyy"), row.Field(Of String)("LastUpdatedText"))

    Assert.Equal({l2}, ids(dal.SalesOrderLoad_Search.Get("hc-" & tag, True, Nothing)))
    Assert.Empty(ids(dal.SalesOrderLoad_Search.Get("HD-" & tag, True, Nothing)))
    Dim hauliers = Function(loadType As Integer) dal.Haulier_BySalesOrderLoadTypeID.Get(True, loadType).Data.AsEnumerable().Select(Function(r) CInt(r("HaulierID")))
    Assert.Contains(haulier, hauliers(2))
    Assert.DoesNotContain(haulier, hauliers(1))
    Dim order = dal.SalesOrder_SalesOrderLoadList.Get(l1).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal(day, order.Field(Of Date)("ScheduledDeliveryDate"))
    Assert.True(order.Field(Of Boolean)("IsNotDelivered"))
  End Sub

  ''' <summary>Consignment Order Details: the collection address drop-down offers the originator's addresses by their short
  ''' text; the Asset Types tab lists every type, ticked (with when) once saved so; the Files tab names a file and when it
  ''' was saved; Add Consignment reads what the order's type and invoice requirement say of it.</summary>
  <Fact>
  Public Sub OrderDetailsTabsReadTheirAddressesAssetTypesAndFiles()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Order tabs " & Guid.NewGuid().ToString("N"))
    Dim other = NewOrder(_db, "Order tabs other " & Guid.NewGuid().ToString("N"))
    Dim address = Function(line1 As String, clientId As Integer)
                    Dim id = CInt(dal.Address.Save(line1, Nothing, Nothing, Nothing, Nothing, "CV1 2AB", "Coventry").ReturnValue)
                    Scalar(_db, "UPDATE dbo.Address SET ClientID = @p1 WHERE AddressID = @p0", id, clientId)
                    Return id
                  End Function
    Dim mine = address("9 Mill Lane", order.ClientID)
    Call address("1 Other Road", other.ClientID)
    Dim offered = dal.Address_BySalesOrderID.Get(order.ClientID, Nothing).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({CStr(mine), "9 Mill Lane, Coventry, CV1 2AB"}, {CStr(offered("AddressID")), offered.Field(Of String)("ShortAddressText")})

    Assert.True(dal.SalesOrderAssetType.Execute(1, Nothing, order.SalesOrderID, True).Success)
    dal.ExpireAllCache()
    Dim types = dal.SalesOrderAssetType_List.Get(order.SalesOrderID).Data.AsEnumerable()
    Assert.True(types.Count() > 1)
    Assert.Equal({1}, types.Where(Function(r) r.Field(Of Boolean)("IsSelected")).Select(Function(r) r.Field(Of Integer)("AssetTypeID")))
    Assert.Contains(Date.Now.ToString("dd/MM/yyyy"), types.Single(Function(r) r.Field(Of Boolean)("IsSelected")).Field(Of String)("LastUpdatedText"))

    Dim fileRef = CInt(dal.FileRef.Save("0", ".pdf", "Delivery note", Nothing, Constants.Enums.FileSubType.SalesOrderFile, Nothing, 0D, Nothing).ReturnValue)
    Assert.True(dal.SalesOrderFile.Save(fileRef, Nothing, order.SalesOrderID).Success)
    Dim file = dal.SalesOrderFile.Get(order.SalesOrderID).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal("Delivery note.pdf", file.Field(Of String)("FileRefFullName"))
    Assert.Contains(Date.Now.ToString("dd/MM/yyyy"), file.Field(Of String)("LastUpdatedText"))

    Scalar(_db, "UPDATE dbo.SalesOrder SET SalesOrderTypeID = 1, ClientInvoiceGroupTypeID = 2 WHERE SalesOrderID = @p0", order.SalesOrderID)
    Dim added = dal.SalesOrder_Add.Get(order.SalesOrderID)
    Assert.Equal({True, True, False}, {added.GetSingleValue(Of Boolean)(Silos.SalesOrder_Add.Fields.ISINCOMING), added.GetSingleValue(Of Boolean)(Silos.SalesOrder_Add.Fields.ISINVOICEGROUP),
                                       added.GetSingleValue(Of Boolean)(Silos.SalesOrder_Add.Fields.ISREPATRIATIONTRANSFER)})
  End Sub

  ''' <summary>X on a saved file and Save on an order's Files tab delete through the Silo: the order's link to the file goes.</summary>
  <Fact>
  Public Sub OrderFileDeleteRemovesTheOrdersLinkToTheFile()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Order file delete " & Guid.NewGuid().ToString("N"))
    Dim fileRef = CInt(dal.FileRef.Save("0", ".pdf", "Delivery note", Nothing, Constants.Enums.FileSubType.SalesOrderFile, Nothing, 0D, Nothing).ReturnValue)
    Dim orderFile = CInt(dal.SalesOrderFile.Save(fileRef, Nothing, order.SalesOrderID).ReturnValue)
    Assert.True(dal.SalesOrderFile.Delete(orderFile).Success)
    Assert.Empty(dal.SalesOrderFile.Get(order.SalesOrderID).Data.Rows)
  End Sub

  ''' <summary>
  ''' Destruction: the order's assets are approved by the screen's filters, the batch destruction at their cage
  ''' destroys them and makes one unsigned certificate (the client's address and key contact's phone, its number as the
  ''' files' prefix, its assets listed); destroying again finds nothing approved and says so, and recalculating the lines keeps them out
  ''' of stock. Signing needs the signer's signature image; signed, the certificate waits for job 195 (queued), whose
  ''' report takes the image, and is Signed once its files are saved.
  ''' </summary>
  <Fact>
  Public Sub ApprovedAssetsAreDestroyedInBatchOnACertificateThatIsThenSigned()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Destruction client")
    Dim addressId = CInt(dal.Address.Save("2 Mill Lane", Nothing, Nothing, Nothing, Nothing, "YO1 1AA", "York").ReturnValue)
    Scalar(_db, "UPDATE dbo.Client SET MainAddressID = @p0 WHERE ClientID = @p1", addressId, order.ClientID)
    Scalar(_db, "INSERT INTO dbo.Contact (ClientID, FirstName, IsKeyContact, MobilePhone) VALUES (@p0, 'Des', true, '07700 900111')", order.ClientID)
    Dim cage = NewCage(_db)
    CheckIn(dal, order.SalesOrderID, cage, "DES-1", "DES-2")
    ' The Destruction Approval screen's list, with the parameters its Silo sends.
    Dim approvable = dal.SalesOrderLine_DestructionApprovalList.Get(SalesOrderID:=order.SalesOrderID, OriginatorClientID:=Nothing)
    Assert.True(approvable.Success, approvable.ExtendedErrorMessage)
    Assert.Equal(2, approvable.Data.Rows.Count)

    Dim approved = dal.SalesOrderLine_ApproveAllForDestruction.Execute(SalesOrderID:=order.SalesOrderID, DestructionApprovedDate:=Date.Today)
    Assert.True(approved.Success, approved.ErrorMessage)
    Assert.Equal(2, dal.SalesOrderLine_DestructionList.Get(Nothing, cage).Data.Rows.Count)

    Dim destroyed = dal.SalesOrderLine_DestroyAll.Execute(Date.Today, cage, False)
    Assert.True(destroyed.Success, destroyed.ErrorMessage)
    Dim certificates = dal.DestructionCertificate_List.Get(ConsignmentClientID:=order.ClientID)
    Dim certificate = Assert.Single(certificates.Data.AsEnumerable())
    Assert.Equal(2, certificate.Field(Of Integer)("AssetQty"))
    Assert.Equal("Unsigned", certificate.Field(Of String)("DestructionCertificateStatusName"))
    Dim id = certificate.Field(Of Integer)("DestructionCertificateID")
    Assert.Equal({"2 Mill Lane, York, YO1 1AA", "07700 900111"}, {"ConsignmentClientFullAddress", "ConsignmentClientMainPhoneNo"}.Select(Function(c) dal.DestructionCertificate.Get(id).Data.Rows(0).Field(Of String)(c)))
    Assert.Equal("DC" & id.ToString("000000") & " - Assets Destroyed", New GALROREN.Common.Reports.AssetsDestroyed.Custom.Report(id).DocumentFileName)
    Assert.Equal({"DES-1", "DES-2"}, dal.DestructionCertificate_AssetList.Get(id).Data.AsEnumerable().Select(Function(r) r.Field(Of String)("AssetSerialNo")))

    Dim again = dal.SalesOrderLine_DestroyAll.Execute(Date.Today, cage, False)
    Assert.False(again.Success)
    Assert.Equal("*There are no assets approved for destruction here", again.ErrorMessage)
    Assert.True(dal.SalesOrderLine_CalcTotals.Execute(SalesOrderID:=order.SalesOrderID).Success)
    Assert.Equal(0L, CLng(Scalar(_db, "SELECT count(*) FROM dbo.SalesOrderLine WHERE SalesOrderID = @p0 AND IsInStock", order.SalesOrderID)))

    Dim sign = Function() dal.DestructionCertificate_Sign.Execute(Nothing, Nothing, Nothing, Nothing, Nothing, id)
    Assert.Equal("*Your user has no signature image to sign with", sign().ErrorMessage)
    ' The signer's signature image as Users' Select Signature Image reads it (ImageHelper), and a Display Name, saved as Users' Save does.
    Dim picked = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
    Using image As New System.Drawing.Bitmap(20, 10)
      image.Save(picked, System.Drawing.Imaging.ImageFormat.Png)
    End Using
    Dim reader As New GALROREN.Common.Helpers.ImageHelper
    Dim signature = reader.CreateImage(picked)
    Assert.True(signature IsNot Nothing, reader.ErrorMessage)
    Dim userId = CInt(Scalar(_db, "SELECT DBUserID FROM dbo.DBUser WHERE UserName = @p0", DatabaseFixture.User))
    Assert.True(dal.DBUser.Save(userId, "Sue Signer", DatabaseFixture.User & "@localhost", True, Nothing, "DA", DatabaseFixture.User, 1, False, Nothing, Nothing, False, False, signature, False, False).Success)
    Dim signed = sign()
    Assert.True(signed.Success, signed.ErrorMessage)
    Assert.Equal("Sue Signer", dal.DestructionCertificate.Get(id).Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.SIGNEDBYUSERDISPLAYNAME))
    Dim status = Function() CInt(Scalar(_db, "SELECT DestructionCertificateStatusID FROM dbo.DestructionCertificate WHERE DestructionCertificateID = @p0", id))
    Assert.Equal(2, status())
    Assert.True(CLng(Scalar(_db, "SELECT count(*) FROM dbo.DBScheduleJobQueue q JOIN dbo.DBScheduleJob j USING (JobID) WHERE j.JobDefID = 195")) > 0)
    dal.ExpireAllCache()
    Assert.NotNull(New GALROREN.Common.Reports.DestructionCertificate.Custom.Report(id).GenerateReport())
    Assert.True(dal.DestructionCertificate_FileRef.Save(Nothing, Nothing, id).Success)
    Assert.Equal(3, status())
  End Sub

  ''' <summary>The destruction approval import's Export Invalid Row(s) to Excel writes the invalid rows with their reasons.</summary>
  <Fact>
  Public Sub DestructionApprovalImportExportsItsInvalidRows()
    Dim dal = OpenDataLayer(_db)
    Dim clientId = NewOrder(_db, "Destruction import").ClientID
    Scalar(_db, "INSERT INTO dbo.DestructionApprovalImport (""RowNo"", ""AssetSerialNo"", ""ConsignmentClientID"") VALUES (2, 'NO-SUCH', @p0)", clientId)
    Assert.True(dal.DestructionApprovalImport_Validate.Execute(clientId).Success)
    Dim workbook = Path.Combine(Path.GetTempPath(), $"invalid-{Guid.NewGuid():N}.xlsx")
    Assert.True(New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.DestructionApproval_InvalidImport.Excel.Report()).SaveAsExcel(fileFullName:=workbook))
    Using package As New ExcelPackage(New FileInfo(workbook))
      Dim cells = package.Workbook.Worksheets(1).Cells.Select(Function(c) c.Text).ToList()
      Assert.Contains("NO-SUCH", cells)
      Assert.Contains("The serial number is not an asset of this client in stock", cells)
    End Using
  End Sub

  ''' <summary>
  ''' Dispatch: assets approved onto a dispatch order are picked by emptying their stock cage, the order is put
  ''' on a dispatch load and the load is dispatched: the assets are Dispatched and the (Single) order complete.
  ''' </summary>
  <Fact>
  Public Sub DispatchOrderAssetsArePickedLoadedAndDispatched()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Dispatch client")
    Dim cage = NewCage(_db)
    CheckIn(dal, order.SalesOrderID, cage, "DSP-1", "DSP-2")
    ' The Dispatch Order screen's pick priorities (Enums.DispatchOrderPriority).
    Assert.Equal({"High", "Medium", "Low"}, dal.DispatchOrderPriority.Get().Data.AsEnumerable().Select(Function(r) r.Field(Of String)("PriorityName")))
    Dim saved = dal.DispatchOrder.Save(Nothing, order.ClientID, Nothing, 1, order.ClientID, Nothing, Nothing, False, Nothing, False, Nothing) ' Single
    Assert.True(saved.Success, saved.ErrorMessage)
    Dim dispatchOrderId = CInt(saved.ReturnValue)
    For Each lineId In {"DSP-1", "DSP-2"}.Select(Function(s) CInt(Scalar(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", s)))
      Assert.True(dal.SalesOrderLine_ApproveDispatch.Execute(lineId, dispatchOrderId, False).Success)
    Next

    ' Made available to pick, the order's cage is on Stock Cages for Picking.
    Assert.True(dal.DispatchOrder_AvailableToProcess.Execute(dispatchOrderId, False).Success)
    Assert.Contains(cage, dal.DispatchOrderStockLocation_StockCageFullList.Get().Data.AsEnumerable().Select(Function(r) r.Field(Of String)("StockCageStockLocationName")))
    Dim cageRow = dal.DispatchOrder_StockCageValidate.Get(dispatchOrderId, cage).Data.Rows(0)
    Assert.True(cageRow.Field(Of Boolean)("IsWholeStockCage"))
    Dim picked = dal.StockLocation_EmptyStockCage.Execute(cageRow.Field(Of Integer?)("StockCageStockLocationID"), dispatchOrderId)
    Assert.True(picked.Success, picked.ErrorMessage)

    Dim loadId = CInt(Scalar(_db, "INSERT INTO dbo.DispatchLoad (DriverName) VALUES ('Driver') RETURNING DispatchLoadID"))
    Assert.True(dal.DispatchLoadOrder.Save(loadId, Nothing, dispatchOrderId, Nothing).Success)
    ' Dispatch takes the assets put on the load (Assign Dispatch Load's Assign All), not every picked asset of its orders.
    Assert.StartsWith("*The dispatch load has no picked assets", dal.DispatchLoad_Dispatch.Execute(loadId).ErrorMessage)
    Assert.True(dal.StockLocation_AssignAllDispatchPalletDispatchLoadID.Execute(loadId, dispatchOrderId).Success)
    Dim dispatched = dal.DispatchLoad_Dispatch.Execute(loadId)
    Assert.True(dispatched.Success, dispatched.ErrorMessage)

    Dim shown = dal.DispatchOrder.Get(dispatchOrderId).Data.Rows(0)
    Assert.Equal(2, shown.Field(Of Integer)("DispatchedAssetCount"))
    Assert.True(shown.Field(Of Boolean)("IsComplete"))
    Assert.Equal(2L, CLng(Scalar(_db, "SELECT count(*) FROM dbo.SalesOrderLine WHERE DispatchOrderID = @p0 AND AssetStatusID = 7 AND DispatchedDate IS NOT NULL", dispatchOrderId)))
  End Sub

  ''' <summary>
  ''' The Consignment Order and Client lists keep what their filters ask: an order by its number, outstanding
  ''' orders without the cancelled one, the order picker's search by number, owners (a client whose Owner type is
  ''' ticked) by part of their name.
  ''' </summary>
  <Fact>
  Public Sub ListFiltersKeepTheOrdersAndClientsAsked()
    Dim dal = OpenDataLayer(_db)
    Dim a = NewOrder(_db, "Filtered owner " & Guid.NewGuid().ToString("N"))
    Dim b = NewOrder(_db, "Filtered other " & Guid.NewGuid().ToString("N"))
    Scalar(_db, "UPDATE dbo.SalesOrder SET SalesOrderNo = @p0 + 900000 WHERE SalesOrderID = @p0", a.SalesOrderID)
    Scalar(_db, "UPDATE dbo.SalesOrder SET SalesOrderStatusID = 7 WHERE SalesOrderID = @p0", b.SalesOrderID)
    Assert.True(dal.ClientTypeItem_IsSelected.Execute(a.ClientID, 1, True).Success)
    dal.ExpireAllCache()

    Dim ids = Function(c As Framework.CacheItem, column As String) c.Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)(column)).ToArray()
    Assert.Equal({a.SalesOrderID}, ids(dal.SalesOrder_List.Get(DBSearchText:=CStr(a.SalesOrderID + 900000)), "SalesOrderID"))
    Assert.Empty(ids(dal.SalesOrder_List.Get(ConsignmentClientID:=b.ClientID, FilterSalesOrderStatusID:=-2), "SalesOrderID"))
    Assert.Equal({a.SalesOrderID}, ids(dal.SalesOrder_Search.Get(CStr(a.SalesOrderID + 900000)), "SalesOrderID"))
    Assert.Equal({a.ClientID}, ids(dal.Client_List.Get(DBSearchText:="Filtered ", IsOwner:=True), "ClientID"))
  End Sub

  ''' <summary>
  ''' A new service contract is pending (ServiceContract.Details confirms only a pending one); confirming a client's
  ''' active contract makes it a consignment client: Add Consignment Order lists only clients with one, and offers
  ''' the Incoming order type and the Separate invoice requirement.
  ''' </summary>
  <Fact>
  Public Sub AddConsignmentOrderOffersAConfirmedClientAndTheUserOptions()
    Dim dal = OpenDataLayer(_db)
    Dim clientId = NewOrder(_db, "Contracted " & Guid.NewGuid().ToString("N")).ClientID
    Scalar(_db, "UPDATE dbo.Client SET IsActive = true WHERE ClientID = @p0", clientId)
    Dim contract = dal.ServiceContract.Save(Nothing, clientId, True, Nothing, Nothing, "Contract " & clientId, Nothing, True, Nothing, True)
    Assert.True(contract.Success, contract.ErrorMessage)
    Assert.True(dal.ServiceContract.Get(CInt(contract.ReturnValue)).Data.Rows(0).Field(Of Boolean)("IsPending"))
    Assert.True(dal.ServiceContract_Confirm.Execute(CInt(contract.ReturnValue)).Success)
    dal.ExpireAllCache()

    Dim consignmentClients = dal.Client_SimpleList.Get(Nothing, True, False, False, False, True, False, False, False, Nothing)
    Assert.Contains(clientId, consignmentClients.Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("ClientID")))
    Assert.Contains(1, dal.SalesOrderType.Get(Nothing, True).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("SalesOrderTypeID")))
    Assert.Contains(3, dal.ClientInvoiceGroupType.Get(Nothing, True).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("ClientInvoiceGroupTypeID")))
  End Sub

  ''' <summary>Update Service Contracts lists an order's checked-in lines of the asset type, not a destroyed one, with their
  ''' current contract; Assign Service Contract to gives the contract to those lines (one with the original contract the
  ''' Excel import gave it too) and leaves the destroyed one.</summary>
  <Fact>
  Public Sub UpdateServiceContractsListsAndAssignsTheLinesNotDestroyed()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Contract lines " & Guid.NewGuid().ToString("N"))
    Dim name = "USC " & order.ClientID
    Dim contract = CInt(dal.ServiceContract.Save(1, order.ClientID, True, Nothing, Nothing, name, 1, False, Nothing, True).ReturnValue)
    Dim serials = {"USC1-", "USC2-", "USC3-"}.Select(Function(s) s & order.SalesOrderID).ToArray()
    For Each serial In serials
      Assert.True(dal.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, AssetSerialNo:=serial, AssetTypeID:=1).Success)
    Next
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET IsDestroyed = true WHERE AssetSerialNo = @p0", serials(2))
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET OriginalServiceContractID = @p1 WHERE AssetSerialNo = @p0", serials(0), contract + 1)
    Dim listed = Function() dal.SalesOrderLine_OriginalServiceContractList.Get(order.ClientID, Nothing, 1, Nothing, Nothing, order.SalesOrderID).Data.AsEnumerable()
    Assert.Equal(serials.Take(2), listed().Select(Function(r) r.Field(Of String)("AssetSerialNo")))

    Assert.True(dal.SalesOrderLine_OriginalServiceContractID.Execute(order.ClientID, Nothing, 1, Nothing, Nothing, contract, order.SalesOrderID, Nothing).Success)
    dal.ExpireAllCache()
    Assert.Equal({name, name}, listed().Select(Function(r) r.Field(Of String)("OriginalServiceContractFullName")))
    Assert.Equal(DBNull.Value, Scalar(_db, "SELECT ServiceContractID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", serials(2)))
  End Sub

  ''' <summary>Service Contract Transfer: the lines offered are the client's in stock on the current order and contract asked,
  ''' not one already pending a transfer when so filtered, each with where it stands and the transfer order it is offered for
  ''' (the one its Save adds it to).</summary>
  <Fact>
  Public Sub ServiceContractTransferOffersTheClientsLinesInStockOfTheCurrentOrder()
    Dim dal = OpenDataLayer(_db)
    Dim a = NewOrder(_db, "Transfer client " & Guid.NewGuid().ToString("N"))
    Dim b = CInt(Scalar(_db, "INSERT INTO dbo.SalesOrder (ConsignmentClientID, SalesOrderNo) VALUES (@p0, @p0) RETURNING SalesOrderID", a.ClientID))
    Dim cage = NewCage(_db)
    CheckIn(dal, a.SalesOrderID, cage, "SCT1-" & a.SalesOrderID, "SCT2-" & a.SalesOrderID)
    CheckIn(dal, b, cage, "SCT3-" & a.SalesOrderID)
    Assert.True(dal.SalesOrder_CalcTotals.Execute(a.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing).Success)
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET PendingTransferSalesOrderID = @p1 WHERE AssetSerialNo = @p0", "SCT2-" & a.SalesOrderID, b)
    Dim offered = Function(current As Integer?, notPending As Boolean) dal.SalesOrderLine_ServiceContractTransferList.Get(ConsignmentClientID:=a.ClientID, CurrentSalesOrderID:=current, IsNotPendingTransfer:=notPending).Data.AsEnumerable()
    Assert.Equal(3, offered(Nothing, False).Count())
    Assert.Equal({"SCT1-" & a.SalesOrderID}, offered(a.SalesOrderID, True).Select(Function(r) r.Field(Of String)("AssetSerialNo")))
    Assert.Equal(b, dal.SalesOrderLine_ServiceContractTransferList.Get(ConsignmentClientID:=a.ClientID, CurrentSalesOrderID:=a.SalesOrderID, IsNotPendingTransfer:=True, SalesOrderID:=b).Data.Rows(0).Field(Of Integer)("SalesOrderID"))
    Dim pending = offered(a.SalesOrderID, False).Single(Function(r) r.Field(Of Boolean)("IsPendingTransfer"))
    Assert.Equal({CStr(Scalar(_db, "SELECT SalesOrderNo FROM dbo.SalesOrder WHERE SalesOrderID = @p0", b)), cage, cage & " - L1"}, {pending.Field(Of String)("PendingTransferSalesOrderNo"), pending.Field(Of String)("StockCageStockLocationName"), pending.Field(Of String)("StockLayerStockLocationFullName")})
  End Sub

  ''' <summary>Repatriation Transfer: the lines offered are the Repatriated From client's in stock on its own orders that the
  ''' new consignment client owns (its own owner, else its composite owner), for the transfer order; Add All Assets for
  ''' Transfer adds just those whose tick the list takes: not one pending on the client's Invalid Service Contract Transfer, nor
  ''' one outside the handling unit filtered on.</summary>
  <Fact>
  Public Sub RepatriationTransferOffersAndAddsTheNewOwnersLinesInStock()
    Dim dal = OpenDataLayer(_db)
    Dim a = NewOrder(_db, "Repat from " & Guid.NewGuid().ToString("N"))
    Dim owner = NewOrder(_db, "Repat owner " & a.ClientID)
    Dim serials = {"RT1-", "RT2-", "RT3-", "RT4-"}.Select(Function(x) x & a.SalesOrderID).ToArray()
    CheckIn(dal, a.SalesOrderID, NewCage(_db), serials)
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET OwnerClientID = @p1 WHERE AssetSerialNo = @p0", serials(0), owner.ClientID)
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET CompositeOwnerClientID = @p1 WHERE AssetSerialNo = @p0", serials(1), owner.ClientID)
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET OwnerClientID = @p1 WHERE AssetSerialNo = @p0", serials(3), owner.ClientID)
    Dim contract = Function(clientId As Integer) CInt(dal.ServiceContract.Save(Nothing, clientId, True, Nothing, Nothing, "RTC " & clientId, 1, False, Nothing, True).ReturnValue)
    Assert.True(dal.SalesOrderLine_ServiceContractID.Execute(ServiceContractID:=contract(owner.ClientID), AssetSerialNo:=serials(3)).Success)
    contract(a.ClientID)
    Assert.True(dal.SalesOrderLine_CalcSuggestedServiceContractID.Execute(a.ClientID).Success)
    Dim invalid = dal.SalesOrder.Save(a.ClientID, Nothing, Nothing, False, Nothing, Nothing, Nothing, False, Nothing, Nothing, 7, Nothing, Nothing, Nothing, Nothing, 1)
    Assert.Equal(1, dal.SalesOrderTransferLine_ServiceContractID.Execute(CInt(invalid.ReturnValue)).ReturnValue)
    Dim offered = dal.SalesOrderLine_RepatriationTransferList.Get(OwnerClientID:=owner.ClientID, SalesOrderID:=owner.SalesOrderID, ConsignmentClientID:=a.ClientID).Data.AsEnumerable()
    Assert.Equal({serials(0), serials(1), serials(3)}, offered.Select(Function(r) r.Field(Of String)("AssetSerialNo")))
    Assert.Equal({True, True, False}, offered.Select(Function(r) r.Field(Of Boolean)("IsNotPendingTransfer"))) ' the ticks' rule
    Assert.All(offered, Sub(r) Assert.Equal({owner.SalesOrderID, a.SalesOrderID, owner.ClientID}, {r.Field(Of Integer)("SalesOrderID"), r.Field(Of Integer)("CurrentSalesOrderID"), r.Field(Of Integer)("OwnerClientID")}))

    Assert.True(dal.SalesOrderTransferLine_AddAllRepatriation.Execute(SalesOrderID:=owner.SalesOrderID, OwnerClientID:=owner.ClientID, ConsignmentClientID:=a.ClientID, HandlingUnitStockLocationName:="No such unit").Success)
    Assert.Equal(0L, Scalar(_db, "SELECT count(*) FROM dbo.SalesOrderTransferLine WHERE SalesOrderID = @p0", owner.SalesOrderID)) ' the handling unit filter
    Assert.True(dal.SalesOrderTransferLine_AddAllRepatriation.Execute(SalesOrderID:=owner.SalesOrderID, OwnerClientID:=owner.ClientID, ConsignmentClientID:=a.ClientID).Success)
    Assert.Equal(String.Join(",", serials.Take(2)), Scalar(_db, "SELECT string_agg(AssetSerialNo, ',' ORDER BY SalesOrderLineID) FROM dbo.SalesOrderTransferLine WHERE SalesOrderID = @p0", owner.SalesOrderID))
  End Sub

  ''' <summary>A consignment order as Add Consignment and Order Details save it: when it was ordered, who added and last
  ''' updated it; on a load without dates of its own, the load's scheduled dates (Details and the list); a Service Contract
  ''' Transfer of an Owner client by invoice group reads as an open transfer, not incoming nor receivable, its transfer
  ''' lines with their asset type; an incoming order can be received once confirmed.</summary>
  <Fact>
  Public Sub ConsignmentOrderReadsWhenAndWhoSavedItItsLoadsDatesAndItsTypesFlags()
    Dim dal = OpenDataLayer(_db)
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim client = NewOrder(_db, "Saved order " & tag)
    Scalar(_db, "UPDATE dbo.Client SET IsOwner = true WHERE ClientID = @p0", client.ClientID)
    Dim load = CInt(dal.SalesOrderLoad.Save(Nothing, "SO-" & tag, Nothing, 2, Nothing, Nothing, "KX21", #2027-03-18#, #2027-03-22#).ReturnValue)
    Dim save = Function(orderId As Integer?, type As Integer) dal.SalesOrder.Save(client.ClientID, Nothing, orderId, False, Nothing, Nothing, 1, False, Nothing, Nothing, type, Nothing, load, Nothing, Nothing, 2)
    Dim saved = save(Nothing, 3)
    Assert.True(saved.Success, saved.ErrorMessage)
    Dim id = CInt(saved.ReturnValue)
    Scalar(_db, "UPDATE dbo.SalesOrder SET LastUpdatedText = NULL WHERE SalesOrderID = @p0", id)
    Assert.True(save(id, 3).Success)
    dal.ExpireAllCache()

    Dim order = dal.SalesOrder.Get(id).Data.Rows(0)
    Dim today = Date.Now.ToString("dd/MM/yyyy")
    Assert.Equal(Date.Today, order.Field(Of Date)("OrderDateTime").Date)
    Assert.Contains(today, order.Field(Of String)("AddedText"))
    Assert.Contains(today, order.Field(Of String)("LastUpdatedText"))
    Assert.Equal({#2027-03-18#, #2027-03-22#}, {order.Field(Of Date)("ScheduledCollectionDate"), order.Field(Of Date)("ScheduledDeliveryDate")})
    Assert.EndsWith(" - Saved order " & tag, order.Field(Of String)("SalesOrderFullName"))
    Dim flags = {"IsTransfer", "IsServiceContractTransfer", "IsOpenTransfer", "IsNotIncoming", "IsIncoming", "IsRepatriationTransfer", "IsConsignmentClientOwner", "IsInvoiceGroup"}
    Assert.Equal({True, True, True, True, False, False, True, True}, flags.Select(Function(f) order.Field(Of Boolean)(f)))
    Dim listed = dal.SalesOrder_List.Get(SalesOrderLoadID:=load).Data.Rows.Cast(Of DataRow)().Single()
    Assert.Equal({#2027-03-18#, #2027-03-22#}, {listed.Field(Of Date)("ScheduledCollectionDate"), listed.Field(Of Date)("CompositeDeliveryDate")})
    Assert.False(listed.Field(Of Boolean)("CanHaveDelivery"))

    Dim incoming = NewOrder(_db, "Saved incoming " & tag)
    CheckIn(dal, incoming.SalesOrderID, NewCage(_db), "SOT-" & tag)
    Dim line = CInt(Scalar(_db, "SELECT SalesOrderLineID FROM dbo.SalesOrderLine WHERE AssetSerialNo = @p0", "SOT-" & tag))
    Scalar(_db, "UPDATE dbo.SalesOrderLine SET AssetTypeID = 1 WHERE SalesOrderLineID = @p0", line)
    Assert.True(dal.SalesOrderTransferLine_Add.Execute(id, line).Success)
    Assert.Equal(CStr(Scalar(_db, "SELECT AssetTypeName FROM dbo.AssetType WHERE AssetTypeID = 1")),
                 dal.SalesOrderTransferLine_List.Get(id).Data.Rows(0).Field(Of String)("AssetType"))
    Dim receivable = Function() dal.SalesOrder_List.Get(ConsignmentClientID:=incoming.ClientID).Data.Rows.Cast(Of DataRow)().Single().Field(Of Boolean)("CanHaveDelivery")
    Assert.False(receivable())
    Assert.True(dal.SalesOrder_Confirm.Execute(incoming.SalesOrderID, False).Success)
    dal.ExpireAllCache()
    Assert.True(receivable())
  End Sub

  ''' <summary>Client.Details shows the client's main address (Address.Editor) and its key contact (Contact.Editor) with the
  ''' contact's office phone; it is not an owner (nor an owner or installer) until its Owner type is ticked.</summary>
  <Fact>
  Public Sub ClientShowsItsMainAddressAndKeyContact()
    Dim dal = OpenDataLayer(_db)
    Dim clientId = NewOrder(_db, "Addressed " & Guid.NewGuid().ToString("N")).ClientID
    Dim address = dal.Address.Save("2 Low Road", Nothing, Nothing, Nothing, Nothing, "LS2 2BB", "Leeds")
    Assert.True(address.Success, address.ErrorMessage)
    Scalar(_db, "UPDATE dbo.Client SET MainAddressID = @p0 WHERE ClientID = @p1", CInt(address.ReturnValue), clientId)
    Scalar(_db, "INSERT INTO dbo.Contact (ClientID, FirstName, LastName, EmailAddress, IsKeyContact, OfficePhone, MobilePhone) VALUES (@p0, 'Kay', 'Contact', 'kay@client.test', true, '0113 496 0000', '07700 900000')", clientId)
    dal.ExpireAllCache()
    Dim owner = Function(flag As String) dal.Client.Get(clientId).Data.Rows(0).Field(Of Boolean)(flag)
    Assert.True(owner("IsNotOwner") AndAlso owner("IsNotOwnerOrInstaller"))
    Assert.True(dal.ClientTypeItem_IsSelected.Execute(clientId, 1, True).Success)
    dal.ExpireAllCache()

    Dim shown = dal.Client.Get(clientId).Data.Rows(0)
    Assert.Equal("2 Low Road", shown.Field(Of String)("Address1"))
    Assert.Equal("Leeds", shown.Field(Of String)("Town"))
    Assert.Equal("Kay Contact", shown.Field(Of String)("KeyContactName"))
    Assert.Equal("0113 496 0000", shown.Field(Of String)("KeyContactPhone"))
    Assert.False(owner("IsNotOwner") OrElse owner("IsNotOwnerOrInstaller") OrElse owner("IsUnknown"))
  End Sub

  ''' <summary>Client Details' Repat and Foreign Model Groups, Assets per Layer and Accepted Badge/Labels grids take a row's
  ''' Asset Type, or Badge / Label Client (their row checks need one), from the choices the screen gives the column.</summary>
  <Fact>
  Public Sub ModelGroupGridsOfferTheAssetTypes()
    RalnoRo.WinForms.Settings.WFSV.CurrentUser = New RalnoRo.WinForms.Security.DBUser With {.DisplayName = "Test", .UserRole = "Admin",
      .SecurityContext = New RalnoRo.WinForms.Security.SecurityContext(OpenDataLayer(_db).DBUserPermission.Get(DatabaseFixture.User).Data)}
    Try
      Dim fields As New GALROREN.Main.Screens.Client.Details.Fields(New GALROREN.Main.Screens.Client.Details.Configuration())
      For Each grid In {fields.ModelGroup_RepatAssetGrid, fields.ModelGroup_ForeignAssetGrid, fields.ModelGroupItem_RepatAssetGrid, fields.ModelGroupItem_ForeignAssetGrid,
                        fields.ClientAssetModelGrid, fields.ClientBadgeLabelGrid}
        Dim key = If(grid Is fields.ClientBadgeLabelGrid, "BADGELABELCLIENTID", "ASSETTYPEID")
        Using form As New System.Windows.Forms.Form
          form.Controls.Add(grid)
          form.Show()
          grid.Initialise()
          Dim types As New DataTable
          types.Columns.Add(key, GetType(Integer))
          types.Columns.Add("ASSETTYPENAME", GetType(String))
          types.Rows.Add(1, "Gas Meter")
          types.Rows.Add(2, "Gas Regulator")
          grid.SetComboData(key, types)
          Dim groups As New DataTable
          groups.Columns.Add(key, GetType(Integer))
          groups.Columns.Add("MODELGROUPNAME", GetType(String))
          groups.Rows.Add(2, "Group")
          grid.RefreshGrid(groups)
          Dim cell = grid.Controls.OfType(Of Telerik.WinControls.UI.RadGridView)().Single().GridControl.Rows(0).Cells(key)
          Assert.True(cell.OwningColumn.Visible AndAlso Not cell.ReadOnly)
          Assert.Equal(If(grid Is fields.ClientBadgeLabelGrid, "Badge / Label Client", "Asset Type"), cell.OwningColumn.HeaderText)
          Assert.Equal("Gas Regulator", cell.FormattedValue)
          If grid.Name.StartsWith("ModelGroupItem") Then Assert.True({"MODELGROUPID", "ASSETMODELID"}.All(Function(c) cell.DataGridView.Columns(c).Visible AndAlso Not cell.DataGridView.Columns(c).ReadOnly))
          If grid Is fields.ClientAssetModelGrid Then Assert.Equal("Asset Model", cell.DataGridView.Columns("ASSETMODELID").HeaderText)
        End Using
      Next
    Finally
      RalnoRo.WinForms.Settings.WFSV.CurrentUser = Nothing
    End Try
  End Sub

  ''' <summary>Client Details' Model Group Item tabs list an item saved to a client's foreign or repat group (the item takes its
  ''' group's client, asset type and kind), each on its own tab.</summary>
  <Fact>
  Public Sub ModelGroupItemsAreListedWithTheirGroupsClientAndKind()
    Dim dal = OpenDataLayer(_db)
    Dim clientId = NewOrder(_db, "Model group items " & Guid.NewGuid().ToString("N")).ClientID
    Dim foreignGroup = CInt(dal.ModelGroup.Save(2, clientId, Nothing, "Foreign", Nothing, True, False, True).ReturnValue)
    Dim repatGroup = CInt(dal.ModelGroup.Save(2, clientId, Nothing, "Repat", Nothing, False, True, True).ReturnValue)
    Assert.True(dal.ModelGroupItem.Save(3000, foreignGroup, Nothing).Success)
    Assert.True(dal.ModelGroupItem.Save(3000, repatGroup, Nothing).Success)
    Assert.Equal({foreignGroup}, dal.ModelGroupItem.Get(Nothing, clientId, Nothing, Nothing, IsForeignAssetModelGroup:=True).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("MODELGROUPID")))
    Dim repat = dal.ModelGroupItem.Get(2, clientId, Nothing, Nothing, IsRepatAssetModelGroup:=True).Data.AsEnumerable().Single()
    Assert.Equal(repatGroup, repat.Field(Of Integer)("MODELGROUPID"))
    Assert.Equal(clientId, repat.Field(Of Integer)("CLIENTID"))
  End Sub

  ''' <summary>Asset Owner Summary lists the TorviNo client and a client with client assets, not another; the TorviNo
  ''' import, bulk-copied as its editor does, is pending on the client, counts what its commit adds, and once committed the
  ''' summary counts the client's assets per asset type.</summary>
  <Fact>
  Public Sub AssetOwnerSummaryListsTheTorviNoClientWhoseImportFillsItsLibrary()
    Dim dal = OpenDataLayer(_db)
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim torviNo = CInt(Scalar(_db, "INSERT INTO dbo.Client (ClientName) VALUES ('TorviNo Limited ' || @p0) RETURNING ClientID", tag))
    Dim library = NewOrder(_db, "Library " & tag).ClientID
    Scalar(_db, "INSERT INTO dbo.ClientAsset (ClientID, AssetSerialNo, AssetTypeID) VALUES (@p0, 'LIB-' || @p0, 1)", library)
    Dim other = NewOrder(_db, "No library " & tag).ClientID
    Dim listed = dal.Client_SimpleList.Get(HasClientAssetImport:=True).Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)("ClientID")).ToList()
    Assert.Contains(torviNo, listed)
    Assert.Contains(library, listed)
    Assert.DoesNotContain(other, listed)
    Assert.True(dal.Client.Get(torviNo).GetSingleValue(Of Boolean)(Silos.Client.Fields.ISTORVINO))

    Assert.True(dal.ClientAssetImport_TorviNo_Delete.Execute().Success)
    Scalar(_db, "INSERT INTO dbo.ClientAssetImport_TorviNo (""RowNo"", ""SerialNumber"", ""AssetType"", ""ClientID"") VALUES (2, 'TV1-' || @p1, 'Gas Meter', @p0), (3, 'TV2-' || @p1, 'Gas Meter', @p0)", torviNo, tag)
    Assert.True(dal.ClientAssetImport_TorviNo_Validate.Execute().Success)
    Assert.True(dal.Client.Get(torviNo).GetSingleValue(Of Boolean)(Silos.Client.Fields.HASCLIENTASSETIMPORT_TORVINO))
    Assert.Equal(2, dal.ClientAsset_TorviNo_ImportCount.Get().Data.Rows(0).Field(Of Integer)("ADDCOUNT"))
    Assert.True(dal.ClientAssetImport_TorviNo_Commit.Execute().Success)
    dal.ExpireAllCache()
    Dim summary = dal.ClientAsset_SummaryList.Get(ClientID:=torviNo).Data.Rows.Cast(Of DataRow).Single()
    Assert.Equal({"Gas Meter", "2"}, {summary.Field(Of String)("ASSETTYPENAME"), CStr(summary.Field(Of Integer)("CLIENTASSETCOUNT"))})
  End Sub

  ''' <summary>Repat Assets: an owner's row offers the undo import until it has one in progress; the Industry List row
  ''' (lines of no owner) offers neither. Both rows' lines wait for their suggested-owner mail, the rows the list asks for.</summary>
  <Fact>
  Public Sub UndoImportIsAnOwnersNotTheIndustryLists()
    Dim dal = OpenDataLayer(_db)
    Dim order = NewOrder(_db, "Repat owner " & Guid.NewGuid().ToString("N"))
    Scalar(_db, "INSERT INTO dbo.SalesOrderLine (SalesOrderID, AssetSerialNo, CompositeOwnerClientID, RepatAssetStatusID) VALUES (@p0, 'UNDO-' || @p0, @p1, 1), (@p0, 'IND-' || @p0, NULL, 1)", order.SalesOrderID, order.ClientID)
    Dim flags = Function(owner As Integer?) As Boolean()
                  dal.ExpireAllCache()
                  Dim row = dal.SalesOrderLine_RepatSummaryList.Get(Nothing, True).Data.AsEnumerable().Single(Function(r) Equals(r.Field(Of Integer?)("COMPOSITEOWNERCLIENTID"), owner))
                  Return {row.Field(Of Boolean)("HASNOUNDOREPATASSETACTIONIMPORTINPROGRESS"), row.Field(Of Boolean)("HASUNDOREPATASSETACTIONIMPORTINPROGRESS")}
                End Function
    Assert.Equal({True, False}, flags(order.ClientID))
    Assert.Equal({False, False}, flags(Nothing))
    Scalar(_db, "INSERT INTO dbo.UndoRepatAssetActionImport (""RowNo"", ""AssetSerialNo"", ""OwnerClientID"") VALUES (2, 'UNDO-' || @p0, @p1)", order.SalesOrderID, order.ClientID)
    Assert.Equal({False, True}, flags(order.ClientID))
  End Sub

End Class

''' <summary>Consignment Order Details in the logged-in program window (LoggedInWindow of SecurityScreensTests).</summary>
<Collection("database")>
Public Class OrdersScreenTests
  Implements IClassFixture(Of LoggedInWindow)

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _form As GALROREN.Main.Screens.MainForm

  Public Sub New(db As DatabaseFixture, window As LoggedInWindow)
    window.LogIn(db)
    _db = db
    _form = window.Form
  End Sub

  ''' <summary>A Service Contract Transfer order, added as Add Consignment saves it, opens its Transfer Assets tab.</summary>
  <Fact>
  Public Sub ServiceContractTransferOrderOpensItsTransferAssetsTab()
    Dim dal = GALROREN.Common.Helpers.APSV.DataLayer
    Dim client = NewOrder(_db, "Transfer tab " & Guid.NewGuid().ToString("N").Substring(0, 8)).ClientID
    Dim id = dal.SalesOrder.Save(client, Nothing, Nothing, False, Nothing, Nothing, Nothing, False, Nothing, Nothing, 3, Nothing, Nothing, Nothing, Nothing, 1).ReturnValue
    Dim screen = Ui.OpenScreen(Of GALROREN.Main.Screens.SalesOrder.Details.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrder.Details.Configuration), New GALROREN.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = id}, False))
    Ui.WaitUntil(Function() Ui.OnUI(_form, Function() screen.SalesOrderID.HasValue), "the order to load")
    Assert.Equal("SalesOrderTransferLine", Ui.OnUI(_form, Function()
                                                               screen.Tabs.SelectTab("SalesOrderTransferLine")
                                                               Return screen.Tabs.SelectedTab
                                                           End Function))
  End Sub

  ''' <summary>Update Service Contracts: a ticked row locks the Service Contract box; after Cancel it takes a contract again.</summary>
  <Fact>
  Public Sub UpdateServiceContractsTakesAContractAgainAfterTicksAreCancelled()
    Dim order = NewOrder(_db, "USC cancel " & Guid.NewGuid().ToString("N").Substring(0, 8))
    Assert.True(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckIn.Execute(SalesOrderID:=order.SalesOrderID, AssetSerialNo:="USCC-" & order.SalesOrderID, AssetTypeID:=1).Success)
    Dim screen = Ui.OpenScreen(Of GALROREN.Main.Screens.SalesOrderLine_OriginalServiceContract.Details.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrderLine_OriginalServiceContract.Details.Configuration),
                           New GALROREN.Main.Screens.SalesOrderLine_OriginalServiceContract.Details.SpawnParameters With {.ConsignmentClientID = order.ClientID, .SalesOrderID = order.SalesOrderID}, False))
    Ui.OnUI(_form, Function()
                     screen.OriginalAssetTypeIDFilterComboBox.SelectedValue = 1
                     screen.FilterPanelFilterButton.ButtonControl.PerformClick()
                     Return True
                   End Function)
    Ui.WaitUntil(Function() Ui.OnUI(Of Boolean)(_form, Function() screen.Grid.Data IsNot Nothing AndAlso screen.Grid.Data.Rows.Count = 1), "the order's line")
    Dim boxPermission = Function() Ui.OnUI(_form, Function() screen.OriginalServiceContractIDComboBox.ControlPermissions.CurrentPermissionType)
    Ui.OnUI(_form, Function()
                     Ui.Descendants(screen.Grid).OfType(Of System.Windows.Forms.DataGridView)().First().Rows(0).Cells(GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ISSELECTED).Value = True
                     Return True
                   End Function)
    Assert.NotEqual(RalnoRo.WinForms.Security.PermissionType.FullAccess, boxPermission())
    Ui.OnUI(_form, Function()
                     screen.GridCancelButton.ButtonControl.PerformClick()
                     Return True
                   End Function)
    Assert.Equal(RalnoRo.WinForms.Security.PermissionType.FullAccess, boxPermission())
  End Sub

  ''' <summary>Repat Asset Industry List: a row's "Owner Details &gt;&gt;" opens Client Details of the row's client.</summary>
  <Fact>
  Public Sub RepatAssetIndustryListOwnerDetailsOpensTheRowsClient()
    Dim client = NewOrder(_db, "Industry owner " & Guid.NewGuid().ToString("N").Substring(0, 8)).ClientID
    Assert.True(GALROREN.Common.Helpers.APSV.DataLayer.Contact.Save(Nothing, client, Nothing, Nothing, "ind@example.com", Nothing, "Ind", True, False, "List", Nothing, Nothing, Nothing, Nothing, Nothing, False, True, False, False, False, False, False).Success)
    Dim list = Ui.OpenScreen(Of GALROREN.Main.Screens.Contact_RepatAssetAllOwnerRecipient.List.Fields)(_form,
                 Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Contact_RepatAssetAllOwnerRecipient.List.Configuration), New GALROREN.Main.Screens.Contact_RepatAssetAllOwnerRecipient.List.SpawnParameters(), False))
    Dim view = Ui.OnUI(_form, Function() Ui.Descendants(list.Grid).OfType(Of System.Windows.Forms.DataGridView)().First())
    Ui.WaitUntil(Function() Ui.OnUI(Of Boolean)(_form, Function() view.Rows.Cast(Of System.Windows.Forms.DataGridViewRow)().Any(Function(r) client.Equals(r.Cells(GALROREN.Common.DAL.Silos.Contact_RepatAssetAllOwnerRecipientList.Fields.CLIENTID).Value))), "the client's row")
    Dim details = Ui.OpenScreen(Of GALROREN.Main.Screens.Client.Details.Fields)(_form, Sub()
                    Dim row = view.Rows.Cast(Of System.Windows.Forms.DataGridViewRow)().First(Function(r) client.Equals(r.Cells(GALROREN.Common.DAL.Silos.Contact_RepatAssetAllOwnerRecipientList.Fields.CLIENTID).Value))
                    GetType(System.Windows.Forms.DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New System.Windows.Forms.DataGridViewCellEventArgs(view.Columns("GRID_EDITCLIENTBUTTON").Index, row.Index)})
                  End Sub)
    Assert.Equal(client, Ui.OnUI(_form, Function() details.ClientID))
  End Sub

  ''' <summary>Repat Asset Imports' action details: X on a saved file lights Save, and Save removes the action's link to the file.</summary>
  <Fact>
  Public Sub RepatActionFileXAndSaveRemovesTheActionsLinkToTheFile()
    Dim dal = GALROREN.Common.Helpers.APSV.DataLayer
    Dim client = NewOrder(_db, "Repat file " & Guid.NewGuid().ToString("N").Substring(0, 8)).ClientID
    Dim action = CInt(dal.RepatAssetAction.Save("File delete", client, Nothing, CInt(Constants.Enums.YNAnswer.Yes)).ReturnValue)
    Dim fileRef = CInt(dal.FileRef.Save("0", ".pdf", "Claim", Nothing, Constants.Enums.FileSubType.RepatAssetAction, Nothing, 0D, Nothing).ReturnValue)
    Assert.True(dal.RepatAssetActionFile.Save(fileRef, Nothing, action).Success)
    Dim fields = Ui.OpenScreen(Of GALROREN.Main.Screens.RepatAssetAction.Details.Fields)(_form,
                   Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.RepatAssetAction.Details.Configuration), New GALROREN.Main.Screens.RepatAssetAction.Details.SpawnParameters With {.RepatAssetActionID = action}, False))
    Dim view = Ui.OnUI(_form, Function() Ui.Descendants(fields.RepatAssetActionFileGrid).OfType(Of System.Windows.Forms.DataGridView)().First())
    Ui.WaitUntil(Function() Ui.OnUI(Of Boolean)(_form, Function() view.Rows.Count = 1), "the action's file")
    Assert.True(Ui.OnUI(_form, Function()
                                 view.CurrentCell = view.Rows(0).Cells("REPATASSETACTIONFILEGRID_DELETEBUTTON")
                                 GetType(System.Windows.Forms.DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New System.Windows.Forms.DataGridViewCellEventArgs(view.CurrentCell.ColumnIndex, 0)})
                                 Return CType(fields.MainSaveButton.ButtonControl, System.Windows.Forms.Control).Enabled
                               End Function), "Save lit after X")
    _form.BeginInvoke(New Action(Sub() fields.MainSaveButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() CInt(Scalar(_db, "SELECT count(*)::int FROM dbo.RepatAssetActionFile WHERE RepatAssetActionID = @p0", action)) = 0, "the action's link to the file to go")
  End Sub

  ''' <summary>Add Repat Asset Action: Action Text typed before Claim Ownership is answered Yes stays (Yes asks for it).</summary>
  <Fact>
  Public Sub RepatActionTextTypedBeforeYesStays()
    Dim dialog = Ui.OpenDialog(Of GALROREN.Main.Screens.RepatAssetAction.Editor.Fields)(_form, Sub() RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.RepatAssetAction.Editor.Configuration), New GALROREN.Main.Screens.RepatAssetAction.Editor.SpawnParameters()))
    Dim f = CType(CObj(dialog.Configuration.Fields), GALROREN.Main.Screens.RepatAssetAction.Editor.Fields)
    Dim text = Ui.OnUI(dialog, Function()
                                 f.ActionTextTextBox.Value = "Ours"
                                 f.ClaimOwnershipYNAnswerIDComboBox.SelectedValue = CInt(Constants.Enums.YNAnswer.Yes)
                                 Return CStr(f.ActionTextTextBox.Value)
                               End Function)
    dialog.BeginInvoke(New Action(Sub() f.MainCancelButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is Nothing, "the repat action dialog to close")
    Assert.Equal("Ours", text)
  End Sub

  ''' <summary>Edit Address, as Client Details opens it: Save stays grey while Address Line 1 or Town is empty, lit once both are filled.</summary>
  <Fact>
  Public Sub EditAddressSavesOnlyWithAddressLine1AndTown()
    Dim dialog = Ui.OpenDialog(Of GALROREN.Main.Screens.Address.Editor.Fields)(_form, Sub() RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.Address.Editor.Configuration), New GALROREN.Main.Screens.Address.Editor.SpawnParameters()))
    Dim f = CType(CObj(dialog.Configuration.Fields), GALROREN.Main.Screens.Address.Editor.Fields)
    Dim saveLitAfter = Function(box As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox, text As String) Ui.OnUI(dialog, Function()
                                                                                                                          box.Value = text
                                                                                                                          Return CType(f.MainSaveButton.ButtonControl, System.Windows.Forms.Control).Enabled
                                                                                                                      End Function)
    Dim lit = {saveLitAfter(f.PostCodeTextBox, "BL1 2AB"), saveLitAfter(f.Address1TextBox, "12 Mill Street"), saveLitAfter(f.TownTextBox, "Bolton"), saveLitAfter(f.Address1TextBox, Nothing)}
    dialog.BeginInvoke(New Action(Sub() f.MainCancelButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() RalnoRo.WinForms.Base.App.MainForm.CurrentDialog Is Nothing, "the address dialog to close")
    Assert.Equal({False, False, True, False}, lit)
  End Sub

  ''' <summary>Contact editor: a Title typed over with text that matches no title is emptied as the box is left, which lights
  ''' Save, and Save stores the contact with no title.</summary>
  <Fact>
  Public Sub ContactTitleLeftWithTextOfNoTitleIsEmptiedAndSavedAsNone()
    Dim dal = GALROREN.Common.Helpers.APSV.DataLayer
    Dim client = NewOrder(_db, "Title client " & Guid.NewGuid().ToString("N").Substring(0, 8)).ClientID
    Dim title = CInt(dal.Title.Save(Nothing, "Ms " & client).ReturnValue)
    Dim contact = CInt(dal.Contact.Save(Nothing, client, Nothing, Nothing, "tia@example.com", Nothing, "Tia", True, False, "Title", Nothing, Nothing, Nothing, Nothing, title, False, False, False, False, False, False, False).ReturnValue)
    Dim dialog = Ui.OpenDialog(Of GALROREN.Main.Screens.Contact.Editor.Fields)(_form, Sub() RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.Contact.Editor.Configuration), New GALROREN.Main.Screens.Contact.Editor.SpawnParameters With {.ContactID = contact}))
    Dim f = CType(CObj(dialog.Configuration.Fields), GALROREN.Main.Screens.Contact.Editor.Fields)
    Dim box = Ui.OnUI(dialog, Function() Ui.Descendants(f.TitleIDComboBox).OfType(Of System.Windows.Forms.ComboBox)().First())
    Ui.WaitUntil(Function() Ui.OnUI(dialog, Function() f.TitleIDComboBox.SelectedValue = title AndAlso box.Focus()), "the contact's title in the focused box")
    Assert.True(Ui.OnUI(dialog, Function()
                                  For Each key In "ZZ-999" ' typed over the title (WM_CHAR), then the box is left (Tab)
                                    GetType(System.Windows.Forms.Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {System.Windows.Forms.Message.Create(box.Handle, &H102, New IntPtr(AscW(key)), IntPtr.Zero)})
                                  Next
                                  GetType(System.Windows.Forms.Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
                                  Return box.Text = "" AndAlso CType(f.MainSaveButton.ButtonControl, System.Windows.Forms.Control).Enabled
                                End Function), "Title emptied and Save lit")
    dialog.BeginInvoke(New Action(Sub() f.MainSaveButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() IsDBNull(Scalar(_db, "SELECT TitleID FROM dbo.Contact WHERE ContactID = @p0", contact)), "the contact saved with no title")
  End Sub

  ''' <summary>Consignment Loads: Export to Excel, after filtering by scheduled delivery dates, lists only the loads the grid
  ''' shows, not one delivered the day after.</summary>
  <Fact>
  Public Sub ConsignmentLoadsExportKeepsToTheScheduledDeliveryDates()
    Dim dal = GALROREN.Common.Helpers.APSV.DataLayer
    Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim day = Date.Today.AddDays(300 + New Random().Next(3000))
    Dim inside = CInt(dal.SalesOrderLoad.Save(Nothing, "HE-" & tag, Nothing, 1, Nothing, Nothing, "KX21", Nothing, day).ReturnValue)
    Dim after = CInt(dal.SalesOrderLoad.Save(Nothing, "HF-" & tag, Nothing, 1, Nothing, Nothing, "KX21", Nothing, day.AddDays(1)).ReturnValue)
    Dim desktop = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/Desktop/bin/Debug/net48/path"))
    Environment.SetEnvironmentVariable("PATH", desktop & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH")) ' the opener the export starts
    Dim workbook = Path.Combine(Path.GetTempPath(), "Consignment Loads Report.xlsx")
    File.Delete(workbook)
    Dim list = Ui.OpenScreen(Of GALROREN.Main.Screens.SalesOrderLoad.List.Fields)(_form,
                 Sub() RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrderLoad.List.Configuration), New GALROREN.Main.Screens.SalesOrderLoad.List.SpawnParameters(), False))
    Ui.OnUI(_form, Function()
                     list.ScheduledDeliveryDateFromFilterDatePicker.Value = day
                     list.ScheduledDeliveryDateToFilterDatePicker.Value = day
                     list.FilterPanelFilterButton.ButtonControl.PerformClick()
                     Return True
                   End Function)
    Ui.WaitUntil(Function() Ui.OnUI(Of Boolean)(_form, Function() list.Grid.Data IsNot Nothing AndAlso list.Grid.Data.Rows.Count > 0), "the loads of the day")
    Ui.OnUI(_form, Function()
                     list.ExportReportButton.ButtonControl.PerformClick()
                     Return True
                   End Function)
    Using package As New ExcelPackage(New FileInfo(workbook))
      Dim cells = package.Workbook.Worksheets(1).Cells.Select(Function(c) c.Text).ToList()
      Assert.Contains(CStr(inside), cells)
      Assert.DoesNotContain(CStr(after), cells)
    End Using
  End Sub

End Class
