' Holds the parameters and cached result of one report list fetch, builds the stored procedure's
' SqlParameters and produces filtered copies of the cached rows. The API keeps instances in its
' cache and matches requests against the two flags and SalesOrderID. It then calls ApplyLinq on
' the matched item, so each caller gets its own DataTable narrowed to the requested flags.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_DestructionApproved_ReportList
  Public Class CacheExpiry
  End Class

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property IsDisposal As Boolean
    Public Property IsTriageRefurbishment As Boolean
    Public Property SalesOrderID As Integer?

    Public Sub New()

    End Sub

    Public Sub New(IsDisposal As Boolean,
                    IsTriageRefurbishment As Boolean,
                    SalesOrderID As Integer?)
      Me.IsDisposal = IsDisposal
      Me.IsTriageRefurbishment = IsTriageRefurbishment
      Me.SalesOrderID = SalesOrderID
    End Sub

    ''' <summary>
    ''' Returns a new list on every read, so each caller gets its own SqlParameter objects. The
    ''' flags are sent as bit and SalesOrderID as a nullable int.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
                  ParameterHelper.CreateParameter("IsDisposal", SqlDbType.Bit, ParameterDirection.Input, IsDisposal),
                  ParameterHelper.CreateParameter("IsTriageRefurbishment", SqlDbType.Bit, ParameterDirection.Input, IsTriageRefurbishment),
                  ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
              }
      End Get
    End Property

    ''' <summary>
    ''' A copy of SQLParameters, so it always holds three entries and ApplyLinq takes its filtering
    ''' branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim result As New List(Of SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

    Public Function ApplyLinq(
            IsDisposal As Boolean,
            IsTriageRefurbishment As Boolean) As CacheItem
      'create a new temp cacheitem with the specified parms to return the filtered data
      Dim newCacheItem As New CacheItem(Me.IsDisposal, Me.IsTriageRefurbishment, SalesOrderID) With {
        .IsDisposal = IsDisposal,
        .IsTriageRefurbishment = IsTriageRefurbishment,
        .CacheItemID = CacheItemID,
        .CacheExpiryMins = CacheExpiryMins,
        .ExpiryDateTime = ExpiryDateTime,
        .ProcName = ProcName,
        .RootName = RootName,
        .RootDisplayName = RootDisplayName,
        .IsMaxRows = IsMaxRows
      }

      'no linq parms configured so ok to just clone the dt and return the cache item
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim query As IEnumerable(Of DataRow)
        Try
          ' A False flag keeps every row, and a True flag keeps only rows whose matching column is
          ' true; OrElse leaves that column unread when the flag is False. For example, flags
          ' (True, False) keep just the rows with ISDISPOSAL true. Field(Of Boolean) throws on a
          ' DBNull cell, and that exception is rewrapped below.
          query = (From row In MasterData.AsEnumerable
                  Where (Not newCacheItem.IsDisposal OrElse (newCacheItem.IsDisposal AndAlso row.Field(Of Boolean)(Fields.ISDISPOSAL))) _
                        AndAlso
                        (Not newCacheItem.IsTriageRefurbishment OrElse (newCacheItem.IsTriageRefurbishment AndAlso row.Field(Of Boolean)(Fields.ISTRIAGEREFURBISHMENT)))
                  Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for SalesOrderLine_DestructionApproved_ReportList", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so an empty result clones the schema of
        ' MasterData instead.
        If query IsNot Nothing AndAlso query.Count > 0 Then
          newCacheItem.MasterData = query.CopyToDataTable
        Else
          'no rows found but still need the right columns in the datatable
          newCacheItem.MasterData = MasterData.Clone
        End If
      Else
        newCacheItem.MasterData = MasterData.Copy
      End If

      Return newCacheItem

    End Function


  End Class

End Namespace
