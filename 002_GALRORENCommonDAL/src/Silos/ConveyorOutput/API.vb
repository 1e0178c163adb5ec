' Reads conveyor output rows through a stored procedure, using an in-memory cache keyed by stock
' location and conveyor mode, and saves a lane assignment through another procedure. Get first
' purges expired cache items, then reuses the first stored item whose keys match, searching by
' latest expiry. On a miss it opens a connection with the credentials given to the constructor,
' fills a DataTable, trims it to the configured row limit and caches it only when the load
' succeeds. Save runs its procedure and returns the output ID, and it always clears this cache and
' two related ones through CacheExpiry, so later Get calls reload from the database. Both methods
' stamp APSV.LastActivityDateTime and drive the APSV hourglass callbacks.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ConveyorOutput
Public Class API

    ''' <summary>
    ''' Get adds an item only after assigning its MasterData, so any item it matches here already
    ''' carries data and skips the database load.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ConveyorOutput"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' True only when exactly one cached item carries this ID; no match, or two items stamped with
    ''' the same tick count, gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a CacheItem whose MasterData holds the rows; a failed load returns the unsuccessful
    ''' item instead, so callers should check Success. Nothing keys are stored on the item and
    ''' passed to CreateParameter unchanged.
    ''' </summary>
    Public Function [Get](Optional ByVal StockCageStockLocationID? As Integer = Nothing, Optional ByVal ConveyorModeID? As Integer = Nothing) As CacheItem
        'CACHE CODE   - MANAGED: FALSE - SPROC: usp_GetConveyorOutput - PARAMS: StockCageStockLocationID,ConveyorModeID

        'define objects
        Dim cacheEntry As CacheItem

        'see if the cache is ready
        cacheEntry = New CacheItem(StockCageStockLocationID, ConveyorModeID)
        cacheEntry.ProcName = "usp_GetConveyorOutput"
        cacheEntry.RootName = "ConveyorOutput"
        cacheEntry.RootDisplayName = "ConveyorOutput"
        Dim e As String = Nothing

        ' Stamped on every call, cache hits included.
        APSV.LastActivityDateTime = Date.Now

        Try
            'remove expired items from the cache
            For i As Integer = 1 To CacheItemList.Count
                ' The loop runs once per item counted at the start, and a default
                ' BlockingCollection is a FIFO queue, so each pass takes a different item and
                ' re-adds it only if it has not expired.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            'determine if first and last cache is mached
            For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                ' Both branches apply the same key test, so the result is the first matching item
                ' by latest expiry, truncated or not.
                If item.IsMaxRows Then
                    'take the cache and return the given number of records
                    If ExactMatch(item.StockCageStockLocationID, StockCageStockLocationID) AndAlso ExactMatch(item.ConveyorModeID, ConveyorModeID) Then
                        ' The shared cached object itself, not a copy, is what the caller
                        ' receives.
                        cacheEntry = item
                        Exit For
                    End If
                Else
                    'matching non-max_rows cache
                    If ExactMatch(item.StockCageStockLocationID, StockCageStockLocationID) AndAlso ExactMatch(item.ConveyorModeID, ConveyorModeID) Then
                        cacheEntry = item
                        Exit For
                    End If
                End If
            Next

            'if cache not found (or cache expired or no max rows) then get data from db and update the cache   
            If (cacheEntry.MasterData Is Nothing) Then
                'set up cache item
                cacheEntry.CacheItemID = Date.Now.Ticks
                ' Timeout, lifetime and row limit are looked up for this procedure on each miss.
                cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetConveyorOutput)
                cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetConveyorOutput)
                cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetConveyorOutput)

                'create datalayer objects
                Dim conn As Connection = New Connection
                Dim comm As SqlCommand
                Dim sda As SqlDataAdapter = New SqlDataAdapter
                Dim dt As DataTable = New DataTable
                ' Start time in ticks, handed to Finalise along with the outcome.
                Dim s As Long = Date.Now.Ticks

                'add parameters
                cacheEntry.Parameters = cacheEntry.SQLParameters

                ' SQLParameters builds new SqlParameter objects on every read, so the ones added
                ' to the command are separate from those kept in Parameters; a SqlParameter can
                ' belong to only one collection.
                Try
                    ' Shown only on a miss, but the outer Finally hides it on every path.
                    APSV.ShowDALHourGlass?.Invoke()

                    'try and get data from SQL
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' Turns a failed open into an exception so the generic catch records it on
                        ' the entry.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'configure command object
                    comm = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheEntry.QueryTimeout,
                        .CommandText = cacheEntry.ProcName
                    }

                    'add params
                    comm.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)

                    'add command object to sql data adapater
                    sda.SelectCommand = comm

                    'fill the data adapter
                    dt.BeginLoadData()
                    ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                    ' constraints while Fill adds rows.
                    sda.Fill(dt)
                    dt.EndLoadData()

                    'check for any max rows
                    If dt.Rows.Count > cacheEntry.MaxRows Then
                        ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept
                        ' and IsMaxRows is set; exactly 500 rows are left untrimmed. With MaxRows
                        ' 0 and any rows, Take yields nothing, CopyToDataTable throws and the
                        ' generic catch records it.
                        cacheEntry.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheEntry.MaxRows).CopyToDataTable
                    End If

                    'load data into cache object
                    cacheEntry.MasterData = dt

                    'add to cacheItem list
                    CacheItemList.Add(cacheEntry)

                    'record success
                    cacheEntry.Finalise(e, s)
                Catch sqlex As SqlException
                    ' An exception from the open, fill or trim skips the Add, so failed loads
                    ' never enter the cache; a SqlException goes into a different Finalise
                    ' argument than other exceptions.
                    cacheEntry.Finalise(e, s, , , sqlex)
                Catch ex As Exception
                    cacheEntry.Finalise(e, s, , ex)
                Finally
                    ' The connection and adapter are released whether or not the load succeeded.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If

                    'dispose
                    conn.Dispose()
                    sda.Dispose()
                End Try

                'return data
                If cacheEntry.Success = False Then
                    ' A failed load returns here, before the max-rows handler runs.
                    Return cacheEntry
                End If
            End If

            If cacheEntry.IsMaxRows Then
                ' Also fires on cache hits of a truncated item, so every return of limited data is
                ' reported.
                APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
            End If

            Return cacheEntry
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Runs usp_SaveConveyorOutput with a lane ID and an ID passed both ways; ReturnValue holds the
    ''' ID the procedure writes back. Exceptions while building parameters are not caught and
    ''' propagate after the hourglass is hidden.
    ''' </summary>
    Public Function Save(ByVal ConveyorLaneID As Integer?, ByVal ID As Integer?) As ProcResult
        'SAVE CODE    - MANAGED: FALSE - SPROC: usp_SaveConveyorOutput - PARAMS: ConveyorLaneID,ID

        'set up param list
        Dim params As List(Of SqlParameter) = New List(Of SqlParameter)
        Dim e As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            params.Add(Helpers.CreateParameter("ConveyorLaneID", SqlDbType.Int, ParameterDirection.Input, ConveyorLaneID))
            ' InputOutput lets the procedure write the ID back, and it is read after
            ' ExecuteNonQuery.
            params.Add(Helpers.CreateParameter("ID", SqlDbType.Int, ParameterDirection.InputOutput, ID))

            'create result object
            Dim result As ProcResult = New ProcResult() With {.ProcName = "usp_SaveConveyorOutput", .RootName = "ConveyorOutput", .Parameters = params, .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.SAVE}

            'execute the proc
            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As Connection = New Connection
            Dim comm As SqlCommand
            Dim s As Long = Date.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                'configure command object
                comm = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_SaveConveyorOutput),
                    .CommandText = result.ProcName
                }

                'assign the params
                comm.Parameters.AddRange(params.ToArray)

                comm.ExecuteNonQuery()

                'return id
                If comm.Parameters("@ID").Value Is DBNull.Value Then
                    ' A DBNull ID counts as a failure, which the generic catch records on the
                    ' result.
                    Throw New Exception("No value was returned for ID")
                Else
                    result.ReturnValue = comm.Parameters("@ID").Value
                End If

                'track success
                result.Finalise(e, s)

            Catch sqlex As SqlException
                result.Finalise(e, s, , , sqlex)
            Catch ex As Exception
                result.Finalise(e, s, , ex)
            Finally
                ' Runs after success and failure alike, so any Save attempt empties the related
                ' caches.
                CacheExpiry.ExpireSaveRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()

                'dispose
                conn.Dispose()
            End Try

            Return result

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
End Class

Public Class CacheExpiry

    ''' <summary>
    ''' Empties the three caches reached through APSV.DataLayer, so their next Get calls find no
    ''' entry and reload.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        'expire any related cache objects after a save operation
        APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
    End Sub

End Class

''' <summary>
''' Serves both as the lookup key Get builds from its arguments and as the stored cache entry.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property StockCageStockLocationID As Integer?
    Public Property ConveyorModeID As Integer?


    ''' <summary>
    ''' The list holds current key values, Nothing included, in new parameter objects on each read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
            Helpers.CreateParameter("StockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockCageStockLocationID),
            Helpers.CreateParameter("ConveyorModeID", SqlDbType.Int, ParameterDirection.Input, ConveyorModeID)}
        End Get
    End Property

    ''' <summary>
    ''' Separate list holding the same parameters SQLParameters builds.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As List(Of SqlParameter) = New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal StockCageStockLocationID? As Integer, ByVal ConveyorModeID? As Integer)
        Me.StockCageStockLocationID = StockCageStockLocationID
        Me.ConveyorModeID = ConveyorModeID
    End Sub
End Class
End Namespace
