' Runs the usp_ProcessSalesOrderLine_Commit stored procedure for an optional sales order and
' returns the outcome as a ProcResult instead of throwing. Execute opens a connection from the
' credentials given to the constructor. While the procedure runs, Proc_InfoMessage appends server
' messages to a per-instance builder. The Finally block then expires process-related cache and
' closes the connection. CacheExists queries the separate cache item list by ID.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants


Namespace Silos.SalesOrderLine_Commit
Public Class API


#Region "Private members"
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder
#End Region

#Region "Properties"

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "SalesOrderLine_Commit"

#End Region

#Region "Public methods"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one item has the ID, so no match and duplicate matches both
            ' give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "Constructor(s)"

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

#End Region


#Region "For any 'delete' or 'process' type proc"


    Public Function Execute(Optional ByVal SalesOrderID? As Integer = Nothing) As ProcResult



        Dim params As New List(Of SqlParameter)
        Dim msg As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try

            params.Add(CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))


            Dim result = New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_Commit", .RootName = "SalesOrderLine_Commit", .Parameters = params, .ProcType = Constants.Enums.ProcType.PROCESS}

            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim cmd As New SqlCommand

            Dim start As Long = Date.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                     _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' Turning an open failure into an exception routes it into the generic Catch,
                    ' so it is recorded in the result.
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_Commit)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(params.ToArray())


                ' Attached before execution so messages raised by the procedure reach
                ' _infoMessage, and detached in the Finally block.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                If Not APSV.IsWeb Then 'Reset next check
                    APSV.DataLayer.DBWebCacheExpiry.Save(20337)

                End If

                result.Finalise(msg, start)
            Catch ex As SqlException
                ' SqlException and other exceptions go to different Finalise arguments, so callers
                ' can tell database errors apart.
                result.Finalise(msg, start, Nothing, Nothing, ex)
            Catch ex As Exception
                result.Finalise(msg, start, Nothing, ex)
            Finally
                result.Information = _infoMessage
                ' cmd.Connection is still Nothing when opening failed before it was assigned,
                ' hence the check.
                If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                CacheExpiry.ExpireProcessRelatedCache()

                If Not conn Is Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return result

        Finally
            ' The outer Finally hides the hourglass on every exit path, including exceptions
            ' thrown before the inner Try.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub


#End Region


End Class
End Namespace
