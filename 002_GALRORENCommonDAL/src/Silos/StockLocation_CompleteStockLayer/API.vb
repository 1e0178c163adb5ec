' Runs the stored procedure usp_ProcessStockLocation_CompleteStockLayer once per Execute call and
' returns a ProcResult that records success or the caught exception, timing and any server info
' messages. Execute builds three parameters, opens a connection with the stored credentials, hooks
' the connection's InfoMessage event to Proc_InfoMessage, which appends to the shared _infoMessage
' builder, and then runs the command. Cleanup unhooks the handler, expires process-related cache
' and closes the connection whatever the outcome, and the hourglass callbacks bracket the whole
' call.
Imports GALROREN.Common.DAL.Constants
Imports System.Text
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_CompleteStockLayer
    Public Class API
#Region "Properties"

        ''' <summary>
        ''' Supplies the server, database, user name and password each time Execute opens a
        ''' connection, and is fixed at construction.
        ''' </summary>
        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Reset at the start of each Execute and filled by Proc_InfoMessage, then handed to
        ''' result.Information.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "StockLocation_CompleteStockLayer"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id, so both no match and
                ' duplicate ids give False.
                Return CacheItemList.Where(Function(item) (item.CacheItemID = id)).Count = 1
            End Get
        End Property

#End Region

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "Methods"

        ''' <summary>
        ''' Undo defaults to False because Nothing converts to False for a Boolean, while the two
        ''' name strings default to Nothing and are passed to CreateParameter as they are.
        ''' </summary>
        Public Function Execute(Optional Undo As Boolean = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional StockLayerStockLocationName As String = Nothing) As GALROREN.Common.DAL.Framework.ProcResult
            Dim procParameters As New List(Of SqlParameter)
            Dim inputBuffer As String = Nothing
            ' Stamped before any work, so the activity time is updated even when the call later
            ' fails.
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            ' This outer Try has only a Finally, so the hourglass is hidden on every exit path,
            ' including an exception while building parameters.
            Try
                'Place all proc params in procParameters
                procParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("Undo", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, Undo))
                procParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, StockCageStockLocationName))
                procParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockLayerStockLocationName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, StockLayerStockLocationName))

                'Define the proc result
                Dim result As New GALROREN.Common.DAL.Framework.ProcResult With {.ProcName = "usp_ProcessStockLocation_CompleteStockLayer", .RootName = "StockLocation_CompleteStockLayer", .Parameters = procParameters, .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS}

                ' The null-conditional call does nothing when no hourglass callback is set.
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New GALROREN.Common.DAL.Framework.Connection
                Dim command As New SqlCommand
                'Start timing
                Dim startTicks As Long = Date.Now.Ticks

                ' A fresh builder per call keeps messages from an earlier call out of this result.
                _infoMessage = New StringBuilder
                ' Errors in here, including a failed open turned into an Exception, are stored in
                ' result instead of thrown, so callers must inspect the returned ProcResult.
                Try
                    'Open the conn
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    'Define proc in command object
                    command.Connection = conn.Conn
                    command.CommandType = Data.CommandType.StoredProcedure
                    ' The timeout is looked up per procedure through its DBProcData entry rather
                    ' than being a fixed value.
                    command.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessStockLocation_CompleteStockLayer)
                    command.CommandText = result.ProcName
                    command.Parameters.AddRange(procParameters.ToArray)

                    'Add a hook for info messages
                    ' Attached before the proc runs so that messages raised during execution are
                    ' captured. It is removed in the Finally.
                    AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Run proc
                    command.ExecuteNonQuery()

                    'Update cache refresh date
                    If Not GALROREN.Common.Helpers.APSV.IsWeb Then
                        ' Runs only when IsWeb is False and only after ExecuteNonQuery returned
                        ' without an exception.
                        GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(17881)
                    End If

                    'Save success
                    result.Finalise(inputBuffer, startTicks)

                Catch sqlex As SqlException
                    'Save exception
                    result.Finalise(inputBuffer, startTicks, , , sqlex)

                Catch ex As Exception
                    'Save exception
                    result.Finalise(inputBuffer, startTicks, , ex)

                Finally
                    'Save InfoMessage content to result
                    result.Information = _infoMessage

                    'Remove info message hook
                    If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Expire affected cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    'Close the connection if it's open
                    If conn IsNot Nothing Then conn.CloseConn()

                    'Dispose of the conn object
                    conn.Dispose()
                End Try

                'return result
                Return result
            Finally
                ' Runs after the Return value is set, so the hourglass is hidden whether Execute
                ' returns or throws.
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Each server message becomes one line, and it is called by the connection during
            ' ExecuteNonQuery while the handler is attached.
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region


    End Class

End Namespace
