' Fetches stocktake item statuses through a stored procedure filtered by an optional status ID and
' three flags, caching results in memory per API instance. Get rejects web calls with no WebUID,
' resolves the user name and purges expired entries. It then looks for a reusable cached item, or
' on a miss queries, truncates to the row limit and caches. A cached item whose filters are equal
' or broader can serve a narrower request, so Get always finishes with ApplyLinq, which builds a
' new CacheItem holding only the rows that meet the requested arguments. Callers therefore receive
' a copy and never the cached instance.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StocktakeItemStatus
Public Class API

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match or a duplicate ID both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#Region "Variables"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Entries are added only after MasterData is filled, so every cached item carries data.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeItemStatus"

#End Region

#Region "Methods"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Nothing for StocktakeItemStatusID and False for a flag both mean that criterion places no
    ''' limit on rows.
    ''' </summary>
    Public Function [Get](Optional StocktakeItemStatusID As Integer? = Nothing, Optional IsUserOption As Boolean = False, Optional IsAllAsset As Boolean = False, Optional IsAllItem As Boolean = False, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim newCacheItem As New CacheItem(StocktakeItemStatusID, IsUserOption, IsAllAsset, IsAllItem)
        With newCacheItem
            .ProcName = "usp_GetStocktakeItemStatus"
            .RootName = "StocktakeItemStatus"
            .RootDisplayName = "StocktakeItemStatus"
        End With

        Dim CompositeUserName As String = Nothing

        APSV.LastActivityDateTime = Now

        Try


            ' In web mode a call with no WebUID is refused through Finalise's last argument, with
            ' no query run.
            If APSV.IsWeb AndAlso WebUID Is Nothing Then
                ' You'll get down this path if you have started from the APILauncher and you are accessing IsWeb silos - these are not supported for security reasons
                newCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return newCacheItem
            End If

            Dim userResult As Framework.CacheItem
            If WebUID IsNot Nothing Then
                userResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                ' A failed user lookup ends the call with the lookup's error message before the
                ' cache is read.
                If userResult.Success = False Then
                    newCacheItem.Finalise(CompositeUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, Nothing)
                    Return newCacheItem
                End If
                CompositeUserName = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Clear Expired Cache for this call
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Takes each item once and re-adds it only if its ExpiryDateTime is still ahead of
                ' Now, dropping the rest.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now Then CacheItemList.Add(item)
            Next

            ' retrieve item from cache if it exists - if more than one item in cache is suitable, get most recently cached
            For Each item In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
                ' check for a cache item with at least as many rows as required
                If item.IsMaxRows Then
                    ' A truncated item may lack rows a narrower request needs, so it is reused
                    ' only when all four arguments match through ExactMatch.
                    If GeneralHelpers.ExactMatch(item.StocktakeItemStatusID, StocktakeItemStatusID) AndAlso GeneralHelpers.ExactMatch(item.IsUserOption, IsUserOption) AndAlso GeneralHelpers.ExactMatch(item.IsAllAsset, IsAllAsset) AndAlso GeneralHelpers.ExactMatch(item.IsAllItem, IsAllItem) Then
                        newCacheItem = item
                        Exit For
                    End If
                ElseIf item.StocktakeItemStatusID Is Nothing OrElse GeneralHelpers.ExactMatch(item.StocktakeItemStatusID, StocktakeItemStatusID) Then
                    ' A cached flag of False does not limit rows, so it suits either requested
                    ' value; a cached True suits only a request of True.
                    If Not item.IsUserOption OrElse item.IsUserOption = IsUserOption Then
                        If Not item.IsAllAsset OrElse item.IsAllAsset = IsAllAsset Then
                            If Not item.IsAllItem OrElse item.IsAllItem = IsAllItem Then
                                newCacheItem = item
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next


            ' Still Nothing only when no cached item was picked, so this branch is the cache miss.
            If newCacheItem.MasterData Is Nothing Then

                ' set cache item properties
                newCacheItem.CacheItemID = Now.Ticks
                ' Timeout, expiry minutes and row limit are read per procedure from the data
                ' layer.
                newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeItemStatus)
                newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeItemStatus)
                newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeItemStatus)

                ' execute
                Dim connection As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim watch As Long = Now.Ticks

                ' SQLParameters builds new SqlParameter objects on each read, so the command below
                ' gets instances separate from those kept in Parameters.
                newCacheItem.Parameters = newCacheItem.SQLParameters

                Try
                    ' Executing
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open is raised as an exception with the connection's error text and
                    ' reported by the general catch.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    Else

                        cmd = New SqlCommand()
                        cmd.Connection = connection.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = newCacheItem.QueryTimeout
                        cmd.CommandText = newCacheItem.ProcName
                        cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' With MaxRows 200 and 260 rows returned, the first 200 are kept and
                        ' IsMaxRows is set, which limits later reuse to exact matches.
                        If dt.Rows.Count > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
                        End If
                        newCacheItem.MasterData = dt
                        ' Reached only after a successful fill, so failed queries never enter the
                        ' cache.
                        CacheItemList.Add(newCacheItem)
                        newCacheItem.Finalise(CompositeUserName, watch, Nothing, Nothing, Nothing, Nothing)

                    End If
                Catch sqlx As SqlException
                    newCacheItem.Finalise(CompositeUserName, watch, Nothing, Nothing, sqlx, Nothing)
                Catch ex As Exception
                    newCacheItem.Finalise(CompositeUserName, watch, Nothing, ex, Nothing, Nothing)
                Finally
                    If connection IsNot Nothing Then
                        connection.CloseConn()
                    End If
                    connection.Dispose()
                    da.Dispose()
                End Try

                ' A failed fetch returns here without the row-limit handler or filtering.
                If Not newCacheItem.Success Then
                    Return newCacheItem
                End If

            End If

            If newCacheItem.IsMaxRows Then
                ' Raised for hits and misses alike whenever the item was truncated.
                APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)
            End If

            ' Filtering runs on hits and misses alike, and the copy it returns leaves the cached
            ' item's data as it was.
            Return newCacheItem.ApplyLinq(StocktakeItemStatusID, IsUserOption, IsAllAsset, IsAllItem)

        Finally
            ' Runs on every exit, including early returns that never showed the hourglass.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


