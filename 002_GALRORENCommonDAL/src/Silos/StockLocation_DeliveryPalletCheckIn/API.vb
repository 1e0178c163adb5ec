Imports System.Text

Namespace Silos.StockLocation_DeliveryPalletCheckIn
    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Private _infoMessage As StringBuilder

#Region " Cache Related "

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocation_DeliveryPalletCheckIn"


        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID, so no match and duplicate
                ' IDs both give False.
                Return (From item In CacheItemList
                        Where item.CacheItemID = id
                       ).Count = 1
            End Get
        End Property

#End Region

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional DeliveryPalletStockLocationID As Integer? = Nothing,
                          Optional DeliveryPalletStockLocationName As String = Nothing,
            Optional ByVal WebUID As Integer? = Nothing) As CacheItem
            Dim CacheItem As New CacheItem(DeliveryPalletStockLocationID, DeliveryPalletStockLocationName)
            CacheItem.ProcName = "usp_GetStockLocation_DeliveryPalletCheckIn"
            CacheItem.RootName = "StockLocation_DeliveryPalletCheckIn"
            CacheItem.RootDisplayName = "StockLocation_DeliveryPalletCheckIn"
            Dim ConnectionName As String = Nothing

            ' Activity time is stamped on every call, even one that returns without a database
            ' call.
            Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                ' **********************************************************************************************************
                ' ** The idea of the WebUID is that the Web Server is operating in stateless mode away from the database   **
                ' ** so may not have the most up to date knowledge about the state of the database, and also may not be   **
                ' ** processing data for the actual user thats logged on, so on new Access, Creates and Edits, must do    **
                ' ** a call to the DB to get the bare minimum values to prevent race conditions, so we use the WebUID on  **
                ' ** the non-web servers to return early so that we don't call the DB un-necessarily.  By the time the    **
                ' ** web server then calls to process the update, there should have been a call to the DB directly which  **
                ' ** get the latest values and maintains integrity - also make sure that you make calls to this API with  **
                ' ** WebUID for NEW records (where there is no record yet)    **
                ' **********************************************************************************************************

                If Global.GALROREN.Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    ' On a web server, a call without WebUID returns at once, touching neither the
                    ' database nor the cache.
                    CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return CacheItem
                End If

                If WebUID.HasValue Then
                    Dim CacheItemUser = Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not CacheItemUser.Success Then
                        CacheItem.Finalise(ConnectionName, Nothing, CacheItemUser.ExtendedErrorMessage, Nothing)
                        Return CacheItem
                    End If
                    ' The first user row supplies the composite user name that is passed to
                    ' Finalise as the connection name.
                    ConnectionName = CacheItemUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Flush the cache for any expired items
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Try and locate the item in the cache
                For Each item In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)
                    ' A truncated item may lack rows, so it is reused only when both filters match
                    ' it exactly.
                    If item.IsMaxRows Then
                        If Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DeliveryPalletStockLocationID, DeliveryPalletStockLocationID) AndAlso
                           Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DeliveryPalletStockLocationName, DeliveryPalletStockLocationName) Then
                            CacheItem = item
                            Exit For
                        End If
                    Else
                        ' An untruncated item holds every row for its filters, so a filter it was
                        ' fetched without matches any requested value; ApplyLinq narrows the rows
                        ' afterwards.
                        If (item.DeliveryPalletStockLocationID Is Nothing OrElse
                            Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DeliveryPalletStockLocationID, DeliveryPalletStockLocationID)) AndAlso
                           (item.DeliveryPalletStockLocationName Is Nothing OrElse
                            Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DeliveryPalletStockLocationName, DeliveryPalletStockLocationName)) Then
                            CacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' We need to decide to either to move forward and call the DB if item doesn't exist in cache
                If CacheItem.MasterData Is Nothing Then
                    ' ************************************************************************************************************
                    ' When we add more complexity, its possible that we will no longer find the data in cache if the amount of 
                    ' parameters don't exactly match, we may want to handle that here, but for the moment, returning all for the
                    ' same WebUID will suffice.  The only caveat is that when processing data, sometimes, a processes may possibly
                    ' change data for something not in its Where clause along with what is selected, and this would have a knock on
                    ' effect, thus we must expire all cache for a WebUID when an action is performed.
                    ' ************************************************************************************************************

                    CacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache lifetime and row limit are all looked up under the same key
                    ' the fetch uses.
                    CacheItem.QueryTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetStockLocation_DeliveryPalletCheckIn)
                    CacheItem.CacheExpiryMins = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetStockLocation_DeliveryPalletCheckIn)
                    CacheItem.MaxRows = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetStockLocation_DeliveryPalletCheckIn)

                    Dim conn As New Framework.Connection()
                    Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                    Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim dt As New DataTable

                    Dim StartTicks As Long = Date.Now.Ticks

                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try
                        Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New Microsoft.Data.SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = CacheItem.QueryTimeout,
                            .CommandText = CacheItem.ProcName
                        }
                        cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray())

                        da.SelectCommand = cmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Example: with MaxRows 500 and 620 rows returned, only the first 500 are
                        ' kept and the item is flagged, so later lookups treat it as partial.
                        If dt.Rows.Count > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
                        End If

                        CacheItem.MasterData = dt
                        ' The item is cached only after Fill succeeds, because an exception skips
                        ' this line.
                        CacheItemList.Add(CacheItem)

                        ' ************************************************************************************************************
                        ' Note that ApplyLinq is where the conditional code generator has gathered conditions from the Processes that
                        ' have been defined for this stock
                        ' ************************************************************************************************************

                        CacheItem.Finalise(ConnectionName, StartTicks)
                    Catch ex As Microsoft.Data.SqlClient.SqlException
                        CacheItem.Finalise(ConnectionName, StartTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        CacheItem.Finalise(ConnectionName, StartTicks, Nothing, ex, Nothing)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed fetch returns the item unfiltered, and no max-rows handler runs for
                    ' it.
                    If Not CacheItem.Success Then
                        Return CacheItem
                    End If

                End If

                If CacheItem.IsMaxRows Then
                    Global.GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
                End If

                ' Filtering works on what ApplyLinq returns, while the cached MasterData keeps the
                ' full fetched rows for later calls.
                Return CacheItem.ApplyLinq(DeliveryPalletStockLocationID, DeliveryPalletStockLocationName)

            Finally
                ' The hourglass is hidden on every exit, including the early returns that come
                ' before it was shown.
                Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke
            End Try
        End Function

        Public Function Execute(Optional ByVal Undo As Boolean = False,
                                Optional DeliveryPalletStockLocationID As Integer? = Nothing) As Framework.ProcResult

            Dim DBParams As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim ConnectionName As String = Nothing

            Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                DBParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))
                DBParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DeliveryPalletStockLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryPalletStockLocationID))

                Dim ProcCacheItem As New Framework.ProcResult With {
                    .ProcName = "usp_ProcessStockLocation_DeliveryPalletCheckIn",
                    .RootName = "StockLocation_DeliveryPalletCheckIn",
                    .Parameters = DBParams,
                    .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS
                }

                Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke

                Dim conn As New Framework.Connection()
                Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
                Dim StartTicks As Long = Date.Now.Ticks
                ' A fresh buffer for each run keeps earlier runs' messages out of this result.
                _infoMessage = New StringBuilder()
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessStockLocation_DeliveryPalletCheckIn)
                    cmd.CommandText = ProcCacheItem.ProcName
                    cmd.Parameters.AddRange(DBParams.ToArray())
                    ' The handler is attached before execution so that server messages raised
                    ' while the procedure runs are collected.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    ' Only non-web servers save the web cache expiry entry after a successful run.
                    If Not Global.GALROREN.Common.Helpers.APSV.IsWeb Then
                        Global.GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(17894)
                    End If

                    ProcCacheItem.Finalise(ConnectionName, StartTicks)
                Catch ex As Microsoft.Data.SqlClient.SqlException
                    ProcCacheItem.Finalise(ConnectionName, StartTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    ProcCacheItem.Finalise(ConnectionName, StartTicks, Nothing, ex, Nothing)
                Finally
                    ' Set in Finally so that messages gathered before a failure are still returned
                    ' with the error.
                    ProcCacheItem.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        ' The handler is detached before the connection is closed, so later
                        ' messages on that connection do not reach this buffer.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Related caches are expired even after a failed run, because the procedure
                    ' may have changed data before failing and may touch rows outside its own
                    ' parameters.
                    CacheExpiry.ExpireProcessRelatedCache()

                    conn?.CloseConn()
                    conn.Dispose()
                End Try
                Return ProcCacheItem

            Finally
                Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            ' Each server message goes on its own line, in the order it arrives.
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
