Imports Microsoft.Data

Namespace Silos.SalesOrderMode_Update

    ''' <summary>
    ''' Runs usp_ProcessSalesOrderMode_Update and then clears the caches listed in CacheExpiry.
    ''' Nothing is cached here; the outcome is returned in the ProcResult.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Initialises the API with the database credentials used to connect.
        ''' </summary>
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Private _infoMessage As Text.StringBuilder
        Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of Framework.CacheItem) = New Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "SalesOrderMode_Update"

        ''' <summary>
        ''' Returns true if there is a cache item with the specified ID.
        ''' </summary>
        ''' <param name="id">Record ID</param>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item carries the ID. If two items share it, this
                ' returns False, the same as when there are none.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Execute the PROCESS usp_ProcessSalesOrderMode_Update.
        ''' Note: Execution may pre-empt this procedure running on a timer.
        ''' </summary>
        ''' <remarks>This WEBUI method is the pass-thru to the DAL (presentation layer method) and sits behind the ProcessSalesOrderModeUpdateController api controller method.</remarks>
        Public Function Execute(Optional IsDisposalCheckInAndDestroy As Boolean = False, Optional IsTriageCheckInAndProcess As Boolean = False, Optional SalesOrderID As Integer? = Nothing, Optional IsNotCheckInPhotoReq As Boolean = False, Optional IsGasRegulatorCheckIn As Boolean = False, Optional DeliveryPalletStockLocationID As Integer? = Nothing) As Framework.ProcResult

            Dim SQLParameters As New List(Of SqlClient.SqlParameter)
            Dim ProcCharacteristics As String = Nothing

            ' Set before any work is done, so a call that fails still counts as activity.
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                ' Create a parameter set for the procedure.

                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsDisposalCheckInAndDestroy", SqlDbType.Bit, ParameterDirection.Input, IsDisposalCheckInAndDestroy))
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsTriageCheckInAndProcess", SqlDbType.Bit, ParameterDirection.Input, IsTriageCheckInAndProcess))
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotCheckInPhotoReq", SqlDbType.Bit, ParameterDirection.Input, IsNotCheckInPhotoReq))
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsGasRegulatorCheckIn", SqlDbType.Bit, ParameterDirection.Input, IsGasRegulatorCheckIn))
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DeliveryPalletStockLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryPalletStockLocationID))

                Dim ProcResult As New Framework.ProcResult
                With ProcResult
                    .ProcName = "usp_ProcessSalesOrderMode_Update"
                    .RootName = "SalesOrderMode_Update"
                    .Parameters = SQLParameters
                    .ProcType = Constants.Enums.ProcType.PROCESS
                End With

                ' The outer Finally hides the hourglass on every exit, even when an exception is
                ' thrown before this line and it was never shown.
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' Execute the procedure. We clear the related cache on execution.

                Dim dbCon As New Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                Dim stopWatchCurrentTime As Long = Date.Now.Ticks

                ' Clear prior information.
                _infoMessage = New Text.StringBuilder
                Try

                    If Not dbCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open is raised as a plain Exception so the general Catch below
                        ' records it in the ProcResult rather than letting it reach the caller.
                        Throw New Exception(dbCon.ConnectionError)
                    End If

                    ' Create and assign the procedure command.

                    cmd.Connection = dbCon.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' 16674 is also the key passed to DBWebCacheExpiry.Save below; keep the two in
                    ' step.
                    cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderMode_Update)
                    cmd.CommandText = ProcResult.ProcName

                    ' Add the parameters to the procedure.

                    cmd.Parameters.AddRange(SQLParameters.ToArray)

                    ' Collect the information messages returned by the procedure.

                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' The handler is attached before execution so that messages raised while the
                    ' procedure runs are captured.
                    cmd.ExecuteNonQuery()

                    ' Refresh imports, for example, which are driven by the web cache.

                    If Not GALROREN.Common.Helpers.APSV.IsWeb Then
                        ' Only non-web callers save this expiry; the WebUI manages its own.
                        GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(16674)
                    End If

                    ' Finalise the ProcResult processing.

                    ProcResult.Finalise(ProcCharacteristics, stopWatchCurrentTime)

                Catch ex As SqlClient.SqlException

                    ' SqlException must be caught before Exception because it derives from it and
                    ' would otherwise fall into the general handler.
                    ProcResult.Finalise(ProcCharacteristics, stopWatchCurrentTime, sqlException:=ex)

                Catch ex As Exception

                    ProcResult.Finalise(ProcCharacteristics, stopWatchCurrentTime, exception:=ex)

                Finally

                    ' If the connection never opened, _infoMessage is the empty builder made for this call.
                    ProcResult.Information = _infoMessage
                    ' Connection is still Nothing when the open failed before it was assigned, so
                    ' there is no handler to remove.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' This runs in Finally, so the related caches are cleared even when the
                    ' procedure failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    dbCon?.CloseConn()
                    dbCon.Dispose()

                End Try

                ' Errors come back inside the ProcResult rather than as exceptions, so callers
                ' must inspect it.
                Return ProcResult

            Finally

                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Expire any cache affected by executing the process or the supporting functionality.
        ''' Note: Some symbiotic caches are expired automatically through the DAL, WebUI or Web common services.
        ''' The cache in the referenced cache does not self-expire.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' Expire any non-symbiotic cache managed by the WebUI/Windows.
            ' If in the WebUI, the expiry is managed by the WebUI, otherwise a server-based timed process
            ' is expected to handle this and will eventually cascade the change to all caches that have hit expiry.

            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList)
            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList)
            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList)
            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList)

        End Sub

    End Class

End Namespace
