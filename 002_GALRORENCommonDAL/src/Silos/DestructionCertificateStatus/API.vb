' Fetches the destruction certificate status data, which takes no request values, caching the
' result in memory between calls. Get purges expired entries from the shared CacheItemList and
' reuses the entry with the latest expiry if any survive. Only when none survive does it run
' usp_GetDestructionCertificateStatus with no parameters, trim the rows to MaxRows and queue the
' new item. The indexer tests for an entry by CacheItemID.
Imports Microsoft.Data

Namespace Silos.DestructionCertificateStatus
    Public Class API

#Region "Private Declarations"

        ''' <summary>
        ''' Credentials for each connection Get opens; fixed at construction.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        ' Use a concurrent queue - FIFO stack
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of DAL.Silos.DestructionCertificateStatus.CacheItem)
        Friend Property CacheName As String = "DestructionCertificateStatus"

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Default indexer: True only when exactly one cached entry carries this CacheItemID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

        Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' The returned item's Success shows whether the query or cache hit produced data; failed
        ''' items are returned without being cached.
        ''' </summary>
        Public Function [Get]() As CacheItem

            Dim currentItem As New CacheItem
            currentItem.ProcName = "usp_GetDestructionCertificateStatus"
            currentItem.RootName = "DestructionCertificateStatus"
            currentItem.RootDisplayName = "DestructionCertificateStatus"

            Dim FailureCategoryMessage As String = Nothing
            Dim storedProcStartTicks As Long

            ' Alert the Activity Logging Service of some activity ;-)
            Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            ' The outer Finally hides the hourglass on every exit, including cache hits where it
            ' was never shown.
            Try

                ' Delete expired items from cache...
                For i As Integer = 1 To CacheItemList.Count
                    ' Each of the Count passes takes the head entry and re-adds it at the tail
                    ' only if still unexpired, so one cycle removes expired entries and keeps the
                    ' rest in order.
                    Dim expiredItem As DAL.Silos.DestructionCertificateStatus.CacheItem = Nothing
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' Try and find a suitable item in the cache...
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' With no request values to match, any surviving entry is a hit; the first in
                    ' descending expiry order, the latest to expire, is reused.
                    currentItem = cachedItem
                    Exit For
                Next

                ' If still no cached item, make the call to the data tier (sql sproc)...
                If currentItem.MasterData Is Nothing Then

                    ' Ticks of the current time become the ID the indexer checks; timeout, expiry
                    ' minutes and row limit come from this procedure's data-layer settings.
                    currentItem.CacheItemID = Date.Now.Ticks
                    currentItem.QueryTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDestructionCertificateStatus)
                    currentItem.CacheExpiryMins = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDestructionCertificateStatus)
                    currentItem.MaxRows = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDestructionCertificateStatus)

                    ' For now, a direct ADO.Net call to the Sql stored proc...
                    Dim dalConn As New DAL.Framework.Connection
                    Dim sqlCmd As SqlClient.SqlCommand
                    Dim sqlDA As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    storedProcStartTicks = Date.Now.Ticks
                    currentItem.Parameters = currentItem.SQLParameters

                    Try

                        'update the show hour glass as query could take some time
                        Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception with ConnectionError, handled by the
                        ' general catch.
                        If Not dalConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dalConn.ConnectionError)
                        sqlCmd = New SqlClient.SqlCommand With {.Connection = dalConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = currentItem.QueryTimeout, .CommandText = currentItem.ProcName}
                        sqlCmd.Parameters.AddRange(currentItem.SQLParameters.ToArray)
                        sqlDA.SelectCommand = sqlCmd
                        dt.BeginLoadData()
                        sqlDA.Fill(dt)
                        dt.EndLoadData()

                        ' A Nothing MaxRows makes the comparison Nothing and skips the trim.
                        ' Example: MaxRows 100 with 130 rows sets IsMaxRows and keeps the first
                        ' 100.
                        If (dt.Rows.Count > currentItem.MaxRows) Then
                            currentItem.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(currentItem.MaxRows.Value).CopyToDataTable()
                        End If
                        currentItem.MasterData = dt
                        ' Queued only after a successful fill, so a failed query leaves the cache
                        ' empty for the next call to retry.
                        CacheItemList.Add(currentItem)

                        currentItem.Finalise(FailureCategoryMessage, storedProcStartTicks)

                    Catch sqlExcep As SqlClient.SqlException
                        ' SqlException is caught ahead of the general Exception so that it reaches
                        ' its own Finalise argument.
                        currentItem.Finalise(FailureCategoryMessage, storedProcStartTicks, , , sqlExcep)
                    Catch excep As Exception
                        currentItem.Finalise(FailureCategoryMessage, storedProcStartTicks, , excep)
                    Finally
                        ' Releases the connection and adapter whether or not the query succeeded.
                        If dalConn IsNot Nothing Then dalConn.CloseConn()
                        dalConn.Dispose()
                        sqlDA.Dispose()
                    End Try

                    ' Failure returns early without the IsMaxRows hook.
                    If currentItem.Success = False Then
                        Return currentItem
                    End If

                End If

                ' Do we surface an IsMaxRows error to the client??
                If currentItem.IsMaxRows Then
                    ' Raised for a trimmed item, from the cache or freshly queried.
                    Global.GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(currentItem)
                End If

                ' If successful, return the (just retrieved) cached item...
                Return currentItem

            Finally

                Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

End Namespace
