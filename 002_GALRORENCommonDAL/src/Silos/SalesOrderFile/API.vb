Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.SalesOrderFile

''' <summary>
''' Loads rows of usp_GetSalesOrderFile into an in-memory cache keyed by SalesOrderID, and runs the
''' save and delete procs for sales order file links.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Items are added after a successful load, taken when expired, and the whole list is cleared
    ''' by CacheExpiry after any save or delete in this silo.
    ''' </summary>
    Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem) = New Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this CacheItemID; no match or a duplicate
            ' id both give False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#Region "Constructor"

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheName = "SalesOrderFile"
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns the cached item for the same SalesOrderID while it has not expired, otherwise runs
    ''' the proc and caches the result. Errors are recorded on the returned item, so callers must
    ''' check Success.
    ''' </summary>
    Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem

        ' A new item starts with MasterData Nothing; the check below relies on that to tell a
        ' cache miss from a hit.
        Dim MyCacheItem As CacheItem = New CacheItem(SalesOrderID)
        MyCacheItem.ProcName = "usp_GetSalesOrderFile"
        MyCacheItem.RootName = "SalesOrderFile"
        MyCacheItem.RootDisplayName = "SalesOrderFile"

        Dim ParanoidUsername As String = Nothing

        ' Set before any work, so failed calls also count as activity.
        APSV.LastActivityDateTime = Date.Now()

        Try

#Region "Using DB"

            'Cache Item

            'Clean up cache
            For i As Integer = 1 To CacheItemList.Count
                ' Expired items are removed before the lookup, so an item past ExpiryDateTime is
                ' never returned.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            'Check if cache item is already loaded
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' Items are checked latest expiry first, so when several match, the most recently
                ' loaded one wins. Capped and uncapped items are both reused only on an exact
                ' SalesOrderID match.
                If item.IsMaxRows Then
                    'Cannot use cache item that is_maxRows which doesn't match the necessary val in IDs list
                    If ExactMatch(item.SalesOrderID, SalesOrderID) Then
                        'Yes - Just return that
                        MyCacheItem = item
                        Exit For
                    End If
                Else
                    If ExactMatch(item.SalesOrderID, SalesOrderID) Then
                        'Yes - Just return that
                        MyCacheItem = item
                        Exit For
                    End If
                End If
            Next

            ' MasterData still Nothing means no cached item matched the requested SalesOrderID.
            If MyCacheItem.MasterData Is Nothing Then

                'No - Load into cache new instance
                MyCacheItem.CacheItemID = DateTime.Now.Ticks
                ' CacheItemID above is the current tick count, which CacheExists looks up.
                ' Timeout, expiry and row cap are read per proc on every miss, so changed settings
                ' apply to the next load.
                MyCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderFile)
                MyCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderFile)
                MyCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderFile)

                'Get database connection & command ready
                Dim Data As New GALROREN.Common.DAL.Framework.Connection
                Dim Cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable

                'Get ready to monitor query time
                Dim StartTicks As Long = DateTime.Now.Ticks

                'Set the params on the cacheitem to the passed in sqlParams
                'These params for sqlParams are set on the cache item as they have to be stored in the cache item for use in RunGet if the cache is invalidated (cleared)
                MyCacheItem.Parameters = MyCacheItem.SQLParameters

                ' Failures inside this block are recorded on the item by Finalise rather than
                ' thrown.
                Try

                    'Show user busy icon
                    APSV.ShowDALHourGlass?.Invoke()

                    'Open connectionrunget
                    If Not Data.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed connection goes through the general Exception handler, so its
                        ' message is recorded like any other error.
                        Throw New Exception(Data.ConnectionError)
                    End If

                    'Specify stored procedure and command type
                    Cmd = New SqlClient.SqlCommand() With {
                        .Connection = Data.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = MyCacheItem.QueryTimeout,
                        .CommandText = MyCacheItem.ProcName
                    }

                    'Add parameters to the command object
                    Cmd.Parameters.AddRange(MyCacheItem.SQLParameters.ToArray)

                    'Set the selectcommand property for the adapter
                    da.SelectCommand = Cmd

                    'Load data into local datatable
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Rows beyond MaxRows are dropped and the item is flagged; for example, with
                    ' MaxRows 500 and 730 rows returned, the first 500 in proc order are kept.
                    ' With MaxRows 0 and any rows, Take yields nothing and CopyToDataTable throws,
                    ' which lands in the general catch.
                    If dt.Rows.Count > MyCacheItem.MaxRows Then
                        MyCacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(MyCacheItem.MaxRows).CopyToDataTable
                    End If

                    'Populate cache item
                    MyCacheItem.MasterData = dt
                    ' Only reached when the fill succeeded, so failed loads are never cached.
                    CacheItemList.Add(MyCacheItem)

                    'Finalise get process
                    MyCacheItem.Finalise(ParanoidUsername, StartTicks)

                Catch ex As SqlClient.SqlException

                    'Finalise get process
                    MyCacheItem.Finalise(ParanoidUsername, StartTicks, Nothing, Nothing, ex)

                Catch ex As Exception


                    'Finalise get process
                    MyCacheItem.Finalise(ParanoidUsername, StartTicks, Nothing, ex)

                Finally

                    If Data IsNot Nothing Then
                        Data.CloseConn()
                    End If
                    Data.Dispose()
                    da.Dispose()

                End Try

                ' Failed loads return here, so HandleDALIsMaxRows is not raised for them.
                If Not MyCacheItem.Success Then
                    Return MyCacheItem
                End If

            End If

            ' Raised on cache hits as well as fresh loads, so the handler sees every capped
            ' result.
            If MyCacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(MyCacheItem)
            End If

            Return MyCacheItem

