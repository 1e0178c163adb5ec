' Runs the usp_ProcessStocktakeAssetAudit_Commit stored procedure for an optional StocktakeID and
' reports the outcome as a Framework.ProcResult. Execute opens a connection, attaches an
' InfoMessage handler that gathers server messages into a StringBuilder, and runs the procedure
' without reading rows. Its Finally block then copies those messages into the result, detaches the
' handler, clears a fixed set of other data-layer caches through CacheExpiry and closes the
' connection, so the caches are cleared whether the procedure succeeded or failed. Outside web
' mode, a successful run also saves a cache-expiry entry.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StocktakeAssetAudit_Commit
    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Holds the server messages of the current Execute call; Proc_InfoMessage writes to it and
        ''' the Finally block hands it to the result.
        ''' </summary>
        Private _infoMessage As StringBuilder

        ''' <summary>
        ''' Holds base Framework.CacheItem entries; Execute adds nothing to it.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "StocktakeAssetAudit_Commit"

        ''' <summary>
        ''' True only when exactly one item has this id; zero or duplicate matches give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Dim c = Aggregate item In CacheItemList Where item.CacheItemID = id Into Count()
                Return (c = 1)
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A StocktakeID of Nothing is passed straight into the Int parameter. The result carries
        ''' the success or error details set by Finalise, plus any server messages.
        ''' </summary>
        Public Function Execute(Optional ByVal StocktakeID As Integer? = Nothing) As Framework.ProcResult
            Dim SQLParameters As New List(Of SqlClient.SqlParameter)

            Dim proc_key As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try

                SQLParameters.Add(ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))

                ' The same parameter list is stored on the result and added to the command, so the
                ' result shows the values that were sent.
                Dim r As New Framework.ProcResult With {
                    .ProcName = "usp_ProcessStocktakeAssetAudit_Commit",
                    .RootName = "StocktakeAssetAudit_Commit",
                    .Parameters = SQLParameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                    }
                APSV.ShowDALHourGlass?.Invoke()

                Dim cnn As New Framework.Connection()
                Dim cmd As New SqlClient.SqlCommand
                Dim startTicks = DateTime.Now.Ticks

                ' A new builder for each call keeps messages from an earlier call out of this
                ' result.
                _infoMessage = New StringBuilder
                Try
                    ' A failed open becomes an exception handled by the general catch, so Finalise
                    ' records it and the Finally still runs.
                    If cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(cnn.ConnectionError)
                    End If

                    cmd.Connection = cnn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' Only the timeout comes from per-procedure settings; nothing is cached here,
                    ' so expiry and row cap are not used.
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStocktakeAssetAudit_Commit)
                    cmd.CommandText = r.ProcName
                    cmd.Parameters.AddRange(SQLParameters.ToArray)

                    ' Attached before execution so that PRINT output and low-severity messages
                    ' raised by the procedure are collected in _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    ' Reached only when the procedure returned without an exception, and then only
                    ' outside web mode; the entry is saved under the fixed code 21340.
                    If APSV.IsWeb = False Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(21340)
                    End If


                    r.Finalise(proc_key, startTicks)

                Catch ex As SqlClient.SqlException
                    r.Finalise(proc_key, startTicks, , , ex)
                Catch ex As Exception
                    r.Finalise(proc_key, startTicks, , ex)
                Finally
                    ' Set in Finally so that messages gathered before a failure are still
                    ' returned.
                    r.Information = _infoMessage
                    ' Pairs with the AddHandler above; the null check covers an open that failed
                    ' before a connection was assigned.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Clear selected API Caches which are directly related/joined to the SPROC just run
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' Closing comes after the caches are cleared, and both happen whether or not
                    ' the procedure succeeded.
                    If cnn IsNot Nothing Then
                        cnn.CloseConn()
                    End If

                    cnn.Dispose()
                End Try

                Return r
            Finally
                ' Hides the hourglass on every exit, including failures before it was shown, which
                ' then still propagate.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
        ''' <summary>
        ''' Runs on the connection's InfoMessage event during ExecuteNonQuery and appends each
        ''' message on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class

    ''' <summary>
    ''' Central list of caches emptied after a commit; a data-layer silo missing from this list
    ''' keeps serving results from before the commit until its own items expire.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Shared, so it needs no API instance; it empties the CacheItemList of every listed
        ''' data-layer member, and a reader following the pattern in the audit Get then goes back to
        ''' the database on its next call.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
            APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
            APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.Movement_List.CacheItemList.Clear()
            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            APSV.DataLayer.StockTake.CacheItemList.Clear()
            APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
            APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
            APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset_WebList.CacheItemList.Clear()
            ' Includes the StocktakeAssetAudit entry, so audit rows read after a commit are
            ' fetched again rather than taken from cache.
            APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
            APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
