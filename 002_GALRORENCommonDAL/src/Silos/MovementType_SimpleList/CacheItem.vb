' Carries one MovementType list result keyed by two Boolean flags. Get builds SQLParameters from
' the flags for its stored procedure call and caches the filled item. It then calls ApplyLinq to
' hand back a new item with the requested flags and its own filtered copy of the rows.
Namespace Silos.MovementType_SimpleList

Public Class CacheItem
  Inherits Framework.CacheItem

  Property IsAllAsset As Boolean
  Property IsAllStockLocation As Boolean

#Region "SQL parameters"
  ''' <summary>
  ''' Built anew on each read; both flags always go as Bit input parameters, False included.
  ''' </summary>
  Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
    Get
      Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      params.Add(Helpers.ParameterHelper.CreateParameter("IsAllAsset", SqlDbType.Bit, ParameterDirection.Input, IsAllAsset))
      params.Add(Helpers.ParameterHelper.CreateParameter("IsAllStockLocation", SqlDbType.Bit, ParameterDirection.Input, IsAllStockLocation))
      Return params
    End Get
  End Property
#End Region


#Region "Linq functions"
  Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
    Get
      Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
    'only here to avoid execs calling the method with the parameters
  End Sub

  Public Sub New(IsAllAsset As Boolean, IsAllStockLocation As Boolean)
    Me.IsAllAsset = IsAllAsset
    Me.IsAllStockLocation = IsAllStockLocation
  End Sub

  Public Function ApplyLinq(IsAllAsset As Boolean, IsAllStockLocation As Boolean) As CacheItem

    ' The constructor gets the cached flags, which the initializer replaces with the requested
    ' ones before filtering.
    Dim newCacheItem = New CacheItem(Me.IsAllAsset, Me.IsAllStockLocation) With {
      .IsAllAsset = IsAllAsset,
      .IsAllStockLocation = IsAllStockLocation,
      .CacheItemID = CacheItemID,
      .CacheExpiryMins = CacheExpiryMins,
      .ExpiryDateTime = ExpiryDateTime,
      .ProcName = ProcName,
      .RootName = RootName,
      .RootDisplayName = RootDisplayName,
      .IsMaxRows = IsMaxRows
    }

    'handle if we have any Linq parameters
    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim ret As IEnumerable(Of DataRow)
      Try
        ' Each true flag demands a true value in its column. Flags True and False keep rows with
        ' ISALLASSET true whatever ISALLSTOCKLOCATION holds, and two False flags keep every row.
        ret = (From row In MasterData
               Where (Not newCacheItem.IsAllAsset OrElse (newCacheItem.IsAllAsset AndAlso row.Field(Of Boolean)(Fields.ISALLASSET))) AndAlso
                     (Not newCacheItem.IsAllStockLocation OrElse (newCacheItem.IsAllStockLocation AndAlso row.Field(Of Boolean)(Fields.ISALLSTOCKLOCATION)))
               Select row).ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for MovementType_SimpleList", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so no match falls back to a schema-only
      ' clone.
      If ret IsNot Nothing AndAlso ret.Count > 0 Then
        newCacheItem.MasterData = ret.CopyToDataTable()
      Else
        newCacheItem.MasterData = MasterData.Clone() 'create an empty table
      End If
    Else
      ' Copy gives the new item its own rows, apart from the cached table.
      newCacheItem.MasterData = MasterData.Copy()

    End If

    Return newCacheItem
  End Function

#End Region

End Class

End Namespace
