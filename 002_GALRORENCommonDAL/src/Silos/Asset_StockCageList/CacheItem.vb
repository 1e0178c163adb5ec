' Holds one cached stock cage asset list result with two nullable location filters. SQLParameters
' turns the filters into stored procedure inputs. ApplyLinq builds a new item from a loaded one by
' copying its cache settings and filtering MasterData in memory on the stock layer location, so a
' narrower view needs no database trip.
Imports System.Linq
Imports Microsoft.Data

Namespace Silos.Asset_StockCageList
Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property StockLayerStockLocationID As Integer?
  Public Property StockCageStockLocationID As Integer?

  Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From {
        Helpers.ParameterHelper.CreateParameter("StockLayerStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLayerStockLocationID),
        Helpers.ParameterHelper.CreateParameter("StockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockCageStockLocationID)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim lst As New List(Of SqlClient.SqlParameter)
      lst.AddRange(SQLParameters)
      Return lst
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(
    ByVal StockLayerStockLocationID As Integer?,
    ByVal StockCageStockLocationID As Integer?
  )
    Me.StockLayerStockLocationID = StockLayerStockLocationID
    Me.StockCageStockLocationID = StockCageStockLocationID
  End Sub

  ''' <summary>
  ''' Return a copy of this cache with the new filters
  ''' </summary>
  ''' <param name="StockLayerStockLocationID"></param>
  ''' <returns>Filtered copy of the cache</returns>
  Public Function ApplyLinq(
      ByVal StockLayerStockLocationID As Integer?
  ) As CacheItem

    'create new cache and apply filter
    Dim col As New CacheItem(Me.StockLayerStockLocationID, StockCageStockLocationID)
    ' The constructor copied this item's layer filter, so it is replaced here with the requested
    ' one. The stock cage filter carries over unchanged.
    col.StockLayerStockLocationID = StockLayerStockLocationID

    'set the cache props
    col.CacheItemID = CacheItemID
    ' The copy keeps this item's ID and expiry time, so it ages out with its source and gets no
    ' lifetime of its own.
    col.CacheExpiryMins = CacheExpiryMins
    col.ExpiryDateTime = ExpiryDateTime
    col.ProcName = ProcName
    col.RootName = RootName
    col.RootDisplayName = RootDisplayName
    col.IsMaxRows = IsMaxRows

    'filter the master data if necessary
    If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
      Dim rows As IEnumerable(Of DataRow)
      Try
        ' A Nothing filter keeps every row. With filter 5 over rows 5, 7, 5, two rows stay. ToList
        ' runs the query here so any failure is caught below.
        rows = (From row In MasterData
               Where (col.StockLayerStockLocationID Is Nothing OrElse col.StockLayerStockLocationID = row.Field(Of Integer?)(Fields.STOCKLAYERSTOCKLOCATIONID))
               Select row).ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for Asset_StockCageList", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence. When nothing matches, Clone gives the same
      ' columns with no rows instead.
      If Not rows Is Nothing AndAlso rows.Count > 0 Then
        col.MasterData = rows.CopyToDataTable
      Else
        'make sure we return a table with the correct schema
        col.MasterData = MasterData.Clone
      End If
    Else
      col.MasterData = MasterData.Copy
    End If

    Return col
  End Function

End Class
End Namespace
