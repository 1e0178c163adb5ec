Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocationMovement_StocktakeList

''' <summary>
''' Runs usp_GetStockLocationMovement_StocktakeList and keeps each result in an in-memory cache
''' until it expires, so repeat requests for the same stocktake are answered without a database
''' call.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocationMovement_StocktakeList"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)

        ' set DB credentials
        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Both parameters are optional and a Nothing value is passed to the procedure as given. The
    ''' caller always receives a new item, never the cached one, so changing its data cannot alter
    ''' the cache.
    ''' </summary>
    Public Function [Get](Optional StocktakeID? As Integer = Nothing,
                    Optional StocktakeStockLocationID? As Integer = Nothing) As CacheItem

        Const MethodName = "Get"

        Dim c As New CacheItem(StocktakeID, StocktakeStockLocationID)

        c.ProcName = "usp_GetStockLocationMovement_StocktakeList"

        ' define root name by fixed table or view at end of stored procedure if root will be returned 
        ' use name of original SQL Server table or view without any prefix and without underscores
        c.RootName = "StockLocationMovement_StocktakeList"

        ' define display root name by fixed table or view at end of stored procedure if root will be returned 
        ' use plural name of actual table or view without any prefix and without underscores
        c.RootDisplayName = "StockLocationMovement_StocktakeList"

        Dim errMessage As String = Nothing

        'mark last activity date time
        APSV.LastActivityDateTime = Date.Now

        Try

            ' remove any expired items from cache
            For i As Integer = 1 To CacheItemList.Count
                ' Expired items are dropped before matching, so the search below can never return
                ' data past its expiry time.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' if cache contains item for same parameters then use it: otherwise retrieve from the database 
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

                ' load from cache if within max rows because database was not hit anyway to retrieve all data
                If item.IsMaxRows Then

                    ' Items are checked newest expiry first, so the most recent match wins. A
                    ' truncated item holds only the first MaxRows rows, so it is reused only when
                    ' both parameters match exactly. Reusing it for a narrower request could miss
                    ' rows that were cut off.
                    If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) AndAlso
                        GeneralHelpers.ExactMatch(item.StocktakeStockLocationID, StocktakeStockLocationID) Then

                        ' exact match so use cache data
                        c = item

                        Exit For

                    End If

                Else

                    ' A complete item loaded with no location holds every location of that
                    ' stocktake. It can therefore serve any location request for the same
                    ' stocktake, and ApplyLinq then narrows the rows.
                    If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) AndAlso
                        (item.StocktakeStockLocationID Is Nothing OrElse GeneralHelpers.ExactMatch(item.StocktakeStockLocationID, StocktakeStockLocationID)) Then

                        ' exact match so use cache data
                        c = item

                        Exit For

                    End If

                End If

            Next


            ' MasterData is still Nothing only when no cached item matched, because items enter
            ' the cache only after MasterData has been set.
            If c.MasterData Is Nothing Then

                ' item has not been retrieved from the database

                ' specify the ID for the query
                c.CacheItemID = Date.Now.Ticks

                ' specify the maximum execution time of the query
                ' this value has been obtained from database.xml for the database being used
                ' can override with hardcoded value
                c.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocationMovement_StocktakeList)

                ' specify the cache length for the item in minutes
                ' this value has been obtained from database.xml for the database being used
                c.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocationMovement_StocktakeList)

                ' set the maximum number of rows that can be returned
                ' this value has been obtained from database.xml for the database being used
                c.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocationMovement_StocktakeList)

                Dim oConn As New Framework.Connection
                Dim oComm As SqlCommand
                Dim oDataAdapter As New SqlDataAdapter
                Dim oDataTable As New DataTable

                ' GoogleAnalaytics variables
                Dim SQLStatementId As Long = Date.Now.Ticks
                Dim SQLStatement As String

                ' set the parameters collection
                c.Parameters = c.SQLParameters

                ' The hourglass is shown here but hidden in the outer Finally, which also runs on
                ' cache hits where it was never shown.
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
                    ' Fill reads every row the procedure returns. The row cap is applied
                    ' afterwards, in memory.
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

                    ' The table now holds at most MaxRows rows. For example, with MaxRows 500, a
                    ' result of 501 rows sets IsMaxRows and keeps the first 500, while exactly 500
                    ' rows leaves the flag off.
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
                    ' On failure the item is returned without ApplyLinq and MasterData may be
                    ' Nothing, so callers must check Success before reading the data.
                    Return c
                End If

            End If

            ' if IsMaxRows then a handler to display a message to user
            If c.IsMaxRows Then
                ' Raised for cached and freshly loaded items alike, so the caller is told about
                ' truncation on every call that returns it.
                APSV.HandleDALIsMaxRows?.Invoke(c)
            End If


            ' return item after appling any Linq filter
            Return c.ApplyLinq(StocktakeStockLocationID)


        Finally
            ' Runs on every return path, including cache hits and failures.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

Public Class CacheExpiry

End Class

''' <summary>
''' Cache entry for one combination of parameters. The same parameters serve as the key that Get
''' matches on.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property StocktakeID As Integer?

    Public Property StocktakeStockLocationID As Integer?

    ''' <summary>
    ''' A new list is built on each read, so the SqlParameter objects added to a command are never
    ''' the ones stored in Parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            Return New List(Of SqlParameter) From
            {
                   Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID),
                   Helpers.ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID)
            }

        End Get
    End Property

    ''' <summary>
    ''' Holds the same entries as SQLParameters. ApplyLinq filters only when this list is not empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get

            Dim lstParams As New List(Of SqlParameter)

            lstParams.AddRange(SQLParameters)

            Return lstParams

        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(StocktakeID? As Integer, StocktakeStockLocationID? As Integer)

        Me.StocktakeID = StocktakeID
        Me.StocktakeStockLocationID = StocktakeStockLocationID


    End Sub

    ''' <summary>
    ''' Returns a new item whose rows are filtered by the requested location, leaving the cached
    ''' MasterData untouched. The location passed in can differ from this item's own when a
    ''' complete, unfiltered entry is reused.
    ''' </summary>
    Public Function ApplyLinq(StocktakeStockLocationID? As Integer) As CacheItem

        ' apply any filters
        Dim oFilteredCacheItem As CacheItem

        ' use Linq to filter the data including search filter
        oFilteredCacheItem = New CacheItem(StocktakeID, Me.StocktakeStockLocationID)
        ' Replaces the cached item's location with the caller's, so the filter below uses the
        ' requested value.
        oFilteredCacheItem.StocktakeStockLocationID = StocktakeStockLocationID

        ' the following are different to the original item
        oFilteredCacheItem.CacheItemID = CacheItemID
        oFilteredCacheItem.CacheExpiryMins = CacheExpiryMins
        oFilteredCacheItem.ExpiryDateTime = ExpiryDateTime
        oFilteredCacheItem.ProcName = ProcName
        oFilteredCacheItem.RootName = RootName
        oFilteredCacheItem.RootDisplayName = RootDisplayName
        oFilteredCacheItem.IsMaxRows = IsMaxRows

        If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim FilteredData As IEnumerable(Of DataRow)

            Try
                ' When the location is Nothing every row passes. The column is read as Integer?,
                ' so rows holding DBNull never match a given location.
                FilteredData = (From row In MasterData
                                Where (If(oFilteredCacheItem.StocktakeStockLocationID IsNot Nothing, row.Field(Of Integer?)(Fields.STOCKTAKESTOCKLOCATIONID) = oFilteredCacheItem.StocktakeStockLocationID, True))
                                Select row).ToList()

            Catch ex As Exception

                Throw New Exception("Linq filtering exception for StockLocationMovement_StocktakeList", ex)

            End Try

            ' CopyToDataTable throws on an empty sequence, so an empty result gets a clone that
            ' has the schema but no rows.
            If FilteredData IsNot Nothing AndAlso FilteredData.Count > 0 Then
                oFilteredCacheItem.MasterData = FilteredData.CopyToDataTable
            Else
                oFilteredCacheItem.MasterData = MasterData.Clone
            End If

        Else

            ' Copy duplicates the rows as well, so the caller works on its own table rather than
            ' the cached one.
            oFilteredCacheItem.MasterData = MasterData.Copy

        End If

        Return oFilteredCacheItem


    End Function

End Class

End Namespace
