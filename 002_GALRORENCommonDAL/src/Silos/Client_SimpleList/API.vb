' Serves the client simple list through a cache of CacheItem results kept on each API instance.
' Get finds the caller's user name when a web user ID is given, drops expired items from
' CacheItemList, and then looks for a cached item whose stored query covers the request. Only when
' none fits does it run usp_GetClient_SimpleList, cap the rows and add the new item to the cache.
' On success, CacheItem.ApplyLinq then trims the master data to the requested filters and row
' security, so the caller gets a new item rather than the cached one.
Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.Client_SimpleList
Public Class API
    ''' <summary>
    ''' Login details used to open a new connection for each query the cache cannot answer.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Results cached on this API instance and used by all of its calls; BlockingCollection lets
    ''' concurrent callers use TryTake and Add.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Client_SimpleList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. No match and duplicate IDs both give
    ''' False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Boolean filters left at Nothing become False, which means no filter, and ClientID Nothing
    ''' likewise means every client. WebUID adds row security and supplies the user name passed to
    ''' Finalise.
    ''' </summary>
    Public Function [Get](
    Optional ClientID As Integer? = Nothing,
    Optional IsActive As Boolean = Nothing,
    Optional IsNotOther As Boolean = Nothing,
    Optional HasClientAssetImport As Boolean = Nothing,
    Optional HasServiceContract As Boolean = Nothing,
    Optional HasActiveConfirmedServiceContract As Boolean = Nothing,
    Optional IsManufacturer As Boolean = Nothing,
    Optional IsMixedRepatStockCage As Boolean = Nothing,
    Optional HasClientInvoiceLineType As Boolean = Nothing,
    Optional WebUID As Integer? = Nothing) As CacheItem


        Dim ci As New CacheItem(ClientID, IsActive, IsNotOther, HasClientAssetImport, HasServiceContract, HasActiveConfirmedServiceContract, IsManufacturer, IsMixedRepatStockCage, HasClientInvoiceLineType)

        ci.ProcName = "usp_GetClient_SimpleList"
        ci.RootName = "Client_SimpleList"
        ci.RootDisplayName = "Client_SimpleList"

        Dim userName As String = Nothing

        ' Set before any early return, so every call counts as activity, whether it is cached or
        ' not.
        Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try

            ' On a web host the user must be identified; without WebUID the item is finalised and
            ' returned with no data and no query run.
            If (Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue) Then
                ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)

                Return ci
            End If

            'Get user name
            If WebUID.HasValue Then
                Dim rsCI = Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                ' A failed user lookup ends the call, with the lookup's error recorded on the
                ' item.
                If Not rsCI.Success Then
                    ci.Finalise(userName, Nothing, rsCI.ExtendedErrorMessage, Nothing, Nothing, False)

                    Return ci
                End If
                ' Reads the first row only, so a successful lookup is expected to return at least
                ' one row.
                userName = rsCI.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'Remove expired cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Each pass takes one item and puts it back only if it has not expired. The loop
                ' bound is read once, so with 5 items each of the 5 is taken from the front of the
                ' queue and re-added at the back in turn. Expired items are simply not put back.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            'Check other cache items for suitable data
            For Each item In CacheItemList.OrderByDescending(Function(cacheItem As CacheItem) cacheItem.ExpiryDateTime)
                ' Items that expire latest are tried first. A truncated item holds only its first
                ' MaxRows rows, so narrowing it locally could miss rows. It is therefore reused
                ' only when every filter matches the request exactly.
                If item.IsMaxRows Then
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) _
                    OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.IsActive, IsActive) _
                    OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.IsNotOther, IsNotOther) _
                    OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasClientAssetImport, HasClientAssetImport) _
                    OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasServiceContract, HasServiceContract) _
                    OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasActiveConfirmedServiceContract, HasActiveConfirmedServiceContract) _
                    OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.IsManufacturer, IsManufacturer) _
                    OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.IsMixedRepatStockCage, IsMixedRepatStockCage) _
                    OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasClientInvoiceLineType, HasClientInvoiceLineType) Then
                        Continue For
                    End If

                    ci = item
                    Exit For
                End If

                ' For a complete item, each filter it was queried with must be either off or equal
                ' to the request, so its rows are a superset of what is asked. Example: an item
                ' cached with IsActive False serves a request for IsActive True, because ApplyLinq
                ' will drop the inactive rows. An item cached with IsActive True cannot serve a
                ' request for IsActive False.
                If item.ClientID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                If item.IsActive AndAlso item.IsActive <> IsActive Then Continue For
                If item.IsNotOther AndAlso item.IsNotOther <> IsNotOther Then Continue For
                If item.HasClientAssetImport AndAlso item.HasClientAssetImport <> HasClientAssetImport Then Continue For
                If item.HasServiceContract AndAlso item.HasServiceContract <> HasServiceContract Then Continue For
                If item.HasActiveConfirmedServiceContract AndAlso item.HasActiveConfirmedServiceContract <> HasActiveConfirmedServiceContract Then Continue For
                If item.IsManufacturer AndAlso item.IsManufacturer <> IsManufacturer Then Continue For
                If item.IsMixedRepatStockCage AndAlso item.IsMixedRepatStockCage <> IsMixedRepatStockCage Then Continue For
                If item.HasClientInvoiceLineType AndAlso item.HasClientInvoiceLineType <> HasClientInvoiceLineType Then Continue For

                ci = item
                Exit For
            Next

            ' Items enter the cache only after MasterData is set, so Nothing here means no cached
            ' item fitted and the database must be queried.
            If ci.MasterData Is Nothing Then
                ci.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row cap are looked up for this stored procedure.
                ci.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_SimpleList)
                ci.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_SimpleList)
                ci.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_SimpleList)

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable

                Dim queryStartDateTime = Date.Now.Ticks

                ' SQLParameters builds a new list on every read, so the list stored here and the
                ' one added to the command below are separate lists.
                ci.Parameters = ci.SQLParameters

                Try
                    Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception, so the general Catch below
                    ' records it on the item.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = ci.QueryTimeout,
                        .CommandText = ci.ProcName
                    }
                    cmd.Parameters.AddRange(ci.SQLParameters.ToArray)

                    da.SelectCommand = cmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim rowCount = dt.Rows.Count
                    ' Example: with MaxRows 1000 and 1500 rows returned, the first 1000 are kept.
                    ' The item is flagged so that later calls reuse it only for identical filters.
                    If rowCount > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
                    End If

                    ci.MasterData = dt

                    ' Reached only after a successful fill, so an exception anywhere above keeps a
                    ' failed query out of the cache.
                    CacheItemList.Add(ci)
                    ci.Finalise(userName, queryStartDateTime, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlClient.SqlException
                    ' SQL errors and other errors go to different Finalise arguments, so the item
                    ' can report them separately.
                    ci.Finalise(userName, queryStartDateTime, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    ci.Finalise(userName, queryStartDateTime, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed query returns the item unfiltered, carrying its error, instead of
                ' passing it to ApplyLinq.
                If Not ci.Success Then Return ci
            End If

            ' The truncation hook runs for cached items and newly queried items alike.
            If ci.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(ci)

            ' ApplyLinq builds a new item filtered to this request and to the user's allowed
            ' clients, leaving the cached table unchanged.
            Return ci.ApplyLinq(ClientID, IsActive, IsNotOther, HasClientAssetImport, HasServiceContract, HasActiveConfirmedServiceContract, IsManufacturer, IsMixedRepatStockCage, HasClientInvoiceLineType, WebUID)
        Finally
            ' Runs on every exit, including the early returns that happen before the hourglass is
            ' shown.
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
