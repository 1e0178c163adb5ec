' Serves destruction-certificate web-list queries from an in-memory cache of stored-procedure
' results, and runs usp_GetDestructionCertificate_WebList only when no cached result fits. Get
' resolves the web user, purges expired items, looks for a cached item whose search values fit, or
' else fills a DataTable, caps it at the configured row limit and stores it. Every call on one API
' instance shares CacheItemList. The stored item keeps the broad result, and the caller receives a
' filtered copy built by CacheItem.ApplyLinq, so one caller's filters never narrow what later
' calls find in the cache.
Imports GALROREN.Common.Helpers

Namespace Silos.DestructionCertificate_WebList

    Public Class API

        ''' <summary>
        ''' Used only to open a fresh connection for each database fill.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' A BlockingCollection so that the purge in Get can take items out and put them back while
        ''' other calls add to it.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DestructionCertificate_WebList"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one item has the id, so both a missing id and a
                ' duplicated id give False.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' WebUID is not passed to the new CacheItem, so cache matching ignores the user and row
        ''' security is applied per call in ApplyLinq.
        ''' </summary>
        Public Function [Get](ByVal Optional DBSearchText As String = Nothing,
                              ByVal Optional DestroyedDateFrom As Date? = Nothing,
                              ByVal Optional DestroyedDateTo As Date? = Nothing,
                              ByVal Optional AssetTypeID As Integer? = Nothing,
                              ByVal Optional ConsignmentClientID As Integer? = Nothing,
                              ByVal Optional SalesOrderNo As Integer? = Nothing,
                              ByVal Optional WebUID As Integer? = Nothing) As CacheItem

            'See if item is in the cache, search parameters must be cleanedup
            Dim oItem As New CacheItem(DBSearchText, DestroyedDateFrom, DestroyedDateTo, AssetTypeID, ConsignmentClientID, SalesOrderNo)

            oItem.ProcName = "usp_GetDestructionCertificate_WebList"
            oItem.RootName = "DestructionCertificate_WebList"
            oItem.RootDisplayName = "DestructionCertificate_WebList"

            Dim CurrentCompositeUsername As String = Nothing
            ' Updated on every call, including calls that end early.
            APSV.LastActivityDateTime = DateTime.Now
            Try

                'Handle webusers
                If APSV.IsWeb Then
                    If Not WebUID.HasValue Then
                        ' In web mode a call without a user id returns at once, with no query and
                        ' no data.
                        oItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                        Return oItem
                    End If
                End If
                If WebUID.HasValue Then
                    Dim UserCacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not UserCacheItem.Success Then
                        oItem.Finalise(CurrentCompositeUsername, Nothing, UserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return oItem
                    End If
                    ' The first row's composite username is passed to every later Finalise in this
                    ' call.
                    CurrentCompositeUsername = UserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
                'remove out of date cache items
                For i As Integer = 1 To CacheItemList.Count
                    Dim CacheItem As CacheItem = Nothing
                    ' Count is fixed when the loop starts, so each item present then is taken once
                    ' and put back only if it has not expired.
                    If CacheItemList.TryTake(CacheItem) AndAlso CacheItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(CacheItem)
                Next


                'see if data is in the cacheitemlist
                For Each CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' A truncated result cannot be filtered down to a complete answer, so it is
                    ' reused only when all six search values match exactly.
                    If CacheItem.IsMaxRows Then

                        'Filters the MAXROWS for the top level details table

                        If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.DBSearchText, DBSearchText) AndAlso
                            GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.DestroyedDateFrom, DestroyedDateFrom) AndAlso
                            GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.DestroyedDateTo, DestroyedDateTo) AndAlso
                            GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.AssetTypeID, AssetTypeID) AndAlso
                            GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.ConsignmentClientID, ConsignmentClientID) AndAlso
                            GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.SalesOrderNo, SalesOrderNo) Then
                            'Top level filtering for all parameters is OK for MAXTOWS. if the first and paging isn't used it may never need the MASTER table so SQL isn't actioned
                            oItem = CacheItem
                            Exit For
                        Else
                            ' A truncated item that does not match exactly is never tested by the
                            ' looser rule below.
                            Continue For
                        End If
                    End If


                    'COPY THIS CODE IF PARAMETERS ARE NEEDED IN THE FILTERING
                    If CacheItem.DBSearchText = DBSearchText AndAlso
                        GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.DestroyedDateFrom, DestroyedDateFrom) AndAlso
                        GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem.DestroyedDateTo, DestroyedDateTo) AndAlso
                        (Not CacheItem.AssetTypeID.HasValue OrElse GeneralHelpers.ExactMatch(CacheItem.AssetTypeID, AssetTypeID)) AndAlso
                        (Not CacheItem.ConsignmentClientID.HasValue OrElse GeneralHelpers.ExactMatch(CacheItem.ConsignmentClientID, ConsignmentClientID)) AndAlso
                        GeneralHelpers.ExactMatch(CacheItem.SalesOrderNo, SalesOrderNo) Then
                        ' An item cached with no AssetTypeID or ConsignmentClientID holds every
                        ' value of that column, so ApplyLinq can narrow it. For example, a cached
                        ' item with AssetTypeID Nothing serves a request for AssetTypeID 5.
                        oItem = CacheItem
                        Exit For
                    End If

                Next
                'run the SQL if necessary
                If oItem.MasterData Is Nothing Then

                    'Rows limit
                    oItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry and row limit all come from per-procedure settings keyed by
                    ' the same enum value.
                    oItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDestructionCertificate_WebList)
                    oItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDestructionCertificate_WebList)
                    oItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDestructionCertificate_WebList)

                    'Dimension SQL Interface objects
                    Dim Conn As New DAL.Framework.Connection
                    Dim SelectCmd As Microsoft.Data.SqlClient.SqlCommand
                    Dim DataAdapter As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim DT As New DataTable
                    Dim StartTickCount As Long = DateTime.Now.Ticks

                    oItem.Parameters = oItem.SQLParameters

                    Try

                        'Get data from the database into the DatatableCache
                        APSV.ShowDALHourGlass?.Invoke()


                        ' A failed open becomes an exception so that the general Catch below
                        ' records it through Finalise.
                        If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(Conn.ConnectionError)
                        End If

                        SelectCmd = New Microsoft.Data.SqlClient.SqlCommand() With {
                            .Connection = Conn.Conn,
                            .CommandType = System.Data.CommandType.StoredProcedure,
                            .CommandTimeout = oItem.QueryTimeout,
                            .CommandText = oItem.ProcName}


                        SelectCmd.Parameters.AddRange(oItem.SQLParameters.ToArray)

                        DataAdapter.SelectCommand = SelectCmd
                        ' BeginLoadData suspends notifications and constraint checks while the
                        ' adapter fills the table, and EndLoadData restores them.
                        DT.BeginLoadData()

                        DataAdapter.Fill(DT)
                        DT.EndLoadData()

                        'identify if maxrows has been reached
                        Dim ActualRows As Integer = DT.Rows.Count
                        ' When MaxRows is Nothing the comparison yields Nothing, so no truncation
                        ' happens. With MaxRows 500 and 501 rows returned, the item is flagged and
                        ' the first 500 rows are kept.
                        If ActualRows > oItem.MaxRows Then
                            oItem.IsMaxRows = True
                            DT = DT.AsEnumerable.Take(oItem.MaxRows.Value).CopyToDataTable()
                        End If

                        'assign outputs to the cache item
                        oItem.MasterData = DT

                        'Add the new cache
                        '*****************
                        CacheItemList.Add(oItem)
                        '********************

                        oItem.Finalise(CurrentCompositeUsername, StartTickCount, Nothing, Nothing, Nothing, False)


                    Catch sqlex As Microsoft.Data.SqlClient.SqlException
                        ' SQL errors go in a different Finalise argument from other exceptions, so
                        ' the two kinds are recorded separately.
                        oItem.Finalise(CurrentCompositeUsername, StartTickCount, Nothing, Nothing, sqlex, False)
                    Catch ex As Exception
                        oItem.Finalise(CurrentCompositeUsername, StartTickCount, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs whether the fill succeeded or failed, so the connection and adapter
                        ' are released on both paths.
                        If Conn IsNot Nothing Then Conn.CloseConn()
                        Conn.Dispose()
                        DataAdapter.Dispose()
                    End Try


                    'Check for successful
                    If Not oItem.Success Then Return oItem

                End If

                'as the data might be a filtered portion of a top level table with datatable copy, linq decendents of the copy rather than filter a potentially large table
                If oItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(oItem)
                ' Returns a new item filtered by the caller's AssetTypeID, ConsignmentClientID and
                ' user row security. The cached item's MasterData is left whole.
                Return oItem.ApplyLinq(AssetTypeID, ConsignmentClientID, WebUID)

            Finally
                ' Runs on every exit from Get, including the early returns, even though the
                ' hourglass is shown only when SQL runs.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function


    End Class
End Namespace
