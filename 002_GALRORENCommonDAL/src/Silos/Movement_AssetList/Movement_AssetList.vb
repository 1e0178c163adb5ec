' Fetches movement rows for an asset through the stored procedure usp_GetMovement_AssetList and
' keeps each result in an in-memory cache under its AssetID and SalesOrderLineID filters. API.Get
' first drops expired entries, then looks for a cached CacheItem whose filters can serve the
' request. Only on a miss does it open a connection, fill a DataTable, trim it to the configured
' row limit and store the item. A call whose item reports Success ends in CacheItem.ApplyLinq,
' which returns a fresh CacheItem holding a filtered copy of the cached rows, so an entry fetched
' for all sales order lines can answer a later request for one line.
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Movement_AssetList

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Get takes items from this and re-adds them during its purge, then searches it, and
        ''' CacheExists counts in it.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Movement_AssetList"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' The CacheItem built here carries the requested filters and is the one fetched and stored
        ''' on a miss; a cache hit replaces it with the stored item.
        ''' </summary>
        Public Function [Get](Optional AssetID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing) As CacheItem

            'cachecheck-get_using_filters
            Dim _cacheItem As CacheItem = New CacheItem(AssetID, SalesOrderLineID)

            _cacheItem.ProcName = "usp_GetMovement_AssetList"
            _cacheItem.RootName = "Movement_AssetList"
            _cacheItem.RootDisplayName = "Movement_AssetList"


            Dim sFailureReason As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

#Region "Access the latest cache or get it from the db"
            Try

                ' Count is read once when the loop starts, and re-added items go to the back under
                ' the default queue ordering, so each item present then is taken once and put back
                ' only while its ExpiryDateTime is in the future; an empty list skips the loop.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Newest expiry first, so the most recently stored matching entry wins when
                ' several match.
                For Each item In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)
                    ' A truncated result may lack rows, so it serves only a request whose two
                    ' filters both match it exactly.
                    If item.IsMaxRows Then
                        If ExactMatch(item.AssetID, AssetID) AndAlso
                           ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then
                            'A MaxRows version of this cacheitem exists with the desired filter values, so copy it and exit the loop
                            _cacheItem = item
                            Exit For
                        End If
                    Else
                        ' A complete result fetched with no line filter holds every line for the
                        ' asset, and ApplyLinq narrows it afterwards; for example, an entry for
                        ' AssetID 42 with SalesOrderLineID Nothing answers Get(42, 7).
                        If (ExactMatch(item.AssetID, AssetID)) Then
                            If item.SalesOrderLineID Is Nothing OrElse
                               ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then
                                _cacheItem = item
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' No usable entry was found, since the new item still has no MasterData, so it is
                ' filled from the database using the timeout, expiry and row limit looked up for
                ' this procedure.
                If _cacheItem.MasterData Is Nothing Then

                    _cacheItem.CacheItemID = DateTime.Now.Ticks
                    _cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_AssetList)
                    _cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_AssetList)
                    _cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_AssetList)

                    Dim connection = New Connection()
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim DT As New DataTable
                    Dim cacheItemID = DateTime.Now.Ticks

                    _cacheItem.Parameters = _cacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception carrying ConnectionError, so the
                        ' general Catch below records it through Finalise.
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

                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads rows; EndLoadData restores them.
                        DT.BeginLoadData()
                        adapter.Fill(DT)
                        DT.EndLoadData()

                        ' MaxRows is nullable: when it is Nothing the comparison yields Nothing
                        ' and nothing is trimmed. Example: MaxRows 500 with 730 returned rows sets
                        ' IsMaxRows and keeps the first 500.
                        If DT.Rows.Count > _cacheItem.MaxRows Then
                            _cacheItem.IsMaxRows = True
                            DT = DT.AsEnumerable.Take(_cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        _cacheItem.MasterData = DT
                        ' The item is cached before Finalise runs, and it is this same instance
                        ' that later hits pick up in the search loop.
                        CacheItemList.Add(_cacheItem)
                        _cacheItem.Finalise(sFailureReason, cacheItemID, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SqlException and other exceptions go to different Finalise arguments, so
                        ' the argument positions matter.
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

                ' ApplyLinq builds a new CacheItem, so the caller gets its own DataTable rather
                ' than the cached instance or its rows.
                Return _cacheItem.ApplyLinq(SalesOrderLineID)

            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was not invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try
#End Region

        End Function

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID, so no match or duplicates
        ''' give False; expired items still count until the next Get purges them.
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

