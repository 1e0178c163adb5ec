' Returns the stock location type simple list, served from an in-memory cache when a live entry
' exists and from a stored procedure otherwise. Get first removes expired entries from the shared
' blocking list, then picks the entry with the latest expiry. If there is none, it looks up the
' timeout, expiry minutes and row limit for the procedure and fills a DataTable. It trims the
' table to the limit, adds the item to the list for other callers and records the outcome through
' Finalise. Failures are returned inside the item; truncated results trigger the max-rows callback
' whether cached or fresh.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports System.Data
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocationType_SimpleList

    Public Class API

        Private ReadOnly _AppDbCredentials As AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocationType_SimpleList"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; zero or duplicate matches give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _AppDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem

            Dim ErrorMessage As String = Nothing

            Dim _CacheItem As New CacheItem
            _CacheItem.ProcName = "usp_GetStockLocationType_SimpleList"
            _CacheItem.RootName = "StockLocationType_SimpleList"
            _CacheItem.RootDisplayName = "StockLocationType_SimpleList"

            APSV.LastActivityDateTime = Date.Now

            Try

                ' The loop runs as many times as the starting count. Each TryTake removes one
                ' item, which is re-added only if its expiry is still in the future. The default
                ' BlockingCollection is first-in first-out, so each entry is examined once.
                For i As Integer = 1 To CacheItemList.Count
                    Dim _CacheItemDelete As CacheItem = Nothing
                    If CacheItemList.TryTake(_CacheItemDelete) AndAlso _CacheItemDelete.ExpiryDateTime > Date.Now Then CacheItemList.Add(_CacheItemDelete)
                Next

                ' The latest-expiring entry replaces the new item. If the list is empty, the new
                ' item stays, and its MasterData is still Nothing.
                For Each item In CacheItemList.OrderByDescending(Function(x As CacheItem) x.ExpiryDateTime)
                    _CacheItem = item
                    Exit For
                Next

                ' A Nothing MasterData means no cached entry was found. Items are added to the
                ' list only after MasterData is set.
                If _CacheItem.MasterData Is Nothing Then
                    ' Current ticks become the ID that CacheExists looks up.
                    _CacheItem.CacheItemID = Date.Now.Ticks
                    _CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocationType_SimpleList)
                    _CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocationType_SimpleList)
                    _CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocationType_SimpleList)

                    Dim _Connection As New Connection
                    Dim _Command As SqlCommand
                    Dim _SQLDataAdapter As SqlDataAdapter = New SqlDataAdapter
                    Dim _MasterData As DataTable = New DataTable
                    Dim _StartTicks As Long = Date.Now.Ticks
                    _CacheItem.Parameters = _CacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If _Connection.OpenConn(_AppDbCredentials.Server, _AppDbCredentials.Database, _AppDbCredentials.UserName, _AppDbCredentials.Password) = False Then
                            Throw New System.Exception(_Connection.ConnectionError)
                        End If

                        _Command = New SqlCommand With {
                            .Connection = _Connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = _CacheItem.QueryTimeout,
                            .CommandText = _CacheItem.ProcName
                        }

                        ' A second, separate parameter list is built for the command, because a
                        ' parameter cannot sit in two collections at once.
                        _Command.Parameters.AddRange(_CacheItem.SQLParameters.ToArray)
                        _SQLDataAdapter.SelectCommand = _Command

                        ' BeginLoadData suspends notifications, index maintenance and constraint
                        ' checks while the fill runs.
                        _MasterData.BeginLoadData()
                        _SQLDataAdapter.Fill(_MasterData)
                        _MasterData.EndLoadData()

                        Dim _Rowcount = _MasterData.Rows.Count

                        ' MaxRows of Nothing means there is no limit. For example, with MaxRows
                        ' 500 and 620 rows fetched, IsMaxRows becomes True and the first 500 rows
                        ' are kept.
                        If _CacheItem.MaxRows IsNot Nothing AndAlso _Rowcount > _CacheItem.MaxRows Then
                            _CacheItem.IsMaxRows = True
                            _MasterData = (From row In _MasterData Take CInt(_CacheItem.MaxRows)).CopyToDataTable
                        End If

                        _CacheItem.MasterData = _MasterData

                        'Concurrently add CacheItem to CacheItems making it available to other users
                        CacheItemList.Add(_CacheItem)
                        _CacheItem.Finalise(ErrorMessage, _StartTicks, Nothing, Nothing, Nothing, False)

                    Catch e As SqlException
                        _CacheItem.Finalise(ErrorMessage, _StartTicks, Nothing, Nothing, e, False)
                    Catch ex As System.Exception
                        _CacheItem.Finalise(ErrorMessage, _StartTicks, Nothing, ex, Nothing, False)
                    Finally
                        If _Connection IsNot Nothing Then _Connection.CloseConn()
                        _Connection.Dispose()
                        _SQLDataAdapter.Dispose()

                    End Try

                    ' A failed fetch returns here, skipping the max-rows callback. It was never
                    ' added to the cache list.
                    If _CacheItem.Success = False Then
                        Return _CacheItem
                    End If
                End If

                ' This also runs for cached items, so every truncated response triggers the
                ' callback.
                If _CacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(_CacheItem)
                End If

                Return _CacheItem

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
