' Reads conveyor output rows for one stock location through
' usp_GetConveyorOutput_ByStockCageStockLocationID and caches each result in memory, keyed by that
' single ID. Get purges expired items and reuses the first match by latest expiry. On a miss it
' loads the rows, trims them to the configured limit and caches the table only after a successful
' fill. There is no save here; ConveyorOutput's CacheExpiry clears the list reached through
' APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace Silos.ConveyorOutput_ByStockCageStockLocationID
Public Class API

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ConveyorOutput_ByStockCageStockLocationID"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' True only when exactly one cached item has this ID; zero or duplicate matches give False.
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
    ''' Nothing for the location is a valid key: it is stored on the item, passed to CreateParameter
    ''' unchanged and matched against cached items like any other value.
    ''' </summary>
    Public Function [Get](Optional ByVal StockCageStockLocationID? As Integer = Nothing) As CacheItem
        'CACHE CODE   - MANAGED: FALSE - SPROC: usp_GetConveyorOutput_ByStockCageStockLocationID - PARAMS: StockCageStockLocationID

        'define objects
        Dim cacheEntry As CacheItem

        'see if the cache is ready
        cacheEntry = New CacheItem(StockCageStockLocationID)
        cacheEntry.ProcName = "usp_GetConveyorOutput_ByStockCageStockLocationID"
        cacheEntry.RootName = "ConveyorOutput_ByStockCageStockLocationID"
        cacheEntry.RootDisplayName = "ConveyorOutput_ByStockCageStockLocationID"
        Dim e As String = Nothing

        ' Updated on every call, hit or miss.
        APSV.LastActivityDateTime = Date.Now

        Try
            'remove expired items from the cache
            For i As Integer = 1 To CacheItemList.Count
                ' Takes each counted item once from the FIFO-backed collection and puts back only
                ' the unexpired ones.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            'determine if first and last cache is mached
            For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                ' Both branches test the same key, so the newest-expiring match wins whether or
                ' not it was truncated.
                If item.IsMaxRows Then
                    'take the cache and return the given number of records
                    If ExactMatch(item.StockCageStockLocationID, StockCageStockLocationID) Then
                        cacheEntry = item
                        Exit For
                    End If
                Else
                    'matching non-max_rows cache
                    If ExactMatch(item.StockCageStockLocationID, StockCageStockLocationID) Then
                        cacheEntry = item
                        Exit For
                    End If
                End If
            Next

            'if cache not found (or cache expired or no max rows) then get data from db and update the cache   
            If (cacheEntry.MasterData Is Nothing) Then
                'set up cache item
                cacheEntry.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit are read from APSV.DataLayer for this
                ' procedure on each miss.
                cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetConveyorOutput_ByStockCageStockLocationID)
                cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetConveyorOutput_ByStockCageStockLocationID)
                cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetConveyorOutput_ByStockCageStockLocationID)

                'create datalayer objects
                Dim conn As Connection = New Connection
                Dim comm As SqlCommand
                Dim sda As SqlDataAdapter = New SqlDataAdapter
                Dim dt As DataTable = New DataTable
                Dim s As Long = Date.Now.Ticks

                'add parameters
                cacheEntry.Parameters = cacheEntry.SQLParameters

                ' The stored parameters and the command's parameters are separate instances,
                ' because SQLParameters creates new ones on each read.
                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    'try and get data from SQL
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes an exception that the generic catch records on the
                        ' entry.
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
                    sda.Fill(dt)
                    dt.EndLoadData()

                    'check for any max rows
                    If dt.Rows.Count > cacheEntry.MaxRows Then
                        ' Example: with MaxRows 200 and 250 rows returned, 200 rows are kept and
                        ' IsMaxRows is True; 200 rows or fewer stay untouched.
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
                    ' Any failure skips the Add, so only loaded tables are cached; the failed
                    ' entry is returned below.
                    cacheEntry.Finalise(e, s, , , sqlex)
                Catch ex As Exception
                    cacheEntry.Finalise(e, s, , ex)
                Finally
                    ' Closing and disposing run on success and on failure.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If

                    'dispose
                    conn.Dispose()
                    sda.Dispose()
                End Try

                'return data
                If cacheEntry.Success = False Then
                    ' Failed entries return before the max-rows handler; the outer Finally still
                    ' hides the hourglass.
                    Return cacheEntry
                End If
            End If

            If cacheEntry.IsMaxRows Then
                ' Also runs for cache hits whenever the returned item was truncated.
                APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
            End If

            Return cacheEntry
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

''' <summary>
''' Empty; this silo's list is cleared by ConveyorOutput's CacheExpiry instead.
''' </summary>
Public Class CacheExpiry

End Class

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property StockCageStockLocationID As Integer?


    ''' <summary>
    ''' A new one-element parameter list on every read, so each command gets fresh SqlParameter
    ''' objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
            Helpers.CreateParameter("StockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockCageStockLocationID)}
        End Get
    End Property

    ''' <summary>
    ''' Separate list with the same parameter SQLParameters builds.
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

    Public Sub New(ByVal StockCageStockLocationID? As Integer)
        Me.StockCageStockLocationID = StockCageStockLocationID
    End Sub
End Class
End Namespace
