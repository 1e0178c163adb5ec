' Serves the ClientInvoiceSummaryLine_FullList result set from an in-memory cache keyed on
' ClientInvoiceID, and calls the stored procedure only on a miss. Get first drops expired items
' from CacheItemList. It then reuses the latest-expiring item whose key matches; otherwise it
' fills a DataTable from the database, trims it to the configured row limit, caches it and
' finalises it. APSV callbacks show and hide a busy indicator and report truncated results. The
' credentials passed to the constructor are read on each database fetch.
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceSummaryLine_FullList
Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared across calls to Get. Items are added only after a successful fill, and CacheExists
    ''' looks them up by CacheItemID.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of ClientInvoiceSummaryLine_FullList.CacheItem)

    Friend Property CacheName As String = "ClientInvoiceSummaryLine_FullList"

    ''' <summary>
    ''' True only when exactly one cached item has the given CacheItemID, which is the Ticks value
    ''' stamped when that item was fetched.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Overloads Function [Get](Optional ByVal ClientInvoiceID As Integer? = Nothing) As ClientInvoiceSummaryLine_FullList.CacheItem

        Dim newItem As New ClientInvoiceSummaryLine_FullList.CacheItem(ClientInvoiceID)
        With newItem
            .ProcName = "usp_GetClientInvoiceSummaryLine_FullList"
            .RootName = "ClientInvoiceSummaryLine_FullList"
            .RootDisplayName = "ClientInvoiceSummaryLine_FullList"
        End With

        Dim ErrorMessage As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ''Clear any out of date items
            For pass As Integer = 1 To Me.CacheItemList.Count
                ' The pass count is fixed before the loop starts. Each pass takes one item and
                ' re-adds it only if it has not expired, so expired items are dropped by simply
                ' not being put back.
                Dim existingItem As ClientInvoiceSummaryLine_FullList.CacheItem = Nothing
                ' Stops the pruning once nothing more can be taken.
                If Not Me.CacheItemList.TryTake(existingItem) Then Exit For
                If existingItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(existingItem)
            Next

            ''Get most recent version of the object for this key
            For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Items are visited latest expiry first, so the freshest match wins. In both
                ' branches an item is reused only when its ClientInvoiceID passes ExactMatch
                ' against the argument.
                If existingItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(existingItem.ClientInvoiceID, ClientInvoiceID) Then Continue For
                    newItem = existingItem
                    Exit For
                Else
                    If GeneralHelpers.ExactMatch(existingItem.ClientInvoiceID, ClientInvoiceID) Then
                        newItem = existingItem
                        Exit For
                    End If
                End If
            Next

            ''Go to the DB to get if necessary
            If newItem.MasterData Is Nothing Then

                ' A new item has no MasterData, so reaching here means nothing matched. The Ticks
                ' stamp becomes the ID that CacheExists looks up.
                newItem.CacheItemID = Date.Now.Ticks ''Setting the current cachedate
                newItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceSummaryLine_FullList)
                newItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceSummaryLine_FullList)
                newItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceSummaryLine_FullList)

                Dim dbConn As New GALROREN.Common.DAL.Framework.Connection
                Dim sqlDA As New SqlClient.SqlDataAdapter
                Dim cachedDataTable As New DataTable

                Dim queryStarted As Long = Date.Now.Ticks

                ' Each read of SQLParameters builds a new list through CreateParameter, so this
                ' stored list and the one added to the command are separate lists.
                newItem.Parameters = newItem.SQLParameters() ''**DEBUG PURPOSES**

                Try

                    APSV.ShowDALHourGlass?.Invoke()
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    Dim command As New SqlClient.SqlCommand() ''Calling a proc
                    With command
                        .Connection = dbConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = newItem.QueryTimeout
                        .CommandText = newItem.ProcName
                        .Parameters.AddRange(newItem.SQLParameters().ToArray)
                    End With

                    sqlDA.SelectCommand = command
                    cachedDataTable.BeginLoadData()
                    sqlDA.Fill(cachedDataTable)
                    cachedDataTable.EndLoadData()

                    Dim cachedRowsCount As Integer = cachedDataTable.Rows.Count
                    ' This is Nothing when no limit is configured, and the If below treats Nothing
                    ' as false. Example: MaxRows 500 with 501 rows returned gives True, and the
                    ' table is cut to its first 500 rows.
                    Dim isMaxRows As Boolean? = If(newItem.MaxRows Is Nothing, Nothing, (cachedRowsCount > newItem.MaxRows.Value))

                    If isMaxRows Then
                        newItem.IsMaxRows = True
                        cachedDataTable = cachedDataTable.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable()
                    End If

                    newItem.MasterData = cachedDataTable

                    ' The item joins the cache only after the fill has succeeded. On an exception,
                    ' Finalise records the error and nothing is cached.
                    CacheItemList.Add(newItem)
                    newItem.Finalise(ErrorMessage, queryStarted)

                Catch SQLex As SqlClient.SqlException
                    newItem.Finalise(ErrorMessage, queryStarted, , , SQLex)
                Catch ex As Exception
                    newItem.Finalise(ErrorMessage, queryStarted, , ex)
                Finally
                    dbConn?.CloseConn()
                    dbConn.Dispose()
                    sqlDA.Dispose()
                End Try

                ' A failed item is returned at once, skipping the max-rows handler.
                If newItem.Success = False Then Return newItem

            End If

            If newItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(newItem)
            End If

            Return newItem

        Finally
            ' Runs on every return, including cache hits where the indicator was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        MyBase.New()
        Me._appDbCredentials = appDbCredentials
    End Sub

End Class
End Namespace
