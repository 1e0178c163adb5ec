' Caches suggested owner and recipient lists for repatriated assets, keyed by
' SuggestedOwnerClientID and an IsExternal flag. Get removes expired entries from the shared
' CacheItemList and searches the rest. An entry loaded with IsExternal False can serve either flag
' value unless it was truncated. If nothing fits, Get loads a new CacheItem from the stored
' procedure. On success the caller gets the result of ApplyLinq for the requested flag, not the
' cached entry itself.
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.RepatAsset_SuggestedOwnerRecipientList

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
    Friend Property CacheName As String = "RepatAsset_SuggestedOwnerRecipientList"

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
    
    Public Function [Get](Optional SuggestedOwnerClientID As Integer? = Nothing, Optional IsExternal As Boolean = False) As CacheItem
            ' The new item carries both key values and is used only if no cached entry matches.
            Dim FoundCacheItem As CacheItem = New CacheItem(SuggestedOwnerClientID, IsExternal)
            FoundCacheItem.ProcName = "usp_GetRepatAsset_SuggestedOwnerRecipientList"
            FoundCacheItem.RootName = "RepatAsset_SuggestedOwnerRecipientList"
            FoundCacheItem.RootDisplayName = "RepatAsset_SuggestedOwnerRecipientList"
            'get existing item
            Dim ErrorMsg As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                'remove expired items
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Each entry present at the start is taken once and re-added at the end only
                    ' while its ExpiryDateTime is still ahead; an empty list skips the loop.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next
                'check for max rows
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime) 
                    ' A truncated entry is reused only when both SuggestedOwnerClientID and
                    ' IsExternal match exactly; ordering by ExpiryDateTime descending makes the
                    ' entry that expires last win.
                    If item.IsMaxRows Then 
                        If GeneralHelpers.ExactMatch(item.SuggestedOwnerClientID,SuggestedOwnerClientID)  AndAlso GeneralHelpers.ExactMatch(item.IsExternal , IsExternal) Then
                            FoundCacheItem = item
                            Exit For
                        End If 
                    Else
                        If GeneralHelpers.ExactMatch(item.SuggestedOwnerClientID,SuggestedOwnerClientID)  Then
                            ' A complete entry for the same client is reused if it was loaded with
                            ' IsExternal False or with the same flag. Example: an entry for client
                            ' 7 loaded with False serves Get(7, True) and Get(7, False), while one
                            ' loaded with True serves only Get(7, True).
                            If item.IsExternal = False OrElse item.IsExternal = IsExternal Then
                                FoundCacheItem = item
                                Exit For
                            End If 
                            
                        End If
                    End If
                Next
            
                'load cache if needed
                If FoundCacheItem.MasterData Is Nothing Then
                    ' Reached on a miss. The tick count becomes the ID that CacheExists searches
                    ' for, and the timeout, expiry minutes and row cap come from per-procedure
                    ' settings.
                    FoundCacheItem.CacheItemID = DateTime.Now.Ticks
                    FoundCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetRepatAsset_SuggestedOwnerRecipientList)
                    FoundCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetRepatAsset_SuggestedOwnerRecipientList)
                    FoundCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetRepatAsset_SuggestedOwnerRecipientList)
                    Dim dbConn As New GALROREN.Common.DAL.Framework.Connection()
                    Dim cmd As SqlCommand
                    Dim adapter As SqlDataAdapter = New SqlDataAdapter()
                    Dim table As New DataTable()
                    Dim startTime As Long = DateTime.Now.Ticks
                    ' SQLParameters is read again for the command below, so Parameters and the
                    ' command hold separate lists.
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
                        ' applies; a capped table keeps only its first MaxRows rows and marks the
                        ' entry truncated, which tightens the lookup rule above.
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
                    ' A failed load returns the item without ApplyLinq or the max-rows handler.
                    If Not FoundCacheItem.Success Then Return FoundCacheItem
                End If 
                ' Raised each time a truncated entry is returned, cache hits included.
                If FoundCacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(FoundCacheItem)
                End If
                ' The caller gets ApplyLinq's result for the requested IsExternal, which matters
                ' because the lookup may have picked an entry loaded with the other flag value.
                Return FoundCacheItem.ApplyLinq(IsExternal) 
            Finally
                ' Runs on every exit, so the hourglass shown during a load is always hidden.
                APSV.HideDALHourGlass?.Invoke()
            End Try
    End Function

End Class

Public Class CacheExpiry

End Class
    
End Namespace
