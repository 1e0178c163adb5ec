' Answers FailureCategory_List requests from a cache held by each API instance and runs the list
' procedure only on a miss. Get purges expired entries and reuses a matching entry when it can.
' Otherwise it fills, caps and caches a new DataTable. It then returns ApplyLinq's result for the
' requested category, active flag and item type.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.FailureCategory_List
Public Class API
    ''' <summary>
    ''' Shared by every Get on this instance. The expiry sweep relies on the default queue order of
    ''' BlockingCollection.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "FailureCategory_List"

#Region "Cache Interface"
    ''' <summary>
    ''' Counts matches, so the answer is False when two entries share an ID as well as when none has
    ''' it.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region "Constructor"
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

    ''' <summary>
    ''' IsActive is a plain Boolean, so omitting it sends False to both the procedure and the cache
    ''' key.
    ''' </summary>
    Public Function [Get](Optional FailureCategoryID As Integer? = Nothing, Optional IsActive As Boolean = False, Optional ServiceItemTypeID As Integer? = Nothing, Optional DBSearchText As String = Nothing) As CacheItem
        Dim requestItem As New CacheItem(FailureCategoryID, IsActive, ServiceItemTypeID, DBSearchText)
        requestItem.ProcName = "usp_GetFailureCategory_List"
        requestItem.RootName = "FailureCategory_List"
        requestItem.RootDisplayName = "FailureCategory_List"
        Dim errorMessage As String = Nothing

        APSV.LastActivityDateTime = Now

        Try
            ' Remove expired cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                ' Each pass takes one entry from the front and re-adds it at the back if it has
                ' not expired, so Count passes check every entry once.
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Now Then CacheItemList.Add(expiredItem)
            Next

            ' Look for a matching cache item
            For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A truncated entry may be missing rows, so it is reused only for an identical
                ' request. IsActive is wrapped as Boolean? so it compares like the nullable keys.
                If cachedItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cachedItem.FailureCategoryID, FailureCategoryID) AndAlso GeneralHelpers.ExactMatch(cachedItem.IsActive, New Boolean?(IsActive)) AndAlso GeneralHelpers.ExactMatch(cachedItem.ServiceItemTypeID, ServiceItemTypeID) AndAlso GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) Then
                        requestItem = cachedItem
                        Exit For
                    End If
                ElseIf (Not cachedItem.FailureCategoryID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.FailureCategoryID, FailureCategoryID)) AndAlso (Not cachedItem.IsActive OrElse cachedItem.IsActive = IsActive) AndAlso (Not cachedItem.ServiceItemTypeID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.ServiceItemTypeID, ServiceItemTypeID)) AndAlso cachedItem.DBSearchText = DBSearchText Then
                    requestItem = cachedItem
                    Exit For
                End If
            Next

            If requestItem.MasterData Is Nothing Then
                requestItem.CacheItemID = Now.Ticks
                requestItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetFailureCategory_List)
                requestItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetFailureCategory_List)
                requestItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetFailureCategory_List)

                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim table As New DataTable
                Dim startTicks As Long = Now.Ticks

                requestItem.Parameters = requestItem.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A False return becomes an exception, so the Catch records it through
                    ' Finalise along with the timing.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = requestItem.QueryTimeout, .CommandText = requestItem.ProcName}
                    cmd.Parameters.AddRange(requestItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd

                    table.BeginLoadData()
                    adapter.Fill(table)
                    table.EndLoadData()

                    ' When MaxRows is unset, the comparison yields Nothing and no cap applies.
                    ' Otherwise only the first MaxRows rows are kept and the item is marked
                    ' truncated.
                    If table.Rows.Count > requestItem.MaxRows Then
                        requestItem.IsMaxRows = True
                        table = table.AsEnumerable.Take(requestItem.MaxRows.Value).CopyToDataTable
                    End If

                    requestItem.MasterData = table
                    ' Only a successfully filled table is cached.
                    CacheItemList.Add(requestItem)
                    requestItem.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    requestItem.Finalise(errorMessage, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    requestItem.Finalise(errorMessage, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                If Not requestItem.Success Then
                    Return requestItem
                End If
            End If

            If requestItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(requestItem)
            End If

            ' Passes the request's own values rather than those stored on the possibly broader
            ' cached entry.
            Return requestItem.ApplyLinq(FailureCategoryID, IsActive, ServiceItemTypeID)
        Finally
            ' Runs on every exit, including cache hits.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
