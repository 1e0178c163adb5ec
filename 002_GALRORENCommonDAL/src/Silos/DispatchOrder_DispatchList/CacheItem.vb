Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchOrder_DispatchList

  ''' <summary>
  ''' Cache entry keyed on the two dispatched dates, the client and the transport-cost flag.
  ''' </summary>
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    'Unique Key Fields 
    Public Property DispatchedDateFrom As Nullable(Of DateTime)

    Public Property DispatchedDateTo As Nullable(Of DateTime)

    Public Property ConsignmentClientID As Nullable(Of Integer)

    ''' <summary>
    ''' A plain Boolean, not nullable: in cache matching and in ApplyLinq, False also means no flag
    ''' filter.
    ''' </summary>
    Public Property HasNonZeroTransportCostDispatchLoadOrder As Boolean

    ''' <summary>
    ''' Dates are sent as SqlDbType.Date, so no time part reaches the procedure. Cache matching in
    ''' Get still compares the full DateTime values.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchedDateFrom", SqlDbType.Date, ParameterDirection.Input, DispatchedDateFrom),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchedDateTo", SqlDbType.Date, ParameterDirection.Input, DispatchedDateTo),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("HasNonZeroTransportCostDispatchLoadOrder", SqlDbType.Bit, ParameterDirection.Input, HasNonZeroTransportCostDispatchLoadOrder)
        }
      End Get
    End Property

    ''' <summary>
    ''' Always holds the four SQL parameters, so the count check in ApplyLinq always passes.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim p As New List(Of SqlParameter)
        p.AddRange(SQLParameters)
        Return p
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(DispatchedDateFrom As Nullable(Of DateTime),
                   DispatchedDateTo As Nullable(Of DateTime),
                   ConsignmentClientID As Nullable(Of Integer),
                   HasNonZeroTransportCostDispatchLoadOrder As Boolean)


      Me.DispatchedDateFrom = DispatchedDateFrom
      Me.DispatchedDateTo = DispatchedDateTo
      Me.ConsignmentClientID = ConsignmentClientID
      Me.HasNonZeroTransportCostDispatchLoadOrder = HasNonZeroTransportCostDispatchLoadOrder

    End Sub

    ''' <summary>
    ''' Returns a new item with its own DataTable, so changes by callers never reach the cached
    ''' table. Only client and flag are refiltered; dates were matched exactly in Get. Example: a
    ''' cached item for all clients with 300 rows, asked for client 42, returns only the rows whose
    ''' CONSIGNMENTCLIENTID is 42.
    ''' </summary>
    Public Function ApplyLinq(ConsignmentClientID As Nullable(Of Integer),
                              HasNonZeroTransportCostDispatchLoadOrder As Boolean) As CacheItem

      'Copy parent class first, and then override specific field data and reapply linq (if params passed).
      'Therefore any props not priovided in the new lookup, are just copied from the cached super-set, which will then be filtered by the provided props.
      'Also, this dictates that if any properties need to retain their original date, then they must always be passed, even if the value is the same (i.e. dont just rely on them being copied, in this wrapper function).

      Dim c As New CacheItem(Me.DispatchedDateFrom, Me.DispatchedDateTo, Me.ConsignmentClientID, Me.HasNonZeroTransportCostDispatchLoadOrder) With {.ConsignmentClientID = ConsignmentClientID,
                                                                                                                                                   .HasNonZeroTransportCostDispatchLoadOrder = HasNonZeroTransportCostDispatchLoadOrder,
                                                                                                                                                   .CacheItemID = Me.CacheItemID,
                                                                                                                                                   .CacheExpiryMins = Me.CacheExpiryMins,
                                                                                                                                                   .ExpiryDateTime = Me.ExpiryDateTime,
                                                                                                                                                   .ProcName = Me.ProcName,
                                                                                                                                                   .RootName = Me.RootName,
                                                                                                                                                   .RootDisplayName = Me.RootDisplayName,
                                                                                                                                                   .IsMaxRows = Me.IsMaxRows}

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

        'Get parameter filtered DataTable.

        Dim linqData As IEnumerable(Of DataRow)

        Try

          ' A Nothing client or a False flag leaves that condition True, so neither narrows the
          ' rows. A DBNull client compares as Nothing and so never matches a requested client.
          ' When the flag filter is on, the flag column must hold a non-null bit.
          linqData = (From row As DataRow In Me.MasterData
                      Where _
                      (If(c.ConsignmentClientID IsNot Nothing, c.ConsignmentClientID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.CONSIGNMENTCLIENTID) = c.ConsignmentClientID, True)) AndAlso
                      (If(c.HasNonZeroTransportCostDispatchLoadOrder = True, c.HasNonZeroTransportCostDispatchLoadOrder = True AndAlso row.Field(Of Boolean)(Fields.HASNONZEROTRANSPORTCOSTDISPATCHLOADORDER), True))
                      Select row).ToList()

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for DispatchOrder_DispatchList", ex)
        End Try

        ' The query has already run inside the Try; Count and CopyToDataTable read the list.
        ' CopyToDataTable throws on an empty sequence, so the Else branch uses Clone to keep the
        ' schema with no rows.
        If linqData IsNot Nothing AndAlso linqData.Count > 0 Then
          c.MasterData = linqData.CopyToDataTable()
        Else
          'Override parent classes default data population to force an empty DT.
          c.MasterData = Me.MasterData.Clone()
        End If

      Else

        'Ensure that a new instance of cached data is returned - otherwise return values can have unintended consequence on referening variables (e.g. de-populating the underlying master cache).
        c.MasterData = Me.MasterData.Copy()

      End If

      ' Expiry, ID and IsMaxRows are copied from the cached item, so the caller sees the same
      ' cache state.
      Return c

    End Function

  End Class

End Namespace
