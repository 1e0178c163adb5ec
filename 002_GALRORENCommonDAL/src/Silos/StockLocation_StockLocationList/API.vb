Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_StockLocationList
''' <summary>
''' Each instance keeps its own cache list, so entries are shared only by callers of the same API
''' object.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_StockLocationList"
    ''' <summary>
    ''' True only when exactly one cached item has this id; two items with the same id give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
    ''' <summary>
    ''' Get Stock Locations
    ''' </summary>
    ''' <returns></returns>
    Public Function [Get](Optional IsActive As Boolean = False, Optional LocationID As Integer? = Nothing, Optional StockLocationName As String = Nothing, Optional IsNotUnknown As Boolean = Nothing, Optional LastStocktakeDateFrom As Date? = Nothing, Optional LastStocktakeDateTo As Date? = Nothing) As CacheItem
        'Optional parameters are passed to the API to identify any preexisting cache entries based on the APIs SQL parameter e.g. GetInvoice(invoiceID as integer)
        'Optional parameters are passed to ApplyLinq for further filtering of the Cache based on optional parameters that are not SQL parameters e.g. GetInvoice (invoiceID as integer, invoiceNumber as string), in this case, invoiceNumber is an optional parameter that is not a SQL Parameter for the usp_GetInvoice stored proc, the Cache will be identifed with invoiceID and then filtered for invoiceNumber when ApplyLinq is called
        ''' Init response object
        Dim response As New CacheItem(IsActive, LocationID, StockLocationName, IsNotUnknown, LastStocktakeDateFrom, LastStocktakeDateTo)
        response.ProcName = "usp_GetStockLocation_StockLocationList"
        response.RootName = "StockLocation_StockLocationList"
        response.RootDisplayName = "StockLocation_StockLocationList"
        Dim currentUserName As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            'Remove expired cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next
            'Get the newest cache item (or newest exact match on multiple pages of the report list) within the configured expiry
            For Each item In CacheItemList.OrderByDescending(Function(ci As CacheItem) ci.ExpiryDateTime)
                ' A capped item lacks rows beyond MaxRows, so filtering it cannot answer other
                ' parameters; all six must match exactly.
                If item.IsMaxRows Then
                'Return the item, if it is within the Mx rows (report list items)

                    If Not GeneralHelpers.ExactMatch(item.IsActive, IsActive) OrElse
                    Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) OrElse
                    Not GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName) OrElse
                    Not GeneralHelpers.ExactMatch(item.IsNotUnknown, IsNotUnknown) OrElse
                    Not GeneralHelpers.ExactMatch(item.LastStocktakeDateFrom, LastStocktakeDateFrom) OrElse
                    Not GeneralHelpers.ExactMatch(item.LastStocktakeDateTo, LastStocktakeDateTo) Then
                        Continue For
                    Else
                        response = item
                        Exit For
                    End If
                Else ' or return the first refdata item found with exact parameters
                    ' An uncapped item fetched with IsActive or IsNotUnknown False, or with no
                    ' name, holds a superset and can serve stricter requests through ApplyLinq.
                    ' LocationID and the date range are applied only in SQL, so they must match
                    ' exactly.
                    If (Not item.IsActive OrElse item.IsActive = IsActive) AndAlso
(GeneralHelpers.ExactMatch(item.LocationID, LocationID)) AndAlso
 (item.StockLocationName Is Nothing OrElse GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName)) AndAlso
    (Not item.IsNotUnknown OrElse item.IsNotUnknown = IsNotUnknown) AndAlso
 (GeneralHelpers.ExactMatch(item.LastStocktakeDateFrom, LastStocktakeDateFrom) AndAlso GeneralHelpers.ExactMatch(item.LastStocktakeDateTo, LastStocktakeDateTo)) Then
                        response = item
                        Exit For
                    End If
                End If
            Next
            ' Call to go doa if a valid response was not found in the Cache
            If response.MasterData Is Nothing Then
                ' Ticks give the id, so two loads in the same tick would share one.
                response.CacheItemID = Date.Now.Ticks
                response.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockLocationList)
                response.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockLocationList)
                response.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockLocationList)
                Dim GALRORENConn As New GALROREN.Common.DAL.Framework.Connection()
                Dim GALRORENComm As SqlCommand
                Dim GALRORENAdaptor As New SqlDataAdapter
                Dim GALRORENTable As New DataTable
                Dim startTime As Long = Date.Now.Ticks
                response.Parameters = response.SQLParameters
                Try
                    ' Shown before connecting so the wait indicator covers the open, the query and
                    ' the fill.
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not GALRORENConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(GALRORENConn.ConnectionError)
                    GALRORENComm = New SqlCommand
                    With GALRORENComm
                        .Connection = GALRORENConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = response.QueryTimeout
                        .CommandText = response.ProcName
                        .Parameters.AddRange(response.SQLParameters.ToArray)
                    End With
                    GALRORENAdaptor.SelectCommand = GALRORENComm
                    GALRORENTable.BeginLoadData()
                    GALRORENAdaptor.Fill(GALRORENTable)
                    GALRORENTable.EndLoadData()
                    ' Example: MaxRows 500 with 620 rows returned keeps the first 500 in procedure
                    ' order and sets IsMaxRows.
                    Dim MxRows = GALRORENTable.Rows.Count
                    If response.MaxRows IsNot Nothing AndAlso MxRows > response.MaxRows Then
                        response.IsMaxRows = True
                        GALRORENTable = (From row As DataRow In GALRORENTable Take response.MaxRows).CopyToDataTable
                    End If
                    response.MasterData = GALRORENTable
                    ' Only a successful fill reaches this line, so failed loads are never cached.
                    CacheItemList.Add(response)
                    response.Finalise(currentUserName, startTime, Nothing, Nothing, Nothing, False)
                    'Handle specific SQL Server exceptions
                Catch SqlExp As SqlException

                    ' Errors are recorded on the response instead of rethrown; callers see them
                    ' through Success.
                    response.Finalise(currentUserName, startTime, Nothing, Nothing, SqlExp, False)
                    'Handle general exceptions
                Catch ex As Exception
                    response.Finalise(currentUserName, startTime, Nothing, ex, Nothing, False)
                Finally
                    'Close connections
                    If GALRORENConn IsNot Nothing Then
                        GALRORENConn.CloseConn()
                    End If
                    GALRORENConn.Dispose()
                    GALRORENAdaptor.Dispose()
                End Try
                ' Failed loads skip ApplyLinq and the max-rows handler, since they have no table
                ' to filter.
                If Not response.Success Then
                    'Return empty item if unsuccessful
                    Return response
                End If
            End If
            ' Runs for capped items served from cache as well as for fresh loads.
            If response.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(response)
            End If
            'Return result with further filtering based on any optional parameters that are not SQLParameters
            Return response.ApplyLinq(IsActive, StockLocationName, IsNotUnknown)
        Finally
            ' In Finally so the indicator is hidden on every return, including cache hits and
            ' failures.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
