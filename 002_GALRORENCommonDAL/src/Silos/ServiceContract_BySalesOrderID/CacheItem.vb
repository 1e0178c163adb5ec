' Holds one cached result of the service-contract-by-sales-order procedure, together with the
' three nullable keys it was fetched with. SQLParameters turns those keys into the procedure's
' input parameters, and LinqParameters copies them into a separate list. ApplyLinq builds a new
' entry that copies the cache metadata and replaces AssetTypeID with the requested value. That new
' entry gets its own copy of the rows, filtered to that asset type, so the cached table is left
' unchanged.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ServiceContract_BySalesOrderID
Public Class CacheItem
  Inherits DAL.Framework.CacheItem

  Public Property AssetTypeID As System.Nullable(Of Integer)
  Public Property SalesOrderID As System.Nullable(Of Integer)
  Public Property AssetModelID As System.Nullable(Of Integer)

  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From {
        Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
        Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
        Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID)
       }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(ByVal AssetTypeID As System.Nullable(Of Integer), ByVal SalesOrderID As System.Nullable(Of Integer), ByVal AssetModelID As System.Nullable(Of Integer))
    Me.AssetTypeID = AssetTypeID
    Me.SalesOrderID = SalesOrderID
    Me.AssetModelID = AssetModelID
  End Sub

  Public Function ApplyLinq(AssetTypeID As System.Nullable(Of Integer)) As CacheItem
    ' The With block overrides the copied AssetTypeID with the requested one, so the result
    ' reports the filter that was actually applied.
    Dim CachedItemWithLinqApplied As New CacheItem(Me.AssetTypeID, Me.SalesOrderID, Me.AssetModelID) With {
      .AssetTypeID = AssetTypeID,
      .CacheItemID = Me.CacheItemID,
      .CacheExpiryMins = Me.CacheExpiryMins,
      .ExpiryDateTime = Me.ExpiryDateTime,
      .ProcName = Me.ProcName,
      .RootName = Me.RootName,
      .RootDisplayName = Me.RootDisplayName,
      .IsMaxRows = Me.IsMaxRows}

    If (Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0) Then
      Dim LinqResults As IEnumerable(Of DataRow)
      Try
        ' A null AssetTypeID keeps every row; otherwise only rows whose ASSETTYPEID equals it
        ' remain. Example: for rows with 4, 4 and 7 and an AssetTypeID of 4, two rows remain.
        LinqResults = (From row In Me.MasterData
                      Where (Not AssetTypeID.HasValue OrElse row.Field(Of System.Nullable(Of Integer))(Fields.ASSETTYPEID) = AssetTypeID)
                      Select row).ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for ServiceContract_BySalesOrderID", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies an
      ' empty table with the same columns.
      If (Not LinqResults Is Nothing AndAlso LinqResults.Count > 0) Then
        CachedItemWithLinqApplied.MasterData = LinqResults.CopyToDataTable()
      Else
        CachedItemWithLinqApplied.MasterData = Me.MasterData.Clone()
      End If

    Else
      'ProcName has no Parameters that can be applied to the Master data
      CachedItemWithLinqApplied.MasterData = Me.MasterData.Copy()
    End If

    Return CachedItemWithLinqApplied
  End Function

End Class
End Namespace
