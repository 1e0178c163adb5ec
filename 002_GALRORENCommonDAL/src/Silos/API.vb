Imports GALROREN.Common.Domain.Constants
Imports GALROREN.Common.Domain.Exceptions
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Domain.Models
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants

Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Domain.Utilities.Internals
Imports RalnoRo.Reporting
Imports GALROREN.Common.DAL.Interfaces
Imports GALROREN.Common.DAL.Semaphore

Imports System.Collections.Concurrent
Imports System.Linq
Imports GALROREN.Common.Domain.Utilities
Imports GALROREN.Common.DAL.Silos.StockLocation_AssignDispatchPalletDispatchLoadID

Namespace Silos
    Namespace StockLocation_AssignDispatchPalletDispatchLoadID
        Public Class API
            Private ReadOnly _appDbCredentials As AppDBCredentials
            Private _infoMessage As System.Text.StringBuilder

            Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
            Friend Property CacheName As String = "StockLocation_AssignDispatchPalletDispatchLoadID"

            Default Public ReadOnly Property CacheExists(id As Long) As Boolean
                Get
                    ' True only when exactly one cached item has this ID. Duplicate IDs give
                    ' False, as does no match.
                    Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
                End Get
            End Property

            Public Sub New(appDbCredentials As AppDBCredentials)
                _appDbCredentials = appDbCredentials
            End Sub

            Public Function Execute(
                Optional DispatchLoadID As Integer? = Nothing,
                Optional StockLocationID As Integer? = Nothing,
                Optional Undo As Boolean = Nothing
            ) As ProcResult

                Dim thisProcResult As ProcResult


                Dim colParms As New List(Of SqlParameter)
                ' This stays Nothing because the process result is not cached.
                Dim cacheKey As String = Nothing

                APSV.LastActivityDateTime = DateTime.Now
                Try

                    colParms.Add(ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID))
                    colParms.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
                    colParms.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                    thisProcResult = New ProcResult() With {.ProcName = "usp_ProcessStockLocation_AssignDispatchPalletDispatchLoadID", .RootName = "StockLocation_AssignDispatchPalletDispatchLoadID", .Parameters = colParms, .ProcType = Constants.Enums.ProcType.PROCESS}
                    APSV.ShowDALHourGlass?.Invoke()

                    Dim dbConnection = New Connection()
                    Dim dbCommand As New SqlCommand()
                    Dim start As Long = DateTime.Now.Ticks

                    Try
                        ' A failed open is raised here and caught below, so it ends up in the
                        ' result instead of reaching the caller.
                        If (Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
                            Throw New Exception(dbConnection.ConnectionError)
                        End If

                        dbCommand.Connection = dbConnection.Conn
                        dbCommand.CommandType = CommandType.StoredProcedure
                        dbCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(20679)

                        dbCommand.CommandText = thisProcResult.ProcName
                        dbCommand.Parameters.AddRange(colParms.ToArray)

                        ' A fresh buffer is made on each run before the handler is attached, so
                        ' the result holds only this execution's server messages.
                        _infoMessage = New System.Text.StringBuilder
                        AddHandler dbCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                        dbCommand.ExecuteNonQuery()

                        If Not APSV.IsWeb Then
                            APSV.DataLayer.DBWebCacheExpiry.Save(20679)
                        End If

                        thisProcResult.Finalise(cacheKey, start)

                    Catch ex As SqlException
                        thisProcResult.Finalise(cacheKey, start, , , ex, )

                    Catch ex As Exception
                        thisProcResult.Finalise(cacheKey, start, , ex, , )

                    Finally
                        ' This is set in Finally so the server messages reach the result even when
                        ' the procedure fails.
                        thisProcResult.Information = _infoMessage
                        If dbCommand.Connection IsNot Nothing Then
                            ' Detach the handler so later messages on this connection are not
                            ' appended to this instance's buffer.
                            RemoveHandler dbCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        End If
                        CacheExpiry.ExpireProcessRelatedCache()
                        If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                        dbConnection.Dispose()
                    End Try

                    ' Errors are recorded in the returned result. Apart from the outer block, they
                    ' are not rethrown.
                    Return thisProcResult
                Finally
                    ' The outer Finally hides the hourglass even if building the parameters
                    ' throws.
                    APSV.HideDALHourGlass?.Invoke()
                End Try

            End Function

            Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
                _infoMessage.AppendLine(e.Message)
            End Sub
        End Class
    End Namespace
End Namespace
