' Runs the overnight stock location processing procedure and reports the outcome as a ProcResult.
' Execute opens a connection, captures server info messages through Proc_InfoMessage into a
' per-call StringBuilder, and runs the procedure without parameters. On a non-web host it also
' records a cache expiry entry. Whatever the outcome, it attaches the captured messages, detaches
' the handler, expires process-related cache and closes the connection.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_Overnight

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Collects info messages for the current Execute call and is replaced at the start of each
        ''' call.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocation_Overnight"

        ''' <summary>
        ''' True only when exactly one cached item has that ID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        ''' <summary>
        ''' Passing 600 sets a 600-second command timeout, while Nothing falls back to the
        ''' configured timeout for this procedure.
        ''' </summary>
        Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult

            Dim myProcResult As ProcResult
            Dim myParams As New List(Of SqlParameter)
            Dim infoMessage As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try

                myProcResult = New ProcResult With {
                            .ProcName = "usp_ProcessStockLocation_Overnight",
                            .RootName = "StockLocation_Overnight",
                            .Parameters = myParams,
                            .ProcType = Enums.ProcType.PROCESS
                            }

                APSV.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection
                Dim cm As New SqlCommand

                Dim queryDate = Date.Now.Ticks

                _infoMessage = New Text.StringBuilder
                Try

                    If Not cn.OpenConn(_appDbCredentials.Server,
                                       _appDbCredentials.Database,
                                       _appDbCredentials.UserName,
                                       _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    With cm
                        .Connection = cn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = If(OverrideQueryTimeout, APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessStockLocation_Overnight))
                        .CommandText = myProcResult.ProcName
                        .Parameters.AddRange(myParams.ToArray)
                    End With

                    ' The handler is attached before execution so that PRINT and other
                    ' informational messages raised during the procedure reach _infoMessage.
                    AddHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cm.ExecuteNonQuery()

                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(21852)
                    End If

                    ' The captured messages travel through Information, not through the
                    ' infoMessage argument, which stays Nothing.
                    myProcResult.Finalise(infoMessage, queryDate, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    myProcResult.Finalise(infoMessage, queryDate, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    myProcResult.Finalise(infoMessage, queryDate, Nothing, ex, Nothing, False)

                Finally
                    ' This is set on failure too, so callers see messages emitted before an error.
                    myProcResult.Information = _infoMessage

                    ' cm.Connection stays Nothing when OpenConn fails before it is assigned, which
                    ' is why the check is needed.
                    If cm.Connection IsNot Nothing Then RemoveHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Process-related cache is expired whether or not the procedure succeeded.
                    CacheExpiry.ExpireProcessRelatedCache()
                    cn?.CloseConn()
                    cn.Dispose()

                End Try

                Return myProcResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function


        ''' <summary>
        ''' Adds each server message on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub


    End Class

End Namespace
