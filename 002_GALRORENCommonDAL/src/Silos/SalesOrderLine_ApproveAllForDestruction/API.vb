' Runs usp_ProcessSalesOrderLine_ApproveAllForDestruction with sixteen optional filters and
' returns a ProcResult instead of cached data. Any PRINT or info messages the procedure raises are
' collected into result.Information. After every run, whether it succeeded or failed, related
' caches are expired. When the caller is not the web layer, the web cache-expiry store is also
' updated after a successful run. Database and procedure errors are recorded in the result through
' Finalise, so callers inspect the result and do not catch exceptions.
Imports GALROREN.Common.DAL.Framework


Namespace Silos.SalesOrderLine_ApproveAllForDestruction
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' The message buffer is replaced at the start of each run and handed to the result in the
    ''' Finally block.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder

    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ApproveAllForDestruction"

    ''' <summary>
    ''' This is true only when exactly one entry has the ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional AssetModelID As Integer? = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetStatusID As Integer? = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional FilterAssetMatchTypeID As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional ManufacturerID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional ServiceContractID As Integer? = Nothing, Optional DestructionApprovedDate As Date? = Nothing, Optional SalesOrderLineID As Integer? = Nothing, Optional HandlingUnitStockLocationName As String = Nothing, Optional CriticalFailureCategoryID As Integer? = Nothing, Optional CompositeOwnerClientID As Integer? = Nothing) As Framework.ProcResult
        ' Setup the error message
        Dim sqlParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim result As Framework.ProcResult
        Dim errorMessage As String = Nothing

        Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
        Try

            ' Setup the sql parameters
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetStatusID", SqlDbType.Int, ParameterDirection.Input, AssetStatusID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("FilterAssetMatchTypeID", SqlDbType.Int, ParameterDirection.Input, FilterAssetMatchTypeID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DestructionApprovedDate", SqlDbType.Date, ParameterDirection.Input, DestructionApprovedDate))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, HandlingUnitStockLocationName))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CriticalFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CompositeOwnerClientID", SqlDbType.Int, ParameterDirection.Input, CompositeOwnerClientID))

            ' Execute the Proc
            result = New Framework.ProcResult() With {
              .ProcName = "usp_ProcessSalesOrderLine_ApproveAllForDestruction",
              .RootName = "SalesOrderLine_ApproveAllForDestruction",
              .Parameters = sqlParameters,
              .ProcType = Constants.Enums.ProcType.PROCESS
          }

            ' Show the system as busy
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            ' Get a new connection
            Dim dbConn As New Framework.Connection
            Dim dbCommand As New Microsoft.Data.SqlClient.SqlCommand
            Dim startDateTimeTicks = Date.Now.Ticks

            ' A fresh buffer keeps messages from an earlier run out of this run's result.
            _infoMessage = New System.Text.StringBuilder
            Try
                ' Get a DB connection
                If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(dbConn.ConnectionError)
                End If

                ' Setup the command
                dbCommand.Connection = dbConn.Conn
                dbCommand.CommandType = CommandType.StoredProcedure
                ' The timeout comes from per-procedure configuration.
                dbCommand.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_ApproveAllForDestruction)
                dbCommand.CommandText = result.ProcName
                dbCommand.Parameters.AddRange(sqlParameters.ToArray)

                ' Trap the print/info statements of the sproc
                ' Must be attached before ExecuteNonQuery, or messages printed during the run are
                ' lost.
                AddHandler dbCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Run the sproc
                dbCommand.ExecuteNonQuery()

                ' This is reached only when the procedure completes, because an exception jumps
                ' straight to the Catch blocks.
                If Not Common.Helpers.APSV.IsWeb Then
                    Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(19601)
                End If

                ' Finalise (log usage)
                result.Finalise(errorMessage, startDateTimeTicks)

            Catch ex As Microsoft.Data.SqlClient.SqlException
                ' A SqlException goes in the fifth argument and any other exception in the fourth.
                result.Finalise(errorMessage, startDateTimeTicks, , , ex)
            Catch ex As Exception
                result.Finalise(errorMessage, startDateTimeTicks, , ex)
            Finally
                ' Cache the information messages
                result.Information = _infoMessage

                ' Connection is Nothing when opening failed before it was assigned; in that case
                ' no handler was added.
                If dbCommand.Connection IsNot Nothing Then
                    RemoveHandler dbCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Expire any cache
                GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveAllForDestruction.CacheExpiry.ExpireProcessRelatedCache()

                ' close & dispose
                If dbConn IsNot Nothing Then dbConn.CloseConn()
                dbConn.Dispose()

            End Try

            ' Failures inside the inner block were caught and recorded, so the caller checks this
            ' result for success.
            Return result
        Finally
            ' This runs on every exit, including when building the parameters throws before the
            ' inner block.
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Each message the server sends during the run becomes its own line in the buffer.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
