' Caches usp_GetAsset_Query results keyed by one optional AssetID. Get evicts expired entries and
' returns the latest-expiring cached item whose AssetID matches exactly. On a miss it runs the
' procedure, caps the rows at the configured maximum and adds the new item to the shared
' BlockingCollection. No in-memory filtering follows, so a cache hit returns the cached CacheItem
' instance itself and callers share its table.
Imports System
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.Asset_Query

    Public Class API
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = APPDBCredentials
        End Sub

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Asset_Query"

        ''' <summary>
        ''' True only for exactly one item with this id; no match or duplicates give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim count As Integer = (From item As CacheItem In CacheItemList
                                        Where item.CacheItemID = id).Count
                Return count = 1
            End Get
        End Property

        Public Function [Get](
          Optional AssetID As Integer? = Nothing
      ) As CacheItem

            Dim index As CacheItem = New CacheItem(AssetID)
            index.ProcName = "usp_GetAsset_Query"
            index.RootName = "Asset_Query"
            index.RootDisplayName = "Asset_Query"
            Dim errorString As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                'clean up expired items
                Dim pendingCount As Integer = CacheItemList.Count
                ' One pass over a count taken up front. Each item is removed, and only unexpired
                ' ones are added back at the tail, so re-added items are not revisited. Example:
                ' three items with one expired leave two, in their original order.
                For pendingIndex As Integer = 1 To pendingCount
                    Dim taken As CacheItem = Nothing
                    If Not CacheItemList.TryTake(taken) Then Exit For
                    If taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Both branches accept only an exact AssetID match, so truncated and complete
                ' items are treated alike and the latest-expiring match wins.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)

                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.AssetID, AssetID) Then
                            Continue For
                        End If
                        index = item
                        Exit For
                    End If

                    If GeneralHelpers.ExactMatch(item.AssetID, AssetID) Then
                        index = item
                        Exit For
                    End If
                Next

                ' Cached items get MasterData before they are added, so only the new item built
                ' above reaches this branch.
                If index.MasterData Is Nothing Then

                    index.CacheItemID = Date.Now.Ticks
                    index.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_Query)
                    index.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_Query)
                    index.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_Query)

                    Dim cnn As New DAL.Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim chronId = Date.Now.Ticks
                    ' Parameters are rebuilt on each read, so the stored list and the command's
                    ' parameters are distinct objects.
                    index.Parameters = index.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        If cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            cmd = New SqlClient.SqlCommand With {.Connection = cnn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = index.QueryTimeout, .CommandText = index.ProcName}
                            cmd.Parameters.AddRange(index.SQLParameters.ToArray)
                            da.SelectCommand = cmd

                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()

                            Dim rowCount = dt.Rows.Count

                            ' Example: a cap of 100 with 130 rows keeps the first 100 and sets
                            ' IsMaxRows, which fires HandleDALIsMaxRows on this call and on every
                            ' later hit of this item.
                            If rowCount > index.MaxRows Then
                                index.IsMaxRows = True
                                dt = dt.AsEnumerable().Take(index.MaxRows).CopyToDataTable()
                            End If

                            index.MasterData = dt
                            CacheItemList.Add(index)
                            index.Finalise(errorString, chronId, Nothing, Nothing, Nothing, False)
                        Else
                            ' Routes a failed open through the general catch and Finalise.
                            Throw New Exception(cnn.ConnectionError)
                        End If
                    Catch SqlExcp As SqlClient.SqlException
                        index.Finalise(errorString, chronId, Nothing, Nothing, SqlExcp, False)
                    Catch excp As Exception
                        index.Finalise(errorString, chronId, Nothing, excp, Nothing, False)
                    Finally
                        If Not cnn Is Nothing Then cnn.CloseConn()
                        cnn.Dispose()
                        da.Dispose()
                    End Try

                    If Not index.Success Then
                        Return index
                    End If
                End If

                If index.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(index)
                End If
                ' Returns the cached instance directly, so changes the caller makes to its table
                ' persist in the cache.
                Return index
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry


    End Class

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Sub New()

        End Sub

        Public Sub New(AssetID As Integer?)
            Me.AssetID = AssetID
        End Sub

        Public Property AssetID As Integer?

        ''' <summary>
        ''' Rebuilt on every read as a single AssetID input parameter.
        ''' </summary>
        ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim result As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID)
                }
                Return result
            End Get
        End Property
        ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim result As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

    End Class

End Namespace
