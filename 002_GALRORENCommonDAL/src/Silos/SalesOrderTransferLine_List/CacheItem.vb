' Holds one SalesOrderTransferLine_List result set in the cache, together with the nullable
' SalesOrderID and AssetTypeID it was fetched with. SQLParameters turns those keys into
' stored-procedure parameters, and LinqParameters copies that list. ApplyLinq then narrows the
' cached MasterData by AssetTypeID in memory, without going back to the database.
Imports Microsoft.Data

Namespace Silos.SalesOrderTransferLine_List
  Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(SalesOrderID As Integer?, AssetTypeID As Integer?)
      Me.SalesOrderID = SalesOrderID
      Me.AssetTypeID = AssetTypeID
    End Sub

#End Region

#Region " Properties "

    Public Property SalesOrderID As Integer?
    Public Property AssetTypeID As Integer?

#End Region

#Region " SQLParameters "

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get

        ' A new list is built on every read, holding two Int input parameters in the order
        ' SalesOrderID, AssetTypeID.
        Return New List(Of SqlClient.SqlParameter) From
        {
          Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
          Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID)
        }

      End Get
    End Property

#End Region

#Region " LinqParameters "

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim linqparams As New List(Of SqlClient.SqlParameter)

        linqparams.AddRange(SQLParameters)
        Return linqparams

      End Get
    End Property

#End Region

#Region " ApplyLinq "

    ''' <summary>
    ''' The returned item keeps this item's SalesOrderID and cache metadata but takes the
    ''' AssetTypeID argument. Its MasterData is always a separate table, so filtering never changes
    ''' this item's rows.
    ''' </summary>
    Public Function ApplyLinq(AssetTypeID As Integer?) As CacheItem

      Dim newCacheItem As New CacheItem(SalesOrderID, Me.AssetTypeID)
      newCacheItem.AssetTypeID = AssetTypeID

      newCacheItem.CacheItemID = Me.CacheItemID
      newCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      newCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      newCacheItem.ProcName = Me.ProcName
      newCacheItem.RootName = Me.RootName
      newCacheItem.RootDisplayName = Me.RootDisplayName
      newCacheItem.IsMaxRows = Me.IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' A Nothing argument keeps every row. Otherwise only rows whose ASSETTYPEID equals the
          ' argument stay: AssetTypeID 7 keeps rows holding 7 and drops rows holding any other
          ' value or NULL, because comparing with NULL gives Nothing, which Where treats as False.
          ' Any failure is rethrown with the original exception as the inner exception.
          rows = (From row As DataRow In Me.MasterData
                 Where Not newCacheItem.AssetTypeID.HasValue OrElse (newCacheItem.AssetTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = newCacheItem.AssetTypeID)
                 Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for SalesOrderTransferLine_List", ex)
        End Try

        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          newCacheItem.MasterData = rows.CopyToDataTable()
        Else
          ' CopyToDataTable cannot build a table from zero rows, so an empty match uses Clone
          ' instead, giving the same columns with no rows.
          newCacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        newCacheItem.MasterData = Me.MasterData.Copy
      End If

      Return newCacheItem

    End Function

#End Region

  End Class
End Namespace
