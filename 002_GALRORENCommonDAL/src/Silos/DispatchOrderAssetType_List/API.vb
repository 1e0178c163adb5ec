' Loads the DispatchOrderAssetType_List rows for one dispatch order through a stored procedure and
' keeps results in a cache list shared by all calls on one API instance. Get first purges expired
' entries, then reuses the matching entry with the latest expiry. When nothing matches, it opens a
' connection, fills a DataTable, caps it at the configured row limit and adds the new entry to the
' list. Errors during the load go to Finalise on the returned item rather than being thrown, and
' APSV callbacks show and hide an hourglass and report capped results.
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DispatchOrderAssetType_List

Public Class API
    'NOTE should be internal so cannot use outside of this project and this ensures that we must referr via DAL which performs additional layers if functionality such as overridable etc
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchOrderAssetType_List"

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached entry carries the id; no match and a duplicate id both
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where( _
                Function(item As CacheItem)
                    Return item.CacheItemID = id
                End Function).Count = 1)
        End Get
    End Property

    Public Function [Get](Optional ByVal DispatchOrderID As Integer? = Nothing) As CacheItem
        Dim ci As CacheItem = New CacheItem(DispatchOrderID)
        ci.ProcName = "usp_GetDispatchOrderAssetType_List"
        ci.RootName = "DispatchOrderAssetType_List"
        ci.RootDisplayName = "DispatchOrderAssetType_List"
        Dim connectionError As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            ' The count is read once, and each pass takes one item and re-adds it only while its
            ' expiry is still ahead. With 3 items of which 1 has expired, 3 takes and 2 re-adds
            ' leave 2; a failed TryTake leaves item Nothing and AndAlso skips the expiry test.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Scans newest expiry first and keeps the first entry whose DispatchOrderID ExactMatch
            ' pairs with the request; both branches select on that same test, so a capped entry is
            ' reused like a full one.
            For Each CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If CacheItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(CacheItem.DispatchOrderID, DispatchOrderID) Then
                        Continue For
                    End If
                    ci = CacheItem
                    Exit For
                End If
                If GeneralHelpers.ExactMatch(CacheItem.DispatchOrderID, DispatchOrderID) Then
                    ci = CacheItem
                    Exit For
                End If
            Next

            ' Entries join the list only after MasterData is set, so Nothing here means no cached
            ' entry matched and a fresh load is needed.
            If ci.MasterData Is Nothing Then
                ' This tick value becomes the id that CacheExists looks up.
                ci.CacheItemID = Date.Now.Ticks
                ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrderAssetType_List)
                ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrderAssetType_List)
                ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrderAssetType_List)

                Dim DALConnection As New Framework.Connection
                Dim DALCommand As SqlClient.SqlCommand
                Dim DALDataAdapter As New SqlClient.SqlDataAdapter
                Dim MasterData As New DataTable
                Dim StartTime As Long = Date.Now.Ticks

                ' SQLParameters is read again for the command below, so the getter builds a second
                ' list separate from the one kept in Parameters.
                ci.Parameters = ci.SQLParameters

                Try
                    If APSV.ShowDALHourGlass IsNot Nothing Then
                        APSV.ShowDALHourGlass.Invoke()
                    End If

                    If Not DALConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DALConnection.ConnectionError)
                    End If

                    DALCommand = New SqlClient.SqlCommand
                    DALCommand.Connection = DALConnection.Conn
                    DALCommand.CommandType = CommandType.StoredProcedure
                    DALCommand.CommandTimeout = ci.QueryTimeout
                    DALCommand.CommandText = ci.ProcName

                    DALCommand.Parameters.AddRange(ci.SQLParameters.ToArray)

                    DALDataAdapter.SelectCommand = DALCommand

                    MasterData.BeginLoadData()
                    DALDataAdapter.Fill(MasterData)
                    MasterData.EndLoadData()

                    ' With MaxRows 500 and 620 rows, IsMaxRows is set and only the first 500 are
                    ' kept. With MaxRows 0 and any rows, Take yields nothing and CopyToDataTable
                    ' throws on the empty source, which lands in the general catch.
                    If MasterData.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True
                        MasterData = MasterData.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
                    End If

                    ci.MasterData = MasterData

                    ' Reached only after Fill and the cap succeed, so a failed load never enters
                    ' the cache.
                    Me.CacheItemList.Add(ci)

                    ci.Finalise(connectionError, StartTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SQL errors go in the fifth argument and other errors in the fourth, so
                    ' Finalise can tell them apart.
                    ci.Finalise(connectionError, StartTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ci.Finalise(connectionError, StartTime, Nothing, ex, Nothing, False)
                Finally
                    If DALConnection IsNot Nothing Then
                        DALConnection.CloseConn()
                    End If
                    DALConnection.Dispose()
                    DALDataAdapter.Dispose()
                End Try
                'NOTE APSV.HideDALHourGlass explicitly called at end of procedure as required to be earlier upon successful load to allow user processing of result before screen is refreshed with data

                If Not ci.Success Then
                    ' A failed load returns here and skips the max-rows handler.
                    Return ci
                End If
            End If

            ' Applies both to fresh loads and to cache hits on a capped entry.
            If ci.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(ci)
            End If

            Return ci

        Finally
            ' Runs on every exit, including cache hits where no show call was made.
            If APSV.HideDALHourGlass IsNot Nothing Then
                APSV.HideDALHourGlass.Invoke()
            End If

        End Try

    End Function

End Class

End Namespace
