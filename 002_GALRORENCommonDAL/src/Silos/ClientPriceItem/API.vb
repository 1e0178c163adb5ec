' Reads, saves and deletes client price item rows through stored procedures, with an in-memory
' cache in front of the read path. Get first drops expired entries, then looks for a cached result
' whose parameters cover the request. On a miss it runs the read procedure, caps the rows at the
' configured maximum and caches the table, and it ends by narrowing the rows to the request
' through ApplyLinq. Save and Delete open a fresh connection on each call and clear related caches
' through CacheExpiry whether or not the procedure succeeded. Get, Save and Delete each stamp
' APSV.LastActivityDateTime and end by invoking the hide-hourglass callback.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.ClientPriceItem
    Public Class API
        ''' <summary>
        ''' Passed to OpenConn on every database call; set once in the constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Holds fetched results for Get; entries are removed when they expire or when CacheExpiry
        ''' clears the whole list.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientPriceItem"

#Region "Our node is the root node"
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function [Get](Optional ClientPriceID As Integer? = Nothing,
                             Optional ClientPriceItemID As Integer? = Nothing,
                             Optional AssetModelID As Integer? = Nothing,
                             Optional HazardGroupID As Integer? = Nothing,
                             Optional SmartMeterGroupID As Integer? = Nothing) As CacheItem

            ' Starts as a fresh item built from the request; it is replaced by a cached item on a
            ' hit, otherwise it is filled from the database and becomes the new cache entry.
            Dim selectedItem As CacheItem = New CacheItem(ClientPriceID, ClientPriceItemID, AssetModelID, HazardGroupID, SmartMeterGroupID)
            selectedItem.ProcName = "usp_GetClientPriceItem"
            selectedItem.RootName = "ClientPriceItem"
            selectedItem.RootDisplayName = "ClientPriceItem"

            Dim FindCaller As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try

                'Do some cache expiry
                For i As Integer = 1 To CacheItemList.Count
                    ' The default BlockingCollection is backed by a FIFO queue, so taking and
                    ' re-adding Count times cycles each entry once; an entry whose ExpiryDateTime
                    ' has passed is simply not put back.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                'Try to find a result in cache
                For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                    ' Entries are scanned latest-expiring first, so the freshest match wins; a
                    ' truncated table lacks rows, so reusing it for any other filter would return
                    ' incomplete results, hence the strict match.
                    If item.IsMaxRows Then
                        'If the cached item has already determined its max rows were breached, it is only
                        'considered a hit if the parameter values exactly match the cache item values
                        If GeneralHelpers.ExactMatch(item.ClientPriceID, ClientPriceID) AndAlso
                           GeneralHelpers.ExactMatch(item.ClientPriceItemID, ClientPriceItemID) AndAlso
                           GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso
                           GeneralHelpers.ExactMatch(item.HazardGroupID, HazardGroupID) AndAlso
                           GeneralHelpers.ExactMatch(item.SmartMeterGroupID, SmartMeterGroupID) Then
                            selectedItem = item
                            Exit For
                        End If
                    Else
                        'A hit is determined if the requested parameter values are equal to the cached values,
                        'or the cached values is null, because null was passed as the parameter value
                        If (Not item.ClientPriceID.HasValue OrElse GeneralHelpers.ExactMatch(item.ClientPriceID, ClientPriceID)) AndAlso
                            (Not item.ClientPriceItemID.HasValue OrElse GeneralHelpers.ExactMatch(item.ClientPriceItemID, ClientPriceItemID)) AndAlso
                            (Not item.AssetModelID.HasValue OrElse GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID)) AndAlso
                            (Not item.HazardGroupID.HasValue OrElse GeneralHelpers.ExactMatch(item.HazardGroupID, HazardGroupID)) AndAlso
                            (Not item.SmartMeterGroupID.HasValue OrElse GeneralHelpers.ExactMatch(item.SmartMeterGroupID, SmartMeterGroupID)) Then
                            ' A cached column left null accepts any requested value, while a
                            ' cached column with a value must match the request; for example, an
                            ' entry built with only ClientPriceID 5 serves a request for
                            ' ClientPriceID 5 plus AssetModelID 3, and ApplyLinq later narrows its
                            ' rows.
                            selectedItem = item
                            Exit For
                        End If
                    End If
                Next

                ' Items are added to the cache only after MasterData is set below, so a missing
                ' table means no cached entry was found.
                If selectedItem.MasterData Is Nothing Then

                    'The data was not found in the cache, so get it from the database

                    selectedItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row cap all come from per-procedure settings for
                    ' usp_GetClientPriceItem.
                    selectedItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPriceItem)
                    selectedItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPriceItem)
                    selectedItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPriceItem)

                    Dim conn As New Framework.Connection
                    Dim sqlAdapter As New SqlClient.SqlDataAdapter
                    Dim sqlCmd As SqlClient.SqlCommand
                    Dim dtb As New DataTable
                    Dim logId As Long = DateTime.Now.Ticks

                    ' Set before the connection is opened, so the item carries its parameters even
                    ' when Finalise runs from a catch.
                    selectedItem.Parameters = selectedItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is raised as an exception so it takes the same catch and
                        ' Finalise path as SQL errors.
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        sqlCmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = selectedItem.QueryTimeout, .CommandText = selectedItem.ProcName}
                        sqlCmd.Parameters.AddRange(selectedItem.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = sqlCmd
                        ' BeginLoadData and EndLoadData suspend notifications, index maintenance
                        ' and constraints while Fill loads the rows.
                        dtb.BeginLoadData()
                        sqlAdapter.Fill(dtb)
                        dtb.EndLoadData()
                        ' With MaxRows 1000 and 1500 rows returned, IsMaxRows is set and only the
                        ' first 1000 rows in fill order are kept; exactly 1000 rows is not flagged
                        ' because the test is strictly greater.
                        If dtb.Rows.Count > selectedItem.MaxRows Then
                            selectedItem.IsMaxRows = True
                            dtb = dtb.AsEnumerable.Take(selectedItem.MaxRows).CopyToDataTable
                        End If
                        selectedItem.MasterData = dtb
                        ' Added before Finalise; if Fill or the open throws, this line is skipped
                        ' and the failed item is never cached.
                        CacheItemList.Add(selectedItem)

                        selectedItem.Finalise(FindCaller, logId)

                    Catch sqlEx As SqlClient.SqlException
                        selectedItem.Finalise(FindCaller, logId, , , sqlEx)
                    Catch ex As Exception
                        selectedItem.Finalise(FindCaller, logId, , ex)
                    Finally
                        ' Runs on success and failure alike, releasing the connection and the
                        ' adapter.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sqlAdapter.Dispose()
                    End Try

                    ' A failed item goes back unfiltered, skipping the max-rows handler and
                    ' ApplyLinq.
                    If Not selectedItem.Success Then
                        Return selectedItem
                    End If

                End If

                ' Runs for cache hits as well as fresh fetches, so the handler is told each time a
                ' truncated result is served.
                If selectedItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(selectedItem)
                End If

                ' The cached table can be broader than this request, so ApplyLinq narrows it with
                ' the current parameters before it is returned.
                Return selectedItem.ApplyLinq(ClientPriceID, ClientPriceItemID, AssetModelID, HazardGroupID, SmartMeterGroupID)

            Finally
                ' Runs on every exit path, including the early return for a failed fetch.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function
        ''' <summary>
        ''' Sends the eight values to usp_SaveClientPriceItem and returns a ProcResult whose
        ''' ReturnValue is the ClientPriceItemID the procedure writes back.
        ''' </summary>
        Public Function Save(ClientPrice As Decimal?,
                             ClientPriceID As Integer?,
                             ClientPriceItemID As Integer?,
                             FromDate As Date?,
                             MarkupPercent As Decimal?,
                             ClientID As Integer?,
                             InvoiceLineTypeID As Integer?,
                             AssetTypeID As Integer?) As Framework.ProcResult


            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim FindCaller As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            ' The result holds a reference to the same list, so the parameters added below are
            ' visible on it for Finalise.
            Dim result As new Framework.ProcResult With {
                                     .ProcName = "usp_SaveClientPriceItem",
                                     .RootName = "ClientPriceItem",
                                     .Parameters = parameters,
                                     .ProcType = Constants.Enums.ProcType.SAVE}

            Try

                parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPrice", SqlDbType.Money, ParameterDirection.Input, ClientPrice))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, ClientPriceID))
                ' InputOutput so the procedure can hand the row's ID back through this parameter,
                ' which is read after execution.
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceItemID", SqlDbType.Int, ParameterDirection.InputOutput, ClientPriceItemID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("MarkupPercent", SqlDbType.Decimal, ParameterDirection.Input, MarkupPercent))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection
                Dim sqlCmd As SqlClient.SqlCommand
                Dim logId As Long = DateTime.Now.Ticks

                Try

                    If conn.OpenConn(_appDbCredentials.Server,
                                     _appDbCredentials.Database,
                                     _appDbCredentials.UserName,
                                     _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    sqlCmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientPriceItem), .CommandText = result.ProcName}
                    sqlCmd.Parameters.AddRange(parameters.ToArray)
                    sqlCmd.ExecuteNonQuery()

                    ' A DBNull output is treated as failure and reaches the general catch.
                    If sqlCmd.Parameters("@ClientPriceItemID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ClientPriceItemID")
                    End If

                    result.ReturnValue = sqlCmd.Parameters("@ClientPriceItemID").Value
                    result.Finalise(FindCaller, logId)

                Catch sqlEx As SqlClient.SqlException
                    result.Finalise(FindCaller, logId, , , sqlEx)
                Catch ex As Exception
                    result.Finalise(FindCaller, logId, , ex)
                Finally
                    ' Related caches are cleared whether the save succeeded or failed, before the
                    ' connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function
        ''' <summary>
        ''' Runs usp_DeleteClientPriceItem with only ClientPriceItemID as a parameter and returns a
        ''' ProcResult; nothing is read back.
        ''' </summary>
        Public Function Delete(ClientPriceItemID As Integer?,
                               Optional ClientID As Integer? = Nothing) As Framework.ProcResult


            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim FindCaller As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Dim result As new Framework.ProcResult With {
                                     .ProcName = "usp_DeleteClientPriceItem",
                                     .RootName = "ClientPriceItem",
                                     .Parameters = parameters,
                                     .ProcType = Constants.Enums.ProcType.DELETE}

            Try

                parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceItemID", SqlDbType.Int, ParameterDirection.Input, ClientPriceItemID))

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection
                Dim sqlCmd As SqlClient.SqlCommand
                Dim logId As Long = DateTime.Now.Ticks

                Try

                    If conn.OpenConn(_appDbCredentials.Server,
                                     _appDbCredentials.Database,
                                     _appDbCredentials.UserName,
                                     _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    sqlCmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientPriceItem), .CommandText = result.ProcName}
                    sqlCmd.Parameters.AddRange(parameters.ToArray)
                    sqlCmd.ExecuteNonQuery()
                    result.Finalise(FindCaller, logId)

                Catch sqlEx As SqlClient.SqlException
                    result.Finalise(FindCaller, logId, , , sqlEx)
                Catch ex As Exception
                    result.Finalise(FindCaller, logId, , ex)
                Finally
                    ' Clears fewer caches than Save does, and also runs on failure.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

        ''' <summary>
        ''' Default indexed property: True only when exactly one cached entry carries the id, so
        ''' zero or duplicate ids give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

    End Class

End Namespace
