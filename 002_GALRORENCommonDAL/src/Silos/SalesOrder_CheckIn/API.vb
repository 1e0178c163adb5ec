' Runs the usp_ProcessSalesOrder_CheckIn stored procedure for an optional sales order, with an
' undo flag, and returns a ProcResult describing the outcome. Execute builds both parameters,
' opens a connection from the credentials given to the constructor, and subscribes
' Proc_InfoMessage so server messages collect in the per-instance _infoMessage buffer. Failures
' are recorded in the result rather than thrown. Cache expiry, handler removal and connection
' cleanup run in the inner Finally on every outcome, and the outer Finally always hides the
' hourglass. A separate collection of cache items backs an ID-based indexer.
Imports System.Text
Imports System.Data
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Extensions
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrder_CheckIn
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrder_CheckIn"

        ''' <summary>
        ''' True only when exactly one item matches the id, so both zero matches and duplicate
        ''' matches give False; each call scans the whole collection.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim itemCount = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
                Return itemCount = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A SalesOrderID left as Nothing is passed straight to the parameter, and callers must
        ''' inspect the returned ProcResult for errors.
        ''' </summary>
        Public Function Execute(Optional ByVal SalesOrderID As System.Nullable(Of Integer) = Nothing, Optional ByVal Undo As Boolean = False) As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim message As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
                parameters.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                Dim result = New ProcResult With {.ProcName = "usp_ProcessSalesOrder_CheckIn", .RootName = "SalesOrder_CheckIn", .Parameters = parameters, .ProcType = ProcType.PROCESS}
                ' The outer Finally hides the hourglass on every exit path, even if an exception
                ' is thrown before this line.
                APSV.ShowDALHourGlass?.Invoke()

                Dim connection = New Connection
                Dim command = New SqlCommand
                Dim startTicks = Date.Now.Ticks

                ' A new buffer on each call keeps messages from an earlier run out of this result.
                _infoMessage = New StringBuilder
                Try
                    ' OpenConn signals failure by its return value, so throwing here sends the
                    ' error into the general Catch and into the result.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    With command
                        .Connection = connection.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_CheckIn)
                        .CommandText = result.ProcName
                        .Parameters.AddRange(parameters.ToArray)
                    End With

                    ' The handler is attached before execution so messages raised while the
                    ' procedure runs are captured, and it is detached again in Finally.
                    AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    command.ExecuteNonQuery()

                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(16325)
                    End If

                    'Get the parameters and populate with final values
                    result.Finalise(message, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    ' SqlException is caught first so it goes to its own argument slot, while any
                    ' other exception goes to the general slot.
                    result.Finalise(message, startTicks, Nothing, Nothing, sqlEx, False)
                Catch iEx As Exception
                    result.Finalise(message, startTicks, Nothing, iEx, Nothing, False)
                Finally
                    ' Set in Finally so messages gathered before a failure are still returned.
                    result.Information = _infoMessage

                    If Not command.Connection Is Nothing Then
                        RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    CacheExpiry.ExpireProcessRelatedCache()

                    If Not connection Is Nothing Then
                        connection.CloseConn()
                    End If

                    connection.Dispose()
                    command.Dispose()
                End Try
                Return result
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Each server message becomes its own line in the buffer for the current call.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