#End Region

        Finally

            'Take away busy icon
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Runs usp_SaveSalesOrderFile and returns the SalesOrderFileID written back by the proc as
    ''' ReturnValue.
    ''' </summary>
    Public Function Save(FileRefID As Integer?, SalesOrderFileID As Integer?, SalesOrderID As Integer?) As ProcResult

        'Get parameters & specify save params
        Dim ParanoidUsername As String = Nothing
        Dim MyParams As New List(Of SqlClient.SqlParameter)

        APSV.LastActivityDateTime = Date.Now()

        Try

            MyParams.Add(Helpers.ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
            ' InputOutput so the proc can hand back the saved row's id through the same parameter.
            MyParams.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderFileID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderFileID))
            MyParams.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

            Dim MyProcResult = New ProcResult With {
                .ProcName = "usp_SaveSalesOrderFile",
                .RootName = "SalesOrderFile",
                .Parameters = MyParams,
                .ProcType = Constants.Enums.ProcType.SAVE
                }

            'Show user busy icon
            APSV.ShowDALHourGlass?.Invoke()

            'Save record
            Dim Data As New GALROREN.Common.DAL.Framework.Connection

            'Save record
            Dim Cmd As SqlClient.SqlCommand

            'Get ready to monitor query time
            Dim StartTicks As Long = DateTime.Now.Ticks
            ' Errors are recorded on MyProcResult, and the method returns a result instead of
            ' throwing. The Finally below expires related caches even when the save failed.
            Try

                'Open connection
                If Not Data.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(Data.ConnectionError)
                End If

                'Specify stored procedure and command type
                Cmd = New SqlClient.SqlCommand() With {
                    .Connection = Data.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSalesOrderFile),
                    .CommandText = MyProcResult.ProcName
                }

                'Add parameters to the command object
                Cmd.Parameters.AddRange(MyParams.ToArray)

                'Execute the save stored procedure
                Cmd.ExecuteNonQuery()

                'Set any output values
                If Cmd.Parameters("@SalesOrderFileID").Value Is DBNull.Value Then
                    ' A null output id counts as a failure even when the proc itself ran without
                    ' error.
                    Throw New Exception("No value was returned for SalesOrderFileID")
                End If

                MyProcResult.ReturnValue = DirectCast(Cmd.Parameters("@SalesOrderFileID").Value, Integer?)

                ' Only non-web callers record the change through DBWebCacheExpiry, keyed by the
                ' proc id.
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(19341)
                End If

                'Finalise GETwith no exceptions 
                MyProcResult.Finalise(ParanoidUsername, StartTicks)

            Catch ex As SqlClient.SqlException

                'Finalise GETwith SQL exception
                MyProcResult.Finalise(ParanoidUsername, StartTicks, Nothing, Nothing, ex)

            Catch ex As Exception

                'Finalise GET with System exception
                MyProcResult.Finalise(ParanoidUsername, StartTicks, Nothing, ex)

            Finally

                'Expire any related cache
                CacheExpiry.ExpireSaveRelatedCache()

                If Data IsNot Nothing Then
                    Data.CloseConn()
                End If
                Data.Dispose()

            End Try

            Return MyProcResult

        Finally

            'Take away busy icon
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Runs usp_DeleteSalesOrderFile for one SalesOrderFileID. It returns a ProcResult with no
    ''' ReturnValue set.
    ''' </summary>
    Public Function Delete(SalesOrderFileID As Integer?) As ProcResult

        'Get parameters & specify save params
        Dim ParanoidUsername As String = Nothing
        Dim MyParams As New List(Of SqlClient.SqlParameter)

        APSV.LastActivityDateTime = Date.Now()

        Try

            MyParams.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderFileID", SqlDbType.Int, ParameterDirection.Input, SalesOrderFileID))

            Dim MyProcResult = New ProcResult With {
                .ProcName = "usp_DeleteSalesOrderFile",
                .RootName = "SalesOrderFile",
                .Parameters = MyParams,
                .ProcType = Constants.Enums.ProcType.DELETE
                }

            'Show user busy icon
            APSV.ShowDALHourGlass?.Invoke()

            'Delete record from database
            Dim Data As New GALROREN.Common.DAL.Framework.Connection

            'Save record
            Dim Cmd As SqlClient.SqlCommand

            'Get ready to monitor query time
            Dim StartTicks As Long = DateTime.Now.Ticks
            ' Errors are recorded on MyProcResult rather than thrown. The Finally below expires
            ' related caches whether or not the delete succeeded.
            Try

                'Open connection
                If Not Data.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(Data.ConnectionError)
                End If

                'Specify stored procedure and command type
                Cmd = New SqlClient.SqlCommand() With {
                                    .Connection = Data.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSalesOrderFile),
                                    .CommandText = MyProcResult.ProcName
                                }

                'Add parameters to the command object
                Cmd.Parameters.AddRange(MyParams.ToArray)

                'Execute the save stored procedure
                Cmd.ExecuteNonQuery()

                ' As in Save, only non-web callers record the change, here under the delete proc
                ' id.
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(19337)
                End If

                'Finalise GETwith no exceptions 
                MyProcResult.Finalise(ParanoidUsername, StartTicks)

            Catch ex As SqlClient.SqlException

                'Finalise GETwith SQL exception
                MyProcResult.Finalise(ParanoidUsername, StartTicks, Nothing, Nothing, ex)

            Catch ex As Exception

                'Finalise GET with System exception
                MyProcResult.Finalise(ParanoidUsername, StartTicks, Nothing, ex)

            Finally

                'Expire any related cache
                CacheExpiry.ExpireDeleteRelatedCache()

                If Data IsNot Nothing Then
                    Data.CloseConn()
                End If
                Data.Dispose()

            End Try

            Return MyProcResult

        Finally

            'Take away busy icon
            APSV.HideDALHourGlass?.Invoke()


        End Try

    End Function

#End Region

End Class

End Namespace
