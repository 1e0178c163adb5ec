Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLineFile

''' <summary>
''' Same cache pattern as the SalesOrderFile silo, keyed by SalesOrderLineFileID. On web, every call
''' must identify a user by WebUID.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem) = New Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property


#Region "Constructor"

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheName = "SalesOrderLineFile"
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns cached or freshly loaded rows for SalesOrderLineFileID, with WebUID passed to
    ''' ApplyLinq on the way out. Errors are recorded on the item rather than thrown.
    ''' </summary>
    Public Function [Get](Optional SalesOrderLineFileID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim MyCacheItem As CacheItem = New CacheItem(SalesOrderLineFileID)
        MyCacheItem.ProcName = "usp_GetSalesOrderLineFile"
        MyCacheItem.RootName = "SalesOrderLineFile"
        MyCacheItem.RootDisplayName = "SalesOrderLineFile"

        Dim ParanoidUsername As String = Nothing

        APSV.LastActivityDateTime = Date.Now()

        Try

            ' On web, a call without WebUID loads nothing and is finalised with its last flag
            ' True.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then

                MyCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)

                Return MyCacheItem

            ElseIf WebUID.HasValue Then

                'Get record from cache by ID
                Dim UserProcResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                ' A failed user lookup returns that lookup's error message before the cache is
                ' touched.
                If Not UserProcResult.Success Then
                    MyCacheItem.Finalise(ParanoidUsername, Nothing, UserProcResult.ExtendedErrorMessage, Nothing, Nothing, Nothing)
                    Return MyCacheItem
                End If
                'Get the username
                Dim Row = UserProcResult.Data.Rows(0)
                ' This assumes a successful lookup has at least one row. The composite username
                ' then goes to every Finalise call below.
                ParanoidUsername = Row.Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

            End If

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
                ' WebUID is not part of the match, so all users share one cached load for the same
                ' SalesOrderLineFileID.
                If item.IsMaxRows Then
                    'Cannot use cache item that is_maxRows which doesn't match the necessary val in IDs list
                    If ExactMatch(item.SalesOrderLineFileID, SalesOrderLineFileID) Then
                        'Yes - Just return that
                        MyCacheItem = item
                        Exit For
                    End If
                Else
                    If ExactMatch(item.SalesOrderLineFileID, SalesOrderLineFileID) Then
                        'Yes - Just return that
                        MyCacheItem = item
                        Exit For
                    End If
                End If
            Next

            ' MasterData still Nothing means no cached item matched.
            If MyCacheItem.MasterData Is Nothing Then

                'No - Load into cache new instance
                MyCacheItem.CacheItemID = DateTime.Now.Ticks
                MyCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLineFile)
                MyCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLineFile)
                MyCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLineFile)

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

                Try

                    'Show user busy icon
                    APSV.ShowDALHourGlass?.Invoke()

                    'Open connectionrunget
                    If Not Data.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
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
                    ' MaxRows 200 and 350 rows returned, 200 are kept.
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

                ' Failed loads return here without ApplyLinq or the max-rows handler.
                If Not MyCacheItem.Success Then
                    Return MyCacheItem
                End If

            End If

            If MyCacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(MyCacheItem)
            End If

            ' Hits and fresh loads both pass through ApplyLinq with the caller's WebUID.
            Return MyCacheItem.ApplyLinq(WebUID)

#End Region

        Finally

            'Take away busy icon
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class

End Namespace
