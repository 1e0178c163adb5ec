' Runs one stored procedure that undoes dispatch approval for the sales order lines matched by a
' set of optional filters, and returns the outcome as a ProcResult rather than throwing. Execute
' builds the parameter list, opens a connection with the credentials given at construction, runs
' the procedure without reading rows, and finalises the result with its start ticks and any
' exception. Server info messages raised during the run reach the instance-level builder through
' Proc_InfoMessage, and that builder is attached to the result. Hourglass show and hide hooks
' bracket the work, and process-related cache is expired after each attempt to run the procedure.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_UndoApproveAllForDispatch

    Public Class API

        'Standard Properties
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by Execute and Proc_InfoMessage. It is replaced at the start of each run, then
        ''' handed to that run's result.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        'Caching
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_UndoApproveAllForDispatch"
        ''' <summary>
        ''' As the default property, api(5) reads the same as api.CacheExists(5).
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one item has the ID. For ID 5, no match gives False, and
                ' two items with ID 5 also give False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        'Constructor
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            ' Kept for every later Execute and read each time a connection is opened.
            _appDbCredentials = appDbCredentials
        End Sub

        'Functions
        Public Function Execute(Optional ByVal AssetModelID? As Integer = Nothing,
                                Optional ByVal AssetSerialNo As String = Nothing,
                                Optional ByVal AssetTypeID? As Integer = Nothing,
                                Optional ByVal DispatchApprovedDate? As Date = Nothing,
                                Optional ByVal DispatchOrderID? As Integer = Nothing,
                                Optional ByVal IsInStorage As Boolean = False,
                                Optional ByVal IsNotInStorage As Boolean = False,
                                Optional ByVal LocationID? As Integer = Nothing,
                                Optional ByVal ManufacturerID? As Integer = Nothing,
                                Optional ByVal SalesOrderID? As Integer = Nothing,
                                Optional ByVal RepatAssetDecisionID? As Integer = Nothing,
                                Optional ByVal HandlingUnitStockLocationName As String = Nothing,
                                Optional ByVal CriticalFailureCategoryID? As Integer = Nothing,
                                Optional ByVal ConsignmentClientID? As Integer = Nothing,
                                Optional ByVal StockLocationName As String = Nothing,
                                Optional ByVal DispatchApprovedByUID? As Integer = Nothing) As ProcResult

            Dim proc As ProcResult
            Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            ' Never assigned, so Finalise always receives Nothing for it.
            Dim Frontend_Guid As String = Nothing

            ' Set before any work, so the activity time is updated even when the call fails.
            Common.Helpers.APSV.LastActivityDateTime = Date.Now
            ' This outer Finally invokes HideDALHourGlass on every exit, even when an exception
            ' during parameter building means ShowDALHourGlass was never invoked.
            Try

                'Load the parameters collection
                params.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
                params.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
                params.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
                params.Add(ParameterHelper.CreateParameter("DispatchApprovedDate", SqlDbType.Date, ParameterDirection.Input, DispatchApprovedDate))
                params.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
                ' These two are plain Booleans that default to False, so they are always sent as
                ' bits, unlike the nullable filters.
                params.Add(ParameterHelper.CreateParameter("IsInStorage", SqlDbType.Bit, ParameterDirection.Input, IsInStorage))
                params.Add(ParameterHelper.CreateParameter("IsNotInStorage", SqlDbType.Bit, ParameterDirection.Input, IsNotInStorage))
                params.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                params.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
                params.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
                params.Add(ParameterHelper.CreateParameter("RepatAssetDecisionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetDecisionID))
                params.Add(ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, HandlingUnitStockLocationName))
                params.Add(ParameterHelper.CreateParameter("CriticalFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID))
                params.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
                params.Add(ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName))
                params.Add(ParameterHelper.CreateParameter("DispatchApprovedByUID", SqlDbType.Int, ParameterDirection.Input, DispatchApprovedByUID))

                'Add the proc to the collection
                proc = New ProcResult With {
                    .ProcName = "usp_ProcessSalesOrderLine_UndoApproveAllForDispatch",
                    .RootName = "SalesOrderLine_UndoApproveAllForDispatch",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.PROCESS
                }

                'Trigger DAL hourglass events
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                'Open the connection
                Dim conn = New Connection
                Dim command = New Microsoft.Data.SqlClient.SqlCommand
                ' Taken before the connection is opened and passed to every Finalise call below.
                Dim commandTickCount = Date.Now.Ticks

                ' A new builder for this run, so messages from an earlier call are not carried
                ' into this result.
                _infoMessage = New Text.StringBuilder
                Try

                    ' A failed open becomes an ordinary Exception carrying the connection's error
                    ' text, which the general Catch below turns into a finalised result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'Load properties
                    command.Connection = conn.Conn
                    command.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per procedure through its enum entry.
                    command.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_UndoApproveAllForDispatch)
                    command.CommandText = proc.ProcName
                    ' This is the same list object that proc.Parameters refers to.
                    command.Parameters.AddRange(params.ToArray)

                    'Mirage InfoMesage
                    ' Attached after the open, so only messages raised while the procedure runs
                    ' are collected. Each call starts a fresh builder.
                    AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Run command
                    command.ExecuteNonQuery()

                    'Expire Caching
                    If Not Common.Helpers.APSV.IsWeb Then Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20200)

                    'Complete the proc
                    proc.Finalise(Frontend_Guid, commandTickCount)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    ' SqlException is caught before the general Exception because it derives from
                    ' it. It goes to Finalise through the named sqlException argument.
                    proc.Finalise(Frontend_Guid, commandTickCount, sqlException:=ex)
                Catch ex As Exception
                    ' Any other exception is passed in the fourth positional slot, with the third
                    ' left empty.
                    proc.Finalise(Frontend_Guid, commandTickCount,, ex)
                Finally
                    ' If the open fails, this is the empty builder made for this call.
                    proc.Information = _infoMessage
                    ' Connection is assigned only after a successful open. After a failed open it
                    ' is still Nothing, so there is no handler to remove.
                    If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs on success and on failure alike, once the inner Try has been entered.
                    CacheExpiry.ExpireProcessRelatedCache()
                    ' The connection is closed first and then disposed.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                ' The outer Finally still hides the hourglass before the caller receives this
                ' result.
                Return proc

            Finally

                'Trigger DAL hourglass events
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Adds each server message as its own line in the builder for the current run.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
