' Serves the asset type list from an in-memory cache of CacheItem objects, falls back to the
' stored procedure on a miss, and narrows the rows to one asset type on the way out. Get checks
' the web caller's identity first, sweeps out expired items, then looks for a reusable item. On a
' miss it fills a new item from the database, trims it to the configured maximum row count and
' stores it. Every successful return goes through ApplyLinq, so callers get a new CacheItem with
' its own table rather than the stored item.
Imports Microsoft.Data.SqlClient
Imports System.Data.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent

Namespace Silos.AssetType_SimpleList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetType_SimpleList"

    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get

            ' False unless exactly one cached item has this ID.
            Return (From ci As CacheItem In CacheItemList Where ci.CacheItemID = id).Count = 1

        End Get
    End Property

#Region "Functions"

    Public Function [Get](Optional AssetTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim result As New CacheItem(AssetTypeID)

        result.ProcName = "usp_GetAssetType_SimpleList"
        result.RootName = "AssetType_SimpleList"
        result.RootDisplayName = "AssetType_SimpleList"

        Dim cui As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try

            ' In web mode, a request without a WebUID is finalised with the last flag set and
            ' returned without touching the cache or the database.
            If APSV.IsWeb AndAlso (Not WebUID.HasValue) Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then
                Dim dbUser = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUser.Success Then
                    result.Finalise(cui, Nothing, dbUser.ExtendedErrorMessage)
                    Return result
                End If

                ' The composite user name from the first row of the security lookup is passed to
                ' every later Finalise call.
                cui = dbUser.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

            End If


            Dim itemCount As Integer = CacheItemList.Count
            ' The count is captured first, so each item present at the start is taken once and put
            ' back only if it has not yet expired.
            For i As Integer = 1 To itemCount
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then
                    CacheItemList.Add(taken)
                End If
            Next

            For Each item As CacheItem In (From item2 As CacheItem In CacheItemList Order By item2.ExpiryDateTime Descending)

                ' A truncated item is reused only for the exact same AssetTypeID, because rows
                ' beyond MaxRows are missing from it. An untruncated item stored without an
                ' AssetTypeID holds the whole list and can serve any request: for a request for
                ' asset type 7, ApplyLinq picks the type 7 rows out of it.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
                        result = item
                        Exit For
                    End If
                Else
                    If ((Not item.AssetTypeID.HasValue) OrElse
                            GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID)) Then
                        result = item
                        Exit For
                    End If
                End If
            Next

            If result.MasterData Is Nothing Then

                ' The tick count at creation becomes the ID that CacheExists checks.
                result.CacheItemID = DateTime.Now.Ticks

                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetType_SimpleList)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetType_SimpleList)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetType_SimpleList)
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

                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim rowsReturned As Integer = dt.Rows.Count

                    ' With MaxRows 200 and 350 rows, only the first 200 rows are kept and the item
                    ' is flagged, which limits its later reuse in the search above.
                    If rowsReturned > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = dt
                    ' Stored only after a successful fill; a failed query leaves the cache
                    ' unchanged.
                    CacheItemList.Add(result)
                    result.Finalise(cui, sqlConnectTicks)

                Catch sqlex As SqlException
                    result.Finalise(cui, sqlConnectTicks, sqlException:=sqlex)

                Catch ex As Exception
                    result.Finalise(cui, sqlConnectTicks, exception:=ex)

                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                If Not result.Success Then
                    Return result
                End If
            End If


            ' Raised for both freshly queried and cached truncated items.
            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

            ' Filters a copy of the data by the requested AssetTypeID and leaves the cached table
            ' untouched.
            Return result.ApplyLinq(AssetTypeID)

        Finally
            ' Runs on every exit, including the early web and security returns.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class

End Namespace
