' Serves asset event data from an in-memory cache and calls the usp_GetAssetEvent stored procedure
' only when no unexpired item is held. Get first drops expired items from CacheItemList, then
' returns the item with the latest ExpiryDateTime if one exists. Otherwise it reads the timeout,
' expiry minutes and row limit for the procedure, fills a DataTable, trims it to the row limit and
' adds the item to the list. Errors are handed to the item's Finalise, and the failed item is
' returned without being cached.
Imports Microsoft.Data

Namespace Silos.AssetEvent
    Public Class API

#Region "Fields"
        ''' <summary>
        ''' Server, database, user name and password used to open the connection on each database
        ''' fetch.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
#End Region

#Region "Properties"
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetEvent"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries the ID; zero matches or
                ' duplicates both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

#Region "Constructors"
        Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' A failed load comes back with Success False and is not added to the cache.
        ''' </summary>
        Public Function [Get]() As CacheItem
            Dim newItem As New CacheItem
            newItem.ProcName = "usp_GetAssetEvent"
            newItem.RootName = "AssetEvent"
            newItem.RootDisplayName = "AssetEvent"
            Dim messages As String = Nothing
            Dim startTime As Long = Nothing
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try

                'REMOVE ALL EXPIRED ITEMS AS PART OF THE READ ACTIVITY
                Dim keptItems As New List(Of CacheItem)
                Dim takenItem As CacheItem = Nothing
                ' Drains the collection and re-adds only items whose expiry is still in the
                ' future, because BlockingCollection offers no way to remove a chosen item.
                While Me.CacheItemList.TryTake(takenItem)
                    If takenItem.ExpiryDateTime > Date.Now Then keptItems.Add(takenItem)
                End While
                For Each item In keptItems
                    Me.CacheItemList.Add(item)
                Next

                'FETCH LATEST ADDED CACHED ITEM
                For Each item In From x In Me.CacheItemList Order By x.ExpiryDateTime Descending
                    newItem = item
                    Exit For
                Next

                'IF NO MASTER DATA REPOPULATE CACHE OTHERWISE USE EXISTING CACHE
                If newItem.MasterData Is Nothing Then
                    ' The current tick count becomes the new item's cache ID.
                    newItem.CacheItemID = Date.Now.Ticks
                    newItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetEvent)
                    newItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetEvent)
                    newItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetEvent)
                    Dim dataLayer As New DAL.Framework.Connection
                    Dim sqlAdapter As New SqlClient.SqlDataAdapter
                    Dim sqlTable As New DataTable
                    startTime = Date.Now.Ticks

                    'REPOPULATE CACHE
                    newItem.Parameters = newItem.SQLParameters
                    Try
                        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke
                        If Not dataLayer.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(dataLayer.ConnectionError)
                        Dim cmd As New SqlClient.SqlCommand With {.Connection = dataLayer.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newItem.QueryTimeout, .CommandText = newItem.ProcName}
                        cmd.Parameters.AddRange(newItem.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = cmd
                        sqlTable.BeginLoadData()
                        sqlAdapter.Fill(sqlTable)
                        sqlTable.EndLoadData()

                        'LIMIT THE NO OF ROWS BASED ON CONFIG
                        If sqlTable.Rows.Count > newItem.MaxRows Then
                            newItem.IsMaxRows = True
                            sqlTable = sqlTable.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable
                        End If

                        ' The item is added to the cache only on this success path and before
                        ' Finalise runs; the catch branches skip the add.
                        newItem.MasterData = sqlTable

                        'ADD CACHE ITEM TO MEMORY
                        CacheItemList.Add(newItem)
                        newItem.Finalise(messages, startTime, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other exceptions are passed to Finalise in different
                        ' argument positions.
                        newItem.Finalise(messages, startTime, Nothing, Nothing, ex, False)

                    Catch ex As Exception
                        newItem.Finalise(messages, startTime, Nothing, ex, Nothing, False)

                    Finally
                        ' Closes the connection and disposes the adapter whether the load
                        ' succeeded or threw.
                        If dataLayer IsNot Nothing Then dataLayer.CloseConn()
                        dataLayer.Dispose()
                        sqlAdapter.Dispose()
                    End Try

                    'PROCESS ERRORS
                    If Not newItem.Success Then Return newItem
                End If

                ' Also runs for cached items, since IsMaxRows stays on the item, so a truncated
                ' result is reported on every read that serves it.
                If newItem.IsMaxRows Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(newItem)
                Return newItem

            Finally
                ' Runs on every exit, including the early return after a failed load and a cache
                ' hit where the show callback was never invoked.
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

    End Class
End Namespace
