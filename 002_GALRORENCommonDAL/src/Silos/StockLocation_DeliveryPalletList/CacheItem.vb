Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_DeliveryPalletList

Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

  Public Property SalesOrderID As Integer?
  Public Property LocationID As Integer?
  Public Property ParentStockLocationID As Integer?
  Public Property StockLocationStatusID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
      ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
      ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
      ParameterHelper.CreateParameter("ParentStockLocationID", SqlDbType.Int, ParameterDirection.Input, ParentStockLocationID),
      ParameterHelper.CreateParameter("StockLocationStatusID", SqlDbType.Int, ParameterDirection.Input, StockLocationStatusID)}
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim ps As New List(Of SqlParameter)
      ps.AddRange(SQLParameters)
      Return ps
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(SalesOrderID As Integer?,
                 LocationID As Integer?,
                 ParentStockLocationID As Integer?,
                 StockLocationStatusID As Integer?)

    Me.SalesOrderID = SalesOrderID
    Me.LocationID = LocationID
    Me.ParentStockLocationID = ParentStockLocationID
    Me.StockLocationStatusID = StockLocationStatusID
  End Sub

  ''' <summary>
  ''' Returns a filtered version of the item data based on the Where() parameters
  ''' A where parameter is only applied if it is matched by the Cache Item Where param types
  ''' </summary>
  Public Function ApplyLinq(SalesOrderID As Integer?,
                            LocationID As Integer?,
                            ParentStockLocationID As Integer?,
                            StockLocationStatusID As Integer?) As CacheItem


    ' The constructor values are overwritten at once. The copy carries this call's filters, not
    ' Me's, and keeps Me's identity, expiry and proc metadata.
    Dim c As New CacheItem(Me.SalesOrderID, Me.LocationID, Me.ParentStockLocationID, Me.StockLocationStatusID)
    c.SalesOrderID = SalesOrderID
    c.LocationID = LocationID
    c.ParentStockLocationID = ParentStockLocationID
    c.StockLocationStatusID = StockLocationStatusID

    c.CacheItemID = Me.CacheItemID
    c.CacheExpiryMins = Me.CacheExpiryMins
    c.ExpiryDateTime = Me.ExpiryDateTime
    c.ProcName = Me.ProcName
    c.RootName = Me.RootName
    c.RootDisplayName = Me.RootDisplayName
    c.IsMaxRows = Me.IsMaxRows

    ' LinqParameters always holds four parameters, even when their values are Nothing, so
    ' filtering runs here.
    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      'filter cache based on external variables
      Dim dvc As IEnumerable(Of System.Data.DataRow)

      Try
        ' A Nothing filter matches every row. A set filter keeps only rows whose column equals it,
        ' and a row with a NULL column never matches. For example, (5, Nothing, Nothing, Nothing)
        ' keeps only rows with SALESORDERID 5.
        dvc = (From row In MasterData
              Where (c.SalesOrderID Is Nothing OrElse (c.SalesOrderID IsNot Nothing AndAlso (row.Field(Of Integer?)(Fields.SALESORDERID) = c.SalesOrderID))) AndAlso
                    (c.LocationID Is Nothing OrElse (c.LocationID IsNot Nothing AndAlso (row.Field(Of Integer?)(Fields.LOCATIONID) = c.LocationID))) AndAlso
                    (c.ParentStockLocationID Is Nothing OrElse (c.ParentStockLocationID IsNot Nothing AndAlso (row.Field(Of Integer?)(Fields.PARENTSTOCKLOCATIONID) = c.ParentStockLocationID))) AndAlso
                    (c.StockLocationStatusID Is Nothing OrElse (c.StockLocationStatusID IsNot Nothing AndAlso (row.Field(Of Integer?)(Fields.STOCKLOCATIONSTATUSID) = c.StockLocationStatusID)))
              Select row).ToList()
      Catch ex As Exception
        Throw New System.Exception("Linq filtering exception for StockLocation_DeliveryPalletList", ex)
      End Try

      ' The query has already run inside the Try above, so a missing column or wrong type in
      ' Field failed there, not here at Count.
      If dvc IsNot Nothing AndAlso dvc.Count > 0 Then
        ' CopyToDataTable throws on an empty sequence, which is why the Count check comes first.
        c.MasterData = dvc.CopyToDataTable
      Else
        c.MasterData = Me.MasterData.Clone 'return an empty table with the same schema as the source table if dowhere returns no rows
      End If
    Else
      ' This is a copy, so changes to the returned table never reach the cached MasterData.
      c.MasterData = Me.MasterData.Copy
    End If

    Return c
  End Function

End Class
End Namespace
