' Serves the sales-order-line repat summary list through an in-memory cache held by each API
' instance. Get drops expired items, then looks for a cached item whose data can answer the
' requested filters. If none fits, it runs the stored procedure, trims the result to the
' configured row limit and caches it. Either way the caller receives a filtered copy built by
' CacheItem.ApplyLinq.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace Silos.SalesOrderLine_RepatSummaryList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance; BlockingCollection lets concurrent callers take
    ''' and add items.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "SalesOrderLine_RepatSummaryList"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries this ID; zero or duplicate matches
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    Public Function [Get](Optional CompositeOwnerClientID As Integer? = Nothing, Optional HasSuggestedOwnerEmailNotSent As Boolean = Nothing, Optional HasActiveRepatAssetSuggestedOwnerRecipient As Boolean = Nothing) As CacheItem

        Dim cacheItem As New CacheItem(CompositeOwnerClientID, HasSuggestedOwnerEmailNotSent, HasActiveRepatAssetSuggestedOwnerRecipient)

        cacheItem.ProcName = "usp_GetSalesOrderLine_RepatSummaryList"
        cacheItem.RootName = "SalesOrderLine_RepatSummaryList"
        cacheItem.RootDisplayName = "SalesOrderLine_RepatSummaryList"

        Dim token As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            ' Cycles through the collection once, taking each item and re-adding it only if it has
            ' not expired, so expired items drop out.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Items with the latest expiry are tried first, so the freshest usable item wins.
            For Each c In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A truncated result lacks the rows past the limit, so it is reused only when all
                ' three filters pass ExactMatch against the request.
                If c.IsMaxRows Then
                    If Not c.CompositeOwnerClientID.ExactMatch(CompositeOwnerClientID) OrElse
                        Not c.HasSuggestedOwnerEmailNotSent.ExactMatch(HasSuggestedOwnerEmailNotSent) OrElse
                        Not c.HasActiveRepatAssetSuggestedOwnerRecipient.ExactMatch(HasActiveRepatAssetSuggestedOwnerRecipient) Then
                        Continue For
                    End If
                    cacheItem = c
                    Exit For
                Else
                    ' An untruncated item is broader when a filter is unset, so a Nothing client
                    ' ID or a False flag matches any request and ApplyLinq narrows it later.
                    ' Comparing a Boolean with Nothing compares it with False, so only a cached
                    ' True must equal the request.
                    If Not c.CompositeOwnerClientID Is Nothing AndAlso Not c.CompositeOwnerClientID.ExactMatch(CompositeOwnerClientID) Then
                        Continue For
                    End If
                    If Not c.HasSuggestedOwnerEmailNotSent = Nothing AndAlso Not c.HasSuggestedOwnerEmailNotSent = HasSuggestedOwnerEmailNotSent Then
                        Continue For
                    End If
                    If Not c.HasActiveRepatAssetSuggestedOwnerRecipient = Nothing AndAlso Not c.HasActiveRepatAssetSuggestedOwnerRecipient = HasActiveRepatAssetSuggestedOwnerRecipient Then
                        Continue For
                    End If
                    cacheItem = c
                    Exit For
                End If
            Next

            If cacheItem.MasterData Is Nothing Then

                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatSummaryList)
                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatSummaryList)
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatSummaryList)

                Dim _conn As New Connection
                Dim _comm As SqlCommand
                Dim _da As New SqlDataAdapter
                Dim _dt As New DataTable
                Dim DALQueryID As Long = Date.Now.Ticks

                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If (_conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False) Then
                        Throw New Exception(_conn.ConnectionError)
                    End If
                    _comm = New SqlCommand With {
                            .Connection = _conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = cacheItem.QueryTimeout,
                                .CommandText = cacheItem.ProcName
                            }
                    ' SQLParameters is read again here, which yields new SqlParameter objects
                    ' separate from the list stored in Parameters.
                    _comm.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    _da.SelectCommand = _comm
                    _dt.BeginLoadData()
                    _da.Fill(_dt)
                    _dt.EndLoadData()

                    ' For example, with MaxRows 500 and 620 returned rows, the first 500 are kept
                    ' and IsMaxRows is set, which restricts later reuse to exact filter matches.
                    If _dt.Rows.Count > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        _dt = _dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                    End If

                    cacheItem.MasterData = _dt
                    ' Only a fill that did not throw reaches this add, so failed queries are never
                    ' cached.
                    Me.CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(token, DALQueryID, Nothing, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    cacheItem.Finalise(token, DALQueryID, Nothing, Nothing, ex, Nothing)

                Catch ex As Exception
                    cacheItem.Finalise(token, DALQueryID, Nothing, ex, Nothing, Nothing)

                Finally
                    If _conn IsNot Nothing Then _conn.CloseConn()
                    _conn.Dispose()
                    _da.Dispose()
                End Try

                ' On failure the item is returned unfiltered, carrying whatever Finalise recorded.
                If Not cacheItem.Success Then
                    Return cacheItem
                End If
            End If
            If cacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            ' Cache hits and fresh loads both return a new item from ApplyLinq, filtered to this
            ' request's parameters.
            Return cacheItem.ApplyLinq(CompositeOwnerClientID, HasSuggestedOwnerEmailNotSent, HasActiveRepatAssetSuggestedOwnerRecipient)
        Finally
            ' Runs on every exit, including the early return and exceptions from the purge or the
            ' filter.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class
End Namespace