Namespace Silos.Movement_AssetList

    ''' <summary>
    ''' One cache entry per filter pair; the two filter properties drive both the procedure
    ''' parameters and the matching in API.Get.
    ''' </summary>
    Public Class CacheItem : Inherits Framework.CacheItem

        Property AssetID As Integer?
        Property SalesOrderLineID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID),
                    CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID)
                    }
            End Get
        End Property


        ''' <summary>
        ''' Holds the same two entries as SQLParameters, so ApplyLinq takes its filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim _linqParameters As New List(Of SqlParameter)
                _linqParameters.AddRange(SQLParameters)
                Return _linqParameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(AssetID As Integer?,
                       SalesOrderLineID As Integer?)

            Me.AssetID = AssetID
            Me.SalesOrderLineID = SalesOrderLineID

        End Sub

        Public Function ApplyLinq(SalesOrderLineID As Integer?) As CacheItem
            Dim _cacheItem As New CacheItem(Me.AssetID, Me.SalesOrderLineID)
            _cacheItem.SalesOrderLineID = SalesOrderLineID
            _cacheItem.CacheItemID = CacheItemID
            _cacheItem.CacheExpiryMins = CacheExpiryMins
            _cacheItem.ExpiryDateTime = ExpiryDateTime
            _cacheItem.ProcName = ProcName
            _cacheItem.RootName = RootName
            _cacheItem.RootDisplayName = RootDisplayName
            _cacheItem.IsMaxRows = IsMaxRows

            'If there are Linq parameters then filter using Linq, otherwise just return the clone of the source CacheItem
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' A Nothing filter keeps every row. A row whose SALESORDERLINEID is DBNull
                    ' reads as Nothing, so the comparison yields Nothing and Where drops that row
                    ' whenever a line ID is requested. ToList runs the query here, inside the
                    ' Try, not at Count and CopyToDataTable below.
                    filteredRows = (From row In MasterData
                                  Where (_cacheItem.SalesOrderLineID Is Nothing OrElse row.Field(Of Integer?)(Fields.SALESORDERLINEID) = _cacheItem.SalesOrderLineID)
                                  Select row).ToList()
                Catch ex As Exception
                    ' Wraps any failure, such as a missing or non-integer SALESORDERLINEID column,
                    ' with the silo name.
                    Throw New Exception("Linq filtering exception for Movement_AssetList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone
                ' supplies an empty table with the same columns.
                If Not filteredRows Is Nothing AndAlso filteredRows.Count > 0 Then
                    _cacheItem.MasterData = filteredRows.CopyToDataTable
                Else
                    _cacheItem.MasterData = MasterData.Clone
                End If
            Else
                _cacheItem.MasterData = MasterData.Copy
            End If
            Return _cacheItem
        End Function
    End Class

End Namespace
Namespace Silos.Movement_AssetList

    ''' <summary>
    ''' Column names of the procedure's result set; ApplyLinq reads SALESORDERLINEID by this name.
    ''' </summary>
    Public Module Fields

        Public ADDEDTEXT As String = "ADDEDTEXT"
        Public ASSETID As String = "ASSETID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public FROMSTOCKLOCATIONFULLNAME As String = "FROMSTOCKLOCATIONFULLNAME"
        Public MOVEMENTID As String = "MOVEMENTID"
        Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public TOSTOCKLOCATIONFULLNAME As String = "TOSTOCKLOCATIONFULLNAME"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public HASSTOCKTAKEID As String = "HASSTOCKTAKEID"
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public STOCKTAKEREF As String = "STOCKTAKEREF"
        Public CHARGEABLEDISPATCHORDERID As String = "CHARGEABLEDISPATCHORDERID"
        Public CHARGEABLEDISPATCHORDERNO As String = "CHARGEABLEDISPATCHORDERNO"
        Public DISPATCHORDERID As String = "DISPATCHORDERID"
        Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
        Public HASCHARGEABLEDISPATCHORDERID As String = "HASCHARGEABLEDISPATCHORDERID"
        Public HASDISPATCHORDERID As String = "HASDISPATCHORDERID"
        Public HASDROPDOWN As String = "HASDROPDOWN"

    End Module

End Namespace
