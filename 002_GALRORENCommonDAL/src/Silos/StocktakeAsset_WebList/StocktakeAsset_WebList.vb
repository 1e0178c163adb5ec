' Fetches the web list of stocktake assets for one web user through a stored procedure and keeps
' the results in an in-memory cache shared by every Get call on the same API instance. Get
' resolves the caller's user name and drops expired entries. It then reuses a cached item whose
' WebUID matches, or queries the database, trims the table to the configured row limit and caches
' the new item. Outcomes, including caught query errors, are reported through Finalise on the
' returned CacheItem rather than thrown. CacheItem carries the WebUID filter and turns it into the
' procedure's single parameter.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StocktakeAsset_WebList
Public Class API

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so no match and two items sharing an ID
    ''' both give False.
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
    ''' Items are added only after MasterData is set, so any entry found here already holds data.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeAsset_WebList"

#End Region

#Region "Methods"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' On a cache hit the cached object itself is returned and shared with the cache; on a miss the
    ''' freshly filled item is returned after being added.
    ''' </summary>
    Public Function [Get](Optional WebUID As Integer? = Nothing) As CacheItem

        Dim newCacheItem As New CacheItem(WebUID)
        With newCacheItem
            .ProcName = "usp_GetStocktakeAsset_WebList"
            .RootName = "StocktakeAsset_WebList"
            .RootDisplayName = "StocktakeAsset_WebList"
        End With

        Dim CompositeUserName As String = Nothing

        APSV.LastActivityDateTime = Now

        Try


            ' In web mode a call with no WebUID is refused: Finalise gets True in its last
            ' argument and no query runs.
            If APSV.IsWeb AndAlso WebUID Is Nothing Then
                ' You'll get down this path if you have started from the APILauncher and you are accessing IsWeb silos - these are not supported for security reasons
                newCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return newCacheItem
            End If

            Dim userResult As Framework.CacheItem
            If WebUID IsNot Nothing Then
                userResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                ' A failed user lookup ends the call with the lookup's error message before the
                ' cache is touched.
                If userResult.Success = False Then
                    newCacheItem.Finalise(CompositeUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, Nothing)
                    Return newCacheItem
                End If
                ' The user name comes from the first row of the lookup result and is passed to
                ' each later Finalise.
                CompositeUserName = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Clear Expired Cache for this call
            For i As Integer = 1 To CacheItemList.Count
                ' Each pass takes one item and puts it back only if its ExpiryDateTime is still in
                ' the future, so expired items are dropped; the bound is the count when the loop
                ' starts.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now Then CacheItemList.Add(item)
            Next

            ' retrieve item from cache if it exists - if more than one item in cache is suitable, get most recently cached
            For Each item In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
                ' check for a cache item with at least as many rows as required
                If item.IsMaxRows Then
                    ' Both branches require the cached WebUID to match the request, so a truncated
                    ' item is reused on the same terms as a complete one.
                    If GeneralHelpers.ExactMatch(item.WebUID, WebUID) Then
                        newCacheItem = item
                        Exit For
                    End If
                ElseIf GeneralHelpers.ExactMatch(item.WebUID, WebUID) Then
                    newCacheItem = item
                    Exit For
                End If
            Next


            ' MasterData is still Nothing only when no cached item was picked, so this branch is
            ' the cache miss.
            If newCacheItem.MasterData Is Nothing Then

                ' set cache item properties
                newCacheItem.CacheItemID = Now.Ticks
                ' Timeout, expiry minutes and row limit are looked up per procedure, alongside the
                ' tick-based ID set above.
                newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeAsset_WebList)
                newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeAsset_WebList)
                newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeAsset_WebList)

                ' execute
                Dim connection As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim watch As Long = Now.Ticks

                ' SQLParameters builds new SqlParameter objects on each read, so the list kept in
                ' Parameters and the ones added to the command are separate instances.
                newCacheItem.Parameters = newCacheItem.SQLParameters

                Try
                    ' Executing
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception carrying the connection's error text and
                    ' is reported through the general catch below.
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
                        ' Rows beyond MaxRows are cut and the item flagged; with a limit of 500
                        ' and 650 rows returned, the first 500 are kept and IsMaxRows is set.
                        If dt.Rows.Count > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
                        End If
                        newCacheItem.MasterData = dt
                        ' Only a successful fill reaches this line, so failed queries are never
                        ' cached.
                        CacheItemList.Add(newCacheItem)
                        newCacheItem.Finalise(CompositeUserName, watch, Nothing, Nothing, Nothing, Nothing)

                    End If
                Catch sqlx As SqlException
                    ' SQL errors go to their own Finalise argument; watch holds the start ticks
                    ' used for timing.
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

                If Not newCacheItem.Success Then
                    Return newCacheItem
                End If

            End If

            If newCacheItem.IsMaxRows Then
                ' Raised on cache hits too, whenever the returned item was truncated.
                APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)
            End If

            Return newCacheItem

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

    Public Property WebUID As Integer?

    Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' One Int input parameter, built fresh on each read; a Nothing WebUID is passed to
            ' ParameterHelper unchanged.
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID)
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

    Public Sub New(WebUID As Integer?)
        Me.WebUID = WebUID
    End Sub

End Class
End Namespace

Namespace Silos.StocktakeAsset_WebList
Public Module Fields
    ''' <summary>
    ''' Column names as strings, for reading result rows by name.
    ''' </summary>
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public STOCKTAKEASSETID As String = "STOCKTAKEASSETID"
    Public WEBUID As String = "WEBUID"
End Module

End Namespace
