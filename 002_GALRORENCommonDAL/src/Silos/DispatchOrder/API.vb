' Reads dispatch orders through a stored procedure and keeps the fetched tables in an in-memory
' cache, and saves a dispatch order through a second stored procedure. Get first drops expired
' cache entries and then looks for a remaining entry that matches the requested ID. It queries the
' database only when no entry matched, and cuts the fetched table down to the configured row limit
' before caching it. Save sends every field as a parameter, reads the order ID back from an
' input-output parameter, and then expires save-related cache. Both methods stamp
' APSV.LastActivityDateTime, hide the hourglass callback in an outer Finally, and record
' database-call failures on the returned object through Finalise.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework

Namespace Silos.DispatchOrder
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by every call on this instance. Get takes items out and adds them back, so the
    ''' collection's order is not stable, and lookups therefore sort explicitly.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchOrder"

    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            ' True only when exactly one cached entry carries the ID. No entry, or two entries
            ' with the same tick-based ID, gives False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' A Nothing ID is passed unchanged into the new CacheItem and is compared with ExactMatch in
    ''' the same way as any other value.
    ''' </summary>
    Public Function [Get](Optional ByVal DispatchOrderID As Int32? = Nothing) As CacheItem

        Dim cacheItem As New CacheItem(DispatchOrderID) With {
            .ProcName = "usp_GetDispatchOrder",
            .RootName = "DispatchOrder",
            .RootDisplayName = "DispatchOrder"
        }

        Dim ErrorLoc As String = vbNullString

        APSV.LastActivityDateTime = Date.Now

        Try
            ' The loop runs as many times as the count read at the start. Each pass takes one item
            ' and adds it back only if it expires later than now, so expired entries drop out of
            ' the cache.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Sorting by expiry, latest first, means the most recently cached match wins when
            ' several entries match the ID.
            For Each item In From cached In CacheItemList Order By cached.ExpiryDateTime Descending
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.DispatchOrderID, DispatchOrderID) Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.DispatchOrderID, DispatchOrderID) Then
                        cacheItem = item
                        Exit For
                    End If
                End If
            Next

            ' When nothing matched, cacheItem is still the one built above. The fetch runs
            ' whenever its MasterData is Nothing, and a matched cached entry skips it.
            If cacheItem.MasterData Is Nothing Then
                ' These ticks become the ID that CacheExists searches for.
                cacheItem.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row limit are per-procedure settings that DataLayer looks up
                ' by the DBProcData enum value.
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrder)
                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrder)
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrder)

                Dim dbConn As New Connection()
                Dim sqlComm As SqlClient.SqlCommand
                Dim sqlData As New SqlClient.SqlDataAdapter
                Dim sqlTable As New DataTable
                Dim StartTicks As Int64 = Date.Now.Ticks

                cacheItem.Parameters = cacheItem.SQLParameters

                Try

                    'MasterData
                    APSV.ShowDALHourGlass?.Invoke
                    ' A failed open is turned into an exception so that the catches below record
                    ' it through Finalise.
                    If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(dbConn.ConnectionError)
                    End If
                    sqlComm = New SqlClient.SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                    sqlComm.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
                    sqlData.SelectCommand = sqlComm
                    With sqlTable
                        .BeginLoadData()
                        sqlData.Fill(sqlTable)
                        .EndLoadData()
                    End With
                    ' With MaxRows of 500 and 620 rows returned, IsMaxRows becomes True and only
                    ' the first 500 rows in fill order are kept.
                    If sqlTable.Rows.Count > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        sqlTable = sqlTable.AsEnumerable().Take(cacheItem.MaxRows).CopyToDataTable
                    End If
                    cacheItem.MasterData = sqlTable

                    ' Only reached when the fill succeeded, so failed fetches never enter the
                    ' cache.
                    CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(ErrorLoc, StartTicks)

                Catch se As SqlClient.SqlException
                    cacheItem.Finalise(ErrorLoc, StartTicks, sqlException:=se)
                Catch ex As Exception
                    cacheItem.Finalise(ErrorLoc, StartTicks, exception:=ex)
                Finally
                    ' Runs whether or not the fetch succeeded, so the connection is closed and the
                    ' adapter released on every path.
                    If dbConn IsNot Nothing Then
                        dbConn.CloseConn()
                    End If
                    dbConn.Dispose()
                    sqlData.Dispose()
                End Try

                ' A failed fetch returns here, before the max-rows handler would run.
                If Not cacheItem.Success Then
                    Return cacheItem
                End If
            End If

            ' This check covers both fresh and cached results, so the handler fires on every Get
            ' that returns truncated data.
            If cacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If
            Return cacheItem
        Finally
            ' The hourglass is shown only on a cache miss but is hidden on every path, including
            ' the early return above.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Public Function Save(
        ByVal ClientPORef As String,
        ByVal ConsignmentClientID As Int32?,
        ByVal DispatchOrderID As Int32?,
        ByVal DispatchOrderTypeID As Int32?,
        ByVal DispatchToClientID As Int32?,
        ByVal Notes As String,
        ByVal DispatchToAddressID As Int32?,
        ByVal IsSpecifiedSerialNo As Boolean,
        ByVal DispatchOrderPriorityID As Int32?,
        ByVal IsRepatriation As Boolean,
        ByVal OwnerClientID As Int32?
    ) As ProcResult

        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim procResult As ProcResult
        Dim ErrorLoc As String = vbNullString

        APSV.LastActivityDateTime = Date.Now

        Try
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientPORef", SqlDbType.VarChar, ParameterDirection.Input, ClientPORef))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
            ' Sent as InputOutput so the procedure can return the saved order's ID, which is read
            ' back after execution.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.InputOutput, DispatchOrderID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DispatchOrderTypeID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderTypeID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DispatchToClientID", SqlDbType.Int, ParameterDirection.Input, DispatchToClientID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DispatchToAddressID", SqlDbType.Int, ParameterDirection.Input, DispatchToAddressID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsSpecifiedSerialNo", SqlDbType.Bit, ParameterDirection.Input, IsSpecifiedSerialNo))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DispatchOrderPriorityID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderPriorityID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsRepatriation", SqlDbType.Bit, ParameterDirection.Input, IsRepatriation))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID))

            procResult = New ProcResult With {.ProcName = "usp_SaveDispatchOrder", .RootName = "DispatchOrder", .Parameters = parameters, .ProcType = ProcType.SAVE}
            APSV.ShowDALHourGlass?.Invoke

            Dim dbConn As New Connection()
            Dim sqlComm As SqlClient.SqlCommand
            Dim StartTicks As Int64 = Date.Now.Ticks

            Try
                If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(dbConn.ConnectionError)
                End If
                sqlComm = New SqlClient.SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDispatchOrder), .CommandText = procResult.ProcName}
                sqlComm.Parameters.AddRange(parameters.ToArray())
                sqlComm.ExecuteNonQuery()

                ' A null ID after execution is treated as a failure. The thrown exception is
                ' caught below and recorded on procResult.
                If sqlComm.Parameters("@DispatchOrderID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for DispatchOrderID")
                End If
                procResult.ReturnValue = DirectCast(sqlComm.Parameters("@DispatchOrderID").Value, Int32?)


                ' The web cache expiry is recorded only when not running under the web host.
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(16403)
                End If

                procResult.Finalise(ErrorLoc, StartTicks)

            Catch se As SqlClient.SqlException
                procResult.Finalise(ErrorLoc, StartTicks, sqlException:=se)
            Catch ex As Exception
                procResult.Finalise(ErrorLoc, StartTicks, exception:=ex)
            Finally
                ' Runs in Finally, so save-related cache is expired even when the save failed.
                CacheExpiry.ExpireSaveRelatedCache()
                If dbConn IsNot Nothing Then
                    dbConn.CloseConn()
                End If
                dbConn.Dispose()
            End Try

            ' The result is returned on both success and failure, so callers must inspect it
            ' rather than rely on an exception.
            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
