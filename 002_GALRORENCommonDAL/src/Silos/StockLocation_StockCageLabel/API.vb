' Serves StockLocation_StockCageLabel rows for one stock location ID from an in-memory cache,
' falling back to the usp_GetStockLocation_StockCageLabel stored procedure. Get does all the work.
' It checks the web user, purges expired entries from CacheItemList and looks for an entry with
' the same StockLocationID. Only on a miss does it open a connection, fill a DataTable, cap it at
' MaxRows and add the new entry to the list. CacheItemList is shared by every call on one API
' instance, and the APSV hour-glass and max-rows callbacks are raised around the work.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_StockCageLabel
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Get adds entries only after a successful fill and drops them only in its expiry purge.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_StockCageLabel"

    ''' <summary>
    ''' True only when exactly one entry carries this CacheItemID. IDs come from DateTime.Now.Ticks,
    ''' so two entries created in the same tick make it False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal StockLocationID As Integer? = Nothing,
                          Optional ByVal WebUID As Integer? = Nothing) As CacheItem

        ' Starts as an empty request item. On a cache hit this variable is replaced by the cached
        ' instance itself, so callers share, and can alter, the object kept in CacheItemList.
        Dim CacheItem As New CacheItem(StockLocationID) With {
            .ProcName = "usp_GetStockLocation_StockCageLabel",
            .RootName = "StockLocation_StockCageLabel",
            .RootDisplayName = "StockLocation_StockCageLabel"
        }

        Dim compositeUserName As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            ' On the web a WebUID is required. Without one the item is finalised with its sixth
            ' argument True and returned before any cache or database work, though the outer
            ' Finally still raises HideDALHourGlass.
            If Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
                'WebUID must specified for web.
                CacheItem.Finalise(, , , , , True)
                Return CacheItem
            End If

            If WebUID.HasValue Then
                ' Resolves the web user so Finalise can record its composite user name. A failed
                ' lookup returns that lookup's ExtendedErrorMessage in the result.
                Dim DBUsertem As GALROREN.Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not DBUsertem.Success Then
                    CacheItem.Finalise(compositeUserName, Nothing, DBUsertem.ExtendedErrorMessage)
                    Return CacheItem
                End If
                compositeUserName = DBUsertem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.COMPOSITEUSERNAME)
            End If

            'remove all items whom have expired
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' The loop bound is read once, so each entry present at the start is taken once.
                ' BlockingCollection's default backing queue is FIFO, so live entries go to the
                ' back and are not revisited. Example: three entries with one expired leave two. A
                ' failed TryTake leaves item Nothing, and AndAlso skips the expiry test.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Searched from the latest ExpiryDateTime down. Both branches accept only an entry
            ' whose StockLocationID passes ExactMatch, so a capped entry is reused exactly like a
            ' complete one.
            For Each item As CacheItem In (From cachedItem As CacheItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    If Not ExactMatch(item.StockLocationID, StockLocationID) Then Continue For
                    CacheItem = item
                    Exit For
                End If

                If ExactMatch(item.StockLocationID, StockLocationID) Then
                    CacheItem = item
                    Exit For
                End If
            Next

            ' A found entry always has MasterData, because entries join the list only after it is
            ' set; a fresh request item does not.
            If CacheItem.MasterData Is Nothing Then 'occurs if the CacheItem could not be found in the for loop
                'get the cache item go get the data from the database.

                CacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row cap are looked up per stored procedure.
                CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageLabel)
                CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageLabel)
                CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageLabel)

                Dim Connection As New Connection 'open a new connection
                Dim SQLCommand As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim StartDateTime As Long = Date.Now.Ticks

                ' Each read of SQLParameters builds new SqlParameter objects, so the list stored
                ' in Parameters is separate from the one attached to the command. A SqlParameter
                ' can belong to only one SqlParameterCollection.
                CacheItem.Parameters = CacheItem.SQLParameters

                Try

                    If APSV.ShowDALHourGlass IsNot Nothing Then
                        APSV.ShowDALHourGlass.Invoke()
                    End If

                    ' A failed open is thrown as a plain Exception, so the general Catch records
                    ' it, not the SqlException one.
                    If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)

                    SQLCommand = New SqlCommand With {
                        .Connection = Connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = CacheItem.QueryTimeout,
                        .CommandText = CacheItem.ProcName
                    }
                    SQLCommand.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = SQLCommand

                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    Dim NumRows As Integer = dt.Rows.Count

                    ' Example: MaxRows 500 with 750 rows returned keeps the first 500 and sets
                    ' IsMaxRows. Exactly 500 rows is not flagged.
                    If NumRows > CacheItem.MaxRows Then
                        CacheItem.IsMaxRows = True
                        dt = (From result In dt.AsEnumerable Take CacheItem.MaxRows).CopyToDataTable
                    End If

                    CacheItem.MasterData = dt 'assign the data table to the cache item

                    ' Added before Finalise and only on this success path, so failed queries are
                    ' never cached.
                    CacheItemList.Add(CacheItem) 'add the cache item to the collection

                    CacheItem.Finalise(compositeUserName, StartDateTime)

                Catch pEx As SqlException
                    ' SqlException must come before the general Catch because VB uses the first
                    ' matching Catch. The two kinds reach Finalise in different argument
                    ' positions.
                    CacheItem.Finalise(compositeUserName, StartDateTime, , , pEx)

                Catch pEx As Exception
                    CacheItem.Finalise(compositeUserName, StartDateTime, , pEx)

                Finally

                    If Connection Is Nothing = False Then Connection.CloseConn()
                    Connection.Dispose()
                    adapter.Dispose()

                End Try

                ' A failed fetch returns here, so HandleDALIsMaxRows is not raised for it.
                If Not CacheItem.Success Then Return CacheItem

            End If

            ' Raised for any capped result, whether just fetched or taken from the cache.
            If Common.Helpers.APSV.HandleDALIsMaxRows IsNot Nothing AndAlso CacheItem.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows.Invoke(CacheItem)

            'not cache expired, or if cache expired it failed to get an updated version.


            Return CacheItem

        Finally

            ' Runs on every exit from Get, including the early returns.
            If Common.Helpers.APSV.HideDALHourGlass IsNot Nothing Then
                Common.Helpers.APSV.HideDALHourGlass.Invoke()
            End If

        End Try
    End Function

End Class

Public Class CacheExpiry

End Class
End Namespace
