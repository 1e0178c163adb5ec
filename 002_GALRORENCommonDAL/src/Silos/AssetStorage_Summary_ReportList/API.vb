Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers


Namespace Silos.AssetStorage_Summary_ReportList
''' <summary>
''' Each instance holds its own CacheItemList, so cached results are shared only between calls on
''' the same API object.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    'We implement the CacheItems so that we can add specific cache behaviour, e.g. We DONT do this for the NONE silo
    'because there is no cache.
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetStorage_Summary_ReportList"

    ''' <summary>
    ''' This is the default property, so api(id) reads as this check. It is True only when exactly
    ''' one item has that ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Returns a filtered copy of a matching cached result and runs the procedure only when nothing
    ''' cached fits. A failed fetch comes back as a CacheItem with Success False.
    ''' </summary>
    Public Function [Get](Optional ByVal FromDate As Date? = Nothing,
                        Optional ByVal ToDate As Date? = Nothing,
                        Optional ByVal AssetModelID As Integer? = Nothing,
                        Optional ByVal AssetTypeID As Integer? = Nothing,
                        Optional ByVal ConsignmentClientID As Integer? = Nothing) As CacheItem
        Dim ci As New CacheItem(FromDate,
                                ToDate,
                                AssetModelID,
                                AssetTypeID,
                                ConsignmentClientID)
        ci.ProcName = "usp_GetAssetStorage_Summary_ReportList"
        ci.RootName = "AssetStorage_Summary_ReportList"
        ci.RootDisplayName = "AssetStorage_Summary_ReportList"

        'We need a string handy to collate exception messages together into one string.
        Dim allErrors As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            'We start off by purging all expired caches, including MaxRows caches.
            Dim keptItems As New List(Of CacheItem)
            Dim takenItem As CacheItem = Nothing
            While CacheItemList.TryTake(takenItem)
                If takenItem.ExpiryDateTime > Date.Now Then keptItems.Add(takenItem)
            End While
            For Each item In keptItems
                CacheItemList.Add(item)
            Next

            'We look for the first in date order, most recent, cache for same parameters. It might be a MaxRows cache.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.FromDate, FromDate) AndAlso
                       GeneralHelpers.ExactMatch(item.ToDate, ToDate) AndAlso
                       GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso
                       GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso
                       GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                        'We have an exact match.
                        ci = item
                        Exit For
                    End If
                Else
                    ' A full item fetched with no model or type holds every row for its dates and
                    ' client, so it can serve any model or type through ApplyLinq. One fetched
                    ' with model 5 serves only model 5.
                    If GeneralHelpers.ExactMatch(item.FromDate, FromDate) AndAlso
                       GeneralHelpers.ExactMatch(item.ToDate, ToDate) AndAlso
                       ((Not item.AssetModelID.HasValue) OrElse GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID)) AndAlso
                       ((Not item.AssetTypeID.HasValue) OrElse GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso
                       GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                        'We have a match. We may be able to use linq.
                        ci = item
                        Exit For
                    End If
                End If
            Next

            ' Nothing here means no cached item matched, so ci is still the new item built above.
            If ci.MasterData Is Nothing Then
                'We yet have to generate the MasterData for this cache or root.
                'We proceed to get the data.
                'If there are multiple roots in the cache, then this procedure will only have been run once
                'to query and store all roots that shared the same parameters in ONE fetch.
                ci.CacheItemID = Date.Now.Ticks
                ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetStorage_Summary_ReportList)
                ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetStorage_Summary_ReportList)
                ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetStorage_Summary_ReportList)
                Dim cn As New Connection
                Dim cmd As SqlCommand = Nothing
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim trackingID As Long = Date.Now.Ticks
                ci.Parameters = ci.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke
                    'Create the SQL connection
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If
                    'Create the SQL Command
                    cmd = New SqlCommand With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = ci.QueryTimeout,
                        .CommandText = ci.ProcName
                        }
                    cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
                    da.SelectCommand = cmd

                    ' BeginLoadData suspends notifications, index upkeep and constraints during
                    ' Fill. EndLoadData turns them back on and throws if the loaded rows break a
                    ' constraint.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    ' Example: with MaxRows 1000 and 1500 rows returned, the first 1000 are kept
                    ' and IsMaxRows is set.
                    If dt.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
                    End If
                    ci.MasterData = dt
                    ' An item is only cached after a successful fill, so a failed fetch is never
                    ' reused.
                    CacheItemList.Add(ci)

                    ci.Finalise(allErrors, trackingID, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ci.Finalise(allErrors, trackingID, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ci.Finalise(allErrors, trackingID, Nothing, ex, Nothing, False)
                Finally
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    cmd?.Dispose()
                    da.Dispose()
                End Try

                ' A failed fetch is returned as it is, without ApplyLinq.
                If Not ci.Success Then
                    Return ci
                End If

            End If

            ' This also fires when a cached MaxRows item is reused, not only on a fresh fetch.
            If ci.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(ci)
            End If

            ' A copy is returned so that callers never hold the cached table itself.
            Return ci.ApplyLinq(AssetModelID, AssetTypeID)

        Finally
            ' This runs on every exit, including cache hits where no hourglass was shown.
            APSV.HideDALHourGlass?.Invoke
        End Try

    End Function
End Class
End Namespace
