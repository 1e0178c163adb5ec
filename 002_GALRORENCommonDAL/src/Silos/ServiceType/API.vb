' Reads service types through a stored procedure and keeps results in an in-memory, time-limited
' cache. Get first drops expired entries and then looks for a reusable entry, checking the newest
' expiry first. It queries the database only when no entry fits. A fresh result larger than the
' configured row limit is truncated and marked IsMaxRows, stored in the cache, and then returned
' through ApplyLinq with the requested ID.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.ServiceType
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ServiceType"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. Zero matches or duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a cached or freshly loaded CacheItem for the given ID. Nothing is passed through as
    ''' the request ID. On a query failure the unprocessed item is returned with Success set to
    ''' False.
    ''' </summary>
    Public Function [Get](Optional ByVal ServiceTypeID As System.Nullable(Of Integer) = Nothing) As CacheItem
        Dim cacheItemObject As New CacheItem(ServiceTypeID)
        cacheItemObject.ProcName = "usp_GetServiceType"
        cacheItemObject.RootName = "ServiceType"
        cacheItemObject.RootDisplayName = "ServiceType"
        Dim listOfS3Keys As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now
        Try
            ' Each item present at the start is taken once and put back only if it has not
            ' expired. For example, three items with one expired leave two.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next
            For Each item In CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)
                ' A truncated result is reused only for the exact same request, because it may
                ' lack rows another request needs.
                If item.IsMaxRows Then ' get a larger cache instead.
                    If Not GeneralHelpers.ExactMatch(item.ServiceTypeID, ServiceTypeID) Then Continue For
                    cacheItemObject = item
                    Exit For
                End If
                ' An entry loaded with no ID can serve any request; otherwise only an exact ID
                ' match is reused.
                If item.ServiceTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ServiceTypeID, ServiceTypeID) Then
                    cacheItemObject = item
                    Exit For
                End If
            Next
            ' MasterData is still Nothing only when no cached entry was chosen, so this branch
            ' queries the database.
            If cacheItemObject.MasterData Is Nothing Then
                ' The current tick count gives the new entry its cache ID.
                cacheItemObject.CacheItemID = DateTime.Now.Ticks
                cacheItemObject.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceType)
                cacheItemObject.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceType)
                cacheItemObject.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceType)
                Dim conn As New Connection
                Dim command As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTime As Long = DateTime.Now.Ticks
                cacheItemObject.Parameters = cacheItemObject.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
                    command = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemObject.QueryTimeout, .CommandText = cacheItemObject.ProcName}
                    command.Parameters.AddRange(cacheItemObject.SQLParameters.ToArray)
                    da.SelectCommand = command
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept
                    ' and IsMaxRows is set.
                    If dt.Rows.Count > cacheItemObject.MaxRows Then
                        cacheItemObject.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheItemObject.MaxRows).CopyToDataTable
                    End If
                    cacheItemObject.MasterData = dt
                    ' The entry is cached before Finalise runs, so a later call can reuse it.
                    CacheItemList.Add(cacheItemObject)
                    cacheItemObject.Finalise(listOfS3Keys, startTime, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    cacheItemObject.Finalise(listOfS3Keys, startTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheItemObject.Finalise(listOfS3Keys, startTime, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' On failure, the item returns here without ApplyLinq or the max-rows callback.
                If cacheItemObject.Success = False Then Return cacheItemObject
            End If
            ' The max-rows callback fires for truncated entries whether they were cached or just
            ' loaded.
            If cacheItemObject.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItemObject)
            Return cacheItemObject.ApplyLinq(ServiceTypeID)
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
