' Runs a stored procedure that returns tonne-destroyed invoice lines for an optional client
' invoice ID, and keeps each result in an in-memory list so a repeat request for the same ID can
' skip the database. Get first drops expired entries, then looks for a cached entry with a
' matching ID, and only queries when none is found. A fresh result is capped at a configured row
' count, flagged when capped, added to the shared list and finalised. Caught exceptions are handed
' to Finalise, and the item is returned early when Success is false. The hide-hourglass callback
' sits in the outer Finally, so it runs on every exit path.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.Linq

Namespace Silos.ClientInvoiceLine_TonneDestroyed
Public Class API

    ''' <summary>
    ''' Connection details used each time Get has to open a fresh database connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared thread-safe store of cached results; it is Friend so other data-layer classes can
    ''' clear it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ClientInvoiceLine_TonneDestroyed"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; IDs come from DateTime.Now.Ticks, so two
    ''' items created in the same tick would make this False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing) As CacheItem

        ' Default result for a cache miss; its MasterData stays Nothing unless a cached item
        ' replaces it below.
        Dim cacheItem As New CacheItem(ClientInvoiceID) With {.ProcName = "usp_GetClientInvoiceLine_TonneDestroyed", .RootName = "ClientInvoiceLine_TonneDestroyed", .RootDisplayName = "ClientInvoiceLine_TonneDestroyed"}

        Dim errorText As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            'purge expired items
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Takes Count items once and puts back only the unexpired ones; the default queue
                ' ordering sends re-added items to the back, so each original item is checked once
                ' (e.g. three items with one expired leaves two).
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            'check for existing item
            For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                ' Sorting by expiry time, latest first, means the most recently cached match wins
                ' when several share an ID.
                If item.IsMaxRows Then
                    'don't consider cache item with max rows if search parameters are more restrictive than when item was cached
                    If Not GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
                        Continue For
                    End If
                    cacheItem = item
                    Exit For
                Else
                    If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
                        cacheItem = item
                        Exit For
                    End If
                End If
            Next

            If cacheItem.MasterData Is Nothing Then

                ' The creation time in ticks serves as the cache key that CacheExists checks.
                cacheItem.CacheItemID = DateTime.Now.Ticks
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_TonneDestroyed)
                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_TonneDestroyed)
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_TonneDestroyed)

                Dim Conn As New Connection
                Dim sqlCMD As Microsoft.Data.SqlClient.SqlCommand
                Dim sqlDA As New SqlDataAdapter
                Dim sqlDT As New DataTable

                Dim executionTime As Int64 = Date.Now.Ticks
                ' SQLParameters builds new parameter objects on every read, so this stored copy
                ' and the set added to the command never share a SqlParameter, which may belong to
                ' only one collection.
                cacheItem.Parameters = cacheItem.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(Conn.ConnectionError)
                    End If

                    sqlCMD = New SqlCommand With {.Connection = Conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                    sqlCMD.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                    sqlDA.SelectCommand = sqlCMD

                    'Populate data table to check rowcount
                    sqlDT.BeginLoadData()
                    sqlDA.Fill(sqlDT)
                    sqlDT.EndLoadData()

                    'Truncate result set to max rows if rowcount above threshold
                    Dim rowCount As Integer = sqlDT.Rows.Count

                    ' Example: MaxRows 500 and 620 rows returned gives IsMaxRows True and keeps
                    ' only the first 500 rows.
                    If rowCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        sqlDT = sqlDT.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                    End If

                    'populate cache
                    cacheItem.MasterData = sqlDT
                    ' Only a successfully loaded result is cached; failed queries never enter the
                    ' list.
                    CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(errorText, executionTime)

                Catch sqlEx As SqlException

                    cacheItem.Finalise(errorText, executionTime, , , sqlEx)

                Catch ex As Exception

                    cacheItem.Finalise(errorText, executionTime, , ex)

                Finally

                    If Conn IsNot Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                    sqlDA.Dispose()

                End Try

                ' A failed item is returned without triggering the max-rows callback below.
                If Not cacheItem.Success Then Return cacheItem

            End If

            ' Fires for both fresh and cached results, so the caller is told about truncation
            ' every time.
            If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

            Return cacheItem

        Finally

            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class
End Namespace
