' Fetches conveyor check-in movements through usp_GetMovement_CheckInMovedFromConveyorList and
' caches each result in memory under its IsCurrentUser and IsRecent flags. API.Get purges expired
' entries and reuses a cached CacheItem whose two flags equal the request. Otherwise it runs the
' procedure, trims the rows to the configured limit and stores the new item. A hit returns the
' stored CacheItem itself, so the caller and the cache share one DataTable. The Fields module
' names the columns of that table.
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework


Namespace Silos.Movement_CheckInMovedFromConveyorList

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Get takes items from this and re-adds them during its purge, then searches it, and
        ''' CacheExists counts in it.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Movement_CheckInMovedFromConveyorList"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Nothing as a Boolean default is False, so omitting an argument requests False, and a
        ''' call that omits a flag shares a cache entry with one that passes False.
        ''' </summary>
        Public Function [Get](Optional IsCurrentUser As Boolean = Nothing, Optional IsRecent As Boolean = Nothing) As CacheItem

            'cachecheck-get_using_filters
            Dim _cacheItem As CacheItem = New CacheItem(IsCurrentUser, IsRecent)

            _cacheItem.ProcName = "usp_GetMovement_CheckInMovedFromConveyorList"
            _cacheItem.RootName = "Movement_CheckInMovedFromConveyorList"
            _cacheItem.RootDisplayName = "Movement_CheckInMovedFromConveyorList"


            Dim sFailureReason As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

#Region "Access the latest cache or get it from the db"
            Try

                ' Count is fixed when the loop starts, so each item present then is taken once and
                ' re-added only while its ExpiryDateTime is still ahead.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Newest expiry first, so the latest matching entry is reused.
                For Each item In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)
                    ' Both branches require both flags to match: no later filtering narrows the
                    ' rows, so a truncated entry is reused on the same terms as a complete one.
                    If item.IsMaxRows Then
                        If ExactMatch(item.IsCurrentUser, IsCurrentUser) AndAlso
                           ExactMatch(item.IsRecent, IsRecent) Then
                            'A MaxRows version of this cacheitem exists with the desired filter values, so copy it and exit the loop
                            _cacheItem = item
                            Exit For
                        End If
                    Else
                        If item.IsCurrentUser = IsCurrentUser AndAlso item.IsRecent = IsRecent Then
                            'There is not a MaxRows version of this cacheitem but an appropriate version exists with the desired filter values, so copy it and exit the loop
                            _cacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' Cache miss: the item is filled using this procedure's timeout, expiry and row
                ' limit.
                If _cacheItem.MasterData Is Nothing Then

                    _cacheItem.CacheItemID = DateTime.Now.Ticks
                    _cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_CheckInMovedFromConveyorList)
                    _cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_CheckInMovedFromConveyorList)
                    _cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_CheckInMovedFromConveyorList)

                    Dim connection = New Connection()
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim DT As New DataTable
                    Dim cacheItemID = DateTime.Now.Ticks

                    _cacheItem.Parameters = _cacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception, so the general Catch hands
                        ' ConnectionError to Finalise.
                        If Not connection.OpenConn(_appDbCredentials.Server,
                                                       _appDbCredentials.Database,
                                                       _appDbCredentials.UserName,
                                                       _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If


                        command = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = _cacheItem.QueryTimeout,
                            .CommandText = _cacheItem.ProcName
                        }
                        command.Parameters.AddRange(_cacheItem.SQLParameters.ToArray)
                        adapter.SelectCommand = command

                        DT.BeginLoadData()
                        adapter.Fill(DT)
                        DT.EndLoadData()

                        ' A Nothing MaxRows makes the comparison Nothing, so nothing is trimmed;
                        ' otherwise rows past the limit are dropped and IsMaxRows marks the entry.
                        ' Example: a limit of 200 with 350 rows keeps 200.
                        If DT.Rows.Count > _cacheItem.MaxRows Then
                            _cacheItem.IsMaxRows = True
                            DT = DT.AsEnumerable.Take(_cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        _cacheItem.MasterData = DT
                        ' Cached before Finalise runs; later hits return this same instance.
                        CacheItemList.Add(_cacheItem)
                        _cacheItem.Finalise(sFailureReason, cacheItemID, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        _cacheItem.Finalise(sFailureReason, cacheItemID, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        _cacheItem.Finalise(sFailureReason, cacheItemID, Nothing, ex, Nothing, False)
                    Finally

                        connection?.CloseConn()
                        connection.Dispose()
                        DirectCast(adapter, Component).Dispose()
                    End Try

                    'If we failed, don't handle IsMaxRows or attempt to apply Linq
                    If Not _cacheItem.Success Then
                        Return _cacheItem
                    End If
                End If
                'cachecheckend-get_using_filters

                If _cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(_cacheItem)

                ' Returns the cached instance itself, not a copy, so changes the caller makes to
                ' its MasterData are seen by later hits.
                Return _cacheItem

            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was not invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try
#End Region

        End Function

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID; expired items count until
        ''' the next Get purges them.
        ''' </summary>
        Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

    End Class

    Public Class CacheExpiry

        'cacheexpirytable

    End Class

End Namespace

Namespace Silos.Movement_CheckInMovedFromConveyorList

    ''' <summary>
    ''' One cache entry per IsCurrentUser and IsRecent pair; the pair sets both the Bit parameters
    ''' and the match in API.Get.
    ''' </summary>
    Public Class CacheItem : Inherits Framework.CacheItem

        Property IsCurrentUser As Boolean
        Property IsRecent As Boolean

        ''' <summary>
        ''' A new list is built on each read, from the current flag values.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    CreateParameter("IsCurrentUser", SqlDbType.Bit, ParameterDirection.Input, IsCurrentUser),
                    CreateParameter("IsRecent", SqlDbType.Bit, ParameterDirection.Input, IsRecent)
                    }
            End Get
        End Property


        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim _linqParameters As New List(Of SqlParameter)
                _linqParameters.AddRange(SQLParameters)
                Return _linqParameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(IsCurrentUser As Boolean,
                       IsRecent As Boolean)

            Me.IsCurrentUser = IsCurrentUser
            Me.IsRecent = IsRecent

        End Sub

    End Class

End Namespace
Namespace Silos.Movement_CheckInMovedFromConveyorList

    ''' <summary>
    ''' Column names of the procedure's result set, used to read rows of MasterData.
    ''' </summary>
    Public Module Fields

        Public ADDEDBYUSERINTIALS As String = "ADDEDBYUSERINTIALS"
        Public ADDEDDATETIME As String = "ADDEDDATETIME"
        Public ASSETID As String = "ASSETID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public ISCURRENTUSER As String = "ISCURRENTUSER"
        Public ISRECENT As String = "ISRECENT"
        Public MODELGROUPNAME As String = "MODELGROUPNAME"
        Public MOVEMENTID As String = "MOVEMENTID"
        Public SALESORDERID As String = "SALESORDERID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public TOSTOCKLOCATIONFULLNAME As String = "TOSTOCKLOCATIONFULLNAME"
        Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
        Public FROMSTOCKLOCATIONNAME As String = "FROMSTOCKLOCATIONNAME"

    End Module

End Namespace
