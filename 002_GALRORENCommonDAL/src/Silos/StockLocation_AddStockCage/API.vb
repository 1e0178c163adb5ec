' Runs a stored procedure that adds a stock cage and returns a result object holding the procedure
' name, parameters, timing, any error and the server's info messages. Execute builds the parameter
' list from its optional arguments and opens a new connection with the stored credentials. It runs
' the command and reads the stock location ID back from the one input-output parameter. Server
' info messages go into a buffer through a handler that is attached only while the command runs.
' Whatever the outcome, the handler is detached, process-related cache is expired, the connection
' and command are released and the busy indicator is hidden.
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_AddStockCage

    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute call, so it holds the messages of the latest call
        ''' on this instance.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "StockLocation_AddStockCage"
        ''' <summary>
        ''' Default indexer, so api(id) reads as a lookup. It is True only when exactly one entry
        ''' has the ID, so a missing ID and a duplicated ID both give False. With entries 5, 5, 7,
        ''' api(5) is False and api(7) is True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return (From item As Framework.CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' The credentials are kept for the life of the object and used on every Execute call to
        ''' open a new connection.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Boolean arguments that default to Nothing are False in Visual Basic, so an omitted flag
        ''' is sent as 0, not NULL. Omitted Integer? and String arguments pass Nothing to the
        ''' parameter helper. Connection and execution failures are recorded in the returned result
        ''' rather than thrown.
        ''' </summary>
        Public Function Execute(
            Optional ConsignmentClientID As System.Nullable(Of Integer) = Nothing,
            Optional LayerCount As System.Nullable(Of Integer) = Nothing,
            Optional LocationID As System.Nullable(Of Integer) = Nothing,
            Optional IsInternal As Boolean = Nothing,
            Optional IsStockCageForeignAsset As Boolean = Nothing,
            Optional StockCageAssetModelID As System.Nullable(Of Integer) = Nothing,
            Optional StockCageAssetStatusID As System.Nullable(Of Integer) = Nothing,
            Optional StockCageFailureCategoryID As System.Nullable(Of Integer) = Nothing,
            Optional StockCageModelGroupID As System.Nullable(Of Integer) = Nothing,
            Optional StockCageServiceContractID As System.Nullable(Of Integer) = Nothing,
            Optional StockCageStockLocationID As System.Nullable(Of Integer) = Nothing,
            Optional ParentStockLocationName As String = Nothing,
            Optional AssetTypeID As System.Nullable(Of Integer) = Nothing,
            Optional IsStockCageRepatriation As Boolean = Nothing,
            Optional StockCageOwnerClientID As System.Nullable(Of Integer) = Nothing,
            Optional StockCageReturnReasonID As System.Nullable(Of Integer) = Nothing
        ) As Framework.ProcResult
            Dim result As Framework.ProcResult
            Dim parameters As New List(Of SqlParameter)
            ' Stays Nothing and is passed to Finalise unchanged on every path.
            Dim prevProcName As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("LayerCount", SqlDbType.Int, ParameterDirection.Input, LayerCount))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("IsInternal", SqlDbType.Bit, ParameterDirection.Input, IsInternal))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("IsStockCageForeignAsset", SqlDbType.Bit, ParameterDirection.Input, IsStockCageForeignAsset))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("StockCageAssetModelID", SqlDbType.Int, ParameterDirection.Input, StockCageAssetModelID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("StockCageAssetStatusID", SqlDbType.Int, ParameterDirection.Input, StockCageAssetStatusID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("StockCageFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, StockCageFailureCategoryID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("StockCageModelGroupID", SqlDbType.Int, ParameterDirection.Input, StockCageModelGroupID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("StockCageServiceContractID", SqlDbType.Int, ParameterDirection.Input, StockCageServiceContractID))
                ' This is the only two-way parameter: the caller's value goes in, and the value
                ' the procedure leaves in it becomes the result's return value.
                parameters.Add(Helpers.ParameterHelper.CreateParameter("StockCageStockLocationID", SqlDbType.Int, ParameterDirection.InputOutput, StockCageStockLocationID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ParentStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ParentStockLocationName))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("IsStockCageRepatriation", SqlDbType.Bit, ParameterDirection.Input, IsStockCageRepatriation))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("StockCageOwnerClientID", SqlDbType.Int, ParameterDirection.Input, StockCageOwnerClientID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("StockCageReturnReasonID", SqlDbType.Int, ParameterDirection.Input, StockCageReturnReasonID))
                ' The result is built before the connection opens, so every catch block below has
                ' a result to finalise.
                result = New Framework.ProcResult() With {.ProcName = "usp_ProcessStockLocation_AddStockCage", .RootName = "StockLocation_AddStockCage", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}
                APSV.ShowDALHourGlass?.Invoke()
                Dim executionTime As Long
                Dim dbConnection As New Framework.Connection
                Dim dbCommand As New SqlCommand
                ' The start time is taken before the connection opens, so the elapsed time given
                ' to Finalise includes opening it.
                executionTime = Date.Now.Ticks
                _infoMessage = New StringBuilder
                Try
                    ' OpenConn signals failure by returning False with text in ConnectionError.
                    ' Throwing here sends that failure through the general catch below.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If
                    dbCommand.Connection = dbConnection.Conn
                    dbCommand.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up for this procedure instead of using the command's
                    ' default.
                    dbCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockLocation_AddStockCage)
                    dbCommand.CommandText = result.ProcName
                    dbCommand.Parameters.AddRange(parameters.ToArray)
                    ' The handler is attached only after the connection is assigned, so messages
                    ' raised during execution are captured. It is detached in Finally.
                    AddHandler dbCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    dbCommand.ExecuteNonQuery()
                    ' A DBNull output means the procedure set no ID. It becomes Nothing here
                    ' instead of failing the cast.
                    If dbCommand.Parameters("@StockCageStockLocationID").Value Is DBNull.Value Then
                        result.ReturnValue = Nothing
                    Else
                        result.ReturnValue = CType(dbCommand.Parameters("@StockCageStockLocationID").Value, Integer?)
                    End If
                    ' Skipped in web mode.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20467)
                    result.Finalise(prevProcName, executionTime, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    ' SQL errors and other exceptions go into different argument positions of
                    ' Finalise, so the result can tell them apart.
                    result.Finalise(prevProcName, executionTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(prevProcName, executionTime, Nothing, ex, Nothing, False)
                Finally
                    ' Assigned on failure too, so callers still see messages the server sent
                    ' before an error.
                    result.Information = _infoMessage
                    If dbCommand.Connection IsNot Nothing Then RemoveHandler dbCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs after success and failure alike.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose()
                    dbCommand.Dispose()
                End Try
            Finally
                ' This outer Finally hides the busy indicator even when building the parameters
                ' throws before the inner block is reached.
                APSV.HideDALHourGlass?.Invoke()
            End Try
            Return result
        End Function
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Each info message raised while the handler is attached becomes one line of the
            ' buffer.
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class

End Namespace
