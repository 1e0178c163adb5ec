' Serves the asset overview list from an in-memory cache of usp_GetAsset_OverviewList results, and
' goes to SQL Server only when no cached item covers the request. The API class owns a
' BlockingCollection of CacheItem objects. Get first evicts expired entries. It then searches the
' rest, latest expiry first, for an item whose filters cover the request. On a miss it runs the
' procedure, caps the rows and adds the new item to the collection. Every successful call ends in
' CacheItem.ApplyLinq, which narrows the cached table by manufacture year and layer name into a
' separate CacheItem. Fields holds the column names that this filtering reads.
Imports System
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.Asset_OverviewList

    Public Class API
        ''' <summary>
        ''' Set once in the constructor and passed to OpenConn on every cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = APPDBCredentials
        End Sub

        ''' <summary>
        ''' Cache shared by all Get calls on this API instance; Get both removes expired entries and
        ''' adds freshly fetched ones.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Asset_OverviewList"

        ''' <summary>
        ''' True only when exactly one cached item has this id, so no match and duplicate matches
        ''' both give False. Ids come from Date.Now.Ticks at fetch time.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim count As Integer = (From item As CacheItem In CacheItemList
                                        Where item.CacheItemID = id).Count
                Return count = 1
            End Get
        End Property

        Public Function [Get](
          Optional LocationID As Integer? = Nothing,
          Optional ManufactureYear As Integer? = Nothing,
          Optional InStockStockCageStockLocationName As String = Nothing,
          Optional InStockStockLayerStockLocationName As String = Nothing
      ) As CacheItem

            ' Starts as a fresh item carrying the request's filters. If the search below finds a
            ' cached item, that item replaces this one; otherwise this item is the one fetched and
            ' cached.
            Dim index As CacheItem = New CacheItem(LocationID, ManufactureYear, InStockStockCageStockLocationName, InStockStockLayerStockLocationName)
            index.ProcName = "usp_GetAsset_OverviewList"
            index.RootName = "Asset_OverviewList"
            index.RootDisplayName = "Asset_OverviewList"
            Dim errorString As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                'clean up expired items
                For Each item As CacheItem In From cached As CacheItem In CacheItemList Where cached.ExpiryDateTime <= Date.Now
                    ' TryTake only removes the head, so items ahead of the expired one are re-added.
                    Dim taken As CacheItem = Nothing
                    ' The pass is bounded by the current count, so rotating non-matching items to
                    ' the tail cannot loop forever. An empty collection makes TryTake fail and
                    ' ends the pass.
                    For attempt As Integer = 1 To CacheItemList.Count
                        If Not CacheItemList.TryTake(taken) Then Exit For
                        If taken Is item Then Exit For
                        CacheItemList.Add(taken)
                    Next
                Next

                ' Latest expiry first, so the most recently fetched item wins when several
                ' qualify.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)

                    ' A truncated result lacks the rows past the cap, so filtering it in memory
                    ' could miss rows a narrower request needs. It is therefore reused only when
                    ' all four filters match exactly.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) OrElse
                                                                      Not GeneralHelpers.ExactMatch(item.ManufactureYear, ManufactureYear) OrElse
                                                                      Not GeneralHelpers.ExactMatch(item.InStockStockCageStockLocationName, InStockStockCageStockLocationName) OrElse
                                                                      Not GeneralHelpers.ExactMatch(item.InStockStockLayerStockLocationName, InStockStockLayerStockLocationName) Then
                            Continue For
                        End If
                        index = item
                        Exit For
                    End If

                    ' A complete result must match on location and cage name. A cached item
                    ' fetched without a year or layer name also covers requests that set them,
                    ' because ApplyLinq filters those two in memory. Example: an item cached for
                    ' LocationID 5 with no year serves a request for LocationID 5, year 2019.
                    If GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                        If Not item.ManufactureYear.HasValue OrElse GeneralHelpers.ExactMatch(item.ManufactureYear, ManufactureYear) Then
                            ' This uses VB string equality rather than ExactMatch, so Nothing and
                            ' an empty string compare equal here.
                            If item.InStockStockCageStockLocationName = InStockStockCageStockLocationName Then
                                If item.InStockStockLayerStockLocationName Is Nothing OrElse GeneralHelpers.ExactMatch(item.InStockStockLayerStockLocationName, InStockStockLayerStockLocationName) Then
                                    index = item
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                ' Cached items always get MasterData before they are added, so this branch runs
                ' only for the new item built above.
                If index.MasterData Is Nothing Then

                    ' Tick-based id by which CacheExists finds the item.
                    index.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row cap are all looked up for this specific
                    ' stored procedure.
                    index.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_OverviewList)
                    index.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_OverviewList)
                    index.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_OverviewList)

                    Dim cnn As New DAL.Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim chronId = Date.Now.Ticks
                    ' SQLParameters builds new SqlParameter objects on every read, so the list
                    ' kept in Parameters and the set added to the command below are distinct
                    ' instances.
                    index.Parameters = index.SQLParameters

                    Try
                        ' Shown here but hidden in the outer Finally, so it is cleared on every
                        ' exit, including cache hits that never showed it.
                        APSV.ShowDALHourGlass?.Invoke()
                        If cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            cmd = New SqlClient.SqlCommand With {.Connection = cnn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = index.QueryTimeout, .CommandText = index.ProcName}
                            cmd.Parameters.AddRange(index.SQLParameters.ToArray)
                            da.SelectCommand = cmd

                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()

                            Dim rowCount = dt.Rows.Count

                            ' Rows beyond the cap are discarded and the item is flagged. Example:
                            ' MaxRows 500 with 620 returned rows keeps the first 500 and sets
                            ' IsMaxRows, which limits later reuse to exact matches and triggers
                            ' HandleDALIsMaxRows.
                            If rowCount > index.MaxRows Then
                                index.IsMaxRows = True
                                dt = dt.AsEnumerable().Take(index.MaxRows).CopyToDataTable()
                            End If

                            index.MasterData = dt
                            ' Added only after MasterData is set, so every item in the cache holds
                            ' a table.
                            CacheItemList.Add(index)
                            index.Finalise(errorString, chronId, Nothing, Nothing, Nothing, False)
                        Else
                            ' Sends a failed open into the general catch, so connection errors
                            ' reach Finalise like any other exception.
                            Throw New Exception(cnn.ConnectionError)
                        End If
                    Catch SqlExcp As SqlClient.SqlException
                        index.Finalise(errorString, chronId, Nothing, Nothing, SqlExcp, False)
                    Catch excp As Exception
                        index.Finalise(errorString, chronId, Nothing, excp, Nothing, False)
                    Finally
                        If Not cnn Is Nothing Then cnn.CloseConn()
                        cnn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed fetch returns the unfiltered item carrying its error state and
                    ' skips ApplyLinq.
                    If Not index.Success Then
                        Return index
                    End If
                End If

                If index.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(index)
                End If
                ' Hands back a new filtered CacheItem rather than the cached instance.
                Return index.ApplyLinq(ManufactureYear, InStockStockLayerStockLocationName)
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry


    End Class

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Sub New()

        End Sub

        Public Sub New(LocationID As Integer?, ManufactureYear As Integer?, InStockStockCageStockLocationName As String, InStockStockLayerStockLocationName As String)
            Me.LocationID = LocationID
            Me.ManufactureYear = ManufactureYear
            Me.InStockStockCageStockLocationName = InStockStockCageStockLocationName
            Me.InStockStockLayerStockLocationName = InStockStockLayerStockLocationName
        End Sub

        Public Property LocationID As Integer?
        Public Property ManufactureYear As Integer?
        Public Property InStockStockCageStockLocationName As String
        Public Property InStockStockLayerStockLocationName As String

        ''' <summary>
        ''' Always four input parameters in this order; a Nothing filter is still passed, and its
        ''' handling is left to CreateParameter.
        ''' </summary>
        ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim result As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                    DAL.Helpers.ParameterHelper.CreateParameter("ManufactureYear", SqlDbType.Int, ParameterDirection.Input, ManufactureYear),
                    DAL.Helpers.ParameterHelper.CreateParameter("InStockStockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, InStockStockCageStockLocationName),
                    DAL.Helpers.ParameterHelper.CreateParameter("InStockStockLayerStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, InStockStockLayerStockLocationName)
                }
                Return result
            End Get
        End Property
        ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim result As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Copies identity and cache metadata from this cached item. It then overwrites year and
        ''' layer name with the caller's values, so filtering follows the request rather than what
        ''' was cached.
        ''' </summary>
        Public Function ApplyLinq(ManufactureYear As Integer?, InStockStockLayerStockLocationName As String) As CacheItem
            Dim result As New CacheItem(LocationID, Me.ManufactureYear, InStockStockCageStockLocationName, Me.InStockStockLayerStockLocationName)
            result.ManufactureYear = ManufactureYear
            result.InStockStockLayerStockLocationName = InStockStockLayerStockLocationName
            result.CacheItemID = Me.CacheItemID
            result.CacheExpiryMins = Me.CacheExpiryMins
            result.ExpiryDateTime = Me.ExpiryDateTime
            result.ProcName = Me.ProcName
            result.RootName = Me.RootName
            result.RootDisplayName = Me.RootDisplayName
            result.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim whereResults As IEnumerable(Of DataRow)
                Try
                    ' Year is checked only when requested. Layer name is compared
                    ' case-insensitively, and a missing row value counts as an empty string.
                    ' Example: a request for "b2" matches a row holding "B2".
                    whereResults = From row In Me.MasterData
                                   Where (If(result.ManufactureYear.HasValue, row.Field(Of Integer?)(Fields.MANUFACTUREYEAR) = result.ManufactureYear, True)) AndAlso (result.InStockStockLayerStockLocationName Is Nothing OrElse If(row.Field(Of String)(Fields.INSTOCKSTOCKLAYERSTOCKLOCATIONNAME), "").ToUpper() = result.InStockStockLayerStockLocationName.ToUpper())
                                   Select row
                Catch ex As Exception
                    Throw New Exception($"Linq filtering exception for Asset_OverviewList", ex)
                End Try

                ' When no rows match, Clone gives a table with the same columns and no rows.
                If Not whereResults Is Nothing AndAlso whereResults.Count > 0 Then
                    result.MasterData = whereResults.CopyToDataTable
                Else
                    result.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates schema and rows, so the result never shares the cached table.
                result.MasterData = Me.MasterData.Copy
            End If

            Return result
        End Function
    End Class

    ''' <summary>
    ''' Result-set column names; ApplyLinq reads MANUFACTUREYEAR and
    ''' INSTOCKSTOCKLAYERSTOCKLOCATIONNAME.
    ''' </summary>
    Public Module Fields
        Public ASSETID As String = "ASSETID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public LOCATIONID As String = "LOCATIONID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
        Public INSTOCKSTOCKCAGESTOCKLOCATIONNAME As String = "INSTOCKSTOCKCAGESTOCKLOCATIONNAME"
        Public INSTOCKSTOCKLAYERSTOCKLOCATIONFULLNAME As String = "INSTOCKSTOCKLAYERSTOCKLOCATIONFULLNAME"
        Public INSTOCKSTOCKLAYERSTOCKLOCATIONNAME As String = "INSTOCKSTOCKLAYERSTOCKLOCATIONNAME"
        Public MODELGROUPNAME As String = "MODELGROUPNAME"
        Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
    End Module

End Namespace