#End Region


End Class

Public Class CacheExpiry

End Class

Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Variables"

    Public Property StocktakeItemStatusID As Integer?
    Public Property IsUserOption As Boolean
    Public Property IsAllAsset As Boolean
    Public Property IsAllItem As Boolean

    ''' <summary>
    ''' Four input parameters, an Int and three Bits, built fresh on each read.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("StocktakeItemStatusID", SqlDbType.Int, ParameterDirection.Input, StocktakeItemStatusID),
                ParameterHelper.CreateParameter("IsUserOption", SqlDbType.Bit, ParameterDirection.Input, IsUserOption),
                ParameterHelper.CreateParameter("IsAllAsset", SqlDbType.Bit, ParameterDirection.Input, IsAllAsset),
                ParameterHelper.CreateParameter("IsAllItem", SqlDbType.Bit, ParameterDirection.Input, IsAllItem)
           }
        End Get
    End Property

    Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim ParameterList As New List(Of SqlParameter)
            ParameterList.AddRange(SQLParameters)
            Return ParameterList
        End Get
    End Property

#End Region

    Public Sub New()
    End Sub

    Public Sub New(StocktakeItemStatusID As Integer?, IsUserOption As Boolean, IsAllAsset As Boolean, IsAllItem As Boolean)
        Me.StocktakeItemStatusID = StocktakeItemStatusID
        Me.IsUserOption = IsUserOption
        Me.IsAllAsset = IsAllAsset
        Me.IsAllItem = IsAllItem
    End Sub

#Region "Methods"

    ''' <summary>
    ''' Starts from this item's metadata, replaces the four filters with the requested ones, and
    ''' gives the copy a new table of matching rows.
    ''' </summary>
    Public Function ApplyLinq(StocktakeItemStatusID As Integer?, IsUserOption As Boolean, IsAllAsset As Boolean, IsAllItem As Boolean) As CacheItem

        Dim currentCacheItem = Me
        ' The constructor's values are overwritten just below by the requested filters; ID,
        ' expiry, names and the truncation flag carry over from the cached item.
        Dim newCacheItem As New CacheItem(currentCacheItem.StocktakeItemStatusID, currentCacheItem.IsUserOption, currentCacheItem.IsAllAsset, currentCacheItem.IsAllItem)

        With newCacheItem
            .StocktakeItemStatusID = StocktakeItemStatusID
            .IsUserOption = IsUserOption
            .IsAllAsset = IsAllAsset
            .IsAllItem = IsAllItem
            .CacheItemID = currentCacheItem.CacheItemID
            .CacheExpiryMins = currentCacheItem.CacheExpiryMins
            .ExpiryDateTime = currentCacheItem.ExpiryDateTime
            .ProcName = currentCacheItem.ProcName
            .RootName = currentCacheItem.RootName
            .RootDisplayName = currentCacheItem.RootDisplayName
            .IsMaxRows = currentCacheItem.IsMaxRows
        End With

        If Not currentCacheItem.LinqParameters Is Nothing AndAlso currentCacheItem.LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' Each clause passes every row when its argument is Nothing or False, and
                ' otherwise requires the row's column to equal the ID or be True; a False flag
                ' never selects rows whose column is False.
                rows = (From row In currentCacheItem.MasterData
                       Where (Not newCacheItem.StocktakeItemStatusID.HasValue OrElse (newCacheItem.StocktakeItemStatusID.HasValue AndAlso row.Field(Of System.Nullable(Of Integer))(Fields.STOCKTAKEITEMSTATUSID) = newCacheItem.StocktakeItemStatusID)) AndAlso
                             (Not newCacheItem.IsUserOption OrElse (newCacheItem.IsUserOption AndAlso row.Field(Of Boolean)(Fields.ISUSEROPTION))) AndAlso
                             (Not newCacheItem.IsAllAsset OrElse (newCacheItem.IsAllAsset AndAlso row.Field(Of Boolean)(Fields.ISALLASSET))) AndAlso
                             (Not newCacheItem.IsAllItem OrElse (newCacheItem.IsAllItem AndAlso row.Field(Of Boolean)(Fields.ISALLITEM)))
                       Select row).ToList()
            Catch ex As Exception
                ' Errors while reading columns, such as a DBNull flag read as Boolean, are
                ' rethrown wrapped with the silo name.
                Throw New Exception("Linq filtering exception for StocktakeItemStatus", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no matching rows yields Clone
            ' instead: the same columns with no rows.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                newCacheItem.MasterData = rows.CopyToDataTable
            Else
                newCacheItem.MasterData = currentCacheItem.MasterData.Clone
            End If
        Else
            ' Copy duplicates both schema and rows, so the result never shares a table with the
            ' cached item.
            newCacheItem.MasterData = currentCacheItem.MasterData.Copy
        End If

        Return newCacheItem

    End Function

#End Region

End Class
End Namespace
