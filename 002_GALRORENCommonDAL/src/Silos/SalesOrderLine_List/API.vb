' Serves sales-order line lists from an in-memory cache and runs the stored procedure only when no
' usable entry exists. Get first drops expired entries, then picks the latest-expiring compatible
' entry. On a miss it runs the procedure with all five arguments, trims the table to the
' configured row limit, stores the entry in the shared CacheItemList and finalises it. Every
' successful path ends in CacheItem.ApplyLinq, which narrows the stored rows to the requested
' status, contract and service type, so callers get a filtered copy rather than the cached entry.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent

Namespace Silos.SalesOrderLine_List

Public Class API

#Region "Properties & Constructors"

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by every Get call on this instance. Entries stay here until a later Get finds that
    ''' their ExpiryDateTime has passed.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_List"

    ''' <summary>
    ''' True only when exactly one entry carries the given ID. IDs come from Date.Now.Ticks at the
    ''' moment an entry is loaded.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' SalesOrderID and FilterAssetMatchTypeID are only passed to the procedure. The other three
    ''' are also applied again in memory by ApplyLinq, which treats Nothing as no filter.
    ''' </summary>
    Public Function [Get](Optional SalesOrderID As Integer? = Nothing, Optional AssetStatusID As Integer? = Nothing, Optional FilterAssetMatchTypeID As Integer? = Nothing, Optional OriginalServiceContractID As Integer? = Nothing, Optional OriginalServiceTypeID As Integer? = Nothing) As CacheItem

        ' This fresh item is used only if no cached entry is chosen below. The later MasterData
        ' check decides whether the database must be queried.
        Dim cacheItem As CacheItem = New CacheItem(SalesOrderID, AssetStatusID, FilterAssetMatchTypeID, OriginalServiceContractID, OriginalServiceTypeID)
        cacheItem.ProcName = "usp_GetSalesOrderLine_List"
        cacheItem.RootName = "SalesOrderLine_List"
        cacheItem.RootDisplayName = "SalesOrderLine_List"

        Dim errMessage As String = Nothing
        APSV.LastActivityDateTime = Date.Now

        Try

            ' Remove expired items:
            For i As Integer = 1 To CacheItemList.Count
                ' Count is read once, so each entry present at the start is taken once from the
                ' front and, if unexpired, added again at the back of the default queue ordering.
                ' Expired entries are simply not added back.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Most recently created matching item if available:
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' If current item was limited to max rows only use cache item if parameters are the same
                If item.IsMaxRows Then
                    ' A truncated entry holds only the first MaxRows rows, so in-memory filtering
                    ' could miss rows. Reuse therefore needs all five arguments to be equal; for
                    ' example, a cached AssetStatusID of Nothing does not serve a request for 3.
                    If Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) OrElse Not GeneralHelpers.ExactMatch(item.AssetStatusID, AssetStatusID) OrElse Not GeneralHelpers.ExactMatch(item.FilterAssetMatchTypeID, FilterAssetMatchTypeID) OrElse Not GeneralHelpers.ExactMatch(item.OriginalServiceContractID, OriginalServiceContractID) OrElse Not GeneralHelpers.ExactMatch(item.OriginalServiceTypeID, OriginalServiceTypeID) Then
                        Continue For
                    End If
                    cacheItem = item
                    Exit For
                Else
                    ' If is a fixed set of params, check they match AND ALSO that the item has not been linq-ed down (as this should only happen if the set is max rows !)
                    If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) AndAlso (Not item.AssetStatusID.HasValue OrElse GeneralHelpers.ExactMatch(item.AssetStatusID, AssetStatusID)) AndAlso GeneralHelpers.ExactMatch(item.FilterAssetMatchTypeID, FilterAssetMatchTypeID) AndAlso (Not item.OriginalServiceContractID.HasValue OrElse GeneralHelpers.ExactMatch(item.OriginalServiceContractID, OriginalServiceContractID)) AndAlso (Not item.OriginalServiceTypeID.HasValue OrElse GeneralHelpers.ExactMatch(item.OriginalServiceTypeID, OriginalServiceTypeID)) Then
                        ' For a full entry, SalesOrderID and FilterAssetMatchTypeID must match
                        ' exactly. An entry loaded with Nothing for status, contract or service
                        ' type is accepted for any requested value, because ApplyLinq filters on
                        ' those three afterwards. For example, cached (10, Nothing) serves a
                        ' request for (10, 3), but cached (10, 2) does not.
                        cacheItem = item
                        Exit For
                    End If
                End If

            Next

            ' Get data from Db if required
            If cacheItem.MasterData Is Nothing Then

                ' The tick count becomes the entry's key for CacheExists. Timeout, expiry and row
                ' limit come from per-procedure settings.
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_List)
                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_List)
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_List)

                Dim dbConnection As Framework.Connection = New Framework.Connection()
                Dim sqlcmd As SqlCommand
                Dim sqlDa As SqlDataAdapter = New SqlDataAdapter()
                Dim sqlDt As DataTable = New DataTable()
                Dim requestID = Date.Now.Ticks
                ' SQLParameters builds a new list on every read, so Parameters and the command
                ' below each get their own list.
                cacheItem.Parameters = cacheItem.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception, which the general Catch records
                    ' through Finalise.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    sqlcmd = New SqlCommand()
                    With sqlcmd
                        .Connection = dbConnection.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = cacheItem.QueryTimeout
                        .CommandText = cacheItem.ProcName
                        .Parameters.AddRange(cacheItem.SQLParameters.ToArray) ' Send sql params
                    End With

                    sqlDa.SelectCommand = sqlcmd
                    sqlDt.BeginLoadData()
                    sqlDa.Fill(sqlDt)
                    sqlDt.EndLoadData()

                    ' Limit number of rows returned if required
                    Dim rowCount As Integer = sqlDt.Rows.Count
                    ' For example, with MaxRows 500 and 800 rows returned, IsMaxRows is set and
                    ' only the first 500 rows are kept. The flag limits later reuse to identical
                    ' arguments.
                    If rowCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        sqlDt = sqlDt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                    End If

                    ' Only a load that gets this far reaches the cache add. An exception thrown
                    ' earlier skips it, so failed loads are never cached.
                    cacheItem.MasterData = sqlDt

                    ' Create new cacheItem and add to the cache
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(errMessage, requestID)


                Catch sqlEx As SqlException
                    ' Finalise receives SQL and general exceptions in different optional slots.
                    ' Its outcome is read back through Success below.
                    cacheItem.Finalise(errMessage, requestID, , , sqlEx)
                Catch ex As Exception
                    cacheItem.Finalise(errMessage, requestID, , ex)
                Finally
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                    sqlDa.Dispose()
                End Try


                ' Return with an error if call fails
                If Not cacheItem.Success Then
                    ' A failed load returns the unfiltered item directly, which skips the max-rows
                    ' handler and ApplyLinq.
                    Return cacheItem
                End If

            End If

            ' Return with max rows if applicable
            If cacheItem.IsMaxRows Then
                ' Raised both for freshly truncated entries and for reused truncated ones.
                APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            ' Return result of call after applying filters:
            Return cacheItem.ApplyLinq(AssetStatusID, OriginalServiceContractID, OriginalServiceTypeID)


        Finally

            ' Runs on every exit, including error returns and exceptions. The matching show call
            ' happens only when the database is queried.
            APSV.HideDALHourGlass?.Invoke()

        End Try


    End Function

#End Region

End Class

Public Class CacheExpiry

End Class
End Namespace
