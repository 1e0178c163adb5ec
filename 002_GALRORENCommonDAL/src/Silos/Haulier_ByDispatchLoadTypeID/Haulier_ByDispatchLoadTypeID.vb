Imports GALROREN.Common.DAL.Framework
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.Haulier_ByDispatchLoadTypeID
    ''' <summary>
    ''' Each instance keeps its own cache list, so hits only come from earlier calls on the same
    ''' instance.
    ''' </summary>
    Public Class API

#Region " Declarations "

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Haulier_ByDispatchLoadTypeID"

#End Region

#Region " Constructor "

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Functions "

        ''' <summary>
        ''' True only when exactly one cached item has this ID. No match or a duplicate ID gives
        ''' False.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a filtered copy of a compatible cached set, or loads from the stored procedure
        ''' and caches the raw result. On failure the returned item carries the error state and no
        ''' data.
        ''' </summary>
        Public Function [Get](Optional IsActive As Boolean = False,
                              Optional LoadTypeID As Integer? = Nothing) As CacheItem

            Dim item As New CacheItem(IsActive, LoadTypeID)
            'Prepare the Procedure and Root Names
            item.ProcName = "usp_GetHaulier_ByDispatchLoadTypeID"
            item.RootName = "Haulier_ByDispatchLoadTypeID"
            item.RootDisplayName = "Haulier_ByDispatchLoadTypeID"
            Dim ThisError As String = Nothing

            'Set this to prevent the HourGlass triggering when we wouldn't actually expect that
            Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                'Get rid of any expired items
                For i As Integer = 1 To CacheItemList.Count
                    Dim ExpiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(ExpiredItem) AndAlso ExpiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(ExpiredItem)
                Next

                'Loop all non-expired CacheItems, newest to oldest
                For Each CacheItem As CacheItem In (CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime))

                    ' A truncated set lacks every row beyond MaxRows, so it is reused only when
                    ' both IsActive and LoadTypeID match exactly, and it never serves as the
                    ' source for a different request.
                    If CacheItem.IsMaxRows Then
                        If Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.IsActive, IsActive) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.LoadTypeID, LoadTypeID) Then
                            item = CacheItem
                            Exit For
                        Else
                            ' MaxRows CacheItems always contain complete data sets, they cannot be used
                            ' as the source for Linq filters from other CacheItems
                            Continue For
                        End If
                    End If

                    'Return a specific version of the cache - avoid ?any? criteria
                    If Not CacheItem.IsActive OrElse
                       CacheItem.IsActive = IsActive Then
                        'Return a specific version from the cache - avoid ?any? criteria
                        If Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.LoadTypeID, LoadTypeID) Then
                            ' Reached when the cached set holds all rows (IsActive False) or was
                            ' loaded with the same IsActive. ApplyLinq can narrow an all-rows set
                            ' to active hauliers, but a set loaded with IsActive True can never
                            ' serve a request for all rows.
                            item = CacheItem
                            Exit For
                        End If
                    End If

                Next

                ' Items enter the list only after MasterData is set, so Nothing here means no
                ' cached item matched.
                If item.MasterData Is Nothing Then
                    'The required data set is not immediately available in the
                    'Cache, so we'll need to retrieve it from the DB

                    'Prepare the CacheItem
                    item.CacheItemID = Date.Now.Ticks
                    ' The ID set above is a tick count (100 ns per tick), so two loads in the same
                    ' tick would share an ID and CacheExists would return False for it.
                    item.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetHaulier_ByDispatchLoadTypeID)
                    item.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetHaulier_ByDispatchLoadTypeID)
                    item.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetHaulier_ByDispatchLoadTypeID)
                    Dim cn As New Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim objDA As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTime As Long = DateTime.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on every access, so the list
                    ' kept in Parameters and the one added to the command are separate instances.
                    ' One SqlParameter cannot belong to two parameter collections.
                    item.Parameters = item.SQLParameters

                    ' Setup the load parameters based on the current load types required
                    'Connect to the DB
                    Try

                        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)

                        ' get data using stored procedure 1st

                        cmd = New SqlClient.SqlCommand
                        cmd.Connection = cn.Conn
                        cmd.CommandType = System.Data.CommandType.StoredProcedure
                        cmd.CommandTimeout = item.QueryTimeout
                        cmd.CommandText = item.ProcName

                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)

                        objDA.SelectCommand = cmd

                        dt.BeginLoadData()
                        objDA.Fill(dt)
                        dt.EndLoadData()

                        Dim RowsReturned As Integer = dt.Rows.Count

                        ' Only strictly more than MaxRows marks the set as truncated. With MaxRows
                        ' 500, 620 rows keep the first 500, while exactly 500 rows stay unflagged.
                        If RowsReturned > item.MaxRows Then

                            item.IsMaxRows = True

                            'This is a convoluted method, but retains the cloned table and its data types
                            dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable

                        End If

                        ' The item enters the cache only after its data is loaded. On any failure
                        ' it is never added, so the next call queries the database again.
                        item.MasterData = dt

                        'Add the item to the cache
                        CacheItemList.Add(item)

                        item.Finalise(ThisError, startTime, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        item.Finalise(ThisError, startTime, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        item.Finalise(ThisError, startTime, Nothing, ex, Nothing, False)
                    Finally
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        objDA.Dispose()
                    End Try

                    ' A failed item is returned before ApplyLinq, which needs MasterData.
                    If Not item.Success Then

                        'Error has already been Logged along the chain of code in the CacheItem
                        Return item

                    End If

                End If

                If item.IsMaxRows Then

                    Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(item)

                End If

                'Apply linq filter returning a copy of CacheItem with Filtered masterdata, not attached to CacheItemList
                Return item.ApplyLinq(IsActive)

            Finally

                ' Runs on every exit, including cache hits where ShowDALHourGlass was never
                ' invoked and the early return after a failed load.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

    Public Class CacheExpiry

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' One loaded result set, keyed in Get by the IsActive and LoadTypeID it was queried with.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Parameters "

        Public Property IsActive As Boolean

        Public Property LoadTypeID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                    Helpers.ParameterHelper.CreateParameter("LoadTypeID", SqlDbType.Int, ParameterDirection.Input, LoadTypeID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim paramList As New List(Of SqlClient.SqlParameter)
                paramList.AddRange(SQLParameters)
                Return paramList
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New()

        End Sub

        Public Sub New(IsActive As Boolean, LoadTypeID As Integer?)

            Me.IsActive = IsActive

            Me.LoadTypeID = LoadTypeID

        End Sub

#End Region

#Region " All code below here has been autogenerated - do not modify "

        ''' <summary>
        ''' Returns a detached copy, so callers never change the cached DataTable. The result
        ''' carries the requested IsActive, not the one the data was loaded with, and the filter
        ''' uses that value.
        ''' </summary>
        Public Function ApplyLinq(IsActive As Boolean) As CacheItem

            Dim result As New CacheItem(Me.IsActive, LoadTypeID)

            'Copy the cacheitem properties
            result.IsActive = IsActive
            result.CacheItemID = CacheItemID
            result.CacheExpiryMins = CacheExpiryMins
            result.ExpiryDateTime = ExpiryDateTime
            result.ProcName = ProcName
            result.RootName = RootName
            result.RootDisplayName = RootDisplayName
            ' IsMaxRows is carried over so callers still see that the data was truncated.
            result.IsMaxRows = IsMaxRows

            'Must we apply a filter?
            If LinqParameters IsNot Nothing AndAlso
               LinqParameters.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, so an empty filter result is
                ' returned as a schema-only Clone instead.
                Dim FilteredTable As IEnumerable(Of DataRow)
                Try

                    ' With IsActive False every row passes. With True, only rows whose ISACTIVE
                    ' column is True pass.
                    FilteredTable = (From row As DataRow In MasterData
                                    Where Not result.IsActive OrElse (result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))
                                    Select row).ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Haulier_ByDispatchLoadTypeID", ex)
                End Try

                'Do we have any filtered data?
                If FilteredTable IsNot Nothing AndAlso FilteredTable.Count > 0 Then
                    'Yes, so add it
                    result.MasterData = FilteredTable.CopyToDataTable()
                Else
                    'Return an empty clone, not a copy - Contains() handles Columns but not Rows
                    result.MasterData = MasterData.Clone()
                End If
            Else
                'Just copy all MasterData
                result.MasterData = MasterData.Copy
            End If

            Return result

        End Function

#End Region

    End Class

    Public Module Fields
        ''' <summary>
        ''' Column names expected in the procedure result. ApplyLinq reads ISACTIVE as Boolean.
        ''' </summary>
        Public HAULIERID As String = "HAULIERID"
        Public HAULIERNAME As String = "HAULIERNAME"
        Public ISACTIVE As String = "ISACTIVE"
        Public LOADTYPEID As String = "LOADTYPEID"
    End Module

End Namespace
