' Provides read, save and delete access to AssetPreCheckInItem records through stored procedures,
' with an in-memory cache for reads. Get first drops expired entries from CacheItemList and reuses
' a cached entry whose ID matches. If none matches, it runs the query, trims the rows to MaxRows
' and caches the result. Save and Delete run their procedures directly and, whether they succeed
' or fail, clear this and related caches through CacheExpiry so that later reads query again. Each
' public method stamps APSV.LastActivityDateTime and always invokes the APSV hide-hourglass
' callback in a Finally block.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetPreCheckInItem
Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Shared by all callers of this instance. Get re-adds unexpired entries and appends fresh
    ''' results, and CacheExpiry empties it.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetPreCheckInItem"

    ''' <summary>
    ''' True only when exactly one cached entry has this CacheItemID, which Get sets from clock
    ''' ticks when it caches a fresh result. Zero or duplicate matches both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As System.Int64) As Boolean
        Get
            Return (CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional AssetPreCheckInItemID As Integer? = Nothing) As CacheItem
        Dim result As CacheItem
        ' Starts as a new request for the given ID; it is replaced below by a cached entry when
        ' one matches.
        Dim item As New CacheItem(AssetPreCheckInItemID)
        item.ProcName = "usp_GetAssetPreCheckInItem"
        item.RootName = "AssetPreCheckInItem"
        item.RootDisplayName = "AssetPreCheckInItem"
        Dim user As String = Nothing

        APSV.LastActivityDateTime = System.DateTime.Now

        Try
            ' Cycles once through the collection, using its starting count. Each entry is taken
            ' out and put back only if its ExpiryDateTime is still in the future, so expired
            ' entries drop out. Example: with 3 entries, one of them expired, there are 3 takes
            ' and 2 re-adds, leaving 2.
            For n As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Scans entries latest-expiry first, so when several match the same ID the one
            ' expiring last is reused. Both branches compare IDs with GeneralHelpers.ExactMatch
            ' and keep the first match.
            For Each item2 As CacheItem In CacheItemList.OrderByDescending(Function(ByVal i As CacheItem) As DateTime
                                                                               Return i.ExpiryDateTime
                                                                           End Function)
                If item2.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(item2.AssetPreCheckInItemID, AssetPreCheckInItemID) Then
                        Continue For
                    Else
                        item = item2
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item2.AssetPreCheckInItemID, AssetPreCheckInItemID) Then
                        item = item2
                        Exit For
                    End If
                End If
            Next

            ' Only a request that found no cached match still lacks MasterData here, so only that
            ' case queries the database.
            If (item.MasterData Is Nothing) Then
                item.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row cap all come from per-procedure settings in
                ' APSV.DataLayer.
                item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetAssetPreCheckInItem)
                item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetAssetPreCheckInItem)
                item.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetAssetPreCheckInItem)

                Dim oConnection As New Connection()
                Dim oCommand As SqlCommand
                Dim oAdapter As New SqlDataAdapter
                Dim data As New DataTable()
                Dim procStart As Long = Date.Now.Ticks

                ' SQLParameters builds a new list on each read, so the command below receives
                ' parameter objects separate from those stored here.
                item.Parameters = item.SQLParameters()

                Try
                    'Open Connection
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception carrying ConnectionError, which the
                    ' general catch passes to Finalise.
                    If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConnection.ConnectionError)

                    'Create parameters
                    oCommand = New SqlCommand
                    oCommand.Connection = oConnection.Conn
                    oCommand.CommandType = CommandType.StoredProcedure
                    oCommand.CommandTimeout = item.QueryTimeout
                    oCommand.CommandText = item.ProcName
                    'Add parameters
                    oCommand.Parameters.AddRange(item.SQLParameters.ToArray)
                    'read data
                    oAdapter.SelectCommand = oCommand
                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' while Fill loads rows; EndLoadData restores them.
                    data.BeginLoadData()
                    oAdapter.Fill(data)
                    data.EndLoadData()
                    'Return top "MaxRows" if this is less than total rows
                    If (data.Rows.Count > item.MaxRows) Then
                        item.IsMaxRows = True
                        data = data.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                    End If
                    'store results
                    item.MasterData = data
                    'store in cache object
                    Me.CacheItemList.Add(item)

                    'finalise processing
                    item.Finalise(user, procStart, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    ' SqlExceptions go into Finalise's fifth argument and other exceptions into
                    ' its fourth. Neither is rethrown.
                    item.Finalise(user, procStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    item.Finalise(user, procStart, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the query failed, releasing the connection and adapter.
                    oConnection?.CloseConn()
                    oConnection.Dispose()
                    oAdapter.Dispose()
                End Try

                ' A failed query returns here and skips the MaxRows handler; the outer Finally
                ' still hides the hourglass.
                If (Not item.Success) Then Return item
            End If

            '
            ' Handle MaxRows is necessary
            If (item.IsMaxRows) Then APSV.HandleDALIsMaxRows?.Invoke(item)
            ' Cached and fresh results both reach this point, so the MaxRows callback fires every
            ' time a trimmed set is served.
            result = item
            '
        Finally
            ' Runs on every exit, including the early return and cache hits where the hourglass
            ' was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Sends all four values to usp_SaveAssetPreCheckInItem and returns a ProcResult whose
    ''' ReturnValue holds the item ID passed back. Errors are recorded in the result through
    ''' Finalise rather than thrown.
    ''' </summary>
    Public Function Save(AssetPreCheckInID As Integer?, AssetPreCheckInItemID As Integer?, AssetSerialNo As String, WorkReqAtCheckInYNAnswerID As Integer?) As ProcResult
        Dim result As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim user As String = Nothing

        APSV.LastActivityDateTime = System.DateTime.Now

        Try
            'LOAD PARAMETERS FROM OBJECT PROPERTIES
            'Add SQL parameters and values
            sqlParameters.Add(ParameterHelper.CreateParameter("AssetPreCheckInID", SqlDbType.Int, ParameterDirection.Input, AssetPreCheckInID))
            ' InputOutput, so the procedure can write an ID back; it is read after execution
            ' below.
            sqlParameters.Add(ParameterHelper.CreateParameter("AssetPreCheckInItemID", SqlDbType.Int, ParameterDirection.InputOutput, AssetPreCheckInItemID))
            sqlParameters.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
            sqlParameters.Add(ParameterHelper.CreateParameter("WorkReqAtCheckInYNAnswerID", SqlDbType.Int, ParameterDirection.Input, WorkReqAtCheckInYNAnswerID))

            Dim item As New ProcResult With {
                .ProcName = "usp_SaveAssetPreCheckInItem",
                .RootName = "AssetPreCheckInItem",
                .Parameters = sqlParameters,
                .ProcType = Enums.ProcType.SAVE}

            APSV.ShowDALHourGlass?.Invoke()

            Dim oConnection As New Connection()
            Dim oCommand As SqlCommand
            Dim procStart As Long = Date.Now.Ticks

            Try
                'Open Connection
                If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConnection.ConnectionError)

                'Create parameters
                oCommand = New SqlCommand
                oCommand.Connection = oConnection.Conn
                oCommand.CommandType = CommandType.StoredProcedure
                oCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveAssetPreCheckInItem)
                oCommand.CommandText = item.ProcName

                'Add parameters
                oCommand.Parameters.AddRange(sqlParameters.ToArray)
                oCommand.ExecuteNonQuery()

                'Get output parameters (if applicable)
                If oCommand.Parameters("@AssetPreCheckInItemID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for AssetPreCheckInItemID")
                Else
                    item.ReturnValue = DirectCast(oCommand.Parameters("@AssetPreCheckInItemID").Value, Integer?)
                End If

                'UPDATE WEB CACHE EXPIRY
                If Not APSV.IsWeb Then
                    ' Only runs when APSV.IsWeb is false.
                    APSV.DataLayer.DBWebCacheExpiry.Save(21983)
                End If

                'finalise processing
                item.Finalise(user, procStart, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                item.Finalise(user, procStart, Nothing, Nothing, ex, False)
            Catch ex As Exception
                item.Finalise(user, procStart, Nothing, ex, Nothing, False)
            Finally
                'POST-SAVE - EXPIRE ANY RELEVANT CACHE
                CacheExpiry.ExpireSaveRelatedCache()

                oConnection?.CloseConn()
                oConnection.Dispose()
            End Try

            '
            ' Return processing result
            result = item
            '
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Runs usp_DeleteAssetPreCheckInItem for one ID and reports the outcome in the returned
    ''' ProcResult. No output value is read back.
    ''' </summary>
    Public Function Delete(AssetPreCheckInItemID As Integer?) As ProcResult
        Dim result As ProcResult

        Dim sqlParameters As New List(Of SqlParameter)
        Dim user As String = Nothing

        APSV.LastActivityDateTime = System.DateTime.Now

        Try
            'LOAD PARAMETERS FROM OBJECT PROPERTIES
            'Add key
            sqlParameters.Add(ParameterHelper.CreateParameter("AssetPreCheckInItemID", SqlDbType.Int, ParameterDirection.Input, AssetPreCheckInItemID))

            Dim item As New ProcResult With {
                .ProcName = "usp_DeleteAssetPreCheckInItem",
                .RootName = "AssetPreCheckInItem",
                .Parameters = sqlParameters,
                .ProcType = Enums.ProcType.DELETE}

            APSV.ShowDALHourGlass?.Invoke()

            Dim oConnection As New Connection()
            Dim oCommand As SqlCommand
            Dim procStart As Long = Date.Now.Ticks

            Try
                'Open Connection
                If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConnection.ConnectionError)

                'Create parameters
                oCommand = New SqlCommand
                oCommand.Connection = oConnection.Conn
                oCommand.CommandType = CommandType.StoredProcedure
                oCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteAssetPreCheckInItem)
                oCommand.CommandText = item.ProcName

                'Add parameters
                oCommand.Parameters.AddRange(sqlParameters.ToArray)
                ' The affected-row count this returns is not examined.
                oCommand.ExecuteNonQuery()

                'UPDATE WEB CACHE EXPIRY
                If Not APSV.IsWeb Then
                    ' Passes a different fixed argument from Save's call, and again only non-web
                    ' callers make it.
                    APSV.DataLayer.DBWebCacheExpiry.Save(21979)
                End If

                'finalise processing
                item.Finalise(user, procStart, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                item.Finalise(user, procStart, Nothing, Nothing, ex, False)
            Catch ex As Exception
                item.Finalise(user, procStart, Nothing, ex, Nothing, False)
            Finally
                'POST-DELETE - EXPIRE ANY RELEVANT CACHE
                CacheExpiry.ExpireDeleteRelatedCache()

                ' Caches were already cleared just above, even if the delete failed.
                oConnection?.CloseConn()
                oConnection.Dispose()
            End Try

            '
            ' Return processing result
            result = item
            '
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

        Return result

    End Function

End Class
End Namespace
