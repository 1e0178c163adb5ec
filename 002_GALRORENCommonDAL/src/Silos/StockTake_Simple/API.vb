' Serves the StockTake_Simple result set through an in-memory cache of CacheItem objects that
' belongs to each API instance. Get resolves the caller's user name when a WebUID is given and
' then drops expired entries. It reuses the cached item with the latest expiry whose StocktakeID
' matches exactly. If there is none, it runs usp_GetStockTake_Simple, cuts the table to the
' configured row cap, caches the item and finalises it. Timeout, expiry minutes and row cap come
' from APSV.DataLayer, and the APSV hourglass and max-rows callbacks surround the work.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockTake_Simple

    Public Class API

        ''' <summary>
        ''' Connection details passed to OpenConn on every database fetch; set once by the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' BlockingCollection uses a queue by default, so the purge loop's take-then-add passes
        ''' each item once in order.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "StockTake_Simple"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries the id; a missing id and a
                ' duplicated id both give False.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional StocktakeID As Integer? = Nothing,
                              Optional WebUID As Integer? = Nothing) As CacheItem

            ' Starts as an empty item keyed by the requested StocktakeID; a cache hit replaces it,
            ' or the database fill below completes it.
            Dim ci As New CacheItem(StocktakeID) With {
                .ProcName = "usp_GetStockTake_Simple",
                .RootName = "StockTake_Simple",
                .RootDisplayName = "StockTake_Simple"
            }

            Dim userName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                'In web context? Need WebUID
                If APSV.IsWeb AndAlso WebUID Is Nothing Then
                  ' Web callers must supply a WebUID: without one the item is finalised with the
                  ' last flag set and returned before the cache or database is touched.
                  ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                  Return ci
                End If

                'Get user from WebUid
                If WebUID IsNot Nothing Then

                  Dim returnData As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

                  ' On a failed user lookup the error text goes to Finalise and no data is
                  ' fetched.
                  If returnData.Success = False Then 'user dependent
                    ci.Finalise(userName, Nothing, returnData.ExtendedErrorMessage)
                    Return ci
                  Else
                    ' The user name comes from the first row only and is passed to every later
                    ' Finalise call.
                    userName = returnData.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                  End If

                End If

                'remove expired cacheitems
                For i As Integer = 1 To CacheItemList.Count
                    Dim CacheItem As CacheItem = Nothing
                    ' Each pass takes one item and puts it back only if it has not expired, so
                    ' after Count passes only live items remain; for example three items with one
                    ' expired leave two, and an empty cache skips the loop.
                    If CacheItemList.TryTake(CacheItem) AndAlso CacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(CacheItem)
                Next

                'Get latest non-expired StockTake
                For Each item As CacheItem In From cached In CacheItemList Order By cached.ExpiryDateTime Descending

                    'Is the current item truncated to max rows
                    If item.IsMaxRows Then

                        'Then we need to check its stocktake id value
                        If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) = False Then Continue For

                        'ok it matches so we have found our item
                        ci = item
                        ' Items are scanned newest expiry first, so the first exact StocktakeID
                        ' match wins whether or not its table was truncated.
                        Exit For

                    Else

                        'does the item's stocktake id match the requested id
                        If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) = True Then

                            'hey I got one (and it's not max rows)
                            ci = item
                            Exit For

                        End If

                    End If

                Next

                ' Cached items always get MasterData before they are added, so Nothing here means
                ' no match was found and the database must be queried.
                If ci.MasterData Is Nothing Then

                    ' The load time in ticks becomes the id that CacheExists looks for.
                    ci.CacheItemID = Date.Now.Ticks
                    ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockTake_Simple)
                    ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockTake_Simple)
                    ' All three settings are looked up for this stored procedure and travel with
                    ' the cached item.
                    ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockTake_Simple)

                    'Fetch data from SQL
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable

                    Dim startTime As Long = Date.Now.Ticks
                    ' Parameters records what was sent; the command below reads SQLParameters
                    ' again, which builds a new list.
                    ci.Parameters = ci.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception so the general Catch finalises
                        ' the item with the connection error.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        Else

                            cmd = New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = ci.QueryTimeout,
                                .CommandText = ci.ProcName
                            }
                            cmd.Parameters.AddRange(ci.SQLParameters.ToArray) 'Add Stored Procedure Parameters

                            da.SelectCommand = cmd

                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()
                            'check number of rows And truncate if necessary
                            Dim rowCount = dt.Rows.Count
                            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set
                            ' and the first 500 rows are kept. With MaxRows 0, Take yields nothing
                            ' and CopyToDataTable throws, which the general Catch records.
                            If rowCount > ci.MaxRows Then
                                ci.IsMaxRows = True
                                dt = (From row In dt).Take(ci.MaxRows).CopyToDataTable()
                            End If

                            'Store result in cache (by adding the entire CacheItem)
                            ci.MasterData = dt
                            ' The item is cached before Finalise, so a later Get with the same
                            ' StocktakeID reuses it instead of querying.
                            CacheItemList.Add(ci)
                            ci.Finalise(userName, startTime)

                        End If

                    Catch ex As SqlException

                        ' SQL errors go in the fifth Finalise argument, and any other exception
                        ' goes in the fourth.
                        ci.Finalise(userName, startTime, Nothing, Nothing, ex)

                    Catch ex As Exception

                        ci.Finalise(userName, startTime, Nothing, ex)

                    Finally

                        'close connnection
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        ' Runs after success or failure, so the connection and adapter are
                        ' released after every fetch.
                        conn.Dispose()
                        da.Dispose()

                    End Try

                    ' A failed fetch returns here and skips the max-rows callback.
                    If ci.Success = False Then Return ci

                End If

                If ci.IsMaxRows Then
                    ' Also fires for cache hits, because IsMaxRows stays set on the cached item.
                    APSV.HandleDALIsMaxRows?.Invoke(ci)
                End If

                Return ci

            Finally
                ' Runs on every exit, including the early web and user-lookup returns where the
                ' hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace
