' Runs the stored procedure usp_ProcessSalesOrderLine_ApproveAllForDispatch as a process call and
' reports the outcome through a ProcResult instead of throwing. Execute turns its optional filter
' arguments into input parameters, opens a connection with the credentials given to the
' constructor, and runs the procedure without reading rows. While it runs, Proc_InfoMessage
' collects server messages into _infoMessage, which Execute replaces at the start of each call.
' After a success or a failure, it expires process-related cache and closes the connection.
' CacheItemList is a separate store that the default property looks up by ID.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common

Namespace Silos.SalesOrderLine_ApproveAllForDispatch
Public Class API

    ''' <summary>
    ''' Set once by the constructor and read on every Execute to open that call's connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Execute assigns a new builder on each call, so a result returned earlier keeps its own
    ''' messages.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ApproveAllForDispatch"

    ''' <summary>
    ''' As the default property, api(5) is the same as api.CacheExists(5). It is True only when
    ''' exactly one item has that ID, so an ID that is missing or listed twice gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Every parameter is always sent, even when left out. An omitted Integer? or String goes as
    ''' Nothing, but an omitted Boolean defaults to False, so IsInStorage, IsNotInStorage and
    ''' IsRepatriation reach the procedure as 0 unless set.
    ''' </summary>
    Public Function Execute(
            Optional AssetModelID As Integer? = Nothing,
            Optional AssetSerialNo As String = Nothing,
            Optional AssetTypeID As Integer? = Nothing,
            Optional ConsignmentClientID As Integer? = Nothing,
            Optional DispatchOrderID As Integer? = Nothing,
            Optional FailureCategoryID As Integer? = Nothing,
            Optional FilterAssetMatchTypeID As Integer? = Nothing,
            Optional FilterAssetStatusID As Integer? = Nothing,
            Optional IsInStorage As Boolean = Nothing,
            Optional IsNotInStorage As Boolean = Nothing,
            Optional LocationID As Integer? = Nothing,
            Optional ManufacturerID As Integer? = Nothing,
            Optional OwnerClientID As Integer? = Nothing,
            Optional SalesOrderID As Integer? = Nothing,
            Optional RepatAssetDecisionID As Integer? = Nothing,
            Optional HandlingUnitStockLocationName As String = Nothing,
            Optional IsRepatriation As Boolean = Nothing,
            Optional StockLocationName As String = Nothing,
            Optional ReturnReasonID As Integer? = Nothing,
            Optional ModelGroupID As Integer? = Nothing,
            Optional WorkflowTypeID As Integer? = Nothing,
            Optional ServiceContractID As Integer? = Nothing
    ) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim objectGUID As String = Nothing
        APSV.LastActivityDateTime = Date.Now()

        ' The outer Try runs HideDALHourGlass even if building the parameters throws before the
        ' hourglass is shown.
        Try
            parameters.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
            parameters.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
            parameters.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
            parameters.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
            parameters.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
            parameters.Add(ParameterHelper.CreateParameter("FailureCategoryID", SqlDbType.Int, ParameterDirection.Input, FailureCategoryID))
            parameters.Add(ParameterHelper.CreateParameter("FilterAssetMatchTypeID", SqlDbType.Int, ParameterDirection.Input, FilterAssetMatchTypeID))
            parameters.Add(ParameterHelper.CreateParameter("FilterAssetStatusID", SqlDbType.Int, ParameterDirection.Input, FilterAssetStatusID))
            parameters.Add(ParameterHelper.CreateParameter("IsInStorage", SqlDbType.Bit, ParameterDirection.Input, IsInStorage))
            parameters.Add(ParameterHelper.CreateParameter("IsNotInStorage", SqlDbType.Bit, ParameterDirection.Input, IsNotInStorage))
            parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
            parameters.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
            parameters.Add(ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            parameters.Add(ParameterHelper.CreateParameter("RepatAssetDecisionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetDecisionID))
            parameters.Add(ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, HandlingUnitStockLocationName))
            parameters.Add(ParameterHelper.CreateParameter("IsRepatriation", SqlDbType.Bit, ParameterDirection.Input, IsRepatriation))
            parameters.Add(ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName))
            parameters.Add(ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID))
            parameters.Add(ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID))
            parameters.Add(ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID))
            parameters.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))

            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessSalesOrderLine_ApproveAllForDispatch",
                .RootName = "SalesOrderLine_ApproveAllForDispatch",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.PROCESS
            }

            APSV.ShowDALHourGlass?.Invoke()

            Dim db As New Connection
            Dim cmd As New SqlCommand
            ' Start time in ticks, passed to Finalise together with the outcome.
            Dim stopWatch As Long = Date.Now().Ticks

            _infoMessage = New StringBuilder()
            Try
                'Open a connection
                If db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    ' A failed open becomes a plain Exception. The ex2 branch catches it, so the
                    ' caller sees it on the result rather than as a throw.
                    Throw New Exception(db.ConnectionError)
                End If

                'Establish sproc
                cmd.Connection = db.Conn
                cmd.CommandType = CommandType.StoredProcedure
                ' The timeout is looked up per procedure, so this call can have its own limit.
                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_ApproveAllForDispatch)
                cmd.CommandText = result.ProcName

                'Add params
                cmd.Parameters.AddRange(parameters.ToArray)

                'Execute sproc
                ' The handler is attached before execution so that messages the server raises
                ' while the procedure runs are collected into the buffer created for this call.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' The procedure's side effects are the goal, so no rows are read.
                cmd.ExecuteNonQuery()

                'UPDATE CACHE EXPIRY
                If Not APSV.IsWeb Then 'Saves a hit on db
                    ' Runs only outside the web host. The ID is passed as it stands.
                    APSV.DataLayer.DBWebCacheExpiry.Save(17981)
                End If

                'Finalise the sproc
                result.Finalise(objectGUID, stopWatch, Nothing, Nothing, Nothing, False)

            Catch ex1 As SqlException
                'Finalise the sproc
                result.Finalise(objectGUID, stopWatch, Nothing, Nothing, ex1, False)

            Catch ex2 As Exception
                'Finalise the sproc
                result.Finalise(objectGUID, stopWatch, Nothing, ex2, Nothing, False)

            Finally
                ' Setting this in Finally means messages raised before a failure still reach the
                ' caller.
                result.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then
                    ' Detaching the handler keeps the connection from holding a reference to this
                    ' instance after the call.
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs after success and failure alike, so cached data is expired even when the
                ' procedure only partly ran.
                CacheExpiry.ExpireProcessRelatedCache()
                If db IsNot Nothing Then
                    db.CloseConn()
                End If
                db.Dispose()
            End Try
            ' Reached for any failure caught by the inner Try. Callers must check the result for
            ' errors instead of relying on an exception.
            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Each server message is added on its own line to the buffer of the Execute call in progress.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
