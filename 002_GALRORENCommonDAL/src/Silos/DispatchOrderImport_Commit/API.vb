' Runs the usp_ProcessDispatchOrderImport_Commit stored procedure for one dispatch order and
' reports the outcome as a ProcResult instead of throwing. Execute opens a connection from the
' constructor's credentials and runs the procedure. Server info messages are collected through
' Proc_InfoMessage into _infoMessage, which is reset on each call. Whatever the outcome, cleanup
' attaches those messages, unhooks the handler, expires related caches, closes the connection and
' hides the busy indicator.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DispatchOrderImport_Commit
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "DispatchOrderImport_Commit"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match and a duplicate both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Overloads Function Execute(Optional DispatchOrderID As Integer? = Nothing) As Framework.ProcResult
      Dim _parameters As New List(Of SqlParameter)
      Dim _remoteServer As String = Nothing

      ' Stamped before any work, so even a failed call counts as activity.
      APSV.LastActivityDateTime = DateTime.Now

      Try
        _parameters.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))

        Dim _result As New ProcResult With {.ProcName = "usp_ProcessDispatchOrderImport_Commit",
                                            .RootName = "DispatchOrderImport_Commit",
                                            .Parameters = _parameters,
                                            .ProcType = Constants.Enums.ProcType.PROCESS}

        ' Paired with HideDALHourGlass in the outer Finally, which runs even if setup or the inner
        ' cleanup throws.
        APSV.ShowDALHourGlass?.Invoke()

        Dim oConn As New Connection
        Dim _cmd As New SqlCommand
        Dim _startTicks As Long = DateTime.Now.Ticks
        _infoMessage = New Text.StringBuilder
        Try
          If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) _
            Then
            Throw New Exception(oConn.ConnectionError)
          End If

          _cmd.Connection = oConn.Conn
          _cmd.CommandType = CommandType.StoredProcedure
          _cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDispatchOrderImport_Commit)
          _cmd.CommandText = _result.ProcName

          _cmd.Parameters.AddRange(_parameters.ToArray)

          ' Hooked before execution so that info messages raised while the procedure runs are
          ' captured.
          AddHandler _cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          _cmd.ExecuteNonQuery()

          ' Only non-web callers record this cache expiry in the database.
          If APSV.IsWeb = False Then
            APSV.DataLayer.DBWebCacheExpiry.Save(20593)
          End If

          _result.Finalise(_remoteServer, _startTicks, Nothing, Nothing, Nothing, False)
        Catch ex As SqlException
          _result.Finalise(_remoteServer, _startTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          _result.Finalise(_remoteServer, _startTicks, Nothing, ex, Nothing, False)
        Finally
          _result.Information = _infoMessage
          If _cmd.Connection IsNot Nothing Then
            RemoveHandler _cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs on success and failure alike, so caches are dropped even when the procedure
          ' fails.
          CacheExpiry.ExpireProcessRelatedCache()
          If oConn IsNot Nothing Then
            oConn.CloseConn()
          End If
          oConn.Dispose()
        End Try

        Return _result
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    'process events 
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class
End Namespace
