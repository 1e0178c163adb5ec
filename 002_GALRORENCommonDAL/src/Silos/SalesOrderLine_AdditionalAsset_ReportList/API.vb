' Returns the additional-asset report list, serving it from an in-memory cache where possible and
' otherwise running usp_GetSalesOrderLine_AdditionalAsset_ReportList. Get first drops expired
' entries and then looks newest-first for a cached entry it can reuse. If none is found, it
' queries the database, trims the table to the configured row limit and caches it. Either way the
' caller gets a copy from CacheItem.ApplyLinq, filtered by the requested flags, so the cached
' table is not handed out. The cache list belongs to the API instance and is shared by every call
' on it.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLine_AdditionalAsset_ReportList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' This holds the successful query results for this API instance; Get adds to it and removes
    ''' expired entries from it.
    ''' </summary>
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_AdditionalAsset_ReportList"

    ''' <summary>
    ''' This is true only when exactly one entry has the ID. Two entries sharing an ID give False,
    ''' just as no entry does.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Omitted Boolean flags default to False, because Nothing for a Boolean is False.
    ''' </summary>
    Public Function [Get](Optional IsDisposal As Boolean = Nothing, Optional IsTriageRefurbishment As Boolean = Nothing, Optional SalesOrderID As Integer? = Nothing) As CacheItem
        Dim currentItem = New CacheItem(IsDisposal, IsTriageRefurbishment, SalesOrderID)
        currentItem.ProcName = "usp_GetSalesOrderLine_AdditionalAsset_ReportList"
        currentItem.RootName = "SalesOrderLine_AdditionalAsset_ReportList"
        currentItem.RootDisplayName = "SalesOrderLine_AdditionalAsset_ReportList"


        Dim errorMessage As String = Nothing

        ' This is stamped on every call, cache hits included.
        Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
        Try

            ' Remove all expired items
            For i As Integer = 1 To Me.CacheItemList.Count
                ' The bound is read once, so each entry present at the start is taken and re-added
                ' at most once. The default backing store is a FIFO queue, so a kept entry goes to
                ' the back and is not taken again within this pass.
                Dim item As CacheItem = Nothing
                If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
            Next

            ' Check if there is an existing cacheItem, grab the first newest one
            For Each item In (From i In Me.CacheItemList Order By i.ExpiryDateTime Descending)
                ' A truncated entry lacks rows beyond the limit, so it is reused only for an exact
                ' match on all three inputs. Otherwise Continue For skips the broader test below.
                If item.IsMaxRows Then
                    If (Common.Helpers.GeneralHelpers.ExactMatch(item.IsDisposal, IsDisposal)) AndAlso
                       (Common.Helpers.GeneralHelpers.ExactMatch(item.IsTriageRefurbishment, IsTriageRefurbishment)) AndAlso
                       (Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID)) Then
                        currentItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If
                ' A cached flag of False counts as unfiltered, so it can serve either flag value.
                ' For example, an entry for (False, False, 5) serves a request for (True, False,
                ' 5), and ApplyLinq then keeps only the rows whose ISDISPOSAL column is true.
                ' SalesOrderID must always match exactly.
                If (item.IsDisposal = False OrElse item.IsDisposal = IsDisposal) AndAlso
                   (item.IsTriageRefurbishment = False OrElse item.IsTriageRefurbishment = IsTriageRefurbishment) AndAlso
                   (Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID)) Then
                    currentItem = item
                    Exit For
                End If
            Next

            ' MasterData is still Nothing only when no cached entry was chosen, because entries
            ' are added to the cache only after their table is set.
            If currentItem.MasterData Is Nothing Then
                ' Build the datatable/cache the result
                currentItem.CacheItemID = Date.Now.Ticks
                currentItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AdditionalAsset_ReportList)
                currentItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AdditionalAsset_ReportList)
                ' The timeout, expiry minutes and row limit all come from per-procedure
                ' configuration.
                currentItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AdditionalAsset_ReportList)

                ' Instantiate a new connection
                Dim dbConn As Framework.Connection = New Framework.Connection
                ' Instantiate a new command
                Dim dbCommand As Microsoft.Data.SqlClient.SqlCommand
                ' Instantiate a new adapater
                Dim dbAdaptor As Microsoft.Data.SqlClient.SqlDataAdapter = New Microsoft.Data.SqlClient.SqlDataAdapter
                ' Declare a result DataTable
                Dim dtResults As DataTable = New DataTable
                ' Get a starting slice for proc time
                Dim startDateTimeTicks = Date.Now.Ticks

                currentItem.Parameters = currentItem.SQLParameters

                Try

                    ' Show the system as busy
                    Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    ' Get a database connection
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' This is caught by the generic handler below and recorded through
                        ' Finalise, not thrown to the caller.
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    ' Setup the command
                    dbCommand = New Microsoft.Data.SqlClient.SqlCommand With {
                    .Connection = dbConn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = currentItem.QueryTimeout,
                    .CommandText = currentItem.ProcName
                }
                    dbCommand.Parameters.AddRange(currentItem.SQLParameters.ToArray)

                    ' Pass the command to the adapater
                    dbAdaptor.SelectCommand = dbCommand

                    ' Setup the dt to load the data
                    dtResults.BeginLoadData()

                    ' Fill the dt with the data
                    dbAdaptor.Fill(dtResults)

                    ' Finish the load on the dt
                    dtResults.EndLoadData()

                    ' Check the maxrows
                    If dtResults.Rows.Count > currentItem.MaxRows Then
                        currentItem.IsMaxRows = True
                        dtResults = dtResults.AsEnumerable().Take(currentItem.MaxRows).CopyToDataTable()
                    End If


                    ' Cache the result
                    currentItem.MasterData = dtResults
                    ' The entry is cached only when the fill succeeds; a failed query leaves the
                    ' cache unchanged.
                    Me.CacheItemList.Add(currentItem)


                    ' Finalise
                    currentItem.Finalise(errorMessage, startDateTimeTicks)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    ' A SqlException goes in the fifth argument and any other exception in the
                    ' fourth, so Finalise can tell them apart.
                    currentItem.Finalise(errorMessage, startDateTimeTicks, , , ex)
                Catch ex As Exception
                    currentItem.Finalise(errorMessage, startDateTimeTicks, , ex)
                Finally
                    ' Close/Dispose of the connection
                    If dbConn IsNot Nothing Then dbConn.CloseConn()
                    dbConn.Dispose()

                    ' Dispose of the adapter
                    dbAdaptor.Dispose()
                End Try

                ' A failed item is returned as is, with no table and not cached, so the caller
                ' must check Success.
                If Not currentItem.Success Then
                    Return currentItem
                End If
            End If

            ' Apply the linq
            If currentItem.IsMaxRows Then
                ' The callback is optional and runs only for truncated results, whether fresh or
                ' cached.
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(currentItem)
            End If
            ' The filter uses the requested flags, not the cached entry's, so a broader cached
            ' entry is narrowed to this request.
            Return currentItem.ApplyLinq(IsDisposal, IsTriageRefurbishment)
        Finally
            ' This runs on every exit, including the early failure return and cache hits where the
            ' hourglass was never shown.
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
