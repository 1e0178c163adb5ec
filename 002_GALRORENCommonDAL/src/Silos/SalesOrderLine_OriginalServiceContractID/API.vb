' Runs the stored procedure usp_ProcessSalesOrderLine_OriginalServiceContractID with up to eight
' optional integer filters and returns its outcome as a ProcResult. Execute builds the parameters,
' opens a connection from the stored credentials and executes without reading rows. Server info
' messages raised during the call are collected through Proc_InfoMessage into a buffer that is
' attached to the result. Success and failures are both recorded in the result through Finalise
' rather than thrown, and afterwards process-related cache is expired and the busy indicator
' hidden. A concurrent list of cache items can be checked by ID through CacheExists.
Imports System.Data
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_OriginalServiceContractID
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Recreated at the start of each Execute call and handed to that call's result.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_OriginalServiceContractID"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item carries the ID, so no match and duplicates both
                ' give False; two items with ID 5 give Count 2 and so False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' All eight parameters are always added, whether or not a value was supplied.
        ''' </summary>
        Public Function Execute(Optional ConsignmentClientID As Integer? = Nothing, Optional OriginalAssetModelID As Integer? = Nothing, Optional OriginalAssetTypeID As Integer? = Nothing, Optional OriginalManufacturerID As Integer? = Nothing, Optional OriginalManufactureYear As Integer? = Nothing, Optional OriginalServiceContractID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing) As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim currentUserID As String = Nothing
            Dim result As ProcResult
            ' Set before any work starts, so a failing call still counts as activity.
            APSV.LastActivityDateTime = DateTime.Now
            Try
                parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
                parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("OriginalAssetModelID", SqlDbType.Int, ParameterDirection.Input, OriginalAssetModelID))
                parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("OriginalAssetTypeID", SqlDbType.Int, ParameterDirection.Input, OriginalAssetTypeID))
                parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("OriginalManufacturerID", SqlDbType.Int, ParameterDirection.Input, OriginalManufacturerID))
                parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("OriginalManufactureYear", SqlDbType.Int, ParameterDirection.Input, OriginalManufactureYear))
                parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("OriginalServiceContractID", SqlDbType.Int, ParameterDirection.Input, OriginalServiceContractID))
                parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
                parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
                ' Created before connecting so the Catch and Finally blocks below always have a
                ' result to finalise and fill.
                result = New ProcResult With {
                    .ProcName = "usp_ProcessSalesOrderLine_OriginalServiceContractID",
                    .RootName = "SalesOrderLine_OriginalServiceContractID",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }
                APSV.ShowDALHourGlass?.Invoke()
                Dim connection As New Connection
                Dim command As New SqlCommand
                ' Taken before the connection opens, so the timing given to Finalise includes
                ' connect time.
                Dim startTicks As Long = System.DateTime.Now.Ticks
                _infoMessage = New StringBuilder
                Try
                    ' A failed open becomes an exception, which the general Catch below records in
                    ' the result instead of letting it escape.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If
                    command.Connection = connection.Conn
                    command.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up for this procedure through the data layer rather
                    ' than fixed.
                    command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_OriginalServiceContractID)
                    command.CommandText = result.ProcName
                    command.Parameters.AddRange(parameters.ToArray)
                    ' Attached before execution so that messages the server sends during the call
                    ' reach _infoMessage.
                    AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    command.ExecuteNonQuery()
                    ' The cache expiry entry is saved only when not running as web.
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(19591)
                    End If
                    ' The three Finalise calls differ only in the exception slot: empty on
                    ' success, the fifth argument for a SqlException, the fourth for any other
                    ' exception.
                    result.Finalise(currentUserID, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlException
                    result.Finalise(currentUserID, startTicks, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    result.Finalise(currentUserID, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Messages are attached on failure too, where they can help explain the error.
                    result.Information = _infoMessage
                    If command.Connection IsNot Nothing Then
                        ' Detaching stops the connection from keeping a reference back to this
                        ' instance through the handler.
                        RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs after every execution attempt, whether it succeeded or failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If connection IsNot Nothing Then
                        connection.CloseConn()
                    End If
                    connection.Dispose()
                    command.Dispose()
                End Try
            Finally
                ' The outer Finally hides the indicator even when building the parameters throws.
                APSV.HideDALHourGlass?.Invoke()
            End Try
            Return result
        End Function
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Each message goes on its own line, in the order the server raised them.
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
