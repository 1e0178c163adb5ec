' Runs a stored procedure that moves a sales order line to a new owner client, and wraps the call
' with a busy indicator, a per-procedure timeout, capture of server info messages and result
' auditing. Execute builds two integer parameters and stores them on a ProcResult. It then opens a
' Connection with the stored credentials and runs the procedure as a non-query. While the call
' runs, Proc_InfoMessage collects server messages into _infoMessage, and the Finally block copies
' them onto the result. Failures are not rethrown but passed to Finalise, so callers must check
' the returned ProcResult.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLine_UpdateOwnerClient
Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_UpdateOwnerClient"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id, so no match or several
                ' matches both give False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property


    Sub New(appDbCredentials As AppDBCredentials)

        'set members
        _appDbCredentials = appDbCredentials

    End Sub

    Public Function Execute(Optional NewOwnerClientID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing) As ProcResult

        Dim sqlParams As New List(Of SqlParameter)

        Dim result As ProcResult

        ' Set from the current tick count before the call and given to every Finalise branch.
        Dim logID As Long
        Dim errMessage As String = Nothing

        ' Stamped before any work, so the activity is recorded even when the call fails.
        Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        Try


            'create parameters
            sqlParams.Add(Helpers.ParameterHelper.CreateParameter("NewOwnerClientID", SqlDbType.Int, ParameterDirection.Input, NewOwnerClientID))
            sqlParams.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

            'setup result
            result = New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_UpdateOwnerClient", _
             .RootName = "SalesOrderLine_UpdateOwnerClient", _
             .Parameters = sqlParams, _
             .ProcType = Constants.Enums.ProcType.PROCESS}


            ' The null-conditional Invoke skips this when no handler is assigned, and the outer
            ' Finally hides it on every path.
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()


            Dim conn As New Connection

                'create command
                Dim cmd As New SqlCommand

                'create logging
                logID = DateTime.Now.Ticks

                ' A fresh builder each call keeps messages from earlier calls off this result.
                _infoMessage = New System.Text.StringBuilder
                Try

                    'open connection
                    Dim success As Boolean = conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    If Not success Then
                        ' Turns a failed open into an exception, so the general catch audits it
                        ' like any other error.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'setup command
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_UpdateOwnerClient)
                    cmd.CommandText = result.ProcName

                    cmd.Parameters.AddRange(sqlParams.ToArray)

                    ' Attached only after the connection is assigned to the command, and detached
                    ' in Finally.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    'apply web cache expiry
                    If Not Common.Helpers.APSV.IsWeb Then Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(21411)

                    'update auditing
                    result.Finalise(errMessage, logID, Nothing, Nothing, Nothing, False)


                Catch ex As SqlException

                    'update auditing
                    result.Finalise(errMessage, logID, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    'update auditing
                    result.Finalise(errMessage, logID, Nothing, ex, Nothing, False)


                Finally

                    ' Messages are attached even when the procedure failed.
                    result.Information = _infoMessage

                    'remove event handler
                    If cmd.Connection IsNot Nothing Then
                        ' Guard for the case where opening failed before the command got a
                        ' connection.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    'expire related cache (in APS only)
                    CacheExpiry.ExpireProcessRelatedCache()

                    'close connection
                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

            Return result

        Finally

            Common.Helpers.APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

            ' Each server message becomes one line of the result's Information.
            _infoMessage.AppendLine(e.Message)

        End Sub

    End Class
End Namespace
