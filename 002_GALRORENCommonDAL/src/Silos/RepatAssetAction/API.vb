Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums

Namespace Silos.RepatAssetAction

    ''' <summary>
    ''' Reads one action through a cache, and saves or deletes actions. Save and Delete clear
    ''' related caches whether or not the proc succeeds.
    ''' </summary>
    Public Class API

#Region " Attributes "

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

#End Region

#Region " Caching "

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "RepatAssetAction"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id. Zero or several matches give
                ' False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Returns a matching cached item when there is one, otherwise queries and caches the
        ''' result. Errors are held in the returned item, not thrown.
        ''' </summary>
        Public Function [Get](Optional ByVal RepatAssetActionID As Integer? = Nothing) As CacheItem

            ' setup a template CacheItem
            Dim returnVal As CacheItem = New CacheItem(RepatAssetActionID)
            returnVal.ProcName = "usp_GetRepatAssetAction"
            returnVal.RootName = "RepatAssetAction"
            returnVal.RootDisplayName = "RepatAssetAction"

            ' setup the validation
            Dim validationResult As String = Nothing

            ' update last activity
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try
                ' expire any overdue items
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' check if we already have the this item in cache
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                    ' Items are scanned latest expiry first, so the most recently cached match for
                    ' this id is the one used.
                    If item.IsMaxRows AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.RepatAssetActionID, RepatAssetActionID) Then
                        ' we have this filter combination, but potentially with maxrows, so use this cache item to potentially save a db query
                        returnVal = item
                        Exit For
                    ElseIf GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.RepatAssetActionID, RepatAssetActionID) Then
                        ' we already have this search combination in cache, use this
                        returnVal = item
                        Exit For
                    End If
                Next

                ' we have a returnVal item but there is no MasterData
                If returnVal.MasterData Is Nothing Then

                    ' set the cache item id
                    returnVal.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row cap are looked up only when a fresh query is needed.
                    ' A reused cache item keeps the values it was created with.
                    returnVal.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetRepatAssetAction)
                    returnVal.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetRepatAssetAction)
                    returnVal.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetRepatAssetAction)

                    ' setup the db connection and command objects
                    Dim conn As New Framework.Connection
                    Dim sqlCmd As SqlClient.SqlCommand
                    Dim sqlDa As New SqlClient.SqlDataAdapter
                    Dim dTable As New DataTable

                    ' init the ticker
                    Dim queryStartTicks As Long = Date.Now.Ticks

                    ' set the cache item's Parameters
                    returnVal.Parameters = returnVal.SQLParameters

                    ' The hourglass is shown only when the database is hit. The outer Finally
                    ' hides it on every path, including cache hits where it was never shown.
                    Try

                        ' show the hourglass
                        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                        ' open the db connection
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        ' setup the command object
                        sqlCmd = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = returnVal.QueryTimeout,
                            .CommandText = returnVal.ProcName
                        }

                        ' assign the parameters
                        sqlCmd.Parameters.AddRange(returnVal.SQLParameters.ToArray)
                        sqlDa.SelectCommand = sqlCmd

                        ' execute the sp
                        dTable.BeginLoadData()
                        ' BeginLoadData suspends notifications and constraint checks during Fill.
                        ' EndLoadData turns them back on and can throw if loaded rows break a
                        ' constraint.
                        sqlDa.Fill(dTable)
                        dTable.EndLoadData()

                        ' set the maxrows attribute if necessary, then add the table to the cacheitem
                        If dTable.Rows.Count > returnVal.MaxRows Then
                            ' Keeps the first MaxRows rows. For example, with MaxRows 500 and 620
                            ' rows fetched, IsMaxRows is set and 500 rows are kept; exactly 500
                            ' rows does not set it. With MaxRows 0, Take yields nothing and
                            ' CopyToDataTable throws, and the catch records that as a failure.
                            returnVal.IsMaxRows = True
                            dTable = dTable.AsEnumerable.Take(returnVal.MaxRows).CopyToDataTable
                        End If

                        ' add the table to the cacheitem
                        returnVal.MasterData = dTable

                        ' add the cache item to the cache
                        CacheItemList.Add(returnVal)

                        ' all done
                        returnVal.Finalise(validationResult, queryStartTicks)

                    Catch sqlEx As SqlClient.SqlException

                        ' aw, balls..
                        returnVal.Finalise(validationResult, queryStartTicks, sqlException:=sqlEx)

                    Catch ex As Exception

                        ' bugger..
                        returnVal.Finalise(validationResult, queryStartTicks, exception:=ex)

                    Finally

                        ' close the db connection
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        sqlDa.Dispose()

                    End Try

                    ' check for errors
                    If Not returnVal.Success Then
                        ' A failed query was never added to the cache, so the next call queries
                        ' again. The max-rows warning is skipped on failure.
                        Return returnVal
                    End If

                End If

                ' check if we're at our maxrows, and if so, show the user a maxrows warning
                If returnVal.IsMaxRows Then
                    ' Also raised on cache hits, so the warning repeats each time a capped item is
                    ' reused.
                    GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(returnVal)
                End If

                Return returnVal

            Finally

                ' hide the hourglass
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Business rules are left to the procs. The value the proc leaves in RepatAssetActionID
        ''' becomes ReturnValue.
        ''' </summary>
        Public Function Save(ByVal ActionText As String, ByVal OwnerClientID As Integer?, ByVal RepatAssetActionID As Integer?, ByVal ClaimOwnershipYNAnswerID As Integer?) As ProcResult

            ' setup the process result
            Dim procResult As ProcResult

            ' setup validation
            Dim paramList As New List(Of SqlClient.SqlParameter)
            Dim validationResult As String = Nothing

            ' update last activity
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            'NOTE: no validation here anymore, as we added the BR_... procs
            '   to handle all that...

            Try

                ' add the parameters
                paramList.Add(Helpers.ParameterHelper.CreateParameter("ActionText", SqlDbType.VarChar, ParameterDirection.Input, ActionText))
                paramList.Add(Helpers.ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID))
                ' InputOutput so the proc can write the id back into this parameter after it runs.
                paramList.Add(Helpers.ParameterHelper.CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.InputOutput, RepatAssetActionID))
                paramList.Add(Helpers.ParameterHelper.CreateParameter("ClaimOwnershipYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ClaimOwnershipYNAnswerID))

                procResult = New ProcResult With {
                    .ProcName = "usp_SaveRepatAssetAction",
                    .RootName = "RepatAssetAction",
                    .Parameters = paramList,
                    .ProcType = ProcType.SAVE
                }

                ' show the hourglass
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' setup the db connection and command objects
                Dim conn As New Framework.Connection
                Dim sqlCmd As SqlClient.SqlCommand

                ' init the ticker
                Dim queryStartTicks As Long = Date.Now.Ticks

                ' Errors in here go to Finalise. The Finally clears save-related caches whether or
                ' not the save succeeded.
                Try

                    ' open the db connection
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' setup the command object
                    sqlCmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveRepatAssetAction),
                        .CommandText = procResult.ProcName
                    }

                    ' assign the parameters
                    sqlCmd.Parameters.AddRange(paramList.ToArray)

                    ' execute the sp
                    sqlCmd.ExecuteNonQuery()


                    ' check we have a RepatAssetActionID to pass back
                    If sqlCmd.Parameters("@RepatAssetActionID").Value Is DBNull.Value Then
                        ' A DBNull id counts as a failure even when the proc ran without error, so
                        ' ReturnValue is only ever set to a real id.
                        Throw New Exception("No value was returned for RepatAssetActionID")
                    End If
                    ' The name looked up, with its @, must match the name the parameter was
                    ' created under. A mismatch throws and is recorded as a failure.
                    procResult.ReturnValue = DirectCast(sqlCmd.Parameters("@RepatAssetActionID").Value, Integer?)

                    ' all done
                    procResult.Finalise(validationResult, queryStartTicks)

                Catch sqlEx As SqlClient.SqlException

                    ' aw, balls..
                    procResult.Finalise(validationResult, queryStartTicks, sqlException:=sqlEx)

                Catch ex As Exception

                    ' bugger..
                    procResult.Finalise(validationResult, queryStartTicks, exception:=ex)

                Finally

                    ' process any cache expiry items
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' close the db connection
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try

                Return procResult

            Finally

                ' hide the hourglass
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Follows the same pattern as Save, but sends only the id and reads nothing back.
        ''' </summary>
        Public Function Delete(ByVal RepatAssetActionID As Integer?) As ProcResult

            ' setup the process result
            Dim procResult As ProcResult

            ' setup validation
            Dim paramList As New List(Of SqlClient.SqlParameter)
            Dim validationResult As String = Nothing

            ' update last activity
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            'NOTE: no validation here anymore, as we added the BR_... procs
            '   to handle all that...

            Try

                ' setup the parameters
                paramList.Add(Helpers.ParameterHelper.CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionID))

                procResult = New ProcResult With {
                    .ProcName = "usp_DeleteRepatAssetAction",
                    .RootName = "RepatAssetAction",
                    .Parameters = paramList,
                    .ProcType = ProcType.DELETE
                }

                ' show the hourglass
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' setup the db connection and command objects
                Dim conn As New Framework.Connection
                Dim sqlCmd As SqlClient.SqlCommand

                ' init the ticker
                Dim queryStartTicks As Long = Date.Now.Ticks

                ' Errors in here go to Finalise. The Finally clears delete-related caches whether
                ' or not the delete succeeded.
                Try

                    ' open the db connection
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' setup the command object
                    sqlCmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteRepatAssetAction),
                        .CommandText = procResult.ProcName
                    }

                    ' assign the parameters
                    sqlCmd.Parameters.AddRange(paramList.ToArray)

                    ' execute the sp
                    sqlCmd.ExecuteNonQuery()


                    ' all done
                    procResult.Finalise(validationResult, queryStartTicks)

                Catch sqlEx As SqlClient.SqlException

                    ' aw, balls..
                    procResult.Finalise(validationResult, queryStartTicks, sqlException:=sqlEx)

                Catch ex As Exception

                    ' bugger..
                    procResult.Finalise(validationResult, queryStartTicks, exception:=ex)

                Finally

                    ' process any cache expiry items
                    CacheExpiry.ExpireDeleteRelatedCache()

                    ' close the db connection
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try

                Return procResult

            Finally

                ' hide the hourglass
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

End Namespace
