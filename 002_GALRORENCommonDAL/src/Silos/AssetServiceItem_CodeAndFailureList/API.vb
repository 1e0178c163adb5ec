' Serves the results of the usp_GetAssetServiceItem_CodeAndFailureList stored procedure through an
' in-memory cache shared by every call on one API instance. Get first drops expired entries. It
' then looks for a cached result whose filters cover the request, and queries the database and
' caches the new result only when none fits. Before returning, cached rows are narrowed to the
' requested filters by ApplyLinq, so one broad query can serve several narrower requests.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.AssetServiceItem_CodeAndFailureList

    Public Class API

        ''' <summary>
        ''' Supplies the server, database and login used each time Get has to open a connection.
        ''' </summary>
        ReadOnly _appDbCredentials As AppDBCredentials
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Shared by every Get call on this instance; entries are taken out and put back during
        ''' each purge.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetServiceItem_CodeAndFailureList"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Counts matches rather than stopping at the first, so the result is False both
                ' when the ID is absent and when two entries share it; IDs are taken from
                ' Date.Now.Ticks when a result is loaded.
                Return CacheItemList.Where(Function(ci As CacheItem) ci.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' IsInStock and IsLast are plain Booleans, so passing Nothing gives False, which cannot be
        ''' told apart from not filtering on them.
        ''' </summary>
        Public Function [Get](Optional ProcessedFromDate As Date? = Nothing, Optional ProcessedToDate As Date? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional FailureCategoryID As Integer? = Nothing, Optional FilterAssetServiceItemStatusID As Integer? = Nothing, Optional IsInStock As Boolean = Nothing, Optional IsLast As Boolean = Nothing, Optional RepairSuccessYNAnswerID As Integer? = Nothing, Optional ServiceContractID As Integer? = Nothing, Optional ServiceItemTypeID As Integer? = Nothing) As CacheItem

            ' Describes the request; it is replaced by a fitting cached entry, or else filled from
            ' the database below.
            Dim ci As New CacheItem(ProcessedFromDate, ProcessedToDate, AssetModelID, AssetSerialNo, AssetTypeID, ConsignmentClientID, FailureCategoryID, FilterAssetServiceItemStatusID, IsInStock, IsLast, RepairSuccessYNAnswerID, ServiceContractID, ServiceItemTypeID)
            ci.ProcName = "usp_GetAssetServiceItem_CodeAndFailureList"
            ci.RootName = "AssetServiceItem_CodeAndFailureList"
            ci.RootDisplayName = "AssetServiceItem_CodeAndFailureList"

            Dim sourceName As String = Nothing

            APSV.LastActivityDateTime = Date.Now 'update the last activity date
            Try

                'purge expired cache entries
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' The loop bound is read once, so each entry present at the start is taken
                    ' once and put back only if it has not expired; expired entries are simply not
                    ' re-added.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Entries expiring last are tried first, so the most recently loaded fitting
                ' result wins.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(c As CacheItem) c.ExpiryDateTime)

                    ' A truncated entry lacks the rows beyond MaxRows, which may be exactly the
                    ' rows another filter set needs, so it is reused only when every filter
                    ' matches.
                    If item.IsMaxRows Then

                        If Not ExactMatch(item.ProcessedFromDate, ProcessedFromDate) _
                            OrElse Not ExactMatch(item.ProcessedToDate, ProcessedToDate) _
                            OrElse Not ExactMatch(item.AssetModelID, AssetModelID) _
                            OrElse Not ExactMatch(item.AssetSerialNo, AssetSerialNo) _
                            OrElse Not ExactMatch(item.AssetTypeID, AssetTypeID) _
                            OrElse Not ExactMatch(item.ConsignmentClientID, ConsignmentClientID) _
                            OrElse Not ExactMatch(item.FailureCategoryID, FailureCategoryID) _
                            OrElse Not ExactMatch(item.FilterAssetServiceItemStatusID, FilterAssetServiceItemStatusID) _
                            OrElse Not ExactMatch(item.IsInStock, IsInStock) _
                            OrElse Not ExactMatch(item.IsLast, IsLast) _
                            OrElse Not ExactMatch(item.RepairSuccessYNAnswerID, RepairSuccessYNAnswerID) _
                            OrElse Not ExactMatch(item.ServiceContractID, ServiceContractID) _
                            OrElse Not ExactMatch(item.ServiceItemTypeID, ServiceItemTypeID) Then

                            Continue For

                        Else
                            ci = item
                            Exit For
                        End If

                    Else
                        ' An untruncated entry holds every row for its dates, type, client and
                        ' status, so those must match. Each narrowing filter the entry was loaded
                        ' without (no value, Nothing or False) accepts any request value, because
                        ' ApplyLinq narrows later; an entry loaded with no AssetModelID serves a
                        ' request for model 7.
                        If ExactMatch(item.ProcessedFromDate, ProcessedFromDate) _
                            AndAlso ExactMatch(item.ProcessedToDate, ProcessedToDate) Then

                            If Not item.AssetModelID.HasValue OrElse ExactMatch(item.AssetModelID, AssetModelID) Then
                                If item.AssetSerialNo Is Nothing OrElse ExactMatch(item.AssetSerialNo, AssetSerialNo) Then
                                    If ExactMatch(item.AssetTypeID, AssetTypeID) _
                                        AndAlso ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then

                                        If Not item.FailureCategoryID.HasValue OrElse ExactMatch(item.FailureCategoryID, FailureCategoryID) Then
                                            If ExactMatch(item.FilterAssetServiceItemStatusID, FilterAssetServiceItemStatusID) Then
                                                ' For these Booleans, an entry loaded with False
                                                ' covers both False and True requests, while one
                                                ' loaded with True serves only True.
                                                If Not item.IsInStock OrElse item.IsInStock = IsInStock Then
                                                    If Not item.IsLast OrElse item.IsLast = IsLast Then
                                                        If Not item.RepairSuccessYNAnswerID.HasValue OrElse ExactMatch(item.RepairSuccessYNAnswerID, RepairSuccessYNAnswerID) Then
                                                            If Not item.ServiceContractID.HasValue OrElse ExactMatch(item.ServiceContractID, ServiceContractID) Then
                                                                If Not item.ServiceItemTypeID.HasValue OrElse ExactMatch(item.ServiceItemTypeID, ServiceItemTypeID) Then
                                                                    ci = item
                                                                    Exit For
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' Entries join the cache only after MasterData is set, so Nothing here means no
                ' cached entry fitted and the procedure must run.
                If ci.MasterData Is Nothing Then

                    ' These ticks become the ID that the indexer looks up.
                    ci.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache lifetime and row cap are each read per procedure from the
                    ' data layer.
                    ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetServiceItem_CodeAndFailureList)
                    ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetServiceItem_CodeAndFailureList)
                    ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetServiceItem_CodeAndFailureList)

                    Dim conn As New Connection
                    Dim sc As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable    'the data from the table, returned as individual cols for each record

                    'used for monitoring long-running queries
                    Dim trackingGUID As Long = Date.Now.Ticks

                    ci.Parameters = ci.SQLParameters

                    Try
                        'show the "doing work" cursor
                        If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()

                        'sanity check 
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        'create command object
                        sc = New SqlCommand
                        sc.Connection = conn.Conn
                        sc.CommandType = CommandType.StoredProcedure
                        sc.CommandTimeout = ci.QueryTimeout
                        sc.CommandText = ci.ProcName
                        sc.Parameters.AddRange(ci.SQLParameters.ToArray)

                        'create a Dataadapter
                        da.SelectCommand = sc

                        'load the table
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Check for MaxRows
                        Dim rowCnt As Integer = dt.Rows.Count

                        ' With MaxRows 500 and 650 rows returned, the first 500 are kept in the
                        ' order the procedure produced them, and the entry is flagged as
                        ' truncated.
                        If rowCnt > ci.MaxRows Then
                            ci.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
                        End If

                        ci.MasterData = dt
                        ' Reached only after a successful fill, so failed loads never enter the
                        ' cache.
                        CacheItemList.Add(ci)

                        ci.Finalise(sourceName, trackingGUID, Nothing, Nothing, Nothing, False)

                    Catch sex As SqlException
                        ' The exception goes to Finalise in the argument slot for its kind, SQL
                        ' errors apart from all others.
                        ci.Finalise(sourceName, trackingGUID, Nothing, Nothing, sex, False)

                    Catch ex As Exception
                        ci.Finalise(sourceName, trackingGUID, Nothing, ex, Nothing, False)

                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load is returned as it stands, skipping the truncation handler and
                    ' ApplyLinq.
                    If Not ci.Success Then Return ci

                End If

                ' Also runs on cache hits, so the handler is told each time a truncated result is
                ' served.
                If ci.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(ci)
                End If

                ' Only the eight filters that the loose match lets differ from the entry are
                ' passed on; dates, type, client and status were already fixed by the query.
                Return ci.ApplyLinq(AssetModelID, AssetSerialNo, FailureCategoryID, IsInStock, IsLast, RepairSuccessYNAnswerID, ServiceContractID, ServiceItemTypeID)

            Finally
                'hide the "doing work" cursor
                If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
            End Try

        End Function


    End Class


    Public Class CacheExpiry

    End Class

End Namespace
