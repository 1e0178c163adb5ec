' Holds the filter values for a client-invoice list query together with the cached result table it
' inherits from the framework cache item. SQLParameters turns the current filter values into
' stored-procedure input parameters. ApplyLinq answers a narrower request from rows already in
' MasterData instead of querying again: it clones the item, replaces six filters, carries across
' the base cache metadata and filters the cached rows in memory. The column names the filter reads
' come from the Fields module.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Namespace Silos.ClientInvoice_List

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Builds a new list on every read, so each parameter reflects the property values at that
    ''' moment; the SqlDbType given for each matches its property's type below.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
        CreateParameter("InvoiceDateFrom", SqlDbType.Date, ParameterDirection.Input, InvoiceDateFrom),
         CreateParameter("InvoiceDateTo", SqlDbType.Date, ParameterDirection.Input, InvoiceDateTo),
         CreateParameter("StatementDateFrom", SqlDbType.Date, ParameterDirection.Input, StatementDateFrom),
         CreateParameter("StatementDateTo", SqlDbType.Date, ParameterDirection.Input, StatementDateTo),
         CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
         CreateParameter("ClientInvoiceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupID),
         CreateParameter("ClientInvoiceGroupTypeID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupTypeID),
         CreateParameter("InvoiceTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceTypeID),
         CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
         CreateParameter("InvoiceRef", SqlDbType.VarChar, ParameterDirection.Input, InvoiceRef),
         CreateParameter("FilterInvoiceStatusID", SqlDbType.Int, ParameterDirection.Input, FilterInvoiceStatusID),
         CreateParameter("InvoiceFromDate", SqlDbType.Date, ParameterDirection.Input, InvoiceFromDate),
         CreateParameter("InvoiceToDate", SqlDbType.Date, ParameterDirection.Input, InvoiceToDate),
         CreateParameter("DivisionID", SqlDbType.Int, ParameterDirection.Input, DivisionID),
         CreateParameter("ClientCostCentreID", SqlDbType.Int, ParameterDirection.Input, ClientCostCentreID),
         CreateParameter("NotInClientInvoiceFileTypeID", SqlDbType.Int, ParameterDirection.Input, NotInClientInvoiceFileTypeID),
         CreateParameter("ClientInvoiceFileTypeID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceFileTypeID),
         CreateParameter("FilterList", SqlDbType.VarChar, ParameterDirection.Input, FilterList)
             }
      End Get
    End Property

    ''' <summary>
    ''' Returns a second list holding the parameters from one read of SQLParameters; ApplyLinq only
    ''' checks that it is non-empty before filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim lstLinqParameters As New List(Of SqlParameter)
        lstLinqParameters.AddRange(SQLParameters)
        Return lstLinqParameters
      End Get
    End Property

    Public Property InvoiceDateFrom As Date?
    Public Property InvoiceDateTo As Date?
    Public Property StatementDateFrom As Date?
    Public Property StatementDateTo As Date?
    Public Property ClientID As Integer?
    Public Property ClientInvoiceGroupID As Integer?
    Public Property ClientInvoiceGroupTypeID As Integer?
    Public Property InvoiceTypeID As Integer?
    Public Property SalesOrderID As Integer?
    Public Property InvoiceRef As String
    Public Property FilterInvoiceStatusID As Integer?
    Public Property InvoiceFromDate As Date?
    Public Property InvoiceToDate As Date?
    Public Property DivisionID As Integer?
    Public Property ClientCostCentreID As Integer?
    Public Property NotInClientInvoiceFileTypeID As Integer?
    Public Property ClientInvoiceFileTypeID As Integer?
    Public Property FilterList As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets only the first eleven filters; InvoiceFromDate, InvoiceToDate, DivisionID,
    ''' ClientCostCentreID, both file-type IDs and FilterList stay Nothing unless assigned
    ''' afterwards.
    ''' </summary>
    Public Sub New(ByVal InvoiceDateFrom As Date?, ByVal InvoiceDateTo As Date?, ByVal StatementDateFrom As Date?, ByVal StatementDateTo As Date?, ByVal ClientID As Integer?, ByVal ClientInvoiceGroupID As Integer?, ByVal ClientInvoiceGroupTypeID As Integer?, ByVal InvoiceTypeID As Integer?, ByVal SalesOrderID As Integer?, ByVal InvoiceRef As String, ByVal FilterInvoiceStatusID As Integer?)
      Me.InvoiceDateFrom = InvoiceDateFrom
      Me.InvoiceDateTo = InvoiceDateTo
      Me.StatementDateFrom = StatementDateFrom
      Me.StatementDateTo = StatementDateTo
      Me.ClientID = ClientID
      Me.ClientInvoiceGroupID = ClientInvoiceGroupID
      Me.ClientInvoiceGroupTypeID = ClientInvoiceGroupTypeID
      Me.InvoiceTypeID = InvoiceTypeID
      Me.SalesOrderID = SalesOrderID
      Me.InvoiceRef = InvoiceRef
      Me.FilterInvoiceStatusID = FilterInvoiceStatusID
    End Sub

    ''' <summary>
    ''' Derives a narrower item without a database call. The date ranges and FilterInvoiceStatusID
    ''' come from this item, the six arguments replace the remaining key filters, and a Nothing
    ''' argument means no filter on that column. Example: with ClientID 12 and every other argument
    ''' Nothing, only rows whose CLIENTID is 12 are kept.
    ''' </summary>
    Public Function ApplyLinq(ByVal ClientID As Integer?, ByVal ClientInvoiceGroupID As Integer?, ByVal ClientInvoiceGroupTypeID As Integer?, ByVal InvoiceTypeID As Integer?, ByVal SalesOrderID As Integer?, ByVal InvoiceRef As String) As CacheItem
      Dim ClonedCacheItem As New CacheItem(Me.InvoiceDateFrom, Me.InvoiceDateTo, Me.StatementDateFrom, Me.StatementDateTo, Me.ClientID, Me.ClientInvoiceGroupID, Me.ClientInvoiceGroupTypeID, Me.InvoiceTypeID, Me.SalesOrderID, Me.InvoiceRef, Me.FilterInvoiceStatusID)
      ClonedCacheItem.ClientID = ClientID
      ClonedCacheItem.ClientInvoiceGroupID = ClientInvoiceGroupID
      ClonedCacheItem.ClientInvoiceGroupTypeID = ClientInvoiceGroupTypeID
      ClonedCacheItem.InvoiceTypeID = InvoiceTypeID
      ClonedCacheItem.SalesOrderID = SalesOrderID
      ClonedCacheItem.InvoiceRef = InvoiceRef
      ' Copying the base identity, expiry and proc details ties the derived item to the same cache
      ' entry and expiry time as its source.
      ClonedCacheItem.CacheItemID = Me.CacheItemID
      ClonedCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      ClonedCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      ClonedCacheItem.ProcName = Me.ProcName
      ClonedCacheItem.RootName = Me.RootName
      ClonedCacheItem.RootDisplayName = Me.RootDisplayName
      ClonedCacheItem.IsMaxRows = Me.IsMaxRows
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim FilteredData As IEnumerable(Of DataRow)
        Try
          ' Each condition passes when its filter is Nothing; otherwise a row whose column is
          ' Nothing gives a Nothing comparison and is dropped. InvoiceRef is compared
          ' case-insensitively after a Nothing column is mapped to an empty string, so filter
          ' "ab1" matches a stored "AB1". ToList runs the query here, inside the Try.
          FilteredData = (From row In Me.MasterData
                         Where (ClonedCacheItem.ClientID Is Nothing OrElse (ClonedCacheItem.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = ClonedCacheItem.ClientID)) AndAlso (ClonedCacheItem.ClientInvoiceGroupID Is Nothing OrElse (ClonedCacheItem.ClientInvoiceGroupID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTINVOICEGROUPID) = ClonedCacheItem.ClientInvoiceGroupID)) AndAlso (ClonedCacheItem.ClientInvoiceGroupTypeID Is Nothing OrElse (ClonedCacheItem.ClientInvoiceGroupTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTINVOICEGROUPTYPEID) = ClonedCacheItem.ClientInvoiceGroupTypeID)) AndAlso (ClonedCacheItem.InvoiceTypeID Is Nothing OrElse (ClonedCacheItem.InvoiceTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.INVOICETYPEID) = ClonedCacheItem.InvoiceTypeID)) AndAlso (ClonedCacheItem.SalesOrderID Is Nothing OrElse (ClonedCacheItem.SalesOrderID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SALESORDERID) = ClonedCacheItem.SalesOrderID)) AndAlso (ClonedCacheItem.InvoiceRef Is Nothing OrElse (ClonedCacheItem.InvoiceRef IsNot Nothing AndAlso (If(row.Field(Of String)(Fields.INVOICEREF), "")).ToUpper = ClonedCacheItem.InvoiceRef.ToUpper))
                         Select row).ToList()
        Catch ex As Exception
          ' Wraps any error from reading row fields, such as a column missing from MasterData or
          ' holding another type, and keeps the original as InnerException.
          Throw New Exception("Linq filtering exception for ClientInvoice_List", ex)
        End Try
        ' The query has already run inside the Try, so errors from the Where clause were
        ' wrapped there; Count and CopyToDataTable read the list.
        If FilteredData IsNot Nothing AndAlso FilteredData.Count > 0 Then
          ClonedCacheItem.MasterData = FilteredData.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so when nothing matches, a schema-only
          ' Clone gives callers an empty table with the same columns.
          ClonedCacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        ' A full Copy brings both schema and rows, so later changes to the clone's table leave
        ' this item's MasterData unchanged.
        ClonedCacheItem.MasterData = Me.MasterData.Copy
      End If
      Return ClonedCacheItem
    End Function

  End Class

End Namespace
