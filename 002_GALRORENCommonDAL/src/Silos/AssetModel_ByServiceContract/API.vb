' Serves asset models for a service contract from an in-memory cache and queries the stored
' procedure only on a miss. Get first removes expired entries, then looks for a cached entry with
' the same ServiceContractID. On a miss it reads the timeout, expiry and row cap settings from
' APSV.DataLayer, fills a DataTable, caps it, and adds it to CacheItemList. APSV callbacks show
' and hide a busy indicator around the call, and they are told when a result was truncated.
Imports System.Collections.Concurrent
Imports System.Linq
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.AssetModel_ByServiceContract
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Every Get call on this instance shares this list; a BlockingCollection lets entries be taken
    ''' and re-added across threads.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetModel_ByServiceContract"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Default property, so api(id) works. It is True only when exactly one cached entry has that
    ''' ID, so no match or a duplicate gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional ServiceContractID As Integer? = Nothing) As AssetModel_ByServiceContract.CacheItem
        Dim cacheRequest As New AssetModel_ByServiceContract.CacheItem(ServiceContractID)
        cacheRequest.ProcName = "usp_GetAssetModel_ByServiceContract"
        cacheRequest.RootName = "AssetModel_ByServiceContract"
        cacheRequest.RootDisplayName = "AssetModel_ByServiceContract"
        Dim strErrorMessage As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try
            ' The cutoff is captured once so every entry is judged against the same instant.
            Dim expiryCutoff As DateTime = DateTime.Now
            If CacheItemList.Any(Function(ci) ci.ExpiryDateTime <= expiryCutoff) Then
                ' With the default queue backing, taking Count items and re-adding the unexpired
                ' ones visits each entry once. Entries at or past the cutoff are dropped.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As AssetModel_ByServiceContract.CacheItem = Nothing
                    If Not CacheItemList.TryTake(taken) Then Exit For
                    If taken.ExpiryDateTime > expiryCutoff Then CacheItemList.Add(taken)
                Next
            End If
            ' Entries are searched newest expiry first, so among duplicate matches the most
            ' recently loaded entry wins. A hit replaces the request, and its MasterData is
            ' already set, so the query below is skipped.
            For Each cacheItem As AssetModel_ByServiceContract.CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cacheItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cacheItem.ServiceContractID, ServiceContractID) Then
                        cacheRequest = cacheItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(cacheItem.ServiceContractID, ServiceContractID) Then
                        cacheRequest = cacheItem
                        Exit For
                    End If
                End If
            Next
            If cacheRequest.MasterData Is Nothing Then

                cacheRequest.CacheItemID = DateTime.Now.Ticks
                cacheRequest.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetModel_ByServiceContract)
                cacheRequest.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetModel_ByServiceContract)
                cacheRequest.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetModel_ByServiceContract)

                Dim dalConn As New Connection
                Dim dalCmd As SqlCommand
                Dim dalDA As New SqlDataAdapter
                Dim dalDT As New DataTable
                Dim dalActivityID As Long? = DateTime.Now.Ticks

                cacheRequest.Parameters = cacheRequest.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    If Not dalConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dalConn.ConnectionError)
                    End If

                    dalCmd = New SqlCommand With {.Connection = dalConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheRequest.QueryTimeout, .CommandText = cacheRequest.ProcName}
                    dalCmd.Parameters.AddRange(cacheRequest.SQLParameters.ToArray)
                    dalDA.SelectCommand = dalCmd
                    dalDT.BeginLoadData()
                    dalDA.Fill(dalDT)
                    dalDT.EndLoadData()
                    ' Example: with MaxRows 500, 620 returned rows keep the first 500 and set
                    ' IsMaxRows; exactly 500 rows are not flagged.
                    If dalDT.Rows.Count > cacheRequest.MaxRows Then
                        cacheRequest.IsMaxRows = True
                        dalDT = dalDT.AsEnumerable.Take(cacheRequest.MaxRows).CopyToDataTable
                    End If
                    cacheRequest.MasterData = dalDT

                    ' The entry is added only after the fill completes; an exception jumps past
                    ' this line, so failed loads never enter the cache.
                    CacheItemList.Add(cacheRequest)
                    cacheRequest.Finalise(strErrorMessage, dalActivityID, Nothing, Nothing, Nothing, False)

                Catch sqlEX As SqlException
                    ' SQL errors and other errors go to different Finalise arguments. Neither is
                    ' rethrown, and the caller sees the outcome through Success.
                    cacheRequest.Finalise(strErrorMessage, dalActivityID, Nothing, Nothing, sqlEX, False)
                Catch ex As Exception
                    cacheRequest.Finalise(strErrorMessage, dalActivityID, Nothing, ex, Nothing, False)
                Finally
                    If dalConn IsNot Nothing Then
                        dalConn.CloseConn()
                    End If
                    dalConn.Dispose()
                    dalDA.Dispose()
                End Try

                ' Failed requests return early and skip the max-rows handler; the outer Finally
                ' still hides the hourglass.
                If cacheRequest.Success = False Then
                    Return cacheRequest
                End If
            End If

            ' This also runs for cache hits, because a cached truncated entry keeps IsMaxRows.
            If cacheRequest.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(cacheRequest)
            End If

            Return cacheRequest
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
