' Fetches stock-cage movement rows for a handling-unit stock location, optionally narrowed to one
' item stock location, and caches them per API instance. Get sweeps out expired entries, then
' looks for a cached item whose keys cover the request. An untruncated entry fetched for all item
' locations can serve any single one, while a truncated entry is reused only for identical keys.
' On a miss it runs the stored procedure with both keys, trims the table to the configured row
' limit and caches it. A successful call returns ApplyLinq's output, a separate copy filtered by
' ItemStockLocationID, so callers never hold the cached table.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports Microsoft.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers


Namespace Silos.StockLocationMovement_HandlingUnitStockCageList
''' <summary>
''' DAL API for the CacheItem Class
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
    End Get
  End Property
  Friend Property CacheName As String = "StockLocationMovement_HandlingUnitStockCageList"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Function to Get an object of the StockLocationMovement_HandlingUnitStockCageList of CacheItem type from database or cache
  ''' </summary>
  ''' 
  ''' <param name="HandlingUnitStockLocationID">Internal key for the item</param>
  ''' <param name="ItemStockLocationID">Internal key for the item</param>
  Public Function [Get](Optional ByVal HandlingUnitStockLocationID As Integer? = Nothing, Optional ByVal ItemStockLocationID As Integer? = Nothing) As CacheItem

    ' Starts out holding the requested keys; it is kept only on a cache miss, when those keys go
    ' to the procedure unchanged and become the new entry's keys.
    Dim result As New CacheItem(HandlingUnitStockLocationID, ItemStockLocationID)
    result.ProcName = "usp_GetStockLocationMovement_HandlingUnitStockCageList"
    result.RootName = "StockLocationMovement_HandlingUnitStockCageList"
    result.RootDisplayName = "StockLocationMovement_HandlingUnitStockCageList"

    Dim err As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now

    Try

      ' Flush any expired cache items
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        ' Count is read once at loop start, so each entry is taken once and only unexpired ones
        ' are re-queued.
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
      Next

      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
        ' A truncated entry may lack rows for a narrower filter, so it is reused only when both
        ' keys match exactly.
        If item.IsMaxRows Then
          If item.HandlingUnitStockLocationID.ExactMatch(HandlingUnitStockLocationID) AndAlso item.ItemStockLocationID.ExactMatch(ItemStockLocationID) Then
            result = item
            Exit For
          End If
        Else
          ' An untruncated entry fetched with no item location holds every item location for its
          ' handling unit, so it can serve any requested ItemStockLocationID. Example: a cached
          ' (7, Nothing) serves a request for (7, 12), and ApplyLinq keeps only the rows for 12;
          ' if that entry were truncated, the request would go to the database instead.
          If item.HandlingUnitStockLocationID.ExactMatch(HandlingUnitStockLocationID) AndAlso (item.ItemStockLocationID Is Nothing OrElse item.ItemStockLocationID.ExactMatch(ItemStockLocationID)) Then
            result = item
            Exit For
          End If
        End If
      Next

      If result.MasterData Is Nothing Then

        result.CacheItemID = DateTime.Now.Ticks

        result.QueryTimeout() = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocationMovement_HandlingUnitStockCageList)
        result.CacheExpiryMins() = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocationMovement_HandlingUnitStockCageList)
        result.MaxRows() = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocationMovement_HandlingUnitStockCageList)

        Dim DBConnHelper As New Connection
        Dim Command As SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Table As New DataTable
        Dim SQLExecuteTime As Long = DateTime.Now.Ticks

        ' Set the search criteria as SQL Parameters

        result.Parameters = result.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()

          If Not DBConnHelper.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(DBConnHelper.ConnectionError)
          End If

          Command = New SqlClient.SqlCommand With {.Connection = DBConnHelper.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
          Command.Parameters.AddRange(result.SQLParameters.ToArray)

          Adapter.SelectCommand = Command
          Table.BeginLoadData()
          Adapter.Fill(Table)
          Table.EndLoadData()

          Dim rowcount As Integer = Table.Rows.Count
          If result.MaxRows IsNot Nothing AndAlso rowcount > CInt(result.MaxRows) Then
            result.IsMaxRows = True
            Dim keptRows As List(Of DataRow) = Table.AsEnumerable().Take(CInt(result.MaxRows)).ToList()
            ' With MaxRows 0, Take yields no rows, and CopyToDataTable cannot build a table from
            ' an empty list, so Clone keeps the columns with no rows.
            Table = If(keptRows.Count > 0, keptRows.CopyToDataTable(), Table.Clone())
          End If

          result.MasterData = Table

          CacheItemList.Add(result)

          result.Finalise(err, SQLExecuteTime, Nothing, Nothing, Nothing, False)

        Catch sex As SqlClient.SqlException

          result.Finalise(err, SQLExecuteTime, Nothing, Nothing, sex, False)

        Catch ex As Exception

          result.Finalise(err, SQLExecuteTime, Nothing, ex, Nothing, False)

        Finally
          If DBConnHelper IsNot Nothing Then
            DBConnHelper.CloseConn()
          End If
          DBConnHelper.Dispose()
          Adapter.Dispose()
        End Try

        If Not result.Success Then
          Return result
        End If

      End If

      ' This is checked on cache hits too, so reusing a truncated entry raises the handler again.
      If result.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(result)
      End If

      ' Filtering runs on fresh and cached results alike and yields a new CacheItem, so the cached
      ' entry and its table stay untouched; a failed fetch returned earlier without this step.
      Return result.ApplyLinq(ItemStockLocationID)

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class

Public Class CacheExpiry : End Class

''' <summary>
''' DAL Cache Item definition
''' </summary>
''' 
Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem
  ''' <summary>
  ''' These are the search keys; Nothing means no filter on that key, and the cache lookup compares
  ''' entries by these two values.
  ''' </summary>
  Public Property HandlingUnitStockLocationID As Integer?
  Public Property ItemStockLocationID As Integer?

  ''' <summary>
  ''' Create a List of SqlParmeter objects to hold the search criteria for the Procedure
  ''' </summary>
  Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)

    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)

      ' Both keys are always added, so the procedure receives two parameters whatever the caller
      ' supplied.
      parameters.Add(ParameterHelper.CreateParameter("HandlingUnitStockLocationID", SqlDbType.Int, ParameterDirection.Input, HandlingUnitStockLocationID))
      parameters.Add(ParameterHelper.CreateParameter("ItemStockLocationID", SqlDbType.Int, ParameterDirection.Input, ItemStockLocationID))
      Return parameters
    End Get

  End Property

  ''' <summary>
  ''' Create a List of SqlParmeter objects to hold the search criteria for Linq
  ''' </summary>
  Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(ByVal HandlingUnitStockLocationID As Integer?, ByVal ItemStockLocationID As Integer?)
    Me.HandlingUnitStockLocationID = HandlingUnitStockLocationID
    Me.ItemStockLocationID = ItemStockLocationID
  End Sub

  ''' <summary>
  ''' Builds a caller-owned copy of this cached item, narrowed to the requested ItemStockLocationID;
  ''' the handling-unit key comes from the cached entry, which the lookup has already matched.
  ''' </summary>
  Public Function ApplyLinq(ByVal ItemStockLocationID As Integer?) As CacheItem
    ' Need to check that we have a match, not just an overlap

    Dim filteredItem As New CacheItem(HandlingUnitStockLocationID, Me.ItemStockLocationID)

    ' The constructor copied the cached entry's item key; replacing it with the requested one
    ' makes the returned item describe the request. Example: a cached (7, Nothing) asked for 12
    ' returns ItemStockLocationID 12.
    filteredItem.ItemStockLocationID = ItemStockLocationID

    ' Id, expiry and the truncation flag carry over, so callers can see which cache entry produced
    ' the rows.
    filteredItem.CacheItemID = CacheItemID
    filteredItem.CacheExpiryMins = CacheExpiryMins
    filteredItem.ExpiryDateTime = ExpiryDateTime
    filteredItem.ProcName = ProcName
    filteredItem.RootName = RootName
    filteredItem.RootDisplayName = RootDisplayName
    filteredItem.IsMaxRows = IsMaxRows

    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim matchingRows As IEnumerable(Of DataRow)

      Try
        ' A Nothing request keeps every row; otherwise only rows whose ITEMSTOCKLOCATIONID column
        ' equals the requested value are kept. ToList forces evaluation here, so column errors
        ' surface inside this Try.
        matchingRows = (From row In MasterData.AsEnumerable()
                Where If(filteredItem.ItemStockLocationID Is Nothing, True, If(filteredItem.ItemStockLocationID Is Nothing, False, row.Field(Of Integer?)(Fields.ITEMSTOCKLOCATIONID) = filteredItem.ItemStockLocationID))
                Select row
                ).ToList()
      Catch ex As Exception
        ' Get has no Catch around this call, so this exception, with the original as
        ' InnerException, reaches the caller after the busy indicator is hidden.
        Throw New Exception("Linq filtering exception for StockLocationMovement_HandlingUnitStockCageList", ex)
      End Try

      ' CopyToDataTable needs at least one row, so when nothing matches a schema-only Clone gives
      ' the caller an empty table with the same columns.
      If matchingRows IsNot Nothing AndAlso matchingRows.Count > 0 Then
        filteredItem.MasterData = matchingRows.CopyToDataTable
      Else
        filteredItem.MasterData = MasterData.Clone
      End If
    Else
      filteredItem.MasterData = MasterData.Copy
    End If

    Return filteredItem

  End Function

End Class

Public Module Fields

  ''' <summary>
  ''' These are the column names of the procedure's result; ApplyLinq reads ITEMSTOCKLOCATIONID
  ''' through this module.
  ''' </summary>
  Public ADDEDTEXT As String = "ADDEDTEXT"
  Public FROMHANDLINGUNITSTOCKLOCATIONNAME As String = "FROMHANDLINGUNITSTOCKLOCATIONNAME"
  Public FROMLOCATIONNAME As String = "FROMLOCATIONNAME"
  Public FROMSTOCKLOCATIONSTOCKLOCATIONNAME As String = "FROMSTOCKLOCATIONSTOCKLOCATIONNAME"
  Public HANDLINGUNITSTOCKLOCATIONID As String = "HANDLINGUNITSTOCKLOCATIONID"
  Public ITEMSTOCKLOCATIONID As String = "ITEMSTOCKLOCATIONID"
  Public ITEMSTOCKLOCATIONNAME As String = "ITEMSTOCKLOCATIONNAME"
  Public MOVEMENTID As String = "MOVEMENTID"
  Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
  Public TOHANDLINGUNITSTOCKLOCATIONNAME As String = "TOHANDLINGUNITSTOCKLOCATIONNAME"
  Public TOLOCATIONNAME As String = "TOLOCATIONNAME"
  Public TOSTOCKLOCATIONSTOCKLOCATIONNAME As String = "TOSTOCKLOCATIONSTOCKLOCATIONNAME"

End Module

End Namespace
