' Serves the results of one stored procedure, filtered by an optional client ID, from an in-memory
' cache of CacheItem objects, and queries the database only on a miss. Get first drops expired
' items. It then reuses the newest stored item whose ClientID matches exactly, or else runs the
' procedure, trims the rows to the configured maximum and stores the new item. CacheItemList is
' shared by every call on one API instance, and a cache hit returns the stored item itself, not a
' copy.
Imports Microsoft.Data.SqlClient
Imports System.Data.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent

Namespace Silos.AssetType_RepatAssetDecisionInProgress

Public Class API

    ''' <summary>
    ''' Connection details used on every cache miss; set once by the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetType_RepatAssetDecisionInProgress"

    ''' <summary>
    ''' True only when exactly one cached item carries the given ID, so a missing ID and a
    ''' duplicated one both give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get

            Return (From ci As CacheItem In CacheItemList Where ci.CacheItemID = id).Count = 1

        End Get
    End Property

#Region "Functions"

    Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem

        Dim result As New CacheItem(ClientID)

        result.ProcName = "usp_GetAssetType_RepatAssetDecisionInProgress"
        result.RootName = "AssetType_RepatAssetDecisionInProgress"
        result.RootDisplayName = "AssetType_RepatAssetDecisionInProgress"

        Dim compositeUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try

            ' Takes each item out once, counted from the size at loop start, and puts it back only
            ' if its expiry time is still in the future, so expired items are gone before the
            ' search below.
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Ordered newest expiry first, so the latest matching item wins; both branches apply
            ' the same exact ClientID test.
            For Each item As CacheItem In (From item2 As CacheItem In CacheItemList Order By item2.ExpiryDateTime Descending)

                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        result = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        result = item
                        Exit For
                    End If
                End If
            Next

            ' A fresh result has no MasterData, so this branch runs only when no cached item
            ' matched.
            If result.MasterData Is Nothing Then

                ' The current tick count becomes the item's ID, which CacheExists looks up.
                result.CacheItemID = DateTime.Now.Ticks

                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetType_RepatAssetDecisionInProgress)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetType_RepatAssetDecisionInProgress)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetType_RepatAssetDecisionInProgress)
                Dim conn As New GALROREN.Common.DAL.Framework.Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable

                Dim sqlConnectTicks As Long = DateTime.Now.Ticks

                result.Parameters = result.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }

                    ' Parameters come from SQLParameters, so the procedure receives ClientID as
                    ' its one input.
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim rowsReturned As Integer = dt.Rows.Count

                    ' For example, with MaxRows 500 and 620 rows returned, the first 500 rows are
                    ' kept and IsMaxRows is set, which later invokes HandleDALIsMaxRows.
                    If rowsReturned > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = dt
                    ' Only a successful fill reaches this line, so a failed query is never cached.
                    CacheItemList.Add(result)
                    result.Finalise(compositeUserName, sqlConnectTicks)

                Catch sqlex As SqlException
                    result.Finalise(compositeUserName, sqlConnectTicks, sqlException:=sqlex)

                Catch ex As Exception
                    result.Finalise(compositeUserName, sqlConnectTicks, exception:=ex)

                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed result returns here, before the max-rows handler.
                If Not result.Success Then
                    Return result
                End If
            End If


            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

            Return result

        Finally
            ' Runs on every exit path, including cache hits and early returns.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class

End Namespace
