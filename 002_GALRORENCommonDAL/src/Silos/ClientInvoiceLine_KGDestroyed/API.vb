' Serves KGDestroyed rows for a client invoice from an in-memory cache and falls back to the
' usp_GetClientInvoiceLine_KGDestroyed stored procedure on a miss. Get first sweeps expired
' CacheItems out of the shared BlockingCollection. It then looks for a cached item with the same
' ClientInvoiceID, newest expiry first. On a miss it loads a DataTable, trims it to the configured
' maximum row count, and caches the item only when the load succeeds. Truncated results trigger
' the HandleDALIsMaxRows callback, whether they came from the cache or from the database.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceLine_KGDestroyed


    Public Class API

#Region "Declarations"

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

#End Region

#Region "Properties"

        ''' <summary>
        ''' True only when exactly one cached item has the id, which Get sets from the tick count on
        ''' each database load.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As AppDBCredentials)
            MyBase.New()
            CacheItemList = New Concurrent.BlockingCollection(Of CacheItem)
            CacheName = "ClientInvoiceLine_KGDestroyed"
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Methods"

        Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing) As CacheItem

            ' Starts as an empty item carrying the requested key and is replaced by the cached
            ' item on a hit.
            Dim result As New CacheItem(ClientInvoiceID)
            result.ProcName = "usp_GetClientInvoiceLine_KGDestroyed"
            result.RootName = "ClientInvoiceLine_KGDestroyed"
            result.RootDisplayName = "ClientInvoiceLine_KGDestroyed"
            Dim err As String = Nothing

            'Update the LastActivityDateTime on every item... 
            'In the case of API Submits it will be set to Maxvalue and only set when the request completes so that the timer is not expired while the API Proc is running.
            APSV.LastActivityDateTime = DateTime.Now

            Try

                'Remove any EXPIRED cacheitems.
                For i As Integer = 1 To CacheItemList.Count
                    ' Count is read once, so each item present at the start is taken once from the
                    ' queue-backed collection and put back only if its expiry lies in the future;
                    ' if TryTake fails, expiredItem stays Nothing and AndAlso skips the expiry
                    ' check.
                    Dim expiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' Ordering by ExpiryDateTime descending makes the latest-expiring match win when
                ' several items share a ClientInvoiceID.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated item ends up like any other: it is reused on a key match and
                    ' skipped otherwise.
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.ClientInvoiceID, ClientInvoiceID) Then
                            result = cachedItem
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    If GeneralHelpers.ExactMatch(cachedItem.ClientInvoiceID, ClientInvoiceID) Then
                        result = cachedItem
                        Exit For
                    End If
                Next

                ' No data means no cache hit, so the item's id, timeout, expiry and row limit are
                ' set and it is filled from the database.
                If result.MasterData Is Nothing Then
                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(22267)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(22267)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(22267)
                    Dim dbConnection As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim table As New DataTable
                    Dim elapsedTime As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new list on each read, so the parameters kept on the
                    ' result are separate objects from those added to the command.
                    result.Parameters = result.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)
                        command = New SqlCommand() With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        command.Parameters.AddRange(result.SQLParameters.ToArray())
                        adapter.SelectCommand = command
                        table.BeginLoadData()
                        adapter.Fill(table)
                        table.EndLoadData()
                        Dim tableRows = table.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True
                        ' and only the first 500 rows are kept; if MaxRows is Nothing, the
                        ' comparison yields Nothing and no trimming happens.
                        If tableRows > result.MaxRows Then
                            result.IsMaxRows = True
                            table = table.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable()
                        End If
                        result.MasterData = table
                        ' Reached only after a successful fill, so a failed load is never cached.
                        CacheItemList.Add(result)
                        result.Finalise(err, elapsedTime, Nothing, Nothing, Nothing, False)
                    Catch sx As SqlException
                        result.Finalise(err, elapsedTime, Nothing, Nothing, sx, False)
                    Catch x As Exception
                        result.Finalise(err, elapsedTime, Nothing, x, Nothing, False)
                    Finally
                        If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                        dbConnection.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed load returns at once and skips the max-rows callback; the outer
                    ' Finally still hides the hourglass.
                    If Not result.Success Then Return result
                End If

                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

                Return result

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

End Namespace
