' Serves asset pre-check-in item searches by serial number, consignment client and parent asset
' instance, with an in-memory cache in front of one stored procedure. Get first requires web
' callers to supply a WebUID. When a WebUID is given, Get resolves the user name through the
' security silo. It then purges expired entries, reuses a live entry whose three filters match, or
' else runs the procedure, caps the rows and stores the new entry. Every outcome goes through
' CacheItem.Finalise, with the APSV hourglass and truncation hooks around the work.
#Region " Imports "

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

#End Region

Namespace Silos.AssetPreCheckInItem_Search

#Region " API "

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Cache shared by all Get calls on this object. Entries are keyed only by the three search
        ''' values, not by WebUID, so one user's query can satisfy another's.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' True only when exactly one entry has this id. No match, or two entries created in the
        ''' same tick, gives False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "AssetPreCheckInItem_Search"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' WebUID is used only for the access check and the user name; it is neither stored on the
        ''' entry nor sent to the procedure.
        ''' </summary>
        Public Function [Get](Optional AssetSerialNo As String = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional ParentAssetInstanceID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            Dim result As New CacheItem(AssetSerialNo, ConsignmentClientID, ParentAssetInstanceID)
            result.ProcName = "usp_GetAssetPreCheckInItem_Search"
            result.RootName = "AssetPreCheckInItem_Search"
            result.RootDisplayName = "AssetPreCheckInItem_Search"
            Dim userName As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                ' On the web, a call without a WebUID is finalised at once with the last Finalise
                ' flag set, and no query is run.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID.HasValue Then
                    ' Looks up the caller through the security silo. A failure is passed on
                    ' through its extended error message. Success takes the user name from the
                    ' first row, so a successful lookup must return at least one row.
                    Dim security As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not security.Success Then
                        result.Finalise(userName, Nothing, security.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    userName = security.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' The For limit is evaluated once, so the pass takes each entry present at the
                ' start one time and re-adds only those not yet expired; with 4 entries and 1
                ' expired, 3 remain. A failed TryTake short-circuits the condition and skips the
                ' add.
                For i As Integer = 1 To CacheItemList.Count
                    Dim expiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
                Next

                ' Newest expiry first, so the longest-lived matching entry wins.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' For truncated entries, all three values must pass ExactMatch.
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) AndAlso GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) AndAlso GeneralHelpers.ExactMatch(cachedItem.ParentAssetInstanceID, ParentAssetInstanceID) Then
                            result = cachedItem
                            Exit For
                        End If
                    Else
                        ' Untruncated entries compare the serial number with VB's string =, under
                        ' which Nothing and an empty string are equal. A search cached with no
                        ' serial number therefore also answers a request with an empty one.
                        If cachedItem.AssetSerialNo = AssetSerialNo AndAlso GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) AndAlso GeneralHelpers.ExactMatch(cachedItem.ParentAssetInstanceID, ParentAssetInstanceID) Then
                            result = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' A hit carries the MasterData set before it was stored, so only a miss reaches
                ' the database.
                If result.MasterData Is Nothing Then
                    ' Tick-based id, the value CacheExists looks up.
                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_Search)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_Search)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_Search)
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks
                    ' Parameters and the command each get their own list, since SQLParameters
                    ' builds new objects on each read.
                    result.Parameters = result.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception with the connection error text and is
                        ' finalised by the general catch.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()
                        ' With MaxRows 200 and 350 rows, the first 200 are kept and IsMaxRows is
                        ' set. A MaxRows without a value makes the comparison Nothing, which If
                        ' treats as False.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If
                        result.MasterData = dt
                        ' Added only after a successful fill, so failed queries are never cached.
                        CacheItemList.Add(result)
                        ' userName is the security lookup's value, or Nothing when no WebUID was
                        ' given.
                        result.Finalise(userName, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        ' SqlException and other exceptions go into different Finalise argument
                        ' positions.
                        result.Finalise(userName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(userName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Releases the connection and adapter on every path through the query.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' Failures return here without raising the truncation hook.
                    If Not result.Success Then Return result
                End If

                ' Raised for capped rows whether they came from the cache or a fresh query.
                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
                Return result
            Finally
                ' Runs on every return, including the early WebUID and security exits and cache
                ' hits, where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

#End Region
End Namespace
