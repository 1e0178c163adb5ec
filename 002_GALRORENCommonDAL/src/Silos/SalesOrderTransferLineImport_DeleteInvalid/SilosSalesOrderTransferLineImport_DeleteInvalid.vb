Imports Microsoft.Data

Namespace Silos.SalesOrderTransferLineImport_DeleteInvalid

    ''' <summary>
    ''' Runs usp_ProcessSalesOrderTransferLineImport_DeleteInvalid and then clears the sales-order
    ''' and transfer-line import caches listed in CacheExpiry.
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
        Friend Property CacheName As String = "SalesOrderTransferLineImport_DeleteInvalid"

        ''' <summary>
        ''' Returns true if there is a cache item with the specified ID.
        ''' </summary>
        ''' <param name="id">Record ID</param>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the ID; duplicates give False, just as none
                ' does.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Execute the PROCESS usp_ProcessSalesOrderTransferLineImport_DeleteInvalid.
        ''' Note: Execution may pre-empt this procedure running on a timer.
        ''' </summary>
        ''' <remarks>This WEBUI method is the pass-thru to the DAL (presentation layer method) and sits behind the ProcessSalesOrderTransferLineImportController api controller method.</remarks>
        Public Function Execute(Optional SalesOrderID As Integer? = Nothing) As Framework.ProcResult

            Dim SQLParameters As New List(Of SqlClient.SqlParameter)
            Dim ProcCharacteristics As String = Nothing

            ' Set before any work is done, so a failed call still counts as activity.
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                ' Create a parameter set for the procedure.

                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

                Dim ProcResult As New Framework.ProcResult
                With ProcResult
                    .ProcName = "usp_ProcessSalesOrderTransferLineImport_DeleteInvalid"
                    .RootName = "SalesOrderTransferLineImport_DeleteInvalid"
                    .Parameters = SQLParameters
                    .ProcType = Constants.Enums.ProcType.PROCESS
                End With

                ' The outer Finally hides the hourglass on every exit path, even one that fails
                ' before this line.
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' Execute the procedure. We clear the related cache on execution.

                Dim dbCon As New Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                Dim stopWatchCurrentTime As Long = Date.Now.Ticks

                ' Clear prior information.
                _infoMessage = New Text.StringBuilder
                Try

                    If Not dbCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' Raised as a plain Exception so the general Catch records the open
                        ' failure in the ProcResult.
                        Throw New Exception(dbCon.ConnectionError)
                    End If

                    ' Create and assign the procedure command.

                    cmd.Connection = dbCon.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' 18750 is also the key passed to DBWebCacheExpiry.Save below; change both
                    ' together.
                    cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderTransferLineImport_DeleteInvalid)
                    cmd.CommandText = ProcResult.ProcName

                    ' Add the parameters to the procedure.

                    cmd.Parameters.AddRange(SQLParameters.ToArray)

                    ' Collect the information messages returned by the procedure.

                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' The handler is attached first so every message raised during execution lands
                    ' in _infoMessage.
                    cmd.ExecuteNonQuery()

                    ' Refresh imports, for example, which are driven by the web cache.

                    If Not GALROREN.Common.Helpers.APSV.IsWeb Then
                        ' Skipped in the WebUI, which manages its own expiry.
                        GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(18750)
                    End If

                    ' Finalise the ProcResult processing.

                    ProcResult.Finalise(ProcCharacteristics, stopWatchCurrentTime)

                Catch ex As SqlClient.SqlException

                    ' Caught ahead of Exception because SqlException derives from it.
                    ProcResult.Finalise(ProcCharacteristics, stopWatchCurrentTime, sqlException:=ex)

                Catch ex As Exception

                    ProcResult.Finalise(ProcCharacteristics, stopWatchCurrentTime, exception:=ex)

                Finally

                    ' After a failed open, this is the empty builder made for this call.
                    ProcResult.Information = _infoMessage
                    ' Connection is Nothing if the open failed before it was assigned.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' This runs in Finally, so the caches are cleared whether or not the delete
                    ' succeeded.
                    CacheExpiry.ExpireProcessRelatedCache()
                    dbCon?.CloseConn()
                    dbCon.Dispose()

                End Try

                ' Failures are carried in the ProcResult, not thrown.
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

            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList)
            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList)
            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList)
            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList)
            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList)
            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList)
            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_InvalidImport.CacheItemList)
            GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_ValidImport.CacheItemList)

        End Sub

    End Class

End Namespace
