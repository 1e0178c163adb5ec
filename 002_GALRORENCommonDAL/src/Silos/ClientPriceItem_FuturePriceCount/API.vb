' Serves future price count results from an in-process cache and calls SQL Server only when no
' cached result matches. Get first drops expired items. It then looks for a cached item whose four
' filters exactly match the request, checking the latest expiry first. On a miss, it runs the
' stored procedure with timeout, expiry and row limit taken from APSV.DataLayer, trims the rows to
' MaxRows, caches the item and finalises it. CacheExists lets callers test for an item by its
' cache ID.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.ClientPriceItem_FuturePriceCount
''' <summary>
''' Cache And Database access outside of Data Layer / SQL Server
''' </summary>
''' <remarks>T4 generated</remarks>
Public Class API

    ''' <summary>
    ''' Used for each database open made by Get on a cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Cache"
    ''' <summary>
    ''' Shared by every Get call on this instance. The blocking collection lets concurrent callers
    ''' take and add items.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientPriceItem_FuturePriceCount"

    'This is called by DataLayer.vb to check if cache exists.
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID. No match or more than one match
            ' gives False.
            Return (From item In CacheItemList
                    Where item.CacheItemID = id
                    Select item).Count = 1
        End Get
    End Property
#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional AssetTypeID As Integer? = Nothing, Optional ClientID As Integer? = Nothing, Optional FromDate As DateTime? = Nothing, Optional InvoiceLineTypeID As Integer? = Nothing) As CacheItem

        ' Starts as a new, empty item for this request and is replaced by a cached item if one
        ' matches.
        Dim data As CacheItem = New CacheItem(AssetTypeID, ClientID, FromDate, InvoiceLineTypeID)
        data.ProcName = "usp_GetClientPriceItem_FuturePriceCount"
        data.RootName = "ClientPriceItem_FuturePriceCount"
        data.RootDisplayName = "ClientPriceItem_FuturePriceCount"

        Dim errorMessage As String = Nothing

        'Purge
        APSV.LastActivityDateTime = DateTime.Now
        Try
            ' The count is read once before the loop. The default backing store is a FIFO queue,
            ' so re-added items go to the back and each item is looked at once per pass.
            For purgeIndex As Integer = 1 To Me.CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' An item whose expiry equals or is before now is not put back, which removes it
                ' from the cache.
                If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
            Next

            'See if cache contains the specific/exact data
            For Each item As CacheItem In (From cached As CacheItem In Me.CacheItemList Order By cached.ExpiryDateTime Descending)
                ' Both branches reuse an item only when all four filters match exactly. Because
                ' the list is ordered by ExpiryDateTime descending, the latest-expiring match
                ' wins.
                If item.IsMaxRows Then
                    'For load all or partial found cache, check all parameters are exactly the same
                    If Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) OrElse Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) OrElse Not GeneralHelpers.ExactMatch(item.FromDate, FromDate) OrElse Not GeneralHelpers.ExactMatch(item.InvoiceLineTypeID, InvoiceLineTypeID) Then
                        'Parameters are not an exact match for a load all.
                        Continue For
                    Else
                        data = item
                        Exit For
                    End If
                Else
                    'This is an exact match (NOT load all or partial found) so we can just use the cache.
                    If GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(item.FromDate, FromDate) AndAlso GeneralHelpers.ExactMatch(item.InvoiceLineTypeID, InvoiceLineTypeID) Then
                        data = item
                        Exit For
                    End If
                End If
            Next

            ' Cached items always carry MasterData, so Nothing here means no cached item matched.
            If data.MasterData Is Nothing Then
                'No exact data is already in cache so fetch it
                data.CacheItemID = DateTime.Now.Ticks
                data.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPriceItem_FuturePriceCount)
                data.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPriceItem_FuturePriceCount)
                data.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPriceItem_FuturePriceCount)

                Dim conn As New Framework.Connection
                Dim sqlComm As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim masterTable As New DataTable
                Dim ticksStart As Long = Date.Now.Ticks

                ' Records the parameter list on the item. Each read of SQLParameters makes new
                ' objects, so the command at 232 gets its own set.
                data.Parameters = data.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        sqlComm = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = data.QueryTimeout, .CommandText = data.ProcName}
                        sqlComm.Parameters.AddRange(data.SQLParameters.ToArray)

                        adapter.SelectCommand = sqlComm
                        masterTable.BeginLoadData()
                        adapter.Fill(masterTable)
                        masterTable.EndLoadData()

                        ' For example, with MaxRows 1000 and 1500 rows returned, IsMaxRows becomes
                        ' True and only the first 1000 rows are kept. A MaxRows of Nothing makes
                        ' the comparison Nothing, which If treats as False, so no rows are cut.
                        If masterTable.Rows.Count > data.MaxRows Then
                            data.IsMaxRows = True
                            masterTable = masterTable.AsEnumerable.Take(data.MaxRows.Value).CopyToDataTable
                        End If

                        data.MasterData = masterTable

                        'Cache the loaded data
                        CacheItemList.Add(data)

                        data.Finalise(errorMessage, ticksStart, Nothing, Nothing, Nothing, False)

                    Else
                        ' Raised so the general Catch records the connection error through
                        ' Finalise.
                        Throw New Exception(conn.ConnectionError)
                    End If

                Catch sqlEx As SqlException
                    ' Errors are recorded on the item through Finalise instead of being rethrown,
                    ' and the caller sees them through data.Success.
                    data.Finalise(errorMessage, ticksStart, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    data.Finalise(errorMessage, ticksStart, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                'If query failed, don't run Linq
                If Not data.Success Then Return data
            End If

            ' Runs for cached hits as well as fresh loads, so callers are told each time trimmed
            ' data is served.
            If data.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(data)
            End If

            Return data
        Finally
            ' Runs on every exit, including early returns and exceptions, while ShowDALHourGlass
            ' runs only on a cache miss.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
