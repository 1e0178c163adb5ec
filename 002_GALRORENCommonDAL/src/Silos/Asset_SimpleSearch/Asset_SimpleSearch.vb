' Serves asset search results from an in-memory cache, falling back to the
' usp_GetAsset_SimpleSearch stored procedure. API.Get resolves the web user when a WebUID is
' given, purges expired cache items, then looks for a cached item whose inputs cover the request.
' On a miss it runs the procedure, trims the result to MaxRows and stores the new item. Either way
' a successful call returns a new CacheItem from ApplyLinq, filtered by IsInStock and LocationID,
' so callers get their own table rather than the cached one. CacheItemList is the only state kept
' between calls.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Asset_SimpleSearch

    ''' <summary>
    ''' Column names of the procedure's result set; ApplyLinq reads ISINSTOCK and LOCATIONID from
    ''' here when filtering rows.
    ''' </summary>
    Public Module Fields
        Public ASSETID As String = "ASSETID"
        Public ISCHECKINPHOTOREQ As String = "ISCHECKINPHOTOREQ"
        Public ISINSTOCK As String = "ISINSTOCK"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public HASCHECKINPHOTO As String = "HASCHECKINPHOTO"
        Public ISDESTROYED As String = "ISDESTROYED"
        Public ISSIMRECOVERYATDESTRUCTION As String = "ISSIMRECOVERYATDESTRUCTION"
        Public LOCATIONID As String = "LOCATIONID"
        Public ISCONVEYOR As String = "ISCONVEYOR"
        Public ISCONVEYORORMOREWORKREQ As String = "ISCONVEYORORMOREWORKREQ"
    End Module

    Public Class CacheExpiry

    End Class

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' True only when exactly one cached item has this ID, so two items sharing an ID also give
        ''' False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' The parameterless BlockingCollection is backed by a ConcurrentQueue, so TryTake removes
        ''' from the front and Add appends at the back, which the purge loop in Get relies on.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Asset_SimpleSearch"

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Looks for a cached item first and only queries the database on a miss; the returned item
        ''' is always a filtered copy made by ApplyLinq unless an early return or a failed query
        ''' ends the call sooner.
        ''' </summary>
        Public Function [Get](Optional DBSearchText As String = Nothing, Optional IsInStock As Boolean = False, Optional LocationID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            Dim cacheItem As New CacheItem(DBSearchText, IsInStock, LocationID)
            cacheItem.ProcName = "usp_GetAsset_SimpleSearch"
            cacheItem.RootName = "Asset_SimpleSearch"
            cacheItem.RootDisplayName = "Asset_SimpleSearch"

            Dim webLoginName As String = Nothing

            ' Recorded on every call, cache hit or not.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' A web caller without a user ID gets a finalised item back at once, with no cache
                ' lookup or query.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheItem
                End If

                If WebUID.HasValue Then
                    Dim dbUserCacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserCacheItem.Success Then
                        cacheItem.Finalise(webLoginName, Nothing, dbUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cacheItem
                    End If
                    ' The first row's composite user name is carried through to every later
                    ' Finalise call.
                    webLoginName = dbUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' TryTake removes the next item rather than a chosen one, so each item is taken
                ' once and only the unexpired ones are added back.
                Dim purgeNow As DateTime = DateTime.Now
                ' The For bound is read once, so with 5 items of which 2 have expired the loop
                ' makes 5 takes and re-adds 3 at the back of the queue, visiting each original
                ' item once.
                If CacheItemList.Any(Function(a) a.ExpiryDateTime <= purgeNow) Then
                    For i As Integer = 1 To CacheItemList.Count
                        Dim taken As CacheItem = Nothing
                        If Not CacheItemList.TryTake(taken) Then Exit For
                        If taken.ExpiryDateTime > purgeNow Then CacheItemList.Add(taken)
                    Next
                End If

                ' Newest expiry first, so the most recently cached matching item wins.
                For Each item As CacheItem In (From a In CacheItemList Order By a.ExpiryDateTime Descending)
                    ' A truncated result holds only the first MaxRows rows, so it can serve only
                    ' an identical request; filtering it further could miss rows that were cut
                    ' off.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) OrElse Not GeneralHelpers.ExactMatch(item.IsInStock, IsInStock) OrElse Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                            Continue For
                        End If
                        cacheItem = item : Exit For
                    Else
                        ' A full result fetched with IsInStock False or no LocationID holds a
                        ' superset of the rows, so ApplyLinq can narrow it; for example, an item
                        ' cached with IsInStock False and LocationID Nothing serves a request for
                        ' IsInStock True at location 7.
                        If (item.DBSearchText = DBSearchText) AndAlso (Not item.IsInStock OrElse item.IsInStock = IsInStock) AndAlso (Not item.LocationID.HasValue OrElse GeneralHelpers.ExactMatch(item.LocationID, LocationID)) Then cacheItem = item : Exit For
                    End If
                Next

                If cacheItem.MasterData Is Nothing Then

                    ' Clock ticks serve as the item's ID, which callers can later pass to
                    ' CacheExists.
                    cacheItem.CacheItemID = Date.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_SimpleSearch)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_SimpleSearch)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_SimpleSearch)

                    Dim oConn As New Framework.Connection

                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim queryStartTicks As Long = Date.Now.Ticks

                    ' The getter builds new SqlParameter objects on each read, so the ones added
                    ' to the command below are distinct from those kept in Parameters; a
                    ' SqlParameter cannot sit in two parameter collections.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(oConn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                            .Connection = oConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }

                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        da.SelectCommand = cmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count

                        ' For example, with MaxRows 500 and 620 rows returned, the item is flagged
                        ' and keeps only the first 500 rows.
                        If rowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable()
                        End If

                        cacheItem.MasterData = dt
                        ' Add sits after Fill, so a query that throws never reaches the cache.
                        CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(webLoginName, queryStartTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlException
                        cacheItem.Finalise(webLoginName, queryStartTicks, Nothing, Nothing, sqlEx, False)
                    Catch ex As Exception
                        cacheItem.Finalise(webLoginName, queryStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        If oConn IsNot Nothing Then oConn.CloseConn()
                        oConn.Dispose() : da.Dispose()
                    End Try

                    ' A failed query returns the unfiltered item carrying the error details.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If

                End If

                ' The handler receives the full cached item, before filtering.
                If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

                Return cacheItem.ApplyLinq(IsInStock, LocationID)

            Finally
                ' Runs on every exit, including the early returns made before ShowDALHourGlass was
                ' invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace

' ReSharper disable once CheckNamespace
Namespace Silos.Asset_SimpleSearch

    ''' <summary>
    ''' Holds the three search inputs that both feed the procedure parameters and decide whether a
    ''' cached item can serve a later request.
    ''' </summary>
    Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

        Property DBSearchText As String
        Property IsInStock As Boolean
        Property LocationID As Integer?

        ''' <summary>
        ''' Names and types here must match the stored procedure's parameters.
        ''' </summary>
        ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From
                {
                    Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
                    Helpers.ParameterHelper.CreateParameter("IsInStock", SqlDbType.Bit, ParameterDirection.Input, IsInStock),
                    Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID)}
            End Get
        End Property

        ''' <summary>
        ''' A new list holding the same parameters as SQLParameters.
        ''' </summary>
        ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Public Sub New()
        End Sub

        Sub New(DBSearchText As String,
                IsInStock As Boolean,
                LocationID As Integer?)
            Me.DBSearchText = DBSearchText
            Me.IsInStock = IsInStock
            Me.LocationID = LocationID
        End Sub

        Public Function ApplyLinq(IsInStock As Boolean,
                                  LocationID As Integer?) As CacheItem

            ' Built from this item's inputs, then IsInStock and LocationID are overwritten with
            ' the requested values, so the copy describes the request while DBSearchText stays
            ' that of the cached item.
            Dim newCacheItem As New CacheItem(DBSearchText, Me.IsInStock, Me.LocationID)

            newCacheItem.IsInStock = IsInStock
            newCacheItem.LocationID = LocationID
            ' Keeps the source item's ID so CacheExists still finds the cached item from the
            ' returned copy.
            newCacheItem.CacheItemID = CacheItemID
            newCacheItem.CacheExpiryMins = CacheExpiryMins
            newCacheItem.ExpiryDateTime = ExpiryDateTime
            newCacheItem.ProcName = ProcName
            newCacheItem.RootName = RootName
            newCacheItem.RootDisplayName = RootDisplayName
            newCacheItem.IsMaxRows = IsMaxRows

            If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then

                Dim rows As IEnumerable(Of DataRow)

                Try
                    ' An unset IsInStock or LocationID leaves that column unfiltered; the query is
                    ' deferred and only runs when rows is enumerated below.
                    rows = From row In MasterData
                           Where
                           (Not newCacheItem.IsInStock OrElse (newCacheItem.IsInStock AndAlso row.Field(Of Boolean)(Fields.ISINSTOCK))) AndAlso
                           (Not newCacheItem.LocationID.HasValue OrElse (newCacheItem.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = newCacheItem.LocationID))
                           Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Asset_" & "SimpleSearch", ex)
                End Try

                ' Count and CopyToDataTable each enumerate the query, so the filter runs twice.
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    newCacheItem.MasterData = rows.CopyToDataTable()
                Else
                    ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone
                    ' gives an empty table with the same columns instead.
                    newCacheItem.MasterData = MasterData.Clone()
                End If

            Else
                ' Copy duplicates schema and rows, so the caller never shares the cached table.
                newCacheItem.MasterData = MasterData.Copy
            End If

            Return newCacheItem

        End Function

    End Class

End Namespace
