' Reads security groups through usp_Permissions_GetDBSecurityGroup, keeping results in an
' in-memory CacheItemList. Get first drops expired items. It then scans the rest from newest
' expiry for one it can reuse. Only when none fits does it query the database, cap the rows at the
' configured maximum and add the new item to the cache. Successful answers, cached or fresh, pass
' through CacheItem.ApplyLinq, which hands back a filtered copy instead of the cached table.
Imports Microsoft.Data.SqlClient
Namespace Silos.DBSecurityGroup
Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBSecurityGroup"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' An omitted flag is False, which ApplyLinq treats as no row filter.
    ''' </summary>
    Public Function [Get](Optional IsUserConfigurable As Boolean = Nothing) As CacheItem

        Dim ci As New CacheItem(IsUserConfigurable)
        ci.ProcName = "usp_Permissions_GetDBSecurityGroup"
        ci.RootName = "DBSecurityGroup"
        ci.RootDisplayName = "DBSecurityGroup"
        Dim CacheItemID As String = Nothing

        'update apsv activitydatetime
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        Try
            'expire cacheitems that are past their expiry datetime
            For i As Integer = 1 To CacheItemList.Count
                Dim OutResult As CacheItem = Nothing
                ' The count is read once before the loop. Each pass takes one item and re-adds it
                ' only while its expiry is in the future, so the queue cycles through the items
                ' present at the start.
                If CacheItemList.TryTake(OutResult) AndAlso OutResult.ExpiryDateTime > Date.Now Then CacheItemList.Add(OutResult)
            Next

            'exactly match (equal to) the filter parameters supplied (ie IsUserConfigurable = IsUserConfigurable="false")
            For Each item In (From cachedItem As CacheItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
                ' A truncated item holds only the first MaxRows rows, so it is taken only when
                ' ExactMatch accepts the flag pair.
                If item.IsMaxRows Then
                    'ignore items that don't exactly match whenever any maxrows in the exact match has occured
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.IsUserConfigurable, IsUserConfigurable) = False Then Continue For

                    ci = item
                    Exit For
                End If

                ' An untruncated item fetched with False serves either request, because ApplyLinq
                ' narrows it in memory. For example, a cached False set of 40 rows answers a True
                ' request with only the rows whose ISUSERCONFIGURABLE is true.
                If (item.IsUserConfigurable = False) OrElse (item.IsUserConfigurable = IsUserConfigurable) Then
                    ci = item
                    Exit For
                End If
            Next

            'If any item exists with identical parameters, we'll use it instead of re-querying the DB
            If ci.MasterData Is Nothing Then
                ' Ticks give each query a new ID; the timeout, expiry minutes and row limit come
                ' from per-procedure settings.
                ci.CacheItemID = DateTime.Now.Ticks
                ci.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBSecurityGroup)
                ci.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBSecurityGroup)
                ci.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBSecurityGroup)
                Dim oConnection As New Framework.Connection
                Dim oSQLCmd As SqlCommand
                Dim oSQLDataAdapter As New SqlDataAdapter
                Dim oDataTable As New DataTable
                Dim startTime As Long = DateTime.Now.Ticks
                ' SQLParameters builds new SqlParameter objects on each read, so this list and the
                ' one added to the command are separate instances. A parameter can belong to only
                ' one collection.
                ci.Parameters = ci.SQLParameters

                Try
                    'pass back "hour glass"
                    Common.Helpers.APSV.ShowDALHourGlass?.Invoke

                    If oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(oConnection.ConnectionError)
                    End If
                    oSQLCmd = New SqlCommand With {.Connection = oConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
                    oSQLCmd.Parameters.AddRange(ci.SQLParameters.ToArray)
                    oSQLDataAdapter.SelectCommand = oSQLCmd
                    oDataTable.BeginLoadData()
                    oSQLDataAdapter.Fill(oDataTable)
                    oDataTable.EndLoadData()

                    'has the number of rows been exceeded ?
                    If oDataTable.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True
                        oDataTable = oDataTable.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
                    End If
                    ci.MasterData = oDataTable
                    ' A query that throws skips this line, so failures are never added to the
                    ' cache.
                    CacheItemList.Add(ci)
                    ci.Finalise(CacheItemID, startTime, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    ci.Finalise(CacheItemID, startTime, Nothing, Nothing, sqlEx, False)
                Catch e As Exception
                    ci.Finalise(CacheItemID, startTime, Nothing, e, Nothing, False)
                Finally
                    If Not oConnection Is Nothing Then
                        oConnection.CloseConn()
                    End If
                    oConnection.Dispose()
                    oSQLDataAdapter.Dispose()
                End Try

                ' A failed query returns the item itself, carrying its error details, without
                ' filtering.
                If ci.Success = False Then Return ci
            End If

            'Fire the HandleDALIsMaxRows delegate if it is set AND IsTooManyRows encountered
            If ci.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(ci)

            'Return the item that now exists in the cache
            Return ci.ApplyLinq(IsUserConfigurable)

        Finally
            'pass back "hour glass"
            Common.Helpers.APSV.HideDALHourGlass?.Invoke

        End Try
    End Function

End Class
End Namespace
