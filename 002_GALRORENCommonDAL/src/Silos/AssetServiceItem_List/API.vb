' Serves AssetServiceItem_List data from a per-instance cache of CacheItem objects, and falls back
' to the usp_GetAssetServiceItem_List stored procedure when no cached entry fits. Get first drops
' expired entries and then looks for a reusable one. Only on a miss does it open a connection,
' fill a DataTable, trim it to the configured row limit and add it to CacheItemList. Successful
' paths end in CacheItem.ApplyLinq, so callers get a filtered copy rather than the cached table.
' The refresh silo's CacheExpiry clears this CacheItemList through APSV.DataLayer, which makes the
' next Get query again.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetServiceItem_List

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds this silo's cached results. Entries leave it through the expiry sweep in Get, or
        ''' through Clear calls such as those in the refresh silo's CacheExpiry.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetServiceItem_List"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached entry carries this id. No entry, or two
                ' entries with the same id, both give False.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' ServiceItemTypeID can be left Nothing to ask for every type. The value both picks a
        ''' cache entry and filters the returned rows in ApplyLinq.
        ''' </summary>
        Public Function [Get](Optional ServiceItemTypeID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing) As CacheItem
            Dim result As CacheItem

            ' A fresh candidate has no MasterData, and that is how the code later tells a cache
            ' miss from a hit.
            Dim candidate As New CacheItem(ServiceItemTypeID, SalesOrderLineID)

            candidate.ProcName = "usp_GetAssetServiceItem_List"
            candidate.RootName = "AssetServiceItem_List"
            candidate.RootDisplayName = "AssetServiceItem_List"

            Dim errorText As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try
                'remove all expired cache entries from the collection
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next
                'harvest an existing cache entry (if any) that matches the required fields
                For Each item In CacheItemList.OrderByDescending(Function(cacheEntry) cacheEntry.ExpiryDateTime)
                    ' A truncated entry is reused only for exactly the same arguments. Rows beyond
                    ' MaxRows were discarded, and a different request could need them.
                    If item.IsMaxRows Then
                        'get the item which matches the fields and has the max rows set
                        If GeneralHelpers.ExactMatch(item.ServiceItemTypeID, ServiceItemTypeID) AndAlso
                         GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then
                            candidate = item
                            Exit For
                        End If
                    Else
                        ' An entry cached with no ServiceItemTypeID holds all types. It can answer
                        ' any type request for the same SalesOrderLineID, because ApplyLinq
                        ' narrows it afterwards.
                        If item.ServiceItemTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ServiceItemTypeID, ServiceItemTypeID) Then
                            'find the first occurrence that contains the requested data
                            If GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then
                                candidate = item
                                Exit For
                            End If
                        End If
                    End If
                Next

                'if no cache candidate was found, make a proper candidate (otherwise use the one from the cache object)
                If candidate.MasterData Is Nothing Then

                    ' The tick count of the current time becomes the entry's id, which CacheExists
                    ' looks up.
                    candidate.CacheItemID = Date.Now.Ticks
                    candidate.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetServiceItem_List)
                    candidate.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetServiceItem_List)
                    candidate.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetServiceItem_List)

                    Dim sqlConn As New Connection
                    Dim sqlCmd As SqlCommand
                    Dim sqlAdapter As New SqlDataAdapter
                    Dim candidateData As New DataTable

                    Dim executionID = Date.Now.Ticks
                    candidate.Parameters = candidate.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(sqlConn.ConnectionError)
                        End If

                        ' Create and prepare an SqlCommand object.
                        sqlCmd = New SqlCommand With {
                            .Connection = sqlConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = candidate.QueryTimeout,
                            .CommandText = candidate.ProcName
                        }

                        sqlCmd.Parameters.AddRange(candidate.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = sqlCmd

                        ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                        ' constraints while Fill loads rows, and restore them once the rows are
                        ' in.
                        candidateData.BeginLoadData()
                        sqlAdapter.Fill(candidateData)
                        candidateData.EndLoadData()

                        Dim rowcount As Integer = candidateData.Rows.Count
                        ' Stays Nothing when no row limit is configured, and the If below treats
                        ' that as False. Example: with MaxRows 500 and 620 rows returned, this is
                        ' True and the table is cut to the first 500 rows.
                        Dim IsMaxRows As Boolean? = If(candidate.MaxRows Is Nothing, Nothing, (rowcount > candidate.MaxRows))

                        'truncate the number of rows in the datatable if the Maxrows property is set
                        If IsMaxRows Then
                            candidate.IsMaxRows = True
                            candidateData = candidateData.AsEnumerable.Take(candidate.MaxRows.Value).CopyToDataTable
                        End If

                        'update the Cache Object with the results of the proc (and the supplied parameters)
                        candidate.MasterData = candidateData

                        ' The entry is added before Finalise, so a later Get can find it as soon
                        ' as Fill has succeeded.
                        CacheItemList.Add(candidate)

                        'finalise the master cache output
                        candidate.Finalise(errorText, executionID, Nothing, Nothing, Nothing, False)

                    Catch sqlex As SqlException
                        candidate.Finalise(errorText, executionID, Nothing, Nothing, sqlex, False)
                    Catch ex As Exception
                        candidate.Finalise(errorText, executionID, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released even when Fill throws.
                        If sqlConn IsNot Nothing Then sqlConn.CloseConn()
                        sqlConn.Dispose()
                        sqlAdapter.Dispose()
                    End Try

                    'immediately jump to the exit point if the query fails
                    If Not candidate.Success Then
                        ' A failed candidate is returned without ApplyLinq, and the outer Finally
                        ' still hides the hourglass.
                        Return candidate
                    End If

                End If

                'add a message to the notification handler
                If candidate.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(candidate)

                ' Both cache hits and fresh results pass through here, so the requested
                ' ServiceItemTypeID narrows an entry that may have been cached for all types.
                result = candidate.ApplyLinq(ServiceItemTypeID)

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try

            Return result

        End Function

    End Class

End Namespace
