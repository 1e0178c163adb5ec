' Runs the usp_ProcessStockLocation_CloseDispatchPallet stored procedure with an Undo flag and a
' pallet stock location ID, and returns a ProcResult rather than cached data. Execute builds the
' parameters and opens a connection. While the command runs, it collects server info messages
' through Proc_InfoMessage into _infoMessage, then finalises the result with timing and any error.
' After every attempt, whether it succeeded or not, it triggers related cache expiry and closes
' the connection, and the hide-hourglass callback runs on every exit.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_CloseDispatchPallet
Public Class API

#Region " Properties "

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' This is rebuilt at the start of each Execute and appended to by Proc_InfoMessage, and its
    ''' content ends up in the result's Information.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder

#End Region

#Region " CacheItem functionality "

    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "StockLocation_CloseDispatchPallet"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Constructors "

    Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Public Methods "

    Public Function Execute(Optional ByVal Undo As Boolean = False,
                            Optional ByVal DispatchPalletStockLocationID As Integer? = Nothing) As ProcResult

        Dim result As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim CacheKey As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            params.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))
            params.Add(ParameterHelper.CreateParameter("DispatchPalletStockLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchPalletStockLocationID))

            result = New ProcResult With {.ProcName = "usp_ProcessStockLocation_CloseDispatchPallet",
                                          .RootName = "StockLocation_CloseDispatchPallet",
                                          .Parameters = params,
                                          .ProcType = Enums.ProcType.PROCESS}

            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As Connection = New Connection()
            Dim cmd As SqlCommand = New SqlCommand()
            Dim start As Long = Date.Now.Ticks

            _infoMessage = New System.Text.StringBuilder
            Try

                If Not conn.OpenConn(_appDbCredentials.Server,
                                     _appDbCredentials.Database,
                                     _appDbCredentials.UserName,
                                     _appDbCredentials.Password) Then

                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessStockLocation_CloseDispatchPallet)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(params.ToArray)

                ' The handler is attached before execution so that informational messages raised
                ' while the procedure runs are captured.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                ' A web cache expiry is recorded only outside web mode, and only after the
                ' procedure completed without throwing.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20622)

                ' CacheKey is never assigned, so Finalise always receives Nothing here.
                result.Finalise(CacheKey, start, Nothing, Nothing, Nothing, False)

            Catch sqlex As SqlException

                result.Finalise(CacheKey, start, Nothing, Nothing, sqlex, False)

            Catch ex As Exception

                result.Finalise(CacheKey, start, Nothing, ex, Nothing, False)

            Finally

                result.Information = _infoMessage

                ' Detaching the handler stops the connection from holding a reference to this
                ' instance after the call. The check covers a failure that happens before the
                ' connection was assigned.
                If Not cmd.Connection Is Nothing Then

                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' This runs whether or not the procedure succeeded.
                CacheExpiry.ExpireProcessRelatedCache()
                conn?.CloseConn()
                conn.Dispose()

            End Try

            Return result

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

#Region " Other Functions "

    ''' <summary>
    ''' The connection calls this for each info message during Execute, and each message becomes one
    ''' line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

        _infoMessage.AppendLine(e.Message)

    End Sub

#End Region

End Class
End Namespace
