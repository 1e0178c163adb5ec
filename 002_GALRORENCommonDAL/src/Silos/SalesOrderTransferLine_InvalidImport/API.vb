' Returns the rows of usp_GetSalesOrderTransferLine_InvalidImport for one SalesOrderID and keeps
' each result in memory, so a repeated call with the same ID reuses it until it expires. Get first
' prunes expired entries and then looks for a cached CacheItem whose SalesOrderID matches. Only on
' a miss does it open a connection, run the procedure with the parameters from
' CacheItem.SQLParameters, cut the rows to MaxRows and add the item to the cache. The cache list
' belongs to each API instance. The returned CacheItem carries the data, the IsMaxRows flag and
' the Success outcome read after Finalise.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderTransferLine_InvalidImport

    Public Class API

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry has this ID, so zero entries, or two items
                ' created in the same tick and sharing an ID, both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Every Get on this instance prunes, searches and adds to this one collection;
        ''' BlockingCollection lets TryTake and Add run from several threads without an outside
        ''' lock.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderTransferLine_InvalidImport"
        ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem

            ' This fresh item becomes the cache entry on a miss and is replaced by the cached item
            ' on a hit.
            Dim item As CacheItem = New CacheItem(SalesOrderID) With {
                .ProcName = "usp_GetSalesOrderTransferLine_InvalidImport",
                .RootName = "SalesOrderTransferLine_InvalidImport",
                .RootDisplayName = "SalesOrderTransferLine_InvalidImport"
            }
            Dim warningMessage As String = Nothing

            ' The activity time is stamped on every call, including calls answered from the cache.
            APSV.LastActivityDateTime = DateTime.Now

            Try

                'REMOVE all expired cache items
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop runs as many times as there were items at the start, taking one
                    ' item per pass and re-adding it only if it is unexpired. With the default
                    ' FIFO queue, re-added items go to the back, so each original item is checked
                    ' once. For example, 3 items with 1 expired give 3 takes and 2 re-adds. A
                    ' failed TryTake makes that pass do nothing.
                    Dim cacheItem As CacheItem = Nothing
                    If CacheItemList.TryTake(cacheItem) AndAlso cacheItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(cacheItem)
                Next

                ' The latest-expiring match is tried first, so the newest of any duplicates wins.
                ' Both branches apply the same test, so a truncated result is reused exactly like
                ' a full one.
                For Each cacheItem As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    If cacheItem.IsMaxRows = True Then
                        If GeneralHelpers.ExactMatch(cacheItem.SalesOrderID, SalesOrderID) Then
                            item = cacheItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cacheItem.SalesOrderID, SalesOrderID) Then
                            item = cacheItem
                            Exit For
                        End If
                    End If
                Next

                If item.MasterData Is Nothing Then

                    ' The tick count gives the new entry the ID that CacheExists looks up.
                    item.CacheItemID = DateTime.Now.Ticks
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderTransferLine_InvalidImport)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderTransferLine_InvalidImport)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderTransferLine_InvalidImport)
                    Dim connectionService As New Connection()
                    Dim command As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim data As New DataTable
                    Dim startTickCount As Long = DateTime.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on every read, so the command
                    ' on the next line gets its own set. A SqlParameter cannot belong to two
                    ' collections at once.
                    item.Parameters = item.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is raised as an exception so that the general Catch
                        ' records it through Finalise.
                        If connectionService.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(connectionService.ConnectionError)
                        End If

                        command = New SqlClient.SqlCommand() With {.Connection = connectionService.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                        command.Parameters.AddRange(item.SQLParameters.ToArray)
                        adapter.SelectCommand = command

                        data.BeginLoadData()
                        adapter.Fill(data)
                        data.EndLoadData()

                        Dim intFetchedRows As Integer = data.Rows.Count

                        ' For example, with MaxRows 500 and 650 rows fetched, IsMaxRows becomes
                        ' True and only the first 500 rows are kept. With MaxRows 0 and any rows,
                        ' CopyToDataTable gets no rows and throws, which ends in the general
                        ' Catch.
                        If intFetchedRows > item.MaxRows Then
                            item.IsMaxRows = True
                            data = data.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                        End If

                        item.MasterData = data
                        ' The item is cached only after a successful fill; any exception skips
                        ' this step, so the next call queries again.
                        CacheItemList.Add(item)

                        item.Finalise(warningMessage, startTickCount)

                    Catch sqlException As SqlClient.SqlException
                        item.Finalise(warningMessage, startTickCount, , , sqlException)
                    Catch exception As Exception
                        item.Finalise(warningMessage, startTickCount, , exception)
                    Finally
                        If Not connectionService Is Nothing Then
                            connectionService.CloseConn()
                        End If
                        connectionService.Dispose()
                        adapter.Dispose()
                    End Try


                    If item.Success = False Then
                        Return item
                    End If

                End If

                ' IsMaxRows stays on the cached item, so this callback also fires on cache hits.
                ' Failed items returned above never reach it.
                If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)

                Return item

            Finally
                ' Runs on every exit path, including cache hits, where the hourglass was never
                ' shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry


    End Class

    Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property SalesOrderID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' A single Int input named SalesOrderID, rebuilt on each read of the property.
                Return New List(Of SqlClient.SqlParameter) From {Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)}
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same SQL parameters; this silo adds nothing else to
        ''' it.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim lp As New List(Of SqlClient.SqlParameter)
                lp.AddRange(SQLParameters)
                Return lp
            End Get
        End Property


        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(SalesOrderID As Integer?)
            MyBase.New()
            Me.SalesOrderID = SalesOrderID
        End Sub

    End Class

End Namespace
