Imports Microsoft.Data

Namespace Silos.SalesOrderStatus

    ''' <summary>
    ''' Serves the sales-order status list from an in-memory cache. The list is rebuilt from
    ''' usp_GetSalesOrderStatus when no unexpired set exists, and nothing is persisted between runs.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Initialises the API with the database credentials used to connect.
        ''' </summary>
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Shared by every call on this instance. Items stay here until they expire and a later Get
        ''' purges them.
        ''' </summary>
        Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem) = New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderStatus"

        ''' <summary>
        ''' Returns true if there is a cache item with the specified ID.
        ''' </summary>
        ''' <param name="id">Record ID</param>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the ID. IDs are tick counts, so two builds
                ' in the same tick share an ID and this returns False for it.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Execute the GET usp_GetSalesOrderStatus.
        ''' </summary>
        ''' <remarks>This WEBUI method is the pass-thru to the DAL (presentation layer method) and sits behind the SalesOrderStatusController api controller method.</remarks>
        Public Function [Get]() As CacheItem

            ' Part 1: Instantiate a new Cache object.

            Dim NewCacheItem As New CacheItem
            With NewCacheItem
                .ProcName = "usp_GetSalesOrderStatus"
                .RootName = "SalesOrderStatus"
                .RootDisplayName = "SalesOrderStatus"
            End With

            Dim ProcCharacteristics As String = Nothing

            ' Set on every call, including cache hits.
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                ' Part 2: Purge any expired cache, this will maintain the collection when readers call via an API request, ensuring expired data is always
                ' purged automatically in the process of reading. No attempt is made to Recover or Persist this data between runs. We make the comparison
                ' when the DateTime now is the same or greater than the expiry to ensure that we actually get expiration of cache even when DateTime.Now
                ' may not be sufficiently granular to record a unique time between the creation of the cache and the calculation of expiry.

                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Use the most recent cache set, if one exists.

                For Each item As CacheItem In (From cached As CacheItem In CacheItemList Order By cached.ExpiryDateTime Descending)
                    ' Sorting by expiry descending puts the item that expires last first, and Exit
                    ' For keeps only that one. Items are added below only after MasterData is set,
                    ' so a hit skips the build.
                    NewCacheItem = item
                    Exit For
                Next

                ' Determine if this procedure requires to build the cache.

                If NewCacheItem.MasterData Is Nothing Then

                    ' Part 3: Construct the cache set. Populate the standard cache control properties.

                    NewCacheItem.CacheItemID = DateTime.Now.Ticks
                    ' 16350 is the key for the timeout, the expiry minutes and the row limit
                    ' alike; change all three together.
                    NewCacheItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderStatus)
                    NewCacheItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderStatus)
                    NewCacheItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderStatus)

                    ' Part 4: Retrieve the source data.

                    ' Create the required data objects.

                    Dim dbCon As New Framework.Connection
                    Dim dataAdapter As New SqlClient.SqlDataAdapter
                    Dim command As SqlClient.SqlCommand
                    Dim resultTable As New DataTable
                    ' Start time in ticks, passed to Finalise to time the build.
                    Dim stopWatchCurrentTime As Long = Date.Now.Ticks

                    ' Copy the parameters to execute the procedure.

                    NewCacheItem.Parameters = NewCacheItem.SQLParameters

                    Try

                        ' The SPLASH screen lies below the SplashScreen overlay, so use the windows hourglass instead - in the DAL layer the following is expected to be initialised
                        ' at the entry point of the WebUI, Web Common Services or Windows app.

                        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                        ' Open the connection to the database.

                        If Not dbCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open becomes a plain Exception so the general Catch records
                            ' it on the item.
                            Throw New Exception(dbCon.ConnectionError)
                        End If

                        ' Create and assign a standard command object.

                        command = New SqlClient.SqlCommand With {.Connection = dbCon.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = NewCacheItem.QueryTimeout, .CommandText = NewCacheItem.ProcName}

                        ' Add the cache parameters to the command.

                        command.Parameters.AddRange(NewCacheItem.SQLParameters.ToArray)

                        ' Assign the command to it's adapter.

                        dataAdapter.SelectCommand = command

                        ' Fill the table with data expected back from the procedure.

                        resultTable.BeginLoadData()
                        dataAdapter.Fill(resultTable)
                        resultTable.EndLoadData()

                        ' Limit the rows returned to the maximum allowed.

                        Dim RowCount = resultTable.Rows.Count

                        ' Example: 1,200 rows with MaxRows 1,000 sets IsMaxRows and keeps the
                        ' first 1,000 rows in the order the procedure returned them. If MaxRows is
                        ' zero or less, Take yields no rows and CopyToDataTable throws, which the
                        ' general Catch records.
                        If RowCount > NewCacheItem.MaxRows Then
                            NewCacheItem.IsMaxRows = True
                            resultTable = resultTable.AsEnumerable.Take(NewCacheItem.MaxRows).CopyToDataTable
                        End If

                        ' Assign cache table to the table to be bound to the presentation application.

                        NewCacheItem.MasterData = resultTable

                        ' Add the cache to the collection.

                        CacheItemList.Add(NewCacheItem)

                        ' Finalise the successful processing of the cache build.

                        NewCacheItem.Finalise(ProcCharacteristics, stopWatchCurrentTime)

                    Catch ex As SqlClient.SqlException

                        ' Sets the Exception, in the Finalise method, not in the main catch block.  This allows the Finalise method to encapsulate various catch
                        ' block and single-point handling including: the logging of the caught Exception should the Finalise method consume the exception (it is
                        ' suppressed, typically) and exclusive execution of conditional finalisation code that can be appropriated to each data silo agnostic of
                        ' the data directive.

                        NewCacheItem.Finalise(ProcCharacteristics, stopWatchCurrentTime, sqlException:=ex)

                    Catch ex As Exception

                        ' This handler also receives the connection-open failure raised above.
                        NewCacheItem.Finalise(ProcCharacteristics, stopWatchCurrentTime, exception:=ex)

                    Finally

                        ' Close the connection.

                        dbCon?.CloseConn()
                        dbCon.Dispose()

                        ' Dispose of the adapter.

                        dataAdapter.Dispose()

                    End Try

                    ' Branch on abnormal path once processing is finished by exiting the function and returning the local cache with the error output.

                    If Not NewCacheItem.Success Then
                        ' A build that failed before the Add was never cached, so the next call
                        ' tries again. This return also skips the max-rows handler.
                        Return NewCacheItem
                    End If

                End If

                ' Set the return object to the value of the NewCacheItem object and finally exit the function. Once cache is loaded,
                ' the cache set is available for use by the consumer or the API which is exposed to the consumer.

                If NewCacheItem.IsMaxRows Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(NewCacheItem)
                ' On a cache hit this is the object held in CacheItemList, so every caller
                ' receives the same instance.
                Return NewCacheItem

            Finally

                ' This also runs on cache hits, where the hourglass was never shown.
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Cache entry for the status list. It adds the default and consumer parameter sets to the
    ''' framework item.
    ''' </summary>
    Public Class CacheItem

        Inherits Framework.CacheItem

        ''' <summary>
        ''' CacheItem Parameters that are applied as the default by the API.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' A new empty list is built on every read. The procedure is therefore called with
                ' no parameters, and additions made to a returned list are not kept.
                Dim defaultParameters As New List(Of SqlClient.SqlParameter)

                ' This parameter set should be applied where there are stored procedures with filter directives included in the procedure
                ' where the default behaviour is not desired by the API. The consumer can implement such logic this way.

                Return defaultParameters
            End Get
        End Property

        ''' <summary>
        ''' Additional or updated Linq parameters set by the consumer for special use case performance optimized retrievals.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                ' This is a copy, so changes made here never reach SQLParameters.
                Dim linqParameterList As New List(Of SqlClient.SqlParameter)
                linqParameterList.AddRange(SQLParameters)
                Return linqParameterList
            End Get

        End Property

    End Class

    Public Module Fields
        Public SALESORDERSTATUSID As String = "SALESORDERSTATUSID"
        Public SALESORDERSTATUSNAME As String = "SALESORDERSTATUSNAME"
    End Module

End Namespace
