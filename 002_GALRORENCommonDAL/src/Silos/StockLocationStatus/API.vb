Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocationStatus

''' <summary>
''' Same caching flow as the stocktake list, but for usp_GetStockLocationStatus, keyed on three
''' Boolean switches.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocationStatus"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)

        ' set DB credentials
        _appDbCredentials = appDbCredentials

    End Sub

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries this ID.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Nothing converts to False for a Boolean, so each switch defaults to False. Callers cannot
    ''' signal "not set" apart from False.
    ''' </summary>
    Public Function [Get](Optional IsAllDeliveryPallet As Boolean = Nothing,
                    Optional IsAllStockCage As Boolean = Nothing,
                    Optional IsAllDispatchPallet As Boolean = Nothing) As CacheItem

        Const MethodName = "Get"

        Dim c As New CacheItem(IsAllDeliveryPallet, IsAllStockCage, IsAllDispatchPallet)

        c.ProcName = "usp_GetStockLocationStatus"

        ' define root name by fixed table or view at end of stored procedure if root will be returned 
        ' use name of original SQL Server table or view without any prefix and without underscores
        c.RootName = "StockLocationStatus"

        ' define display root name by fixed table or view at end of stored procedure if root will be returned 
        ' use plural name of actual table or view without any prefix and without underscores
        c.RootDisplayName = "StockLocationStatus"

        Dim errMessage As String = Nothing

        'mark last activity date time
        APSV.LastActivityDateTime = Date.Now

        Try

            ' remove any expired items from cache
            For i As Integer = 1 To CacheItemList.Count
                ' Expired items are removed before matching, so a match can never be past its
                ' expiry time.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' if cache contains item for same parameters then use it: otherwise retrieve from the database 
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

                ' load from cache if within max rows because database was not hit anyway to retrieve all data
                If item.IsMaxRows Then

                    ' A truncated item is reused only when all three switches match exactly, since
                    ' its cut-off rows might be the ones a different request needs.
                    If GeneralHelpers.ExactMatch(item.IsAllDeliveryPallet, IsAllDeliveryPallet) AndAlso
                            GeneralHelpers.ExactMatch(item.IsAllStockCage, IsAllStockCage) AndAlso
                                GeneralHelpers.ExactMatch(item.IsAllDispatchPallet, IsAllDispatchPallet) Then

                        'exact match so use cache data
                        c = item

                        Exit For

                    End If

                Else

                    ' A complete item is reused when each of its switches is either False or equal
                    ' to the request. For example, a cached False/False/False item serves any
                    ' request, while a cached True/False/False item serves only requests whose
                    ' first switch is True.
                    If (Not item.IsAllDeliveryPallet OrElse item.IsAllDeliveryPallet = IsAllDeliveryPallet) AndAlso
                            (Not item.IsAllStockCage OrElse item.IsAllStockCage = IsAllStockCage) AndAlso
                                (Not item.IsAllDispatchPallet OrElse item.IsAllDispatchPallet = IsAllDispatchPallet) Then
                        'exact match so use cache data
                        c = item

                        Exit For


                    End If

                End If

            Next


            ' MasterData is still Nothing only when no cached item matched, because items are
            ' cached only after MasterData has been set.
            If c.MasterData Is Nothing Then

                ' item has not been retrieved from the database

                ' specify the ID for the query
                c.CacheItemID = Date.Now.Ticks

                ' specify the maximum execution time of the query
                ' this value has been obtained from database.xml for the database being used
                ' can override with hardcoded value
                c.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocationStatus)

                ' specify the cache length for the item in minutes
                ' this value has been obtained from database.xml for the database being used
                c.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocationStatus)

                ' set the maximum number of rows that can be returned
                ' this value has been obtained from database.xml for the database being used
                c.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocationStatus)

                Dim oConn As New Framework.Connection
                Dim oComm As SqlCommand
                Dim oDataAdapter As New SqlDataAdapter
                Dim oDataTable As New DataTable

                ' GoogleAnalaytics variables
                Dim SQLStatementId As Long = Date.Now.Ticks
                Dim SQLStatement As String

                ' set the parameters collection
                c.Parameters = c.SQLParameters

                ' The hourglass shown in this block is hidden by the outer Finally, which runs on
                ' every return path.
                Try

                    ' show hour glass 
                    APSV.ShowDALHourGlass?.Invoke()

                    ' open connection
                    If Not oConn.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.UserName,
                                        _appDbCredentials.Password) Then

                        ' if failed to connect as will include NT authentication then throw error
                        Throw New Exception(oConn.ConnectionError)

                    End If

                    ' build command
                    oComm = New SqlCommand With {.Connection = oConn.Conn,
                                               .CommandType = CommandType.StoredProcedure,
                                               .CommandTimeout = c.QueryTimeout,
                                               .CommandText = c.ProcName}

                    ' add parameters to stored procedure with default values in case not set
                    oComm.Parameters.AddRange(c.SQLParameters.ToArray)

                    ' create data adapter
                    oDataAdapter.SelectCommand = oComm

                    ' fill table
                    oDataTable.BeginLoadData()
                    ' All rows are read first, and the cap is applied in memory afterwards.
                    oDataAdapter.Fill(oDataTable)
                    oDataTable.EndLoadData()

                    ' check if number of rows reaches maximum
                    If oDataTable.Rows.Count > c.MaxRows Then

                        ' set flag as more data available
                        c.IsMaxRows = True

                        ' reduce number of rows in list to the same amount as a subsequent select query
                        ' for all data would produce
                        oDataTable = oDataTable.AsEnumerable.Take(c.MaxRows).CopyToDataTable
                    End If

                    ' For example, with MaxRows 500, a result of 501 rows sets IsMaxRows and keeps
                    ' 500 rows, while exactly 500 rows does not set the flag.
                    c.MasterData = oDataTable

                    ' add item to cache 
                    Me.CacheItemList.Add(c)

                    ' finalise the cache item
                    c.Finalise(errMessage, SQLStatementId, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException  ' fail
                    ' finalise the cache item
                    c.Finalise(errMessage, SQLStatementId, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ' finalise the cache item
                    c.Finalise(errMessage, SQLStatementId, Nothing, ex, Nothing, False)
                Finally
                    ' close connection
                    If oConn IsNot Nothing Then
                        oConn.CloseConn()
                    End If
                    oConn.Dispose()
                    oDataAdapter.Dispose()
                End Try

                ' if the attempt to obtain data failed then abort
                If Not c.Success Then
                    ' On failure the item is returned unfiltered and MasterData may be Nothing, so
                    ' callers must check Success first.
                    Return c
                End If

            End If

            ' if IsMaxRows then a handler to display a message to user
            If c.IsMaxRows Then
                ' Raised on every call that returns a truncated item, whether it came from the
                ' cache or from the database.
                APSV.HandleDALIsMaxRows?.Invoke(c)
            End If


            ' return item after appling any Linq filter
            Return c.ApplyLinq(IsAllDeliveryPallet, IsAllStockCage, IsAllDispatchPallet)


        Finally
            ' Also runs on cache hits, where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

Public Class CacheExpiry

End Class

End Namespace
