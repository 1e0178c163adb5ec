' Caches the full list of repatriated-asset statuses, which the stored procedure returns without
' any parameters. Get sweeps expired entries out of the shared CacheItemList, reuses any entry
' still in it, and otherwise loads a new CacheItem from the database and adds it. With no key to
' tell entries apart, any surviving entry answers every call.
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.RepatAssetStatus

Public Class API
    
    ''' <summary>
    ''' Connection details for every load; each cache miss in Get opens its own connection with
    ''' them.
    ''' </summary>
    Private ReadOnly _appDbCredentials As  GALROREN.Common.DAL.Framework.AppDBCredentials
    
    ''' <summary>
    ''' Holds every cached result of this instance; entries leave it only through the expiry sweep
    ''' at the start of Get.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RepatAssetStatus"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry carries the ID; no match and several matches
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property    
        
    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    
    Public Function [Get]() As CacheItem
            Dim FoundCacheItem As CacheItem = New CacheItem()
            FoundCacheItem.ProcName = "usp_GetRepatAssetStatus"
            FoundCacheItem.RootName = "RepatAssetStatus"
            FoundCacheItem.RootDisplayName = "RepatAssetStatus"
            'get existing item
            Dim ErrorMsg As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                'remove expired items
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once, so each entry present at the start is taken
                    ' once and re-added at the end only if it has not expired; an empty list skips
                    ' the loop.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next
                
                ' With nothing to match, the first entry in descending ExpiryDateTime order is
                ' taken, which is the one that expires last; an empty list leaves the fresh item
                ' in place.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime) 
                  FoundCacheItem = item
                  Exit For 
                Next
                'load cache of needed
                If FoundCacheItem.MasterData Is Nothing Then
                    ' Reached on a miss. The tick count becomes the ID that CacheExists searches
                    ' for, and the timeout, expiry minutes and row cap come from per-procedure
                    ' settings.
                    FoundCacheItem.CacheItemID = DateTime.Now.Ticks
                    FoundCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetRepatAssetStatus)
                    FoundCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetRepatAssetStatus)
                    FoundCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetRepatAssetStatus)
                    Dim dbConn As New GALROREN.Common.DAL.Framework.Connection()
                    Dim cmd As SqlCommand
                    Dim adapter As SqlDataAdapter = New SqlDataAdapter()
                    Dim table As New DataTable()
                    Dim startTime As Long = DateTime.Now.Ticks
                    ' Each read of SQLParameters yields a new, here empty, list, so Parameters and
                    ' the command never share a list.
                    FoundCacheItem.Parameters = FoundCacheItem.SQLParameters
                    Try
                        ' Shown here and hidden in the outer Finally, so the hourglass is cleared
                        ' on every exit, including cache hits.
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception that carries the connection error, so
                        ' it is recorded through the general catch.
                        If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(dbConn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {
                            .Connection = dbConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = FoundCacheItem.QueryTimeout,
                            .CommandText = FoundCacheItem.ProcName
                            }
                        cmd.Parameters.AddRange(FoundCacheItem.SQLParameters().ToArray)
                        adapter.SelectCommand = cmd
                        table.BeginLoadData()
                        adapter.Fill(table)
                        table.EndLoadData()
                        ' A null MaxRows makes the comparison Nothing, treated as False, so no cap
                        ' applies; with MaxRows 200 and 250 rows, the first 200 are kept and
                        ' IsMaxRows is set.
                        If table.Rows.Count > FoundCacheItem.MaxRows Then 
                            FoundCacheItem.IsMaxRows = True
                            table = table.AsEnumerable().Take(FoundCacheItem.MaxRows.Value).CopyToDataTable()
                        End If
                        FoundCacheItem.MasterData = table
                        ' Only a load that gets this far is cached; an earlier exception leaves
                        ' the list unchanged, so the next call queries again.
                        CacheItemList.Add(FoundCacheItem)
                        FoundCacheItem.Finalise(ErrorMsg,startTime,Nothing,Nothing,Nothing,False)
                    Catch ex As SqlException
                        ' SQL errors and other errors go to different Finalise arguments; Success
                        ' is checked after the block.
                        FoundCacheItem.Finalise(ErrorMsg,startTime,Nothing,Nothing,ex,False)
                    Catch ex As Exception
                        FoundCacheItem.Finalise(ErrorMsg,startTime,Nothing,ex,Nothing,False)
                    Finally
                        dbConn.CloseConn()
                        dbConn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed load returns without the max-rows handler; the outer Finally still
                    ' hides the hourglass.
                    If Not FoundCacheItem.Success Then Return FoundCacheItem
                End If 
                ' Raised each time a truncated entry is returned, cache hits included.
                If FoundCacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(FoundCacheItem)
                End If
                Return FoundCacheItem 
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
    End Function

End Class

Public Class CacheExpiry

End Class
    
Public Class CacheItem
    Inherits  GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Always empty, so the procedure runs with no parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            Return parameters
        End Get
    End Property
    ''' <summary>
    ''' A new list filled from a fresh SQLParameters call, so it is also empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters())       
            Return parameters
        End Get
    End Property
    
    Public Sub New()
        MyBase.New
    End Sub    
        

End Class

''' <summary>
''' Column names expected in the procedure's result rows, for reading MasterData.
''' </summary>
Public Module Fields
    Public REPATASSETSTATUSID As String = "REPATASSETSTATUSID"
    Public REPATASSETSTATUSNAME As String = "REPATASSETSTATUSNAME"
End Module
End Namespace
