' Drops cached data-layer results for client invoices and their sales orders after a write, and
' describes the key used to cache or fetch a single client invoice. CacheExpiry only calls Clear
' on the CacheItemList of named data-layer entries and reads or stores nothing itself. CacheItem
' holds one nullable identifier and rebuilds its SQL parameter list from it on each read, so
' callers may change ClientInvoiceID between reads and always get parameters matching the current
' value.
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoice
Public Class CacheExpiry
#Region " ExpireCache methods "
    ''' <summary>
    ''' Runs after a client invoice is saved and clears every listed cache in a fixed order. Each
    ''' Clear is independent, so the order carries no meaning. An exception from one Clear stops the
    ''' rest, leaving those later caches uncleared.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Clears every cache that the save path clears, plus more entries such as email, journal,
    ''' nominal breakdown, per-type invoice lines, pending and simple summary lists, and orphan file
    ''' references. A delete therefore never leaves a cache that a save would have cleared.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceEmail.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceJournal.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_MonthlyFee.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceNominalBreakdown.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
    End Sub
#End Region
End Class

''' <summary>
''' Cache key for one client invoice, built on the framework CacheItem. It adds only the
''' ClientInvoiceID and the SQL parameters that carry it to a query.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Identifier "
    ''' <summary>
    ''' Nullable, so a key made with the empty constructor has no identifier until it is set.
    ''' </summary>
    Public Property ClientInvoiceID As Integer?
#End Region

#Region " SQLParameters "
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list with one new Int input parameter is built on each read. A SqlParameter
            ' can belong to only one command's collection at a time, so handing out fresh objects
            ' lets several commands use the same key. A Nothing value is passed to CreateParameter
            ' unchanged.
            Dim result As New List(Of SqlParameter) From {
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
            }
            Return result
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            ' Copies the parameters from a fresh SQLParameters read, so this list holds the same
            ' single parameter as a separate list with its own SqlParameter objects.
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Leaves ClientInvoiceID as Nothing; callers set it afterwards through the property.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets the identifier once the base CacheItem setup has run.
    ''' </summary>
    Public Sub New(ClientInvoiceID As Integer?)
        MyBase.New()
        Me.ClientInvoiceID = ClientInvoiceID
    End Sub
#End Region
End Class
End Namespace
