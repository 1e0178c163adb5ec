' Holds one cached result of the invoice list query together with the four filter values it was
' fetched with. SQLParameters turns those values into procedure arguments for API.Get. ApplyLinq,
' which Get calls on each successful return, derives a per-request copy filtered by client,
' invoice type and the web user's permitted clients.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.Runtime.CompilerServices
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoice_InvoiceWebList
Public Class CacheExpiry

End Class
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

  Public Property InvoiceDateFrom As Date?
  Public Property InvoiceDateTo As Date?
  Public Property ClientID As Integer?
  Public Property InvoiceTypeID As Integer?

  ''' <summary>
  ''' Builds new parameter objects on every read, so each caller gets its own set.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("InvoiceDateFrom", SqlDbType.Date, ParameterDirection.Input, InvoiceDateFrom),
        ParameterHelper.CreateParameter("InvoiceDateTo", SqlDbType.Date, ParameterDirection.Input, InvoiceDateTo),
        ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
        ParameterHelper.CreateParameter("InvoiceTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceTypeID)
        }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(InvoiceDateFrom As Date?, InvoiceDateTo As Date?, ClientID As Integer?, InvoiceTypeID As Integer?)
    Me.InvoiceDateFrom = InvoiceDateFrom
    Me.InvoiceDateTo = InvoiceDateTo
    Me.ClientID = ClientID
    Me.InvoiceTypeID = InvoiceTypeID
  End Sub


  ''' <summary>
  ''' The returned item keeps this item's dates but takes ClientID and InvoiceTypeID from the
  ''' request, which lets an entry fetched for all clients serve a single client.
  ''' </summary>
  Public Function ApplyLinq(ClientID As Integer?, InvoiceTypeID As Integer?, WebUID As Integer?) As CacheItem

    Dim item As New CacheItem(Me.InvoiceDateFrom, Me.InvoiceDateTo, Me.ClientID, Me.InvoiceTypeID)
    item.ClientID = ClientID
    item.InvoiceTypeID = InvoiceTypeID
    item.CacheItemID = Me.CacheItemID
    item.CacheExpiryMins = Me.CacheExpiryMins
    item.ExpiryDateTime = Me.ExpiryDateTime
    item.ProcName = Me.ProcName
    item.RootName = Me.RootName
    item.RootDisplayName = Me.RootDisplayName
    item.IsMaxRows = Me.IsMaxRows

    'Setup client filtering
    Dim authClientIDs As New List(Of Integer?)
    If WebUID.HasValue Then
      ' Permitted client IDs come from the web user's row security data; without a WebUID the list
      ' stays empty and the filter never consults it.
      authClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
    End If

    'Filter the cache
    If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
      Dim query As IEnumerable(Of DataRow)
      Try
        ' Row security keeps rows whose CLIENTID is null or permitted. The client and type filters
        ' keep every row when the request value is Nothing; otherwise they keep only rows whose
        ' column equals that value, so rows with null columns drop out. Example: with permitted
        ' clients 3 and 7 and ClientID 7, only rows with CLIENTID 7 remain.
        query = (From row As DataRow In MasterData.AsEnumerable
                 Where (Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse authClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))) AndAlso
                   (If(item.ClientID Is Nothing OrElse Not item.ClientID.HasValue, True, If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, False, row.Field(Of Integer?)(Fields.CLIENTID) = item.ClientID))) AndAlso
                   (If(item.InvoiceTypeID Is Nothing OrElse Not item.InvoiceTypeID.HasValue, True, If(row.Field(Of Integer?)(Fields.INVOICETYPEID) Is Nothing, False, row.Field(Of Integer?)(Fields.INVOICETYPEID) = item.InvoiceTypeID)))
                 Select row).ToList()
      Catch ex As System.Exception
        ' ToList reads the rows inside this Try; Count and CopyToDataTable then read the
        ' list.
        Throw New Exception("Linq filtering exception for ClientInvoice_InvoiceWebList", ex)
      End Try


      ' CopyToDataTable throws on an empty sequence, so when nothing matches the item gets an
      ' empty Clone with the same columns.
      If query IsNot Nothing AndAlso query.Count > 0 Then
        item.MasterData = query.CopyToDataTable
      Else
        item.MasterData = Me.MasterData.Clone
      End If

    Else
      item.MasterData = Me.MasterData.Copy
    End If

    Return item

  End Function

End Class
End Namespace
