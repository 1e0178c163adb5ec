' Runs the address copy stored procedure for one AddressID and reports the outcome as a ProcResult
' rather than caching rows. Execute opens a connection and collects server info messages through
' Proc_InfoMessage while the procedure runs. Its Finally block then attaches those messages to the
' result, unhooks the handler, expires process-related cache and closes the connection.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Address_Copy

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' One buffer per instance; every Execute replaces it.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Address_Copy"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property
    Public Function Execute(
                        Optional AddressID As Integer? = Nothing
                         ) As ProcResult
      Dim params As New List(Of SqlParameter)
      Dim result As ProcResult
      Dim information As String = Nothing
      LastActivityDateTime = Date.Now

      Try

        params.Add(CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))
        result = New ProcResult With {
                    .ProcName = "usp_ProcessAddress_Copy",
                    .RootName = "Address_Copy",
                    .Parameters = params,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                  }

        ShowDALHourGlass?.Invoke()
        Dim conn As New Connection
        Dim comm As New SqlCommand
        Dim procExecStartTicks As Long = Date.Now.Ticks

        ' A new buffer is created on each call. Proc_InfoMessage appends to whichever buffer is
        ' current, so the handler must be hooked only after this line.
        _infoMessage = New Text.StringBuilder
        Try

          If Not conn.OpenConn(
                                _appDbCredentials.Server,
                                _appDbCredentials.Database,
                                _appDbCredentials.UserName,
                                _appDbCredentials.Password
                              ) Then
            Throw New Exception(conn.ConnectionError)
          End If

          comm.Connection = conn.Conn
          comm.CommandType = CommandType.StoredProcedure
          comm.CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAddress_Copy)
          comm.CommandText = result.ProcName
          comm.Parameters.AddRange(params.ToArray)
          ' Messages the server sends on this connection while the procedure runs are appended to
          ' the buffer, one per line.
          AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
          comm.ExecuteNonQuery()
          ' Skipped when IsWeb is true; runs only after the procedure returned without throwing.
          If Not IsWeb Then DataLayer.DBWebCacheExpiry.Save(20259)

          result.Finalise(information, procExecStartTicks)

        Catch ex As SqlException
          ' SqlException must be caught before Exception, which it derives from. Its error goes in
          ' the fifth Finalise argument, and other errors go in the fourth.
          result.Finalise(information, procExecStartTicks, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(information, procExecStartTicks, Nothing, ex)
        Finally
          result.Information = _infoMessage
          ' The connection is only assigned after a successful open, so on an open failure it is
          ' Nothing and there is no handler to remove.
          If comm.Connection IsNot Nothing Then
            RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs on success and failure alike.
          CacheExpiry.ExpireProcessRelatedCache()
          conn?.CloseConn()
          conn.Dispose()
        End Try

        Return result
      Finally
        HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
