' Serves rows from the usp_GetAsset_StocktakeSimpleSearch stored procedure through a per-instance
' cache of CacheItem objects. Get first drops expired items from CacheItemList, then looks for a
' cached item whose arguments fit the request. Only when none fits does it run the proc, trim the
' rows to the configured limit and add the item to the list. Every successful path ends in
' ApplyLinq, which returns a new CacheItem filtered to the requested AssetID rather than the
' cached instance itself.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Asset_StocktakeSimpleSearch

Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Holds every cached result for this API instance; Get reads, removes and adds items here, so
  ''' all calls on one instance share it.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Asset_StocktakeSimpleSearch"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' Returns True only when exactly one item has the ID, so duplicate IDs also yield False.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional DBSearchText As String = Nothing, Optional AssetID As Integer? = Nothing, Optional StocktakeStockLocationID As Integer? = Nothing) As CacheItem
    Dim DALCacheItem As New CacheItem(DBSearchText, AssetID, StocktakeStockLocationID)
    DALCacheItem.ProcName = "usp_GetAsset_StocktakeSimpleSearch"
    DALCacheItem.RootName = "Asset_StocktakeSimpleSearch"
    DALCacheItem.RootDisplayName = "Asset_StocktakeSimpleSearch"
    Dim infoMessage As String = Nothing
    APSV.LastActivityDateTime = DateTime.Now

    Try
      ' Remove any expired items from cache
      For i As Integer = 1 To CacheItemList.Count
        Dim takenItem As CacheItem = Nothing
        If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then
          CacheItemList.Add(takenItem)
        End If
      Next

      ' Check whether need to retrieve data from DB or not ('via cache' or 'ignore cache')
      For Each item In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
        ' A truncated item may be missing rows, so it is reused only for identical arguments. A
        ' complete item cached without an AssetID also serves any AssetID, because ApplyLinq
        ' filters it afterwards. For example, a complete item for text "abc" with no asset answers
        ' a request for "abc" with AssetID 5.
        If item.IsMaxRows Then
          If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
             GeneralHelpers.ExactMatch(item.AssetID, AssetID) AndAlso
             GeneralHelpers.ExactMatch(item.StocktakeStockLocationID, StocktakeStockLocationID) Then
            DALCacheItem = item
            Exit For
          End If
        Else
          If item.DBSearchText = DBSearchText Then
            If (Not item.AssetID.HasValue OrElse GeneralHelpers.ExactMatch(item.AssetID, AssetID)) Then
              If GeneralHelpers.ExactMatch(item.StocktakeStockLocationID, StocktakeStockLocationID) Then
                DALCacheItem = item
                Exit For
              End If
            End If
          End If
        End If
      Next

      ' No data means no cached item matched, so DALCacheItem is still the new item built above.
      If DALCacheItem.MasterData Is Nothing Then
        ' Retrieve the data from the DB.
        DALCacheItem.CacheItemID = DateTime.Now.Ticks
        ' The timeout, expiry minutes and row limit are all looked up per proc from the data
        ' layer.
        DALCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_StocktakeSimpleSearch)
        DALCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_StocktakeSimpleSearch)
        DALCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_StocktakeSimpleSearch)

        Dim con As New Framework.Connection
        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim lngDBQueryUniqueID As Long = DateTime.Now.Ticks

        ' Records the arguments the proc is about to run with; SQLParameters builds a new list on
        ' each access.
        DALCacheItem.Parameters = DALCacheItem.SQLParameters  ' Store the parameters used when the proc gets executed

        Try
          APSV.ShowDALHourGlass?.Invoke()
          If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(con.ConnectionError)
          cmd = New SqlCommand() With {.Connection = con.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = DALCacheItem.QueryTimeout, .CommandText = DALCacheItem.ProcName}
          cmd.Parameters.AddRange(DALCacheItem.SQLParameters.ToArray)
          da.SelectCommand = cmd
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()
          ' If MaxRows is Nothing, the nullable comparison is not True, so no trimming happens.
          ' With MaxRows 500 and 620 rows returned, the first 500 are kept and IsMaxRows is set.
          If dt.Rows.Count > DALCacheItem.MaxRows Then
            DALCacheItem.IsMaxRows = True
            dt = dt.AsEnumerable.Take(DALCacheItem.MaxRows.Value).CopyToDataTable
          End If
          DALCacheItem.MasterData = dt
          ' The item is cached only after Fill succeeds; a failed query never enters
          ' CacheItemList.
          CacheItemList.Add(DALCacheItem)
          DALCacheItem.Finalise(infoMessage, lngDBQueryUniqueID, Nothing, Nothing, Nothing, False)
        Catch sqlex As SqlException
          DALCacheItem.Finalise(infoMessage, lngDBQueryUniqueID, Nothing, Nothing, sqlex, False)
        Catch ex As Exception
          DALCacheItem.Finalise(infoMessage, lngDBQueryUniqueID, Nothing, ex, Nothing, False)
        Finally
          If con IsNot Nothing Then
            con.CloseConn()
          End If
          con.Dispose()
          da.Dispose()
        End Try
        ' On failure, the item carrying the error details from Finalise is returned unfiltered.
        If Not DALCacheItem.Success Then Return DALCacheItem

      End If

      ' Runs for both cached and freshly loaded truncated results.
      If DALCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(DALCacheItem)
      Return DALCacheItem.ApplyLinq(AssetID)
    Finally
      ' The outer Finally hides the hourglass on every exit, including cache hits where it was
      ' never shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class

''' <summary>
''' Column names used to read fields from MasterData rows.
''' </summary>
Public Module Fields
  Public ASSETID As String = "ASSETID"
  Public ASSETMODELNAME As String = "ASSETMODELNAME"
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public ASSETTYPENAME As String = "ASSETTYPENAME"
  Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
  Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
  Public STOCKTAKEITEMSTATUSNAME As String = "STOCKTAKEITEMSTATUSNAME"
  Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module


Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

  Public Property DBSearchText As String
  Public Property AssetID As Integer?
  Public Property StocktakeStockLocationID As Integer?

  ''' <summary>
  ''' Builds a new list on every access, with one input parameter per search argument.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From
    {
    Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
    Helpers.ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID),
    Helpers.ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID)
  }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim lstParams As New List(Of SqlParameter)
      lstParams.AddRange(SQLParameters)
      Return lstParams
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal DBSearchText As String, ByVal AssetID As Nullable(Of Integer), ByVal StocktakeStockLocationID As Nullable(Of Integer))
    Me.DBSearchText = DBSearchText
    Me.AssetID = AssetID
    Me.StocktakeStockLocationID = StocktakeStockLocationID
  End Sub

  ''' <summary>
  ''' Copies the cache metadata into a new item, replaces its AssetID with the argument, and keeps
  ''' only rows whose ASSETID column equals it. When AssetID is Nothing, all rows are kept.
  ''' </summary>
  Public Function ApplyLinq(AssetID As Integer?) As CacheItem
    Dim dtRows As IEnumerable(Of DataRow)
    Dim newCacheItem As New CacheItem(Me.DBSearchText, Me.AssetID, Me.StocktakeStockLocationID)
    newCacheItem.AssetID = AssetID
    newCacheItem.CacheItemID = CacheItemID
    newCacheItem.CacheExpiryMins = CacheExpiryMins
    newCacheItem.ExpiryDateTime = ExpiryDateTime
    newCacheItem.ProcName = ProcName
    newCacheItem.RootName = RootName
    newCacheItem.RootDisplayName = RootDisplayName
    newCacheItem.IsMaxRows = IsMaxRows

    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

      Try
        dtRows = (From row In MasterData
                  Where (Not newCacheItem.AssetID.HasValue OrElse (newCacheItem.AssetID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETID) = newCacheItem.AssetID))
                  Select row)
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for Asset_StocktakeSimpleSearch", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone supplies an
      ' empty table with the same columns.
      If dtRows IsNot Nothing AndAlso dtRows.Count > 0 Then newCacheItem.MasterData = dtRows.CopyToDataTable() Else newCacheItem.MasterData = MasterData.Clone

    Else
      newCacheItem.MasterData = MasterData.Copy
    End If
    Return newCacheItem
  End Function

End Class

Public Class CacheExpiry
End Class

End Namespace
