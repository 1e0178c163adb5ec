' Runs the usp_ProcessStocktake_Complete stored procedure for an optional stocktake ID and returns
' a ProcResult that carries timing, any error and the server's informational messages. Execute
' shows the hourglass and opens a connection using the credentials given to the constructor. It
' then executes the procedure and finalises the result. Cleanup always attaches the collected
' messages, detaches the message handler, clears the related caches through CacheExpiry and closes
' the connection. The _infoMessage builder is shared between Execute and Proc_InfoMessage and is
' recreated on every call.
Imports GALROREN.Common.DAL.Framework
Imports System.IO.Compression
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data

Namespace Silos.Stocktake_Complete
    Public Class API

#Region "Public API Members"

        ''' <summary>
        ''' StocktakeID goes unchanged into the only input parameter. How a Nothing value reaches
        ''' the server depends on ParameterHelper.CreateParameter.
        ''' </summary>
        Public Function Execute(Optional StocktakeID As Integer? = Nothing) As Framework.ProcResult

            Dim SQLParameters As New List(Of SqlClient.SqlParameter)
            Dim errmsg As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try


                SQLParameters.Add(ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))

                Dim PR As ProcResult = New ProcResult With {
                        .ProcName = "usp_ProcessStocktake_Complete",
                        .RootName = "Stocktake_Complete",
                        .Parameters = SQLParameters,
                        .ProcType = Constants.Enums.ProcType.PROCESS
                    }

                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                ' The start ticks are taken before the connection opens, so the elapsed time
                ' recorded by Finalise covers both connecting and executing.
                Dim start As Long = Date.Now.Ticks

                ' A fresh builder on each call keeps messages from an earlier run out of this
                ' result's Information.
                _infoMessage = New System.Text.StringBuilder
                Try
                    ' A failed open is turned into an exception so the generic Catch below records
                    ' it on PR instead of letting it propagate.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStocktake_Complete)
                    cmd.CommandText = PR.ProcName
                    cmd.Parameters.AddRange(SQLParameters.ToArray)

                    ' The handler must be attached before ExecuteNonQuery, or messages raised
                    ' while the procedure runs would be lost.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(20775)
                    End If

                    PR.Finalise(errmsg, start, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SQL errors and other errors go into different Finalise arguments. The
                    ' success path passes neither.
                    PR.Finalise(errmsg, start, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    PR.Finalise(errmsg, start, Nothing, ex, Nothing, False)
                Finally
                    ' This runs in Finally, so server messages are kept even when the procedure
                    ' fails.
                    PR.Information = _infoMessage

                    ' cmd.Connection is still Nothing if OpenConn failed, and this guard skips
                    ' RemoveHandler in that case.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' The related caches are cleared whether or not the procedure succeeded.
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()

                End Try


                ' Errors are never rethrown, so callers must inspect PR to learn whether the call
                ' worked.
                Return PR

            Finally
                ' The outer Finally also hides the hourglass when an exception occurs before the
                ' inner Try, for example while the parameter is being built.
                APSV.HideDALHourGlass?.Invoke()

            End Try


        End Function

#End Region

#Region "Internals"

        ''' <summary>Holds connection, server & database details.</summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder

        ''' <summary>Holds in mem and file cache items.</summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)()

        ''' <summary>The unique name of this table considering all DB servers.</summary>
        Friend Property CacheName As String = "Stocktake_Complete"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Returns True only when exactly one cached item has this ID. No match or
                ' duplicate IDs both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub


#End Region

    End Class

End Namespace
