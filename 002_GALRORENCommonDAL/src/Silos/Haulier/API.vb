' Reads, saves and deletes haulier records through stored procedures, and keeps an in-memory cache
' for reads. Get first drops expired entries from CacheItemList. It then looks for a cached result
' whose filters cover the request. Only when none is found does it run usp_GetHaulier, cap the
' rows at the configured maximum and add the result to the list. Whichever entry is used,
' ApplyLinq filters a copy of its table down to the requested values, so callers never receive the
' cached table itself. Save and Delete run their procedures directly, record the outcome and any
' error through Finalise on a ProcResult, and trigger cache expiry whether or not the call
' succeeded.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Helpers.GeneralHelpers

Namespace Silos.Haulier
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Holds each successful usp_GetHaulier fetch made through this instance until a later Get call
    ''' finds it expired.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Haulier"
    ''' <summary>
    ''' True only when exactly one cached entry has this ID. IDs come from Date.Now.Ticks at fetch
    ''' time, and an unknown ID gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' IsActive defaults to False and HaulierTypeID to Nothing. In ApplyLinq each of these defaults
    ''' means no filter on that column.
    ''' </summary>
    Public Function [Get](
        Optional HaulierTypeID As Integer? = Nothing,
        Optional IsActive As Boolean = Nothing
    ) As CacheItem
        ' Starts as an unfetched item carrying the request, and is replaced below if a usable
        ' cached entry is found.
        Dim cachedItem As New CacheItem(
            HaulierTypeID:=HaulierTypeID,
            IsActive:=IsActive
        )
        cachedItem.ProcName = "usp_GetHaulier"
        cachedItem.RootName = "Haulier"
        cachedItem.RootDisplayName = "Haulier"
        Dim transactionId As String = Nothing

        ' Updated on every call, including cache hits.
        LastActivityDateTime = DateTime.Now

        Try
            ' Prunes expired entries. The count is read once, and each pass takes one item and
            ' adds it back only if it has not yet expired, so each entry present at the start is
            ' checked once.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next
            ' Entries with the latest expiry are tried first, so the most recently fetched data
            ' wins when several entries qualify.
            For Each item In CacheItemList.OrderByDescending(Function(entry As CacheItem) entry.ExpiryDateTime)
                ' A truncated entry lacks the rows beyond MaxRows, so it cannot stand in for a
                ' wider filter. It is reused only when both filter values pass ExactMatch.
                If item.IsMaxRows Then
                    If Not ExactMatch(item.HaulierTypeID, HaulierTypeID) OrElse
                        Not ExactMatch(item.IsActive, IsActive) Then
                        Continue For
                    End If
                    cachedItem = item
                    Exit For
                Else
                    ' An untruncated entry fetched with no type filter holds every type, so it can
                    ' serve any requested type. One fetched for a specific type serves only that
                    ' type.
                    If Not item.HaulierTypeID Is Nothing AndAlso Not ExactMatch(item.HaulierTypeID, HaulierTypeID) Then
                        Continue For
                    End If
                    ' An entry fetched with IsActive False can serve either request, while one
                    ' fetched with True serves only True. Example: a cached entry for (Nothing,
                    ' False) serves a request for type 4 with active True.
                    If item.IsActive AndAlso item.IsActive <> IsActive Then
                        Continue For
                    End If
                    cachedItem = item
                    Exit For
                End If
            Next

            ' No usable entry was chosen, so the data is fetched from the database.
            If cachedItem.MasterData Is Nothing Then
                ' Ticks give the new entry the ID that CacheExists looks up.
                cachedItem.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row cap are each looked up for this procedure.
                cachedItem.QueryTimeout = DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetHaulier)
                cachedItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetHaulier)
                cachedItem.MaxRows = DataLayer.GetMaxRows(Enums.DBProcData.usp_GetHaulier)

                Dim connection As New Connection
                Dim sqlComm As SqlCommand
                Dim adap As New SqlDataAdapter
                Dim localMasterData As New DataTable

                Dim id As Long = Date.Now.Ticks
                cachedItem.Parameters = cachedItem.SQLParameters

                Try
                    ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception so that the general Catch below
                    ' records it.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    sqlComm = New SqlCommand() With {
                        .Connection = connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cachedItem.QueryTimeout,
                        .CommandText = cachedItem.ProcName
                    }

                    ' Reads SQLParameters again instead of reusing Parameters, because each read
                    ' builds new SqlParameter objects and one SqlParameter cannot belong to two
                    ' command collections.
                    sqlComm.Parameters.AddRange(cachedItem.SQLParameters.ToArray())

                    adap.SelectCommand = sqlComm
                    ' BeginLoadData suspends notifications and constraint checks while Fill loads
                    ' the rows.
                    localMasterData.BeginLoadData()
                    adap.Fill(localMasterData)
                    localMasterData.EndLoadData()

                    Dim recCount = localMasterData.Rows.Count
                    ' If MaxRows is Nothing, the comparison yields Nothing and no cap applies.
                    ' Example: with MaxRows 500 and 750 rows returned, the item is marked
                    ' truncated and keeps the first 500 rows.
                    If (recCount > cachedItem.MaxRows) Then
                        cachedItem.IsMaxRows = True
                        localMasterData = localMasterData.AsEnumerable.Take(cachedItem.MaxRows.Value).CopyToDataTable
                    End If

                    cachedItem.MasterData = localMasterData
                    ' Reached only after a successful fill, so a failed fetch is never cached.
                    ' Finalise then records the outcome on the item.
                    CacheItemList.Add(cachedItem)
                    cachedItem.Finalise(transactionId, id)
                Catch ex As SqlException
                    cachedItem.Finalise(transactionId, id, sqlException:=ex)
                Catch ex As Exception
                    cachedItem.Finalise(transactionId, id, exception:=ex)
                Finally
                    ' Runs whether or not the fetch succeeded, closing the connection and
                    ' disposing it and the adapter.
                    If connection IsNot Nothing Then
                        connection.CloseConn()
                    End If
                    connection.Dispose()
                    adap.Dispose()
                End Try

                ' A failed fetch returns the item with its error details and no table. ApplyLinq
                ' is skipped because there is nothing to filter.
                If Not cachedItem.Success Then
                    Return cachedItem
                End If
            End If

            ' Raised for cached and fresh truncated results alike, so the handler hears of
            ' truncation on every call that uses such an entry.
            If cachedItem.IsMaxRows Then
                HandleDALIsMaxRows?.Invoke(cachedItem)
            End If

            ' Returns a new item holding a filtered copy of the chosen entry's table. The cached
            ' entry itself is left unchanged.
            Return cachedItem.ApplyLinq(
                HaulierTypeID:=HaulierTypeID,
                IsActive:=IsActive
            )
        Finally
            ' Runs on every exit, including early returns and cache hits.
            HideDALHourGlass?.Invoke()
        End Try
    End Function
    ''' <summary>
    ''' Runs usp_SaveHaulier and returns, in ReturnValue, the HaulierID that the procedure writes
    ''' back. Errors are recorded through Finalise instead of being thrown.
    ''' </summary>
    Public Function Save(
        HaulierID As Integer?,
        HaulierName As String,
        HaulierTypeID As Integer?,
        IsActive As Boolean
    ) As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim transactionId As String = Nothing
        Dim procResult As ProcResult

        LastActivityDateTime = DateTime.Now

        ' This Try has only a Finally, so an exception while building parameters reaches the
        ' caller after the hourglass is hidden.
        Try
            ' HaulierID is InputOutput: the supplied value, which may be Nothing, is sent in, and
            ' the procedure's value is read back after execution.
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("HaulierID", SqlDbType.Int, ParameterDirection.InputOutput, HaulierID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("HaulierName", SqlDbType.VarChar, ParameterDirection.Input, HaulierName))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("HaulierTypeID", SqlDbType.Int, ParameterDirection.Input, HaulierTypeID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

            procResult = New ProcResult() With {
                .ProcName = "usp_SaveHaulier",
                .RootName = "Haulier",
                .Parameters = sqlParameters,
                .ProcType = Enums.ProcType.SAVE
            }

            ShowDALHourGlass?.Invoke()

            Dim connection As New Connection
            Dim sqlComm As SqlCommand
            Dim id As Long = Date.Now.Ticks

            Try
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connection.ConnectionError)
                End If

                sqlComm = New SqlCommand() With {
                    .Connection = connection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveHaulier),
                    .CommandText = procResult.ProcName
                }

                sqlComm.Parameters.AddRange(sqlParameters.ToArray())

                sqlComm.ExecuteNonQuery()

                ' A DBNull output is treated as a failure and recorded by the general Catch, so
                ' ReturnValue is not set.
                If (sqlComm.Parameters("@HaulierID").Value Is DBNull.Value) Then
                    Throw New Exception("No value was returned for HaulierID")
                End If
                procResult.ReturnValue = sqlComm.Parameters("@HaulierID").Value
                procResult.Finalise(transactionId, id)
            Catch ex As SqlException
                procResult.Finalise(transactionId, id, sqlException:=ex)
            Catch ex As Exception
                procResult.Finalise(transactionId, id, exception:=ex)
            Finally
                ' Placed in Finally so that ExpireSaveRelatedCache runs even when the save failed.
                CacheExpiry.ExpireSaveRelatedCache()
                If connection IsNot Nothing Then
                    connection.CloseConn()
                End If
                connection.Dispose()
            End Try
        Finally
            HideDALHourGlass?.Invoke()
        End Try
        Return procResult
    End Function
    ''' <summary>
    ''' Runs usp_DeleteHaulier for one ID. Unlike Save, it reads back no output value, so
    ''' ReturnValue is not set here.
    ''' </summary>
    Public Function Delete(
        HaulierID As Integer?
    ) As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim transactionId As String = Nothing
        Dim procResult As ProcResult

        LastActivityDateTime = DateTime.Now

        Try
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("HaulierID", SqlDbType.Int, ParameterDirection.Input, HaulierID))

            procResult = New ProcResult() With {
                .ProcName = "usp_DeleteHaulier",
                .RootName = "Haulier",
                .Parameters = sqlParameters,
                .ProcType = Enums.ProcType.DELETE
            }

            ShowDALHourGlass?.Invoke()

            Dim connection As New Connection
            Dim sqlComm As SqlCommand
            Dim id As Long = Date.Now.Ticks

            Try
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connection.ConnectionError)
                End If

                sqlComm = New SqlCommand() With {
                    .Connection = connection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteHaulier),
                    .CommandText = procResult.ProcName
                }

                sqlComm.Parameters.AddRange(sqlParameters.ToArray())

                sqlComm.ExecuteNonQuery()

                procResult.Finalise(transactionId, id)
            Catch ex As SqlException
                procResult.Finalise(transactionId, id, sqlException:=ex)
            Catch ex As Exception
                procResult.Finalise(transactionId, id, exception:=ex)
            Finally
                ' As in Save, ExpireDeleteRelatedCache runs whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                If connection IsNot Nothing Then
                    connection.CloseConn()
                End If
                connection.Dispose()
            End Try
        Finally
            HideDALHourGlass?.Invoke()
        End Try
        Return procResult
    End Function
End Class
End Namespace
