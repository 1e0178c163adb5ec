' Returns the alert-text stored procedure's result and serves it from an in-memory cache until it
' expires. Get first drops expired entries from CacheItemList, then reuses the entry with the
' latest expiry. Only when no entry is left does it query the database, cap the rows at the
' configured maximum, cache the new entry and let Finalise record timing and any error. A failure
' comes back as an unsuccessful entry rather than an exception. The hourglass is shown only for a
' database call but hidden on every exit.
Imports GALROREN.Common.Helpers

Namespace Silos.ErrorLog_SQLTimeoutAlertText
Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ErrorLog_SQLTimeoutAlertText"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry has this ID; if two share it, the result is
            ' False.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property
    '''<remarks>Sproc: usp_System_GetErrorLog_SQLTimeoutAlertText, Cache Root Name: ErrorLog_SQLTimeoutAlertText</remarks>
    Public Function [Get]() As CacheItem
        Dim cacheEntry As New CacheItem With {.ProcName = "usp_System_GetErrorLog_SQLTimeoutAlertText", .RootName = "ErrorLog_SQLTimeoutAlertText", .RootDisplayName = "ErrorLog_SQLTimeoutAlertText"}
        Dim cacheItemID As String = Nothing
        APSV.LastActivityDateTime = Now

        Try
            ' The loop bound is read once, so each entry present at the start is taken once and
            ' only unexpired ones are put back at the end. Example: three entries with one expired
            ' leave two.
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Now Then CacheItemList.Add(expiredItem)
            Next
            ' Only the entry with the latest expiry is used; with an empty cache, the fresh entry
            ' built above is kept.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                cacheEntry = cachedItem
                Exit For
            Next

            If cacheEntry.MasterData Is Nothing Then
                cacheEntry.CacheItemID = Now.Ticks
                cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetErrorLog_SQLTimeoutAlertText)
                cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetErrorLog_SQLTimeoutAlertText)
                cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetErrorLog_SQLTimeoutAlertText)
                Dim dalConn As New DAL.Framework.Connection
                Dim dalCmd As Microsoft.Data.SqlClient.SqlCommand
                Dim dalAdapter As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dalTable As New DataTable

                Dim dtFrom As Long = Now.Ticks
                ' Each read of SQLParameters builds a new list, so Parameters and the command's
                ' parameter collection never share a list.
                cacheEntry.Parameters = cacheEntry.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not dalConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dalConn.ConnectionError)

                    dalCmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = dalConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheEntry.QueryTimeout, .CommandText = cacheEntry.ProcName}
                    dalCmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                    dalAdapter.SelectCommand = dalCmd

                    dalTable.BeginLoadData()
                    dalAdapter.Fill(dalTable)
                    dalTable.EndLoadData()

                    Dim rowCount As Integer = dalTable.Rows.Count
                    ' When MaxRows is Nothing, the comparison is not True and nothing is cut.
                    ' Example: with MaxRows 500 and 750 rows, the first 500 are kept and IsMaxRows
                    ' is set.
                    If rowCount > cacheEntry.MaxRows Then
                        cacheEntry.IsMaxRows = True
                        dalTable = dalTable.AsEnumerable.Take(cacheEntry.MaxRows.Value).CopyToDataTable
                    End If

                    cacheEntry.MasterData = dalTable
                    CacheItemList.Add(cacheEntry)
                    cacheEntry.Finalise(cacheItemID, dtFrom)

                Catch sqlEx As Microsoft.Data.SqlClient.SqlException
                    cacheEntry.Finalise(cacheItemID, dtFrom, sqlException:=sqlEx)
                Catch generalEx As Exception
                    cacheEntry.Finalise(cacheItemID, dtFrom, exception:=generalEx)
                Finally
                    If dalConn IsNot Nothing Then dalConn.CloseConn()
                    dalConn.Dispose()
                    dalAdapter.Dispose()
                End Try

                ' Returns at once on failure and skips the max-rows callback; the outer Finally
                ' still hides the hourglass.
                If Not cacheEntry.Success Then Return cacheEntry
            End If

            ' Also runs for cached hits, so every caller is told the data was cut.
            If cacheEntry.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
            Return cacheEntry
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
