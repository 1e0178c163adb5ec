Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework.DataObjectExtensions
Imports GALROREN.Common.WebUtility
Imports System.Diagnostics
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports System.Data.SqlDbType
Imports GALROREN.Common.Constants

Namespace Silos.DispatchLoad_List
''' <summary>
''' Keeps the cache for one set of credentials. Each instance has its own CacheItemList, so results
''' are shared only between calls on the same instance.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchLoad_List"


    ''' <summary>
    ''' True only when exactly one cached item has the id. Zero matches or duplicate ids give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Dim count As Integer = (From item In CacheItemList Where item.CacheItemID = id).Count

            Return (count = 1)
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Returns dataset of dispatch load list based on requested filters. If a CacheItem exists
    ''' that includes the requested filters and the data fetched from the DB, the cache will
    ''' be used instead
    ''' </summary>
    ''' <param name="HaulierID"></param>
    ''' <param name="LoadTypeID"></param>
    Public Function [Get](Optional ByVal HaulierID As Integer? = Nothing,
                          Optional ByVal LoadTypeID As Integer? = Nothing,
                          Optional ByVal DateFrom As DateTime? = Nothing,
                          Optional ByVal DateTo As DateTime? = Nothing,
                          Optional ByVal FilterDispatchLoadStatusID As Integer? = Nothing,
                          Optional ByVal DispatchLoadNo As Integer? = Nothing,
                          Optional ByVal IsChargeable As Boolean = False) As CacheItem

        'cachItem requested to process
        Dim cacheItem As New CacheItem(HaulierID, LoadTypeID, DateFrom, DateTo, FilterDispatchLoadStatusID, DispatchLoadNo, IsChargeable) With
                                      {
                                          .ProcName = "usp_GetDispatchLoad_List",
                                          .RootName = "DispatchLoad_List",
                                          .RootDisplayName = "DispatchLoad_List"
                                      }


        'If CacheItem exists already, return it
        ' (must have same filters)
        Dim ErrMessage As String = Nothing
        APSV.LastActivityDateTime = Date.Now

        ' The Finally runs HideDALHourGlass on every exit, including the early return after a
        ' failed fetch and the cache-hit path where the hourglass was never shown.
        Try
            'Prune any expired cache items to free memory
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            'Process each item, starting with the most recent. If we find a match,
            ' stop processing
            For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                ' A clipped item holds only the first MaxRows rows. Filtering it further could
                ' miss rows, so it is reused only when every filter matches exactly.
                If item.IsMaxRows Then
                    If Not (
                            item.HaulierID.ExactMatch(HaulierID) AndAlso
                            item.LoadTypeID.ExactMatch(LoadTypeID) AndAlso
                            item.DateFrom.ExactMatch(DateFrom) AndAlso
                            item.DateTo.ExactMatch(DateTo) AndAlso
                            item.FilterDispatchLoadStatusID.ExactMatch(FilterDispatchLoadStatusID) AndAlso
                            item.DispatchLoadNo.ExactMatch(DispatchLoadNo) AndAlso
                            item.IsChargeable.ExactMatch(IsChargeable)
                            ) Then Continue For
                    cacheItem = item
                    Exit For
                Else
                    ' A cached item fetched with no haulier holds all hauliers, so ApplyLinq can
                    ' narrow it to the requested one. The same applies to load type and load
                    ' number.
                    If Not (Not item.HaulierID.HasValue OrElse item.HaulierID.ExactMatch(HaulierID)) Then Continue For
                    If Not (Not item.LoadTypeID.HasValue OrElse item.LoadTypeID.ExactMatch(LoadTypeID)) Then Continue For
                    ' ApplyLinq does not filter by dates or status, so these must match exactly.
                    If Not (
                            item.DateFrom.ExactMatch(DateFrom) AndAlso
                            item.DateTo.ExactMatch(DateTo) AndAlso
                            item.FilterDispatchLoadStatusID.ExactMatch(FilterDispatchLoadStatusID)
                        ) Then Continue For
                    If Not (Not item.DispatchLoadNo.HasValue OrElse item.DispatchLoadNo.ExactMatch(DispatchLoadNo)) Then Continue For
                    ' An item fetched with IsChargeable False holds chargeable and non-chargeable
                    ' rows and serves either request. One fetched with True serves only True.
                    If item.IsChargeable Then
                        If Not (item.IsChargeable = IsChargeable) Then Continue For
                    End If

                    ' A hit leaves MasterData set, so the database block below is skipped.
                    cacheItem = item
                    Exit For
                End If
            Next

            ' If cacheItem has no master data yet, it's not from cache, so do DB stuff
            If cacheItem.MasterData Is Nothing Then


                ' The tick count doubles as the cache id.
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchLoad_List)

                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchLoad_List)
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchLoad_List)

                'If we're here the data is not cached yet so we need to do a DB call
                ' and cache the result
                Dim c As New Connection
                Dim Command As SqlCommand
                Dim DA As New SqlDataAdapter
                Dim DT As New DataTable

                Dim logCorrelationId As Long = Date.Now.Ticks


                'Determine stored procedure parameters
                cacheItem.Parameters = cacheItem.SQLParameters


                Try

                    ' The hourglass is shown only when the database is actually queried.
                    APSV.ShowDALHourGlass?.Invoke()

                    'Get DB connection
                    If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)

                    'Create command
                    Command = New SqlCommand With {
                    .Connection = c.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = cacheItem.QueryTimeout,
                    .CommandText = cacheItem.ProcName}

                    ' Add parameters
                    Command.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                    'Add SQL Command and get dataset using dataadapter
                    DA.SelectCommand = Command

                    ' BeginLoadData suspends notifications and constraint checks while Fill loads
                    ' the rows. EndLoadData applies them again.
                    DT.BeginLoadData()
                    DA.Fill(DT)
                    DT.EndLoadData()

                    'If MaxRows is specified, clip results (if necessary)
                    Select Case DT.Rows.Count > cacheItem.MaxRows
                        ' For example, with MaxRows 500 and 620 rows returned, the first 500 are
                        ' kept and the item is flagged as clipped.
                        Case True
                            cacheItem.IsMaxRows = True
                            DT = DT.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                    End Select

                    'Populate cacheitem master table with dataset results
                    cacheItem.MasterData = DT


                    ' Add cache item
                    CacheItemList.Add(cacheItem)


                    'Finalise cache item
                    cacheItem.Finalise(ErrMessage, logCorrelationId, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    cacheItem.Finalise(ErrMessage, logCorrelationId, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheItem.Finalise(ErrMessage, logCorrelationId, Nothing, ex, Nothing, False)
                Finally
                    c?.CloseConn()
                    c.Dispose()
                    DA.Dispose()
                End Try

                ' Make sure all went well
                If Not cacheItem.Success Then Return cacheItem
            End If

            'Call APSV rountine that resides in main application,
            ' to handle uncached results with cacheItem.IsMaxRows
            If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            ' The cached item may be broader than the request. ApplyLinq returns a filtered copy,
            ' so callers never receive the cached table itself.
            Return cacheItem.ApplyLinq(HaulierID, LoadTypeID, DispatchLoadNo, IsChargeable)

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
Public Class CacheExpiry
End Class
End Namespace
