' Cancels a dispatch order through one stored procedure and reports the outcome in a ProcResult
' instead of throwing. Execute builds the single Int parameter, opens a connection with the stored
' credentials and hooks Proc_InfoMessage so server messages collect in _infoMessage. It then runs
' the procedure and finalises the result with whichever exception occurred. Cleanup always unhooks
' the handler, expires process-related cache and disposes the connection and command, while the
' hourglass callbacks bracket the whole call.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums

Namespace Silos.DispatchOrder_Cancel

Public Class API

#Region "Constructors"

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Properties: Private"

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

#End Region

#Region "Methods: Friend - Properties"

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchOrder_Cancel"

#End Region

#Region "Methods: Friend - SQL"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Only exactly one match counts, so an id that is absent or appears twice gives False.
            Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function Execute(Optional DispatchOrderID? As Integer = Nothing) As ProcResult

        Const procName As String = "usp_ProcessDispatchOrder_Cancel"

        'define paramaters for sproc
        Dim parameters As New List(Of SqlParameter)

        ' err stays Nothing, so every Finalise call receives Nothing as its first argument.
        Dim err As String = Nothing

        Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        ' The outer Try makes HideDALHourGlass run even when building the parameter or result
        ' throws.
        Try

            'standard paramaters
            parameters.Add(Helpers.ParameterHelper.CreateParameter(NameOf(DispatchOrderID), SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))

            'init result
            Dim procResult = New ProcResult With {
                .ProcName = procName,
                .RootName = CacheName,
                .Parameters = parameters,
                .ProcType = ProcType.PROCESS
            }

            Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Dim connection = New Framework.Connection
            Dim command As New SqlCommand

            ' Ticks are taken before connecting and passed to Finalise as the start time.
            Dim cacheExpiryStartTime As Long = Date.Now.Ticks

            ' A fresh buffer per call means Information holds only this call's messages.
            _infoMessage = New Text.StringBuilder
            Try

                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' A failed open becomes an ordinary Exception, so the general Catch records
                    ' the connection error in the result.
                    Throw New Exception(connection.ConnectionError)
                End If

                'exec sproc
                command.Connection = connection.Conn
                command.CommandType = CommandType.StoredProcedure
                command.CommandTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDispatchOrder_Cancel)
                command.CommandText = procResult.ProcName
                command.Parameters.AddRange(parameters.ToArray)
                ' The handler is attached before executing so messages raised during the run are
                ' captured.
                AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

                command.ExecuteNonQuery()

                If Not Global.GALROREN.Common.Helpers.APSV.IsWeb Then Global.GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(16728)

                'finialise successful call to api
                procResult.Finalise(err, cacheExpiryStartTime, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                ' SqlException must be caught before Exception, since the broader clause would
                ' otherwise take it and put it in the wrong Finalise slot.
                procResult.Finalise(err, cacheExpiryStartTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procResult.Finalise(err, cacheExpiryStartTime, Nothing, ex, Nothing, False)
            Finally
                procResult.Information = _infoMessage
                ' Connection is still Nothing if opening failed before assignment, so unhooking is
                ' skipped.
                If command.Connection IsNot Nothing Then
                    RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                CacheExpiry.ExpireProcessRelatedCache()
                If connection IsNot Nothing Then connection.CloseConn()
                connection.Dispose()
                command.Dispose()
            End Try

            Return procResult

        Finally
            Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class


End Namespace
