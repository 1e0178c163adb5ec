' Serves rows from usp_GetClientAsset_SummaryList through an in-memory cache of CacheItem objects,
' one cache per API instance, keyed by four optional filters: asset model, asset type, client and
' manufacturer. Each Get call first prunes expired items. It then looks for the cached item with
' the latest expiry whose stored filters cover the request, and calls the procedure only when none
' does. A loaded item is trimmed to the configured row limit, added to the shared CacheItemList
' and narrowed with ApplyLinq, so one broad load can answer many narrower requests. APSV hooks for
' activity time, the hourglass and max-row handling are called along this path.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientAsset_SummaryList
Public Class API
    ''' <summary>
    ''' Connection details, used only to open the connection when Get has to load from the database.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientAsset_SummaryList"

    ''' <summary>
    ''' True only when exactly one cached item carries this id; a missing id and two items sharing
    ''' one id both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The four filters are stored on the request item, so if a load happens the cache keeps the
    ''' new item under exactly these values.
    ''' </summary>
    Public Function [Get](Optional AssetModelID As Nullable(Of Int32) = Nothing, Optional AssetTypeID As Nullable(Of Int32) = Nothing, Optional ClientID As Nullable(Of Int32) = Nothing, Optional ManufacturerID As Nullable(Of Int32) = Nothing) As CacheItem
        Dim cItem As CacheItem = New CacheItem( _
        AssetModelID, _
        AssetTypeID, _
        ClientID, _
        ManufacturerID)
        cItem.ProcName = "usp_GetClientAsset_SummaryList"
        cItem.RootName = "ClientAsset_SummaryList"
        cItem.RootDisplayName = "ClientAsset_SummaryList"

        Dim sqlText As String = Nothing

        ' Stamped on every call, including calls answered from the cache.
        APSV.LastActivityDateTime = Date.Now

        ' The outer Finally hides the hourglass on every path, including cache hits where
        ' ShowDALHourGlass was never invoked.
        Try
            'remove expired items
            Dim keptItems As New System.Collections.Generic.List(Of CacheItem)
            Dim takenItem As CacheItem = Nothing
            ' Drains the whole collection and re-adds only items whose ExpiryDateTime is still in
            ' the future, so an item expiring exactly now is dropped. Insertion order is lost,
            ' which does not matter because the search below sorts by expiry.
            While Me.CacheItemList.TryTake(takenItem)
                If takenItem.ExpiryDateTime > Date.Now Then keptItems.Add(takenItem)
            End While
            For Each item As CacheItem In keptItems
                Me.CacheItemList.Add(item)
            Next

            'get latest cache item
            For Each item As CacheItem In (From ci As CacheItem In Me.CacheItemList Order By ci.ExpiryDateTime Descending)

                'check max rows param
                If item.IsMaxRows Then

                    'check param for a in parameter
                    If GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) = False OrElse GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) = False OrElse GeneralHelpers.ExactMatch(item.ClientID, ClientID) = False OrElse GeneralHelpers.ExactMatch(item.ManufacturerID, ManufacturerID) = False Then
                        ' A truncated item holds only the first MaxRows rows of its own query, so
                        ' it is reused only when all four filters match exactly; a narrower
                        ' request could need rows that were cut.
                        Continue For
                    End If

                    'assign latest cache item
                    cItem = item
                    ' Items are visited in descending ExpiryDateTime order, so the match with the
                    ' latest expiry wins and the search stops.
                    Exit For
                End If

                'check membership of params in dataset using linq
                If (item.AssetModelID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID)) AndAlso (item.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso (item.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ClientID, ClientID)) AndAlso (item.ManufacturerID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ManufacturerID, ManufacturerID)) Then

                    'assign latest cache item
                    cItem = item
                    ' A complete item matches when each of its filters is Nothing or equals the
                    ' request's, so ApplyLinq can narrow its rows. Example: an item cached with
                    ' ClientID 5 and the other three Nothing serves a request for ClientID 5 and
                    ' AssetTypeID 3, but not one for ClientID 7.
                    Exit For
                End If

            Next

            'return data or load data ...


            'nothing current in cache do we need to load data ???
            If cItem.MasterData Is Nothing Then
                ' On a miss cItem is still the new request item, and its tick-based id becomes the
                ' key that CacheExists looks up.
                cItem.CacheItemID = Date.Now.Ticks

                ' Timeout, expiry minutes and row limit are read per procedure from APSV.DataLayer
                ' on each load, so a change there applies from the next load.
                cItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientAsset_SummaryList)
                cItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientAsset_SummaryList)

                cItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientAsset_SummaryList)

                Dim conn As GALROREN.Common.DAL.Framework.Connection = New Framework.Connection
                Dim sqlComm As SqlCommand
                Dim sqlDA As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim sqlDt As New DataTable
                ' Start tick of this load, passed to every Finalise call along with the sqlText
                ' that stays Nothing.
                Dim sqlLog As Long = Date.Now.Ticks

                ' Parameters records the procedure parameters on the item; the command below reads
                ' SQLParameters again for its own list.
                cItem.Parameters = cItem.SQLParameters

                'log sp call
                Try
                    'invoke busy hourglass
                    If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()

                    'open db connection
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        ' A failed open becomes an exception, so the general Catch records
                        ' ConnectionError through Finalise.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    '...set up command object for select query
                    sqlComm = New SqlCommand() With {.Connection = conn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = cItem.QueryTimeout, .CommandText = cItem.ProcName}

                    '...add parameters
                    sqlComm.Parameters.AddRange(cItem.SQLParameters.ToArray)

                    '...add command to adapter
                    sqlDA.SelectCommand = sqlComm

                    '...fill table
                    sqlDt.BeginLoadData()
                    sqlDA.Fill(sqlDt)
                    sqlDt.EndLoadData()

                    'check for & handle max row breach
                    Dim masterRows As Integer = sqlDt.Rows.Count
                    ' MaxRows is nullable: when it is Nothing the comparison yields Nothing, which
                    ' If treats as False, so the table is kept whole. Example: MaxRows 500 with
                    ' 620 rows returned sets IsMaxRows and keeps the first 500 in the order the
                    ' procedure returned them.
                    If masterRows > cItem.MaxRows Then
                        cItem.IsMaxRows = True
                        ' With MaxRows 0, Take yields no rows and CopyToDataTable throws on an
                        ' empty sequence, so the load ends in the general Catch.
                        sqlDt = (From row As DataRow In sqlDt.AsEnumerable).Take(cItem.MaxRows.Value).CopyToDataTable
                    End If

                    ' assign to cacheItem
                    cItem.MasterData = sqlDt

                    'add central cache item to collection
                    Me.CacheItemList.Add(cItem)

                    'finalise
                    cItem.Finalise(sqlText, sqlLog, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException
                    ' Neither Catch block rethrows; each passes its exception to Finalise in its
                    ' own argument slot, and callers learn of the failure through Success.
                    cItem.Finalise(sqlText, sqlLog, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    cItem.Finalise(sqlText, sqlLog, Nothing, ex, Nothing, False)
                Finally
                    'dispose of classes
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    sqlDA.Dispose()
                End Try

                'return ...
                If Not cItem.Success Then
                    ' A failed load returns early and skips the max-rows hook and ApplyLinq; the
                    ' outer Finally still hides the hourglass.
                    Return cItem
                End If
            End If

            If cItem.IsMaxRows Then
                ' Fires for truncated items whether they were just loaded or found in the cache.
                If APSV.HandleDALIsMaxRows Is Nothing = False Then APSV.HandleDALIsMaxRows.Invoke(cItem)
            End If
            ' Narrows the item's rows to the requested values, so a cached superset can answer a
            ' narrower request.
            Return cItem.ApplyLinq(AssetModelID, AssetTypeID, ClientID, ManufacturerID)
        Finally
            'invoke busy hourglass
            If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
        End Try

    End Function

End Class
End Namespace
