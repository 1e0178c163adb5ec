' Defines the cache entry for the stocktake movement list: the two filter keys, the
' stored-procedure parameters built from them, and ApplyLinq, which produces a filtered copy.
' API.Get caches entries under the keys they were loaded with and returns the output of ApplyLinq
' on whichever entry it chose, so the cached DataTable stays with the cache.
Option Strict On
Option Explicit On
Option Infer On

Imports Microsoft.Data.SqlClient


Namespace Silos.Movement_StocktakeList

''' <summary>
''' Cache expiry
''' </summary>
Public Class CacheExpiry

End Class

''' <summary>
''' Cache item
''' </summary>
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties "

  Public Property StocktakeID As System.Nullable(Of Integer)
  Public Property StocktakeStockLocationID As System.Nullable(Of Integer)

  ''' <summary>
  ''' Gets the parameters for this cache item
  ''' </summary>
  ''' <value>
  ''' Parameters
  ''' </value>
  ''' <returns>
  ''' A list of SQL parameters
  ''' </returns>
  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
    Get
      Dim Params As New List(Of SqlParameter)
      ' Both keys are always sent, including when they are Nothing; how Nothing is encoded is left
      ' to CreateParameter.
      Params.Add(Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, Me.StocktakeID))
      Params.Add(Helpers.ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.StocktakeStockLocationID))
      Return Params
    End Get
  End Property

  ''' <summary>
  ''' Holds the same two parameters as SQLParameters; ApplyLinq filters rows only when this list is
  ''' non-empty.
  ''' </summary>
  Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
    Get
      Dim Params As New List(Of SqlParameter)
      Params.AddRange(Me.SQLParameters)
      Return Params
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Creates a new instance of the CacheItem class
  ''' </summary>
  Public Sub New()

  End Sub

  Public Sub New(
     ByVal StocktakeID As System.Nullable(Of Integer),
   ByVal StocktakeStockLocationID As System.Nullable(Of Integer)
  )
    Me.StocktakeID = StocktakeID
    Me.StocktakeStockLocationID = StocktakeStockLocationID
  End Sub

  ''' <summary>
  ''' Returns a cache item based on the calling instance, using ADO.NET DataRow/Linq filtering
  ''' </summary>
  ''' <param name="StocktakeStockLocationID">Stocktake Stock Location ID</param>
  ''' <returns>A cache item</returns>
  Public Function ApplyLinq(
    ByVal StocktakeStockLocationID As System.Nullable(Of Integer)
  ) As CacheItem
    ' Starts from this entry's keys, then replaces the location with the requested one so the
    ' result reports what it was filtered to.
    Dim CacheItem As New CacheItem(Me.StocktakeID, Me.StocktakeStockLocationID)
    CacheItem.StocktakeStockLocationID = StocktakeStockLocationID
    ' Copies the identity, expiry and truncation metadata so the result describes the same cache
    ' entry as its source.
    CacheItem.CacheItemID = Me.CacheItemID
    CacheItem.CacheExpiryMins = Me.CacheExpiryMins
    CacheItem.ExpiryDateTime = Me.ExpiryDateTime
    CacheItem.ProcName = Me.ProcName
    CacheItem.RootName = Me.RootName
    CacheItem.RootDisplayName = Me.RootDisplayName
    CacheItem.IsMaxRows = Me.IsMaxRows
    If Me.LinqParameters Is Nothing = False AndAlso Me.LinqParameters.Count > 0 Then
      Dim rows As IEnumerable(Of DataRow)
      Try
        ' A requested location of Nothing lets every row through; otherwise only rows whose
        ' location column equals it are kept. For example, a request for 12 over rows with
        ' locations 12, 12 and 7 keeps two rows.
        rows = (From row As DataRow In Me.MasterData
               Where If(CacheItem.StocktakeStockLocationID Is Nothing = False,
                        If(CacheItem.StocktakeStockLocationID Is Nothing = True,
                           False,
                           row.Field(Of System.Nullable(Of Integer))(Fields.STOCKTAKESTOCKLOCATIONID) = CacheItem.StocktakeStockLocationID),
                        True)
               Select row).ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for Movement_StocktakeList", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so when nothing matches, the result is a
      ' clone with the source columns and no rows.
      If rows Is Nothing = False AndAlso rows.Count > 0 Then
        CacheItem.MasterData = rows.CopyToDataTable
      Else
        CacheItem.MasterData = Me.MasterData.Clone
      End If
    Else
      ' Copy brings the rows as well as the schema, so this result gets its own table instead of
      ' the cached one.
      CacheItem.MasterData = Me.MasterData.Copy
    End If
    Return CacheItem
  End Function

End Class

End Namespace
