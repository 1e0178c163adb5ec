' Holds the asset, dispatch order and stock cage location IDs of a suggested dispatch pallet
' lookup, alongside the cached result inherited from the framework CacheItem. API.Get matches
' these properties to find cache hits. It reads SQLParameters to bind them to the stored
' procedure.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_SuggestedDispatchPallet

Public Class CacheItem

  Inherits GALROREN.Common.DAL.Framework.CacheItem

  Public Property AssetID As Integer?
  Public Property DispatchOrderID As Integer?
  Public Property StockCageStockLocationID As Integer?

#Region " Parameters "
  ''' <summary>
  ''' Rebuilt on each read as three Int input parameters whose names match the procedure's. A
  ''' Nothing ID is passed to ParameterHelper unchanged.
  ''' </summary>
  ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID),
        ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID),
        ParameterHelper.CreateParameter("StockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockCageStockLocationID)}
    End Get
  End Property

  ''' <summary>
  ''' Returns a separate list holding the same parameters as SQLParameters.
  ''' </summary>
  ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim list As New List(Of SqlParameter)
      list.AddRange(SQLParameters)
      Return list
    End Get
  End Property
#End Region

  Sub New()
    MyBase.New()
  End Sub

  Sub New(ByVal AssetID As Integer?, ByVal DispatchOrderID As Integer?, ByVal StockCageStockLocationID As Integer?)
    Me.New()
    Me.AssetID = AssetID
    Me.DispatchOrderID = DispatchOrderID
    Me.StockCageStockLocationID = StockCageStockLocationID
  End Sub

End Class

End Namespace
