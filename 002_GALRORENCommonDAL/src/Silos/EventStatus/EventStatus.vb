' Fetches event-status rows through a stored procedure and serves repeat requests from an
' in-memory cache. Get first drops expired CacheItems, then looks for a cached item whose filters
' are broad enough to cover the request. It queries the database only when none fits, and stores
' the new result in CacheItemList. Either way the chosen item goes through ApplyLinq, which builds
' a new CacheItem and filters its MasterData by the requested EventStatusID and IsNotAllPending,
' so callers never receive the cached instance itself.
#Region "Imports"

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants

#End Region

Namespace Silos.EventStatus

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "EventStatus"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Both filters default to off: Nothing for EventStatusID and False for IsNotAllPending
        ''' leave every row in place during ApplyLinq.
        ''' </summary>
        Public Function [Get](Optional ByVal EventStatusID As Integer? = Nothing, Optional ByVal IsNotAllPending As Boolean = False) As CacheItem
            'create cache item and store variables
            Dim ci As New CacheItem(EventStatusID, IsNotAllPending) With {.ProcName = "usp_System_GetEventStatus", .RootName = "EventStatus", .RootDisplayName = "EventStatus"}
            Dim DataCacheID As String = Nothing
            Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try
                'expire cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim cache As CacheItem = Nothing
                    If CacheItemList.TryTake(cache) AndAlso cache.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(cache)
                Next

                'see if cache already exists
                For Each cache As CacheItem In (From item As CacheItem In CacheItemList Order By item.ExpiryDateTime Descending)

                    ' A truncated result holds only the first MaxRows rows, so filtering it
                    ' locally could miss rows; it is therefore reused only for an identical
                    ' request.
                    If cache.IsMaxRows Then

                        'MaxRows data can only be used under the same conditions
                        If Common.Helpers.GeneralHelpers.ExactMatch(cache.EventStatusID, EventStatusID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cache.IsNotAllPending, IsNotAllPending) Then
                            ci = cache
                            Exit For
                        End If

                    ElseIf Not cache.EventStatusID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cache.EventStatusID, EventStatusID) Then

                        ' Data fetched with IsNotAllPending False is the wider set and serves
                        ' either value; data fetched with True serves only True requests.
                        If Not cache.IsNotAllPending OrElse cache.IsNotAllPending = IsNotAllPending Then
                            ci = cache
                            Exit For
                        End If

                    End If
                Next

                ' MasterData is still Nothing only when no cached item was selected, because every
                ' item added to the list has its data set first.
                If ci.MasterData Is Nothing Then

                    'assign other variable values
                    ci.CacheItemID = DateTime.Now.Ticks
                    ci.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetEventStatus)
                    ci.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetEventStatus)
                    ci.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetEventStatus)

                    'open database connection and fill dataset
                    Dim conn As New Connection
                    Dim sqlComm As SqlCommand
                    Dim sqlDA As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim StartTicks As Long = DateTime.Now.Ticks
                    ci.Parameters = ci.SQLParameters
                    Try
                        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else
                            sqlComm = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
                            sqlComm.Parameters.AddRange(ci.SQLParameters.ToArray)
                            sqlDA.SelectCommand = sqlComm
                            dt.BeginLoadData()
                            sqlDA.Fill(dt)
                            dt.EndLoadData()
                            ' Example: with MaxRows 500 and 620 rows returned, the first 500 are
                            ' kept and the item is marked, which limits its later reuse to the
                            ' exact-match rule above.
                            If dt.Rows.Count > ci.MaxRows Then
                                ci.IsMaxRows = True
                                dt = dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
                            End If
                            ci.MasterData = dt
                            ' Added to the cache only on the path where the fill succeeded, so
                            ' failed fetches are never cached.
                            CacheItemList.Add(ci)
                            ci.Finalise(DataCacheID, StartTicks)
                        End If
                    Catch sEx As SqlException
                        ci.Finalise(DataCacheID, StartTicks, Nothing, Nothing, sEx)
                    Catch ex As Exception
                        ci.Finalise(DataCacheID, StartTicks, Nothing, ex)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        sqlDA.Dispose()
                    End Try
                    ' A failed fetch is returned as-is, skipping ApplyLinq, because it has no
                    ' MasterData to filter.
                    If Not ci.Success Then Return ci
                End If

                ' The hook receives the unfiltered cached item, before ApplyLinq narrows it.
                If ci.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(ci)
                ' Callers get a new item with its own table, so changing its data leaves the cache
                ' untouched.
                Return ci.ApplyLinq(EventStatusID, IsNotAllPending)

            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class


    Public Class CacheExpiry

    End Class


    ''' <summary>
    ''' A cache entry for one request, whose two input properties both build the procedure
    ''' parameters and record the filter the cached data was fetched with.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Input Properties"

        Public Property EventStatusID As Integer?
        Public Property IsNotAllPending As Boolean

#End Region

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("EventStatusID", SqlDbType.Int, ParameterDirection.Input, EventStatusID),
                ParameterHelper.CreateParameter("IsNotAllPending", SqlDbType.Bit, ParameterDirection.Input, IsNotAllPending)
            }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ByVal EventStatusID As Integer?, ByVal IsNotAllPending As Boolean)
            Me.EventStatusID = EventStatusID
            Me.IsNotAllPending = IsNotAllPending
        End Sub

        ''' <summary>
        ''' The arguments are the requested filters, which may be narrower than those the cached
        ''' data was fetched with.
        ''' </summary>
        Public Function ApplyLinq(ByVal EventStatusID As Integer?, ByVal IsNotAllPending As Boolean) As CacheItem
            'create another to send back
            Dim ci As New CacheItem(Me.EventStatusID, Me.IsNotAllPending) With {.EventStatusID = EventStatusID, .IsNotAllPending = IsNotAllPending}

            'assign existing values
            ci.CacheItemID = Me.CacheItemID
            ci.CacheExpiryMins = Me.CacheExpiryMins
            ci.ExpiryDateTime = Me.ExpiryDateTime
            ci.ProcName = Me.ProcName
            ci.RootName = Me.RootName
            ci.RootDisplayName = Me.RootDisplayName
            ci.IsMaxRows = Me.IsMaxRows
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                'apply changed parameters to the data
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' Each condition passes every row while its filter is off. Example: status 3
                    ' with IsNotAllPending True keeps only rows whose EVENTSTATUSID is 3 and whose
                    ' ISNOTALLPENDING is true.
                    rows = (From row As DataRow In MasterData.AsEnumerable Where (Not ci.EventStatusID.HasValue OrElse (ci.EventStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.EVENTSTATUSID) = ci.EventStatusID)) AndAlso (Not ci.IsNotAllPending OrElse (ci.IsNotAllPending AndAlso row.Field(Of Boolean)(Fields.ISNOTALLPENDING))) Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for EventStatus", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone is
                ' used instead; it keeps the columns but has no rows.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ci.MasterData = rows.CopyToDataTable
                Else
                    ci.MasterData = MasterData.Clone
                End If
            Else
                ci.MasterData = MasterData.Copy
            End If

            Return ci
        End Function

    End Class

End Namespace
