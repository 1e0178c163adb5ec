' Fetches asset search results from usp_GetAsset_Search and keeps them in a per-instance in-memory
' cache. Get first drops expired entries and then looks for a cached entry whose search text and
' asset id can answer the request. Only when none is found does it query the database, cap the
' rows at the configured maximum and add the new entry to the cache. On success the caller
' receives a new item from ApplyLinq, filtered to the requested AssetID. CacheItem holds the two
' parameters, builds the SQL parameter list from them and does that filtering, and Fields names
' the result columns.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants

Namespace Silos.Asset_Search

  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Asset_Search"

    ''' <summary>
    ''' True only when exactly one cached entry has this id, so zero matches and duplicate matches
    ''' both give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    Public Overridable Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal AssetID As Integer? = Nothing) As CacheItem
      Dim result As CacheItem = New CacheItem(DBSearchText, AssetID)
      result.ProcName = "usp_GetAsset_Search"
      result.RootName = "Asset_Search"
      result.RootDisplayName = "Asset_Search"
      Dim msg As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try
        'purge any expired cache entries
        For i As Integer = 1 To Me.CacheItemList.Count
          Dim takenItem As CacheItem = Nothing
          If Me.CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(takenItem)
        Next
        ' Entries that expire last are tried first, so the most recently cached match wins.
        For Each cachedItem As CacheItem In (From item As CacheItem In Me.CacheItemList Order By item.ExpiryDateTime Descending)
          ' A truncated entry holds only its first MaxRows rows, so it can answer only the same
          ' search text and AssetID. A complete entry with no AssetID holds every row for its
          ' search text, and ApplyLinq can narrow it to any AssetID.
          If cachedItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(cachedItem.AssetID, AssetID) Then
              result = cachedItem
              Exit For
            End If
          Else
            If cachedItem.DBSearchText = DBSearchText Then
              If Not cachedItem.AssetID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.AssetID, AssetID) Then
                result = cachedItem
                Exit For
              End If
            End If
          End If
        Next
        ' MasterData still being Nothing means that no cached entry matched, so the database is
        ' queried.
        If result.MasterData Is Nothing Then
          ' The ticks of the current time serve as the new entry's id.
          result.CacheItemID = Date.Now.Ticks
          result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_Search)
          result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_Search)
          result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_Search)
          Dim DAC As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startTime As Long = Date.Now.Ticks
          result.Parameters = result.SQLParameters
          Try
            ' The hourglass is shown only when the database is queried, but the outer Finally
            ' hides it on every call.
            APSV.ShowDALHourGlass?.Invoke()
            If Not DAC.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(DAC.ConnectionError)
            cmd = New SqlCommand With {
                                .Connection = DAC.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = result.QueryTimeout,
                                .CommandText = result.ProcName
            }
            cmd.Parameters.AddRange(result.SQLParameters.ToArray())
            adapter.SelectCommand = cmd
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            Dim rowCount = dt.Rows.Count
            ' For example, with MaxRows 500 and 620 returned rows, rows 1 to 500 are kept and
            ' IsMaxRows is set. If MaxRows has no value, the comparison gives Nothing, which If
            ' treats as False, so no rows are cut.
            If rowCount > result.MaxRows Then
              result.IsMaxRows = True
              dt = dt.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable()
            End If
            result.MasterData = dt
            ' The entry is cached only once Fill has succeeded; an exception from the query skips
            ' this line.
            Me.CacheItemList.Add(result)
            result.Finalise(msg, startTime)
          Catch ex As SqlException
            result.Finalise(msg, startTime, , , ex)
          Catch ex As Exception
            result.Finalise(msg, startTime, , ex)
          Finally
            If DAC IsNot Nothing Then DAC.CloseConn()
            DAC.Dispose()
            adapter.Dispose()
          End Try
          ' A failed query is returned as it is, without the max-rows handler or ApplyLinq
          ' filtering.
          If Not result.Success Then
            Return result
          End If
        End If
        If result.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(result)
        End If
        ' Filtering to the requested AssetID works on a new item, whether the entry came from the
        ' cache or from the database.
        Return result.ApplyLinq(AssetID)
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  Public Class CacheExpiry
  End Class

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DBSearchText As String
    Public Property AssetID As Integer?

    ''' <summary>
    ''' A new list is built on each read from the current DBSearchText and AssetID, so it always
    ''' reflects the present property values.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
                                               ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID)}
      End Get
    End Property

    ''' <summary>
    ''' Holds the same two parameters as SQLParameters, in a new list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim result As New List(Of SqlParameter)
        result.AddRange(Me.SQLParameters)
        Return result
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal DBSearchText As String, ByVal AssetID As Integer?)
      Me.DBSearchText = DBSearchText
      Me.AssetID = AssetID
    End Sub

    ''' <summary>
    ''' Builds a new CacheItem with this entry's cache metadata but the caller's AssetID, then fills
    ''' its MasterData from this entry's rows. With AssetID Nothing every row passes; otherwise only
    ''' rows whose ASSETID column equals it pass. For example, a cached 40-row search asked for
    ''' AssetID 7 returns only the rows with ASSETID 7.
    ''' </summary>
    Public Function ApplyLinq(ByVal AssetID As Integer?) As CacheItem
      Dim result As New CacheItem(Me.DBSearchText, Me.AssetID) With {.AssetID = AssetID}
      result.CacheItemID = Me.CacheItemID
      result.CacheExpiryMins = Me.CacheExpiryMins
      result.ExpiryDateTime = Me.ExpiryDateTime
      result.ProcName = Me.ProcName
      result.RootName = Me.RootName
      result.RootDisplayName = Me.RootDisplayName
      result.IsMaxRows = Me.IsMaxRows

      'perform any parameter filtering
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim dv As IEnumerable(Of DataRow)
        Try
          dv = (From row As DataRow In Me.MasterData
                Where If(result.AssetID Is Nothing, True, If(result.AssetID Is Nothing, False, row.Field(Of Integer?)(Fields.ASSETID) = result.AssetID))
                Select row)
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Asset_Search", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so when nothing matches the result is Clone
        ' instead: an empty table with the same columns.
        If dv IsNot Nothing AndAlso dv.Count > 0 Then
          result.MasterData = dv.CopyToDataTable
        Else
          result.MasterData = Me.MasterData.Clone
        End If
      Else
        result.MasterData = Me.MasterData.Copy
      End If
      Return result
    End Function

  End Class

  ''' <summary>
  ''' Column names in the usp_GetAsset_Search result; ASSETID is the column that ApplyLinq filters
  ''' on.
  ''' </summary>
  Public Module Fields
    Public ASSETID As String = "ASSETID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public ASSETFULLNAME As String = "ASSETFULLNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public ISINSTOCK As String = "ISINSTOCK"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SIMIMEINO As String = "SIMIMEINO"
    Public SIMRECOVEREDYNANSWERID As String = "SIMRECOVEREDYNANSWERID"
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public ISSIMRECOVERYATDESTRUCTION As String = "ISSIMRECOVERYATDESTRUCTION"
  End Module

End Namespace
