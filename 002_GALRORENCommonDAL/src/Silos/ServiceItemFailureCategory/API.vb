' Reads, saves and deletes service item failure category rows through stored procedures, and keeps
' read results in an in-memory cache. Get first drops expired entries from CacheItemList. It then
' reuses the newest matching entry and queries the database only when none matches, adding the
' fresh result to the list. Save and Delete run their procedures directly and always clear this
' cache and related caches through CacheExpiry, so later Get calls refetch. Each call opens its
' own connection from the constructor's credentials and reports its outcome through Finalise on
' the returned object.
Imports System.Linq
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports System.Collections.Generic
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ServiceItemFailureCategory
Public Class API
#Region " Declarations "
#Region " Private "

    ''' <summary>
    ''' Server, database and login used to open a new connection on every Get, Save and Delete call;
    ''' set once in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region ' Private
#Region " Friend "

    ''' <summary>
    ''' Cached query results shared by all Get calls on this instance, and emptied from outside by
    ''' CacheExpiry. Entries are added only after MasterData is set, so every entry holds a complete
    ''' result.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ServiceItemFailureCategory"

#End Region ' Friend

#End Region ' Declarations
#Region " Public "

    ''' <summary>
    ''' Default property, so api(id) asks whether exactly one cached entry has that CacheItemID;
    ''' both zero and duplicate matches give False. IDs come from Now.Ticks when a query result is
    ''' cached.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

#End Region ' Public


#Region " Functions "

    ''' <summary>
    ''' Instantiate an ServiceItemFailureCategoryAPI instance.
    ''' </summary>
    ''' <param name="appDbCredentials">The Application Database Credentials.</param>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Gets ServiceItemFailureCategory.
    ''' </summary>
    ''' <param name="ServiceItemFailureCategoryID">Optional.</param>
    ''' <returns>CacheItem.</returns>
    Public Function [Get](Optional ServiceItemFailureCategoryID As Integer? = Nothing) As CacheItem
        ' The new item is the lookup key. On a cache miss it is also the item that gets filled and
        ' cached.
        Dim cacheItem As New CacheItem(ServiceItemFailureCategoryID:=ServiceItemFailureCategoryID)
        With cacheItem
            .ProcName = "usp_GetServiceItemFailureCategory"
            .RootName = "ServiceItemFailureCategory"
            .RootDisplayName = "ServiceItemFailureCategory"
        End With
        Dim sErrorMessage As String = Nothing
        APSV.LastActivityDateTime = Now
        Try
            Dim cItem As CacheItem
            ' Purge pass: each entry is taken once and put back only if it has not expired, so
            ' after Count iterations only live entries remain. The loop bound is read once, and
            ' with the default queue ordering re-added items go to the back and are not taken
            ' twice.
            For i As Integer = 1 To CacheItemList.Count
                If CacheItemList.TryTake(cItem) AndAlso cItem.ExpiryDateTime > Now Then CacheItemList.Add(cItem)
            Next
            ' Newest expiry first, so when several entries match the same ID the most recently
            ' cached one wins. Both branches apply the same ExactMatch test, so a capped result is
            ' reused like any other.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cachedItem.IsMaxRows Then
                    If cachedItem.ServiceItemFailureCategoryID.ExactMatch(ServiceItemFailureCategoryID) Then
                        cacheItem = cachedItem
                        Exit For
                    End If
                Else
                    If cachedItem.ServiceItemFailureCategoryID.ExactMatch(ServiceItemFailureCategoryID) Then
                        cacheItem = cachedItem
                        Exit For
                    End If
                End If
            Next
            ' Cached entries always carry MasterData, so this branch runs only on a cache miss.
            If cacheItem.MasterData Is Nothing Then
                ' The tick count becomes the entry's identity for CacheExists.
                cacheItem.CacheItemID = Now.Ticks
                ' Timeout, cache lifetime and row cap are looked up per procedure from the data
                ' layer rather than fixed here.
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceItemFailureCategory)' GetServiceItemFailureCategory
                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceItemFailureCategory)' GetServiceItemFailureCategory
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceItemFailureCategory)' GetServiceItemFailureCategory
                ' Do the Application Code.
                Dim conn As New Connection()
                Dim comm As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim lStartTicks As Long = Now.Ticks
                ' SQLParameters builds new parameter objects on each read. The list stored here
                ' and the one added to the command below are therefore separate instances, since a
                ' SqlParameter cannot belong to two commands at once.
                cacheItem.Parameters = cacheItem.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception so it reaches Finalise the same
                    ' way as a query error.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    comm = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                    comm.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
                    da.SelectCommand = comm
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    ' Row cap: with MaxRows 500 and 620 rows returned, the item is flagged
                    ' IsMaxRows and only the first 500 rows are kept. MaxRows is nullable, and
                    ' when it has no value the lifted comparison is not True, so nothing is cut.
                    If dt.Rows.Count > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    cacheItem.MasterData = dt
                    ' If anything above throws, this line is skipped, the item is never cached and
                    ' the next Get queries again.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(sErrorMessage, lStartTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    ' Finalise receives SQL exceptions and other exceptions in different argument
                    ' slots; the success call passes neither.
                    cacheItem.Finalise(sErrorMessage, lStartTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheItem.Finalise(sErrorMessage, lStartTicks, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' End Code.

                If Not cacheItem.Success Then Return cacheItem
            End If

            ' Reached for both cache hits and fresh results, so the handler fires each time a
            ' capped result is returned. Failed queries have already returned and skip it.
            If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

            Return cacheItem
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Sends every field as input. ServiceItemFailureCategoryID is input-output, and the value the
    ''' procedure writes back is returned in ReturnValue.
    ''' </summary>
    Public Function Save(FailureCategoryID As Integer?, FailureTypeID As Integer?, IsRepairable As Boolean, IsWarranty As Boolean, ServiceItemFailureCategoryID As Integer?, ServiceItemID As Integer?, WarrantyYear As Integer?, IsActive As Boolean, IsPhotoReqOnNonRepairableFailure As Boolean) As ProcResult
        Dim sqlParams As New List(Of SqlClient.SqlParameter)
        Dim sErrorMessage As String = Nothing
        Dim procResult As ProcResult
        APSV.LastActivityDateTime = Now
        Try
            sqlParams.Add(ParameterHelper.CreateParameter("FailureCategoryID", SqlDbType.Int, ParameterDirection.Input, FailureCategoryID))
            sqlParams.Add(ParameterHelper.CreateParameter("FailureTypeID", SqlDbType.Int, ParameterDirection.Input, FailureTypeID))
            sqlParams.Add(ParameterHelper.CreateParameter("IsRepairable", SqlDbType.Bit, ParameterDirection.Input, IsRepairable))
            sqlParams.Add(ParameterHelper.CreateParameter("IsWarranty", SqlDbType.Bit, ParameterDirection.Input, IsWarranty))
            sqlParams.Add(ParameterHelper.CreateParameter("ServiceItemFailureCategoryID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceItemFailureCategoryID))
            sqlParams.Add(ParameterHelper.CreateParameter("ServiceItemID", SqlDbType.Int, ParameterDirection.Input, ServiceItemID))
            sqlParams.Add(ParameterHelper.CreateParameter("WarrantyYear", SqlDbType.Int, ParameterDirection.Input, WarrantyYear))
            sqlParams.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            sqlParams.Add(ParameterHelper.CreateParameter("IsPhotoReqOnNonRepairableFailure", SqlDbType.Bit, ParameterDirection.Input, IsPhotoReqOnNonRepairableFailure))

            procResult = New ProcResult With {
                .ProcName = "usp_SaveServiceItemFailureCategory",
                .RootName = "ServiceItemFailureCategory",
                .Parameters = sqlParams,
                .ProcType = ProcType.SAVE
            }

            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection()
            Dim comm As SqlClient.SqlCommand
            Dim lStartTicks As Long = Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                comm = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveServiceItemFailureCategory), .CommandText = procResult.ProcName}
                comm.Parameters.AddRange(sqlParams.ToArray())
                comm.ExecuteNonQuery()
                ' A null output is treated as a failure and reaches Finalise as a general
                ' exception.
                If comm.Parameters("@ServiceItemFailureCategoryID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ServiceItemFailureCategoryID")
                procResult.ReturnValue = DirectCast(comm.Parameters("@ServiceItemFailureCategoryID").Value, Integer?)
                ' Set cache tickler if this is a local function.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(17082)
                procResult.Finalise(sErrorMessage, lStartTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlClient.SqlException
                procResult.Finalise(sErrorMessage, lStartTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procResult.Finalise(sErrorMessage, lStartTicks, Nothing, ex, Nothing, False)
            Finally
                ' Runs whether the save succeeded or failed, clearing this silo's own cache and
                ' related ones so no stale Get result outlives a write.
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Same flow as Save, with only the ID as input and no output check. Success means the
    ''' procedure ran without raising an error.
    ''' </summary>
    Public Function Delete(ServiceItemFailureCategoryID As Integer?) As ProcResult
        Dim sqlParams As New List(Of SqlClient.SqlParameter)
        Dim sErrorMessage As String = Nothing
        Dim procResult As ProcResult
        APSV.LastActivityDateTime = Now
        Try
            sqlParams.Add(ParameterHelper.CreateParameter("ServiceItemFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, ServiceItemFailureCategoryID))

            procResult = New ProcResult With {
                .ProcName = "usp_DeleteServiceItemFailureCategory",
                .RootName = "ServiceItemFailureCategory",
                .Parameters = sqlParams,
                .ProcType = ProcType.DELETE
            }

            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection()
            Dim comm As SqlClient.SqlCommand
            Dim lStartTicks As Long = Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                comm = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteServiceItemFailureCategory), .CommandText = procResult.ProcName}
                comm.Parameters.AddRange(sqlParams.ToArray())
                comm.ExecuteNonQuery()
                ' Set cache tickler if this is a local function.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(17076)
                procResult.Finalise(sErrorMessage, lStartTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlClient.SqlException
                procResult.Finalise(sErrorMessage, lStartTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procResult.Finalise(sErrorMessage, lStartTicks, Nothing, ex, Nothing, False)
            Finally
                ' As in Save, related caches are cleared even when the delete failed.
                CacheExpiry.ExpireDeleteRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region ' Functions

End Class
End Namespace
