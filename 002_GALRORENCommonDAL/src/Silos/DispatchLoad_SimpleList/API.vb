Option Explicit On
Option Strict On
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers


Namespace Silos.DispatchLoad_SimpleList
    ''' <summary>
    ''' Direct methods for data control
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' is the cached data collection
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DispatchLoad_SimpleList"
        ''' <summary>
        ''' returns whether a cache object with object ID = id exists and is fresh
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID. IDs are the tick count taken
                ' when an item was fetched.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' initialize criteria for the procedure
        ''' </summary>
        Public Function [Get](Optional ByVal IsAllOpen As Boolean = False) As CacheItem
            ' The new item has no MasterData. If no cached item is chosen below, that is what
            ' sends the request to the database.
            Dim result As New CacheItem(IsAllOpen) With {.ProcName = "usp_GetDispatchLoad_SimpleList", .RootName = "DispatchLoad_SimpleList", .RootDisplayName = "DispatchLoad_SimpleList"}
            Dim returnValue As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try

                '----------------------------------------------------------------
                ' Remove all items from the cache whose cache duration has expired
                '----------------------------------------------------------------

                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                '----------------------------------------------------------------
                ' Decide whether to use the cache or the database
                '----------------------------------------------------------------
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Items are tried newest expiry first. A truncated item holds only its first
                    ' MaxRows rows, so it is reused only for exactly the same IsAllOpen value.
                    If item.IsMaxRows Then
                        '- if we need a different parameter-set then skip this item
                        If Not GeneralHelpers.ExactMatch(item.IsAllOpen, IsAllOpen) Then Continue For
                        result = item
                        Exit For
                    Else
                        '- if this item fits all our criteria then we can use it
                        If (item.IsAllOpen = IsAllOpen) Or Not item.IsAllOpen Then
                            result = item
                            Exit For
                        End If
                    End If
                Next

                ' Still Nothing here means no cached item was chosen.
                If result.MasterData Is Nothing Then
                    ' The ID is the current tick count (100-nanosecond units). CacheExists looks
                    ' items up by it.
                    result.CacheItemID = Date.Now.Ticks
                    '- get generic query data
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchLoad_SimpleList)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchLoad_SimpleList)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchLoad_SimpleList)

                    '- get data from procedure query
                    Dim c As New Framework.Connection()
                    Dim comm As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable()
                    Dim startdatetime As Long = Date.Now.Ticks
                    ' This is stored before the query runs, so the parameters are on the result
                    ' even when the fetch fails.
                    result.Parameters = result.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)

                        comm = New SqlClient.SqlCommand With {.Connection = c.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        ' SQLParameters builds new parameter objects on each call, so these are
                        ' not the ones held in result.Parameters. A SqlParameter can belong to
                        ' only one collection.
                        comm.Parameters.AddRange(result.SQLParameters.ToArray)

                        da.SelectCommand = comm

                        ' This suspends notifications, index upkeep and constraint checks while
                        ' Fill loads the rows. EndLoadData restores them.
                        dt.BeginLoadData()

                        da.Fill(dt)

                        dt.EndLoadData()

                        ' MaxRows is nullable. With no value the comparison is not True and
                        ' nothing is truncated. Example: 1,500 rows with MaxRows 1,000 keeps the
                        ' first 1,000 and sets IsMaxRows.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            ' CopyToDataTable throws on an empty sequence. A MaxRows of 0 with any
                            ' rows therefore ends in the general catch.
                            dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If
                        result.MasterData = dt
                        ' Only a fill that got this far is cached. Any exception above skips the
                        ' Add.
                        CacheItemList.Add(result)
                        result.Finalise(returnValue, startdatetime, Nothing, Nothing)
                    Catch ex0 As SqlClient.SqlException
                        result.Finalise(returnValue, startdatetime, Nothing, Nothing, ex0)
                    Catch ex As Exception
                        result.Finalise(returnValue, startdatetime, Nothing, ex)
                    Finally
                        If c IsNot Nothing Then c.CloseConn()
                        c.Dispose()
                        If da IsNot Nothing Then da.Dispose()
                    End Try
                    ' A failed fetch is returned unfiltered and uncached. The outer Finally still
                    ' hides the hourglass.
                    If Not result.Success Then Return result
                End If

                ' The handler receives the cached item, before IsAllOpen filtering.
                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

                ' ApplyLinq returns a new item with its own DataTable, so callers never hold the
                ' cached instance or its MasterData.
                Return result.ApplyLinq(IsAllOpen)

            Finally
                ' This runs on every exit, including cache hits where the hourglass was never
                ' shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    ''' <summary>
    ''' Expire other related cache objects when this CacheItem is used
    ''' </summary>
    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Class to record the details of one cacheditem, including the cached data and SQL query criteria.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem
        ' Declare one property for each parameter in the Stored Procedure
        Property IsAllOpen As Boolean

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                        Helpers.ParameterHelper.CreateParameter("IsAllOpen", SqlDbType.Bit, ParameterDirection.Input, IsAllOpen)}
            End Get
        End Property

        ''' <summary>
        ''' This always holds the IsAllOpen parameter, so the count is never zero and ApplyLinq
        ''' always takes the filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim result As New List(Of SqlClient.SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal IsAllOpen As Boolean)
            Me.IsAllOpen = IsAllOpen
        End Sub


        ''' <summary>
        ''' Apply Linq processing to the specified mastedata and return resultant CacheItem
        ''' </summary>
        Public Function ApplyLinq(ByVal IsAllOpen As Boolean) As CacheItem

            '- initialize result
            Dim result As New CacheItem(Me.IsAllOpen)
            With result
                ' The result carries the requested flag, not the cached item's. An unfiltered
                ' cached set served to a True request is reported as True.
                .IsAllOpen = IsAllOpen
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows

                '-------------------------------------------------------------------------
                ' Apply Linq processing if there are Linq parameters
                '-------------------------------------------------------------------------
                If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

                    ' Linq criteria and filters can be applied here as required
                    Dim rows As IEnumerable(Of DataRow)
                    Try
                        ' IsAllOpen False keeps every row, and True keeps rows whose ISALLOPEN
                        ' column is True. ToList runs the query here, so Field(Of Boolean) runs
                        ' inside this Try. It throws here on a null ISALLOPEN.
                        rows = (From row As DataRow In Me.MasterData Where (Not result.IsAllOpen) OrElse (result.IsAllOpen AndAlso row.Field(Of Boolean)(Fields.ISALLOPEN)) Select row).ToList()
                    Catch ex As Exception
                        Throw New Exception("Linq filtering exception for DispatchLoad_SimpleList", ex)
                    End Try

                    '- return the filtered rowset
                    If rows IsNot Nothing AndAlso rows.Count > 0 Then
                        .MasterData = rows.CopyToDataTable
                    Else
                        ' CopyToDataTable throws on an empty sequence, so when no rows match, an
                        ' empty table with the same columns is returned.
                        .MasterData = Me.MasterData.Clone
                    End If

                Else
                    .MasterData = Me.MasterData.Copy
                End If
            End With

            Return result

        End Function

    End Class

End Namespace
