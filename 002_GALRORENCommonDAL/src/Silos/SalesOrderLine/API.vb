' Reads, saves and deletes sales order lines through stored procedures, and keeps read results in
' an in-memory list of expiring cache items. Get checks the web-user rule, sweeps out expired
' entries, looks for a cached match on the line ID and queries the database only on a miss, adding
' the new result to the list. Save and Delete run their procedures and then call CacheExpiry
' routines so related cached reads are dropped. Each public call stamps APSV.LastActivityDateTime
' and hides the hourglass in an outer Finally that runs on every exit, including early returns.
' Failures are reported through Finalise on the returned result rather than thrown.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine
Public Class API

    ''' <summary>
    ''' Set once by the constructor and used to open the connection for every database call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Shared by all calls on this instance; the BlockingCollection allows TryTake and Add from
    ''' concurrent callers, and entries leave it only through the expiry sweep in Get.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has this ID, so both zero entries and two entries
            ' with the same ID give False.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](
      Optional ByVal SalesOrderLineID As Integer? = Nothing,
      Optional ByVal WebUID As Integer? = Nothing) As CacheItem

        ' If a cached match is found below, this variable is replaced by that cached object, so
        ' the caller gets the shared cached instance rather than this new one.
        Dim item As New CacheItem(SalesOrderLineID)
        item.ProcName = "usp_GetSalesOrderLine"
        item.RootName = "SalesOrderLine"
        item.RootDisplayName = "SalesOrderLine"
        Dim CompositeUsername As String = Nothing
        APSV.LastActivityDateTime = Date.Now

        Try


            ' In web mode a web user ID is required; without it the item is finalised with the
            ' error flag set and returned before the cache or database is touched.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                ' For a Web scenario, return error response if WebUser isn't specified
                item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return item
            End If

            If WebUID.HasValue Then
                ' Gets the composite username that is later passed to Finalise; a failed lookup
                ' returns the lookup's error message on the item.
                Dim WebUserResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not WebUserResult.Success Then
                    item.Finalise(Nothing, Nothing, WebUserResult.ExtendedErrorMessage)
                    Return item
                Else
                    CompositeUsername = WebUserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' The loop runs Count times, measured at the start, and takes one entry per pass,
            ' putting it back only if it has not expired; for example, three entries with one
            ' expired leave two.
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            ' Ordering by expiry, newest first, means the most recently cached match wins when
            ' several entries share a line ID.
            For Each cachedItem In From ci In CacheItemList Order By ci.ExpiryDateTime Descending

                ' Both branches accept an entry only when GeneralHelpers.ExactMatch holds for
                ' SalesOrderLineID; a non-matching entry in either branch moves on to the next
                ' one.
                If cachedItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) Then
                        item = cachedItem
                        Exit For
                    Else
                        Continue For
                    End If

                Else
                    If GeneralHelpers.ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) Then
                        item = cachedItem
                        Exit For
                    End If

                End If

            Next

            ' No MasterData means no cached hit. The fresh item gets a tick-based cache ID plus
            ' the timeout, expiry minutes and row cap configured for this procedure.
            If item.MasterData Is Nothing Then


                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetSalesOrderLine)
                item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetSalesOrderLine)
                item.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetSalesOrderLine)

                Dim sqlConn As New GALROREN.Common.DAL.Framework.Connection
                Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                Dim adp As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim StartProcessingTimestamp As Long = Date.Now.Ticks

                ' Records the item's own SQL parameter list on the result; the same list is added
                ' to the command below.
                item.Parameters = item.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()


                    ' A failed open becomes an exception that carries ConnectionError, so the
                    ' catch below reports it through Finalise.
                    If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(sqlConn.ConnectionError)
                    cmd = New Microsoft.Data.SqlClient.SqlCommand With {
                    .Connection = sqlConn.Conn,
                    .CommandType = System.Data.CommandType.StoredProcedure,
                    .CommandTimeout = item.QueryTimeout,
                  .CommandText = item.ProcName
                  }
                    cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                    adp.SelectCommand = cmd
                    ' BeginLoadData and EndLoadData suspend notifications and constraint checks
                    ' while Fill loads the rows.
                    dt.BeginLoadData() : adp.Fill(dt) : dt.EndLoadData()
                    ' Row cap: with MaxRows 500 and 620 rows returned, only the first 500 are kept
                    ' and IsMaxRows is set.
                    If dt.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                    End If
                    item.MasterData = dt
                    ' Reached only when the fill succeeded, so only successful results are cached.
                    CacheItemList.Add(item)
                    item.Finalise(CompositeUsername, StartProcessingTimestamp)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    ' A SqlException goes in the fifth argument and any other exception in the
                    ' fourth, so Finalise can tell them apart.
                    item.Finalise(CompositeUsername, StartProcessingTimestamp, Nothing, Nothing, ex)
                Catch ex As Exception
                    item.Finalise(CompositeUsername, StartProcessingTimestamp, Nothing, ex)
                Finally
                    ' Closing and disposing in Finally releases the connection and adapter whether
                    ' or not the fill worked.
                    If sqlConn IsNot Nothing Then sqlConn.CloseConn()
                    sqlConn.Dispose()
                    adp.Dispose()
                End Try

                ' A failed query returns here, before the max-rows handler runs.
                If Not item.Success Then
                    Return item
                End If

            End If

            ' Cached hits can also trigger this, because IsMaxRows is stored on the cached item.
            If item.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(item)
            End If

            Return item
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Public Function Save(
    ByVal AssetSerialNo As String,
    ByVal SalesOrderID As Integer?,
    ByVal SalesOrderLineID As Integer?,
    ByVal OriginalAssetModelID As Integer?,
    ByVal OriginalAssetTypeID As Integer?,
    ByVal OriginalManufacturerID As Integer?,
    ByVal OriginalManufactureYear As Integer?,
    ByVal ClientPalletRef As String,
    ByVal OriginalServiceContractID As Integer?,
    ByVal SuggestedOwnerClientID As Integer?) As ProcResult



        Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        ' Save and Delete never resolve a web user, so Finalise always receives Nothing here.
        Dim CompositeUsername As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try

            params.Add(Helpers.ParameterHelper.CreateParameter("AssetSerialNo", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, AssetSerialNo))
            params.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", Data.SqlDbType.Int, Data.ParameterDirection.Input, SalesOrderID))
            ' The only InputOutput parameter: the value the procedure leaves in it becomes
            ' ReturnValue below.
            params.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, SalesOrderLineID))
            params.Add(Helpers.ParameterHelper.CreateParameter("OriginalAssetModelID", Data.SqlDbType.Int, Data.ParameterDirection.Input, OriginalAssetModelID))
            params.Add(Helpers.ParameterHelper.CreateParameter("OriginalAssetTypeID", Data.SqlDbType.Int, Data.ParameterDirection.Input, OriginalAssetTypeID))
            params.Add(Helpers.ParameterHelper.CreateParameter("OriginalManufacturerID", Data.SqlDbType.Int, Data.ParameterDirection.Input, OriginalManufacturerID))
            params.Add(Helpers.ParameterHelper.CreateParameter("OriginalManufactureYear", Data.SqlDbType.Int, Data.ParameterDirection.Input, OriginalManufactureYear))
            params.Add(Helpers.ParameterHelper.CreateParameter("ClientPalletRef", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, ClientPalletRef))
            params.Add(Helpers.ParameterHelper.CreateParameter("OriginalServiceContractID", Data.SqlDbType.Int, Data.ParameterDirection.Input, OriginalServiceContractID))
            params.Add(Helpers.ParameterHelper.CreateParameter("SuggestedOwnerClientID", Data.SqlDbType.Int, Data.ParameterDirection.Input, SuggestedOwnerClientID))


            Dim item As New ProcResult() With {.ProcName = "usp_SaveSalesOrderLine", .RootName = "SalesOrderLine", .Parameters = params, .ProcType = Enums.ProcType.SAVE}

            ' Shown only once the parameters are built; the outer Finally hides it again.
            APSV.ShowDALHourGlass?.Invoke()
            Dim sqlConn As New GALROREN.Common.DAL.Framework.Connection
            Dim cmd As Microsoft.Data.SqlClient.SqlCommand
            Dim StartProcessingTimestamp As Long = Date.Now.Ticks

            Try
                If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(sqlConn.ConnectionError)
                cmd = New Microsoft.Data.SqlClient.SqlCommand() With {
                    .Connection = sqlConn.Conn,
                    .CommandType = System.Data.CommandType.StoredProcedure,
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveSalesOrderLine),
                    .CommandText = item.ProcName
                    }

                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()
                ' A null output is treated as failure and reported through the general exception
                ' catch.
                If cmd.Parameters("@SalesOrderLineID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for SalesOrderLineID")
                Else
                    item.ReturnValue = cmd.Parameters("@SalesOrderLineID").Value
                End If
                ' Outside web mode, a web cache expiry record is saved with a fixed code after a
                ' successful save.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(19523)

                item.Finalise(CompositeUsername, StartProcessingTimestamp)

            Catch ex As Microsoft.Data.SqlClient.SqlException
                item.Finalise(CompositeUsername, StartProcessingTimestamp, Nothing, Nothing, ex)
            Catch ex As Exception
                item.Finalise(CompositeUsername, StartProcessingTimestamp, Nothing, ex)
            Finally
                ' Runs in Finally, so related cache is expired even when the save fails.
                CacheExpiry.ExpireSaveRelatedCache()
                If sqlConn IsNot Nothing Then sqlConn.CloseConn()
                sqlConn.Dispose()
            End Try
            Return item
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
    Public Function Delete(ByVal SalesOrderLineID As Integer?) As ProcResult

        Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim CompositeUsername As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try

            ' Input only; Delete reads no output value and its result carries no ReturnValue.
            params.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", Data.SqlDbType.Int, Data.ParameterDirection.Input, SalesOrderLineID))

            Dim t As New ProcResult() With {.ProcName = "usp_DeleteSalesOrderLine", .RootName = "SalesOrderLine", .Parameters = params, .ProcType = Enums.ProcType.DELETE}

            APSV.ShowDALHourGlass?.Invoke()
            Dim sqlConn As New GALROREN.Common.DAL.Framework.Connection
            Dim StartProcessingTimestamp As Long = Date.Now.Ticks
            Try
                If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(sqlConn.ConnectionError)
                Dim cmd As New Microsoft.Data.SqlClient.SqlCommand() With {.Connection = sqlConn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteSalesOrderLine), .CommandText = t.ProcName}
                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()
                ' As in Save, the web cache expiry record is written only outside web mode and
                ' only after the procedure succeeds.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16190)

                t.Finalise(CompositeUsername, StartProcessingTimestamp)

            Catch ex As Microsoft.Data.SqlClient.SqlException
                t.Finalise(CompositeUsername, StartProcessingTimestamp, Nothing, Nothing, ex)
            Catch ex As Exception
                t.Finalise(CompositeUsername, StartProcessingTimestamp, Nothing, ex)
            Finally
                ' Runs whether the delete succeeded or threw, so cached reads that may include the
                ' line are always dropped.
                CacheExpiry.ExpireDeleteRelatedCache()
                If sqlConn IsNot Nothing Then sqlConn.CloseConn()
                sqlConn.Dispose()
            End Try

            Return t
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try


    End Function


End Class
End Namespace
