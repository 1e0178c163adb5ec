' Returns manufacturer rows for a pair of keys, an asset model and a model group, from a
' per-instance cache, calling usp_GetManufacturer_ByModelGroupOrAssetModel only when no live
' cached item matches both keys. Get purges expired items, then searches the rest newest expiry
' first. On a miss it loads the procedure's timeout, expiry and row cap from the data layer, runs
' the procedure with both parameters, caps the rows and caches the result. The APSV hourglass
' callbacks bracket the call, and the max-rows callback fires for any returned item that was
' trimmed.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.Manufacturer_ByModelGroupOrAssetModel
Public Class API

    ''' <summary>
    ''' The credentials are used only when a cache miss opens a connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' The collection is shared by every Get on this instance. Concurrent Add and TryTake are
    ''' supported, and no capacity limit is set.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Manufacturer_ByModelGroupOrAssetModel"

    ''' <summary>
    ''' The result is True only when exactly one item carries this ID. An absent ID and a duplicated
    ''' ID both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Both keys are optional. Each one is stored on the new item and compared separately, so a
    ''' cached item is reused only when its AssetModelID and its ModelGroupID both pass ExactMatch.
    ''' </summary>
    Public Function [Get](Optional AssetModelID As System.Nullable(Of Integer) = Nothing, Optional ModelGroupID As System.Nullable(Of Integer) = Nothing) As CacheItem
        Dim result As CacheItem
        ' If the search finds a hit, this fresh item is swapped for the cached one. Whether
        ' MasterData is set afterwards is what decides if the database is queried.
        Dim currentResult As New CacheItem(AssetModelID, ModelGroupID)
        With currentResult
            .ProcName = "usp_GetManufacturer_ByModelGroupOrAssetModel"
            .RootName = "Manufacturer_ByModelGroupOrAssetModel"
            .RootDisplayName = "Manufacturer_ByModelGroupOrAssetModel"
        End With
        Dim errorMessage As String = Nothing
        ' The activity time is stamped on every call, whether or not the database is reached.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try

            ' The loop cycles through the current Count items, keeping only unexpired ones. For
            ' example, with four items of which two have expired, two are left. Items added by
            ' other callers during the loop may also be taken and checked.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Ordering by descending ExpiryDateTime picks the newest matching load when there are
            ' duplicates. The IsMaxRows branches apply identical tests, so trimming does not
            ' affect the match.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows = True Then
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) = True Then
                        If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ModelGroupID, ModelGroupID) = True Then
                            currentResult = item
                            Exit For
                        End If
                    End If
                Else
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
                        If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ModelGroupID, ModelGroupID) Then
                            currentResult = item
                            Exit For
                        End If
                    End If
                End If
            Next
            If currentResult.MasterData Is Nothing Then
                With currentResult
                    ' Date.Now.Ticks gives the ID that CacheExists searches for.
                    .CacheItemID = Date.Now.Ticks
                    .QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetManufacturer_ByModelGroupOrAssetModel)
                    .CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetManufacturer_ByModelGroupOrAssetModel)
                    ' If MaxRows is Nothing, the later rowCount > MaxRows test evaluates to
                    ' Nothing, which counts as False, so the table is not trimmed.
                    .MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetManufacturer_ByModelGroupOrAssetModel)
                End With
                Dim objConn As New Framework.Connection
                Dim sqlda As New SqlDataAdapter
                Dim dt As New DataTable
                ' bw records when loading began and is passed to Finalise on success and on
                ' failure.
                Dim bw As Long = Date.Now.Ticks
                ' A separate list is stored here because SQLParameters creates new SqlParameter
                ' objects on each read, and the command below needs its own set.
                currentResult.Parameters = currentResult.SQLParameters

                Try

                    ' sets the hourglass
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    ' open the connection
                    If objConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(objConn.ConnectionError)

                    'Set up the recordset from the store procedure
                    Dim sqlCmd As New SqlCommand
                    With sqlCmd
                        .Connection = objConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = currentResult.QueryTimeout
                        .CommandText = currentResult.ProcName
                    End With
                    sqlCmd.Parameters.AddRange(currentResult.SQLParameters.ToArray)
                    sqlda.SelectCommand = sqlCmd

                    ' Notifications and index maintenance are suspended during Fill and restored
                    ' by EndLoadData.
                    dt.BeginLoadData()

                    ' fill the DataTable.
                    sqlda.Fill(dt)

                    dt.EndLoadData()

                    Dim rowCount = dt.Rows.Count
                    ' For example, if MaxRows is 200 and 350 rows come back, IsMaxRows is set and
                    ' the first 200 rows replace the table.
                    If rowCount > currentResult.MaxRows Then
                        currentResult.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(currentResult.MaxRows.Value).CopyToDataTable
                    End If
                    currentResult.MasterData = dt

                    ' The item is cached before Finalise, and only after a successful fill, so
                    ' errors are never served from the cache.
                    CacheItemList.Add(currentResult)
                    currentResult.Finalise(errorMessage, bw, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors and other errors are passed to Finalise in different argument
                    ' positions.
                    currentResult.Finalise(errorMessage, bw, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    currentResult.Finalise(errorMessage, bw, Nothing, ex, Nothing, False)
                Finally
                    ' The Finally block releases the connection and adapter on both success and
                    ' failure.
                    If objConn IsNot Nothing Then objConn.CloseConn()
                    objConn.Dispose()
                    sqlda.Dispose()
                End Try
                ' Return api result in its raw format

                If currentResult.Success = False Then
                    ' A failed load leaves through Exit Try, skipping the max-rows callback. The
                    ' outer Finally still hides the hourglass.
                    result = currentResult
                    Exit Try
                End If

            End If

            ' The callback also fires when a trimmed item is served from the cache.
            If currentResult.IsMaxRows = True Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(currentResult)
            result = currentResult

        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
        Return result
    End Function
End Class

End Namespace
