' Serves StocktakeItem rows from the usp_GetStocktakeItem procedure through an in-memory cache,
' and writes or removes items through usp_SaveStocktakeItem and usp_DeleteStocktakeItem. Get first
' drops expired entries from CacheItemList, then looks for a live entry with the same
' StocktakeItemID. Only on a miss does it open a connection, fill a DataTable, cap it at MaxRows
' and store the entry. Save and Delete run their procedure directly, record a web cache expiry
' when not running as web, and then call CacheExpiry, which also empties this class's own
' CacheItemList. Database errors are caught and recorded on the result through Finalise instead of
' being thrown to the caller.
Namespace Silos.StocktakeItem
Public Class API

    ''' <summary>
    ''' Server, database and login used to open every connection in Get, Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared between Get, which reads, prunes and adds entries, and CacheExpiry, which empties the
    ''' list after any save or delete.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeItem"

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached entry carries this CacheItemID, so zero or
            ' duplicate matches both give False.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' A Nothing StocktakeItemID is still a valid key: it is passed to the procedure as is and
    ''' matched against entries created with Nothing.
    ''' </summary>
    Public Function [Get](Optional ByVal StocktakeItemID As Int32? = Nothing) As CacheItem

        ' Starts as an empty entry whose MasterData is Nothing; if no cached entry replaces it,
        ' that Nothing marks the cache miss below.
        Dim stocktakeCacheItem As New CacheItem(StocktakeItemID)
        stocktakeCacheItem.ProcName = "usp_GetStocktakeItem"
        stocktakeCacheItem.RootName = "StocktakeItem"
        stocktakeCacheItem.RootDisplayName = "StocktakeItem"
        Dim errorMessage As String = Nothing

        'set LastActivityDateTime to the current date-time
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            'remove expired items from the cache
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Latest expiry first, so when several entries share the key the freshest one is
            ' returned.
            For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.StocktakeItemID, StocktakeItemID) Then
                        stocktakeCacheItem = item
                        Exit For
                    End If
                Else
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.StocktakeItemID, StocktakeItemID) Then
                        stocktakeCacheItem = item
                        Exit For
                    End If
                End If
            Next
            ' A failed load is never added to the list, so its MasterData stays Nothing and the
            ' next call queries again.
            If stocktakeCacheItem.MasterData Is Nothing Then
                'cache Item not found

                'initialise cacheItem identity
                stocktakeCacheItem.CacheItemID = DateTime.Now.Ticks
                stocktakeCacheItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetStocktakeItem)
                stocktakeCacheItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetStocktakeItem)
                stocktakeCacheItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetStocktakeItem)

                Dim conn As New Framework.Connection()
                Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand
                Dim adpt As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim procStartTime As Int64 = DateTime.Now.Ticks
                ' SQLParameters builds new parameter objects on each read, so this stored copy and
                ' the ones added to the command below are separate instances.
                stocktakeCacheItem.Parameters = stocktakeCacheItem.SQLParameters

                Try
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open is turned into an exception so the general catch records
                    ' conn.ConnectionError through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    sqlCmd = New Microsoft.Data.SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = stocktakeCacheItem.QueryTimeout, .CommandText = stocktakeCacheItem.ProcName}
                    sqlCmd.Parameters.AddRange(stocktakeCacheItem.SQLParameters.ToArray())
                    adpt.SelectCommand = sqlCmd
                    dt.BeginLoadData()
                    adpt.Fill(dt)
                    dt.EndLoadData()

                    'check for MaxRows
                    If dt.Rows.Count > stocktakeCacheItem.MaxRows Then
                        'too many rows returned
                        stocktakeCacheItem.IsMaxRows = True
                        ' For example, with MaxRows 500 and 620 rows returned, only the first 500
                        ' rows are kept and the entry is flagged so callers can warn that the list
                        ' is incomplete.
                        dt = dt.AsEnumerable.Take(stocktakeCacheItem.MaxRows).CopyToDataTable
                    End If

                    stocktakeCacheItem.MasterData = dt

                    'save the valid CacheItem
                    CacheItemList.Add(stocktakeCacheItem)

                    'finalise the cacheItem
                    stocktakeCacheItem.Finalise(errorMessage, procStartTime, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    ' SqlException is caught before the general Exception, which would otherwise
                    ' also match it, and it goes in a separate Finalise argument from other
                    ' exceptions.
                    stocktakeCacheItem.Finalise(errorMessage, procStartTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    stocktakeCacheItem.Finalise(errorMessage, procStartTime, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on success and failure alike, so the connection and adapter are
                    ' released before the result is inspected.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adpt.Dispose()
                End Try

                ' A failed load returns at once, so the max-rows callback below only fires for
                ' entries that hold data.
                If Not stocktakeCacheItem.Success Then
                    Return stocktakeCacheItem
                End If
            End If

            ' Reached both for fresh loads and for cache hits, so the max-rows callback fires
            ' every time a truncated entry is served.
            If stocktakeCacheItem.IsMaxRows Then
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(stocktakeCacheItem)
            End If

            Return stocktakeCacheItem

        Finally
            ' Runs on every path, cache hit included, although ShowDALHourGlass is invoked only
            ' when the database is queried.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Public Function Save(ByVal StockLocationName As String, _
 ByVal StocktakeItemID As Int32?, _
 ByVal StocktakeStockLocationID As Int32?, _
 ByVal ParentHandlingUnitStockLocationName As String _
 ) As Framework.ProcResult

        Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim errorMessage As String = Nothing

        'set LastActivityDateTime to the current date-time
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName))
            ' InputOutput lets the procedure send back the item's key, which is then read from the
            ' command after it runs.
            parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StocktakeItemID", SqlDbType.Int, ParameterDirection.InputOutput, StocktakeItemID))
            parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID))
            parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ParentHandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ParentHandlingUnitStockLocationName))

            Dim procResult As New Framework.ProcResult With {.ProcName = "usp_SaveStocktakeItem", .RootName = "StocktakeItem", .Parameters = parameters, .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.SAVE}

            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection
            Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand
            Dim procStartTime As Int64 = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                sqlCmd = New Microsoft.Data.SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_SaveStocktakeItem), .CommandText = procResult.ProcName}
                sqlCmd.Parameters.AddRange(parameters.ToArray)
                sqlCmd.ExecuteNonQuery()
                ' A procedure that leaves the key as DBNull counts as a failure: the exception is
                ' recorded through Finalise and ReturnValue stays unset.
                If sqlCmd.Parameters("@StocktakeItemID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for StocktakeItemID")
                Else
                    procResult.ReturnValue = DirectCast(sqlCmd.Parameters("@StocktakeItemID").Value, Int32?)
                End If

                If Not GALROREN.Common.Helpers.APSV.IsWeb Then 'Web cache expiration is handled by the webservice so don't update the DBWebCacheExpiry table
                    ' The fixed number passed here is the key this save records in
                    ' DBWebCacheExpiry.
                    GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20777)
                End If

                procResult.Finalise(errorMessage, procStartTime, Nothing, Nothing, Nothing, False)
            Catch ex As Microsoft.Data.SqlClient.SqlException
                procResult.Finalise(errorMessage, procStartTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procResult.Finalise(errorMessage, procStartTime, Nothing, ex, Nothing, False)
            Finally
                ' In Finally, so dependent caches are emptied even when the save failed, including
                ' the list Get reads from.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            ' Returned whether or not the save succeeded; callers tell the outcome from the
            ' result's state set by Finalise.
            Return procResult
        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Public Function Delete(ByVal StocktakeItemID As Int32?) As Framework.ProcResult

        Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim errorMessage As String = Nothing

        'set LastActivityDateTime to the current date-time
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            ' Only the key is sent, as plain input; nothing is read back from the procedure.
            parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StocktakeItemID", SqlDbType.Int, ParameterDirection.Input, StocktakeItemID))

            Dim procResult As New Framework.ProcResult With {.ProcName = "usp_DeleteStocktakeItem", .RootName = "StocktakeItem", .Parameters = parameters, .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.DELETE}

            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection
            Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand
            Dim procStartTime As Int64 = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                sqlCmd = New Microsoft.Data.SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_DeleteStocktakeItem), .CommandText = procResult.ProcName}
                sqlCmd.Parameters.AddRange(parameters.ToArray)
                sqlCmd.ExecuteNonQuery()
                If Not GALROREN.Common.Helpers.APSV.IsWeb Then 'Web cache expiration is handled by the webservice so don't update the DBWebCacheExpiry table
                    ' Delete records its own fixed key, different from the one Save uses.
                    GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20811)
                End If

                procResult.Finalise(errorMessage, procStartTime, Nothing, Nothing, Nothing, False)
            Catch ex As Microsoft.Data.SqlClient.SqlException
                procResult.Finalise(errorMessage, procStartTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procResult.Finalise(errorMessage, procStartTime, Nothing, ex, Nothing, False)
            Finally
                ' As in Save, dependent caches are emptied whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return procResult
        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
