Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DBSchedule
  ''' <summary>
  ''' Caches usp_System_GetDBSchedule results per ScheduleID and SchedulerID pair. A set fetched
  ''' with broader filters can serve narrower requests.
  ''' </summary>
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Returns whether a cached set of records for the parameter-less Get() overload or for the
    ''' supplied parameter exists.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property
    ' The CacheItemList stores a list of cached sets of records keyed by their CacheItemID.
    ' If the Get() is parameter-less there will be just one such set but if parameters
    ' are supplied, Get() can be called multiple times with different parameter values which will
    ' result in different CacheItems being added to the list. Once a query for a particular 
    ' parameter value is run it's CacheItem will exist in memory so the query is not run again.
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBSchedule"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Leaving either ID as Nothing means no filter on that column.
    ''' </summary>
    Public Function [Get](Optional ScheduleID As Integer? = Nothing, Optional SchedulerID As Integer? = Nothing) As CacheItem
      ' Holds the requested IDs. It becomes the new cache entry only if no cached set matches.
      Dim currentItem As New CacheItem(ScheduleID, SchedulerID)
      currentItem.ProcName = "usp_System_GetDBSchedule"
      currentItem.RootName = "DBSchedule"
      currentItem.RootDisplayName = "DBSchedule"

      Dim DataAccessLayerErrorMessage As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try
        ' Tidy up expired items which may exist in the CacheItemList
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
        Next

        ' Look for a cache item with the matching parameters 
        Dim orderedCacheItemList = (From item In CacheItemList Order By item.ExpiryDateTime Descending)
        For Each aCacheItem In orderedCacheItemList
          ' If the pair of parameters match then this is the one we want!
          ' This will run even in parameter-less overload because in that case
          ' the parameters are null.
          If aCacheItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(aCacheItem.ScheduleID, ScheduleID) AndAlso GeneralHelpers.ExactMatch(aCacheItem.SchedulerID, SchedulerID) Then
              currentItem = aCacheItem
              Exit For
            End If
          Else
            ' A parameter that is null on the cached item matches any requested value
            If (Not aCacheItem.ScheduleID.HasValue OrElse GeneralHelpers.ExactMatch(aCacheItem.ScheduleID, ScheduleID)) AndAlso
               (Not aCacheItem.SchedulerID.HasValue OrElse GeneralHelpers.ExactMatch(aCacheItem.SchedulerID, SchedulerID)) Then
              ' Example: a full set cached for (Nothing, 7) serves Get(3, 7), and ApplyLinq below
              ' narrows it to ScheduleID 3.
              currentItem = aCacheItem
              Exit For
            End If
          End If
        Next

        ' Only the fresh item from the constructor lacks MasterData, so the procedure runs only on
        ' a miss.
        Select Case currentItem.MasterData Is Nothing
          Case True
            ' Create a new cache Item tied to the supplied parameter
            currentItem.CacheItemID = Date.Now.Ticks
            ' The same identifier is used for the timeout, the expiry and the row cap.
            currentItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBSchedule)
            currentItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBSchedule)
            currentItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBSchedule)

            ' Execute stored procedure with the supplied parameters
            Dim conn As New Connection
            Dim sqlDA As New SqlDataAdapter
            Dim dt As New DataTable
            Dim startTicks As Long = Date.Now.Ticks

            currentItem.Parameters = currentItem.SQLParameters
            Try
              APSV.ShowDALHourGlass?.Invoke()
              If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                Throw New Exception(conn.ConnectionError)
              End If

              Dim sqlCom As New SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = currentItem.QueryTimeout,
                .CommandText = currentItem.ProcName
              }

              ' SQLParameters builds new SqlParameter objects on each read, and a SqlParameter can
              ' belong to only one command's collection.
              sqlCom.Parameters.AddRange(currentItem.SQLParameters.ToArray)
              sqlDA.SelectCommand = sqlCom

              dt.BeginLoadData()
              sqlDA.Fill(dt)
              dt.EndLoadData()

              ' If a max row has been configured and we've retrieved more rows than the configured
              ' value then take appropriate action
              Dim recCount As Integer = dt.Rows.Count
              If recCount > currentItem.MaxRows Then
                currentItem.IsMaxRows = True
                dt = (From row In dt Take currentItem.MaxRows).CopyToDataTable()
              End If

              currentItem.MasterData = dt

              ' Added only after a complete load, so failed queries are never cached.
              CacheItemList.Add(currentItem)

              currentItem.Finalise(DataAccessLayerErrorMessage, startTicks, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlException
              currentItem.Finalise(DataAccessLayerErrorMessage, startTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
              currentItem.Finalise(DataAccessLayerErrorMessage, startTicks, Nothing, ex, Nothing, False)
            Finally
              conn?.CloseConn()
              conn.Dispose()
              sqlDA.Dispose()
            End Try

            If Not currentItem.Success Then
              ' Failures go back unfiltered and skip the max-rows handler.
              Return currentItem
            End If
        End Select

        If currentItem.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(currentItem)
        End If

        ' Returns a filtered copy, so callers never hold the cached item itself. A broader cached
        ' set is narrowed to the requested IDs.
        Return currentItem.ApplyLinq(ScheduleID, SchedulerID)
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function


  End Class
End Namespace
